' Holds the options for a zip import and keeps them in a settings store under names built from a
' key prefix, for editing in a property grid. The constructor stores the key and the two stores,
' then calls LoadSettings. LoadSettings runs SettingsDefault to write a default for each missing
' entry, then reads every entry back into the private fields. Setters change a field only when the
' value differs, and most of them also raise the changed flag. SaveSettings writes the fields back
' under the same names, and Option Strict Off permits the late-bound list access and the implicit
' Integer-to-enum assignments below.
Option Strict Off
Option Explicit On
Imports Camman.clsGlobal
Imports System.Collections.ObjectModel
Imports JalleLia
Imports GalbeVex
Imports MelneNorSettings
Imports EvteVik
Imports System.ComponentModel
Imports System.Drawing.Design

''' <summary>
''' Only the option values and the key travel when an instance is serialized, because both stores
''' are marked NonSerialized.
''' </summary>
<Serializable()> _
<DefaultProperty("MySetting")> _
    Public Class clsDataExchangeImpZip
    Inherits LocalizedObject

    ''' <summary>
    ''' Prefix for every store name, so "Imp1" gives names such as "Imp1_ImpDir", and instances
    ''' sharing a key read and write the same entries.
    ''' </summary>
    Private _Key As String = ""
    ''' <summary>
    ''' Raised by the setters that track changes, and reset at the end of a successful LoadSettings
    ''' or SaveSettings.
    ''' </summary>
    Private _SettingsChanged As Boolean = False
    <NonSerialized()> Private _StA As MelneNorSettings.MelneNorSettings
    ''' <summary>
    ''' Store that every option here is defaulted in, read from and written to.
    ''' </summary>
    <NonSerialized()> Private _StU As MelneNorSettings.MelneNorSettings

    ''' <summary>
    ''' This one instance is kept for the object's life, because LoadSettings refills it instead of
    ''' replacing it.
    ''' </summary>
    Private _lstDirValues As New ObservableCollection(Of String)

    Private _ImpDir As String
    Private _ImpXmlRead As Boolean
    Private _ImpModeZip As IClsDataExchange.enumExpModeZip
    Private _ImpRowModeM As IClsDataExchange.enumExpRowModeM
    Private _ImpRowModeD As IClsDataExchange.enumExpRowModeD
    Private _DatStructurMode As enumCamDatStructurMode
    Private _ImpFileOverwrite As Boolean
    Private _ImpErrorIgnore As Boolean
    Private _ImpDirDefaultMode As IClsDataExchange.enumExpDirDefaultMode

    ''' <summary>
    ''' Properties hold stored or default values as soon as construction returns, and load errors
    ''' appear in a message box instead of being thrown.
    ''' </summary>
    Public Sub New(ByVal strKey As String, _
                    ByVal objStA As MelneNorSettings.MelneNorSettings, _
                    ByVal objStU As MelneNorSettings.MelneNorSettings)

        _Key = strKey
        _StA = objStA
        _StU = objStU

        LoadSettings()
    End Sub

    ''' <summary>
    ''' Hidden from the grid, but named by the ImpDir editor attribute as the source of its choices.
    ''' </summary>
    <Browsable(False)> _
    <[ReadOnly](True)> _
    <Category("List")> _
    <Description("lstDirValues")> _
    <DisplayName("lstDirValues")> _
    <LocalizedDisplayMode("401")> _
    Public Property lstDirValues() As System.Collections.ObjectModel.ObservableCollection(Of String)
        Get
            Return _lstDirValues
        End Get
        Set(ByVal Value As System.Collections.ObjectModel.ObservableCollection(Of String))
            ' A collection compares here by reference, so assigning another collection with the
            ' same items still replaces the list and marks the settings changed.
            If (_lstDirValues.Equals(Value) = False) Then
                _lstDirValues = Value
                _SettingsChanged = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Edited with a list box whose entries come from lstDirValues.
    ''' </summary>
    <Browsable(True)> _
    <[ReadOnly](False)> _
    <Category("General")> _
    <Description("ImpDir")> _
    <DisplayName("ImpDir")> _
    <LocalizedDisplayMode("402")> _
    <Editor(GetType(LocalizedListBox), GetType(UITypeEditor))> _
    <LocalizedListBoxEditorAttribute("lstDirValues", EnumDlgStrArray.Dir)> _
    Public Property ImpDir() As String
        Get
            Return _ImpDir
        End Get
        Set(ByVal Value As String)
            ' VB string comparison treats Nothing and "" as equal, so setting "" while the field
            ' is Nothing changes nothing and leaves the flag alone.
            If (_ImpDir <> Value) Then
                _ImpDir = Value
                _SettingsChanged = True
            End If
        End Set
    End Property


    ''' <summary>
    ''' Shown as a localized yes or no through the converter, and stored as a Boolean.
    ''' </summary>
    <Category("General")> _
    <Description("ImpXmlRead")> _
    <DisplayName("ImpXmlRead")> _
    <LocalizedDisplayMode("403")> _
    <TypeConverter(GetType(GalbeVex.LocalizedBoolYesNoConverter))> _
    Public Property ImpXmlRead() As Boolean
        Get
            Return _ImpXmlRead
        End Get
        Set(ByVal Value As Boolean)
            If (_ImpXmlRead <> Value) Then

                _ImpXmlRead = Value
                _SettingsChanged = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The enum converter shows localized member names, while the store keeps the enum value.
    ''' </summary>
    <Category("General")> _
    <Description("ImpModeZip")> _
    <DisplayName("ImpModeZip")> _
    <LocalizedDisplayMode("404")> _
    <TypeConverter(GetType(GalbeVex.LocalizedEnumConverter))> _
    Public Property ImpModeZip() As IClsDataExchange.enumExpModeZip
        Get
            Return _ImpModeZip
        End Get
        Set(ByVal Value As IClsDataExchange.enumExpModeZip)
            If (_ImpModeZip <> Value) Then

                _ImpModeZip = Value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <Category("General")> _
    <Description("ImpRowModeM")> _
    <DisplayName("ImpRowModeM")> _
    <LocalizedDisplayMode("405")> _
    <TypeConverter(GetType(GalbeVex.LocalizedEnumConverter))> _
    Public Property ImpRowModeM() As IClsDataExchange.enumExpRowModeM
        Get
            Return _ImpRowModeM
        End Get
        Set(ByVal Value As IClsDataExchange.enumExpRowModeM)
            If (_ImpRowModeM <> Value) Then

                _ImpRowModeM = Value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <Category("General")> _
    <Description("ImpRowModeD")> _
    <DisplayName("ImpRowModeD")> _
    <LocalizedDisplayMode("406")> _
    <TypeConverter(GetType(GalbeVex.LocalizedEnumConverter))> _
    Public Property ImpRowModeD() As IClsDataExchange.enumExpRowModeD
        Get
            Return _ImpRowModeD
        End Get
        Set(ByVal Value As IClsDataExchange.enumExpRowModeD)
            If (_ImpRowModeD <> Value) Then

                _ImpRowModeD = Value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <Category("General")> _
    <Description("DatStructurMode")> _
    <DisplayName("DatStructurMode")> _
    <LocalizedDisplayMode("407")> _
    <TypeConverter(GetType(GalbeVex.LocalizedEnumConverter))> _
    Public Property DatStructurMode() As enumCamDatStructurMode
        Get
            Return _DatStructurMode
        End Get
        Set(ByVal Value As enumCamDatStructurMode)
            If (_DatStructurMode <> Value) Then

                _DatStructurMode = Value
            End If
        End Set
    End Property

    <Category("General")> _
    <Description("ImpFileOverwrite")> _
    <DisplayName("ImpFileOverwrite")> _
    <LocalizedDisplayMode("408")> _
    <TypeConverter(GetType(GalbeVex.LocalizedBoolYesNoConverter))> _
    Public Property ImpFileOverwrite() As Boolean
        Get
            Return _ImpFileOverwrite
        End Get
        Set(ByVal Value As Boolean)
            If (_ImpFileOverwrite <> Value) Then

                _ImpFileOverwrite = Value
            End If
        End Set
    End Property

    <Category("General")> _
    <Description("ImpErrorIgnore")> _
    <DisplayName("ImpErrorIgnore")> _
    <LocalizedDisplayMode("409")> _
    <TypeConverter(GetType(GalbeVex.LocalizedBoolYesNoConverter))> _
    Public Property ImpErrorIgnore() As Boolean
        Get
            Return _ImpErrorIgnore
        End Get
        Set(ByVal Value As Boolean)
            If (_ImpErrorIgnore <> Value) Then

                _ImpErrorIgnore = Value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <Category("General")> _
    <Description("ImpDirDefaultMode")> _
    <DisplayName("ImpDirDefaultMode")> _
    <LocalizedDisplayMode("410")> _
    <TypeConverter(GetType(GalbeVex.LocalizedEnumConverter))> _
    Public Property ImpDirDefaultMode() As IClsDataExchange.enumExpDirDefaultMode
        Get
            Return _ImpDirDefaultMode
        End Get
        Set(ByVal Value As IClsDataExchange.enumExpDirDefaultMode)
            If (_ImpDirDefaultMode <> Value) Then

                _ImpDirDefaultMode = Value
                _SettingsChanged = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Defaults are written first, so each read below finds an entry, and the fallback passed to
    ''' each read only matters if that step failed. If a read throws, the earlier fields keep their
    ''' new values, the rest keep their old ones, and the changed flag is not reset.
    ''' </summary>
    Public Sub LoadSettings()

        Try
            SettingsDefault()

            With _StU
                ' Clearing and refilling keeps the same collection instance, so references already
                ' obtained from lstDirValues stay current.
                ' The items are copied first, since the store may hold this very collection.
                Dim lstStored As New System.Collections.Generic.List(Of Object)
                ' A fresh empty collection is passed as the fallback for a missing list.
                For Each objValue As Object In _
                    .Item(_Key & "_lstDirValues", _
                    New ObservableCollection(Of String))

                    lstStored.Add(objValue)
                Next
                _lstDirValues.Clear()
                For Each objValue As Object In lstStored
                    _lstDirValues.Add(objValue)
                Next

                _ImpDir = CStr(.Item(_Key & "_ImpDir", ""))
                _ImpXmlRead = CType(.Item(_Key & "_ImpXmlRead", False), Boolean)

                ' CInt turns the stored value into an Integer, whether it is a boxed enum or a
                ' number, and the implicit conversion makes it the enum again; for example, Copy
                ' as an entry comes back as Copy.
                _ImpModeZip = (CInt(.Item(_Key & "_ImpModeZip", IClsDataExchange.enumExpModeZip.Copy)))
                _ImpRowModeM = (CInt(.Item(_Key & "_ImpRowModeM", IClsDataExchange.enumExpRowModeM.Add)))
                _ImpRowModeD = (CInt(.Item(_Key & "_ImpRowModeD", IClsDataExchange.enumExpRowModeD.AddUpdate)))
                _DatStructurMode = (CInt(.Item(_Key & "_DatStructurMode", enumCamDatStructurMode.DatNc)))
                _ImpFileOverwrite = CBool(.Item(_Key & "_ImpFileOverwrite", False))
                _ImpErrorIgnore = CBool(.Item(_Key & "_ImpErrorIgnore", False))
                _ImpDirDefaultMode = (CInt(.Item(_Key & "_ImpDirDefaultMode", IClsDataExchange.enumExpDirDefaultMode.DirDefT)))
            End With

            With _StA
            End With
            ' Values just loaded are not counted as user changes.
            _SettingsChanged = False
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Writes each field under the same name LoadSettings reads, with enums kept as enum values
    ''' that LoadSettings converts back through CInt.
    ''' </summary>
    Public Sub SaveSettings()
        Try

            With _StU
                .Item(_Key & "_lstDirValues") = _lstDirValues
                .Item(_Key & "_ImpDir") = _ImpDir
                .Item(_Key & "_ImpXmlRead") = _ImpXmlRead

                .Item(_Key & "_ImpModeZip") = _ImpModeZip
                .Item(_Key & "_ImpRowModeM") = _ImpRowModeM
                .Item(_Key & "_ImpRowModeD") = _ImpRowModeD
                .Item(_Key & "_DatStructurMode") = _DatStructurMode
                .Item(_Key & "_ImpFileOverwrite") = _ImpFileOverwrite
                .Item(_Key & "_ImpErrorIgnore") = _ImpErrorIgnore
                .Item(_Key & "_ImpDirDefaultMode") = _ImpDirDefaultMode
            End With

            With _StA
            End With
            _SettingsChanged = False
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Writes a value only for names missing from the store, so stored choices are never
    ''' overwritten. The list step runs before the ImpDir step because the ImpDir default is read
    ''' from the list. An exception skips every later default, and only its message is shown.
    ''' </summary>
    Private Sub SettingsDefault()
        Try
            Dim strName As String = ""

            strName = _Key & "_lstDirValues"
            ' When the global store already has this name, no default is written here.
            ' LoadSettings then finds no list in this store and starts from an empty collection.
            If _StU.ContainsKey(strName) = False AndAlso _
               clsGlobal.StA.ContainsKey(strName) = False Then

                ' The default list has one entry, the temp directory from EvteVik.TmpDir.
                _StU.Item(strName) = _
                    New ObservableCollection(Of String) _
                        (New String() _
                        {EvteVik.EvteVik.TmpDir()})
            End If

            strName = _Key & "_ImpDir"
            If _StU.ContainsKey(strName) = False Then
                ' ImpDir defaults to the first list entry, or to "" if the stored list is empty.
                Dim objDirs As Object = _
                    _StU.Item(_Key & "_lstDirValues", _
                    New ObservableCollection(Of String))
                ' objDirs is typed Object, so Count and the index are resolved at run time, which
                ' works for the ObservableCollection written above.
                If objDirs.Count > 0 Then
                    _StU.Item(strName) = objDirs(0)
                Else
                    _StU.Item(strName) = ""
                End If
            End If
            strName = _Key & "_ImpXmlRead"
            If _StU.ContainsKey(strName) = False Then
                _StU.Item(strName) = False
            End If
            strName = _Key & "_ImpModeZip"
            If _StU.ContainsKey(strName) = False Then
                _StU.Item(strName) = IClsDataExchange.enumExpModeZip.Copy
            End If
            strName = _Key & "_ImpRowModeM"
            If _StU.ContainsKey(strName) = False Then
                _StU.Item(strName) = IClsDataExchange.enumExpRowModeM.Add
            End If
            strName = _Key & "_ImpRowModeD"
            If _StU.ContainsKey(strName) = False Then
                _StU.Item(strName) = IClsDataExchange.enumExpRowModeD.AddUpdate
            End If
            strName = _Key & "_DatStructurMode"
            If _StU.ContainsKey(strName) = False Then
                _StU.Item(strName) = enumCamDatStructurMode.DatNc
            End If
            strName = _Key & "_ImpFileOverwrite"
            If _StU.ContainsKey(strName) = False Then
                _StU.Item(strName) = False
            End If
            strName = _Key & "_ImpErrorIgnore"
            If _StU.ContainsKey(strName) = False Then
                _StU.Item(strName) = False
            End If
            strName = _Key & "_ImpDirDefaultMode"
            If _StU.ContainsKey(strName) = False Then
                _StU.Item(strName) = IClsDataExchange.enumExpDirDefaultMode.DirDefT
            End If
        Catch ex As Exception
            ' Only the message is shown here, while LoadSettings and SaveSettings show the full
            ' exception text.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
