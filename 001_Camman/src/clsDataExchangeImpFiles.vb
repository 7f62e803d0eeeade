' Holds one keyed group of file-import settings and keeps them in a settings store. Each setting
' lives in the store under the key prefix plus an underscore and the setting name. For example,
' key "Imp1" gives "Imp1_ImpFilter". The constructor loads straight away. LoadSettings first calls
' SettingsDefault, which writes defaults for any missing entries into _StU, and then reads every
' field back from _StU. The properties edit the fields in a property grid and set _SettingsChanged
' on a real change, and SaveSettings writes all fields back to _StU and clears that flag.
Imports System.ComponentModel
Imports GalbeVex
Imports JalleLia
Imports MelneNorSettings

<Serializable(), DefaultProperty("MySetting")> Public Class clsDataExchangeImpFiles
    Inherits LocalizedObject

    ''' <summary>
    ''' Prefix for every store entry name this instance reads or writes. Two instances with the same
    ''' key share the same entries.
    ''' </summary>
    Private _Key As String = ""
    ''' <summary>
    ''' Set by any property setter whose value actually differs. Load and save reset it, because
    ''' they assign the fields directly and bypass the setters.
    ''' </summary>
    Private _SettingsChanged As Boolean = False
    ''' <summary>
    ''' Both stores are NonSerialized, so a deserialized copy has Nothing here until new stores are
    ''' supplied, and Load/Save on it would end in the error message box.
    ''' </summary>
    <NonSerialized()> Private _StA As MelneNorSettings.MelneNorSettings
    <NonSerialized()> Private _StU As MelneNorSettings.MelneNorSettings

    'description                                                    'DB-Spaltenname  'eigentlicher Datentyp
    Private _ImpModeFiles As IClsDataExchange.enumImpModeFiles      'ImpModeFiles    'siehe Parameter-Beschreibung
    Private _ImpSearchOption As IO.SearchOption                     'ImpSearchOption 'siehe Parameter-Beschreibung
    ''' <summary>
    ''' Choice list for ImpFilter in the grid's list editor. It is hidden from the grid itself
    ''' (Browsable False).
    ''' </summary>
    Private _lstFilterValues As New ObjectModel.ObservableCollection(Of String)
    Private _ImpFilter As String                                    'ImpFile         'siehe Parameter-Beschreibung
    ''' <summary>
    ''' One shared choice list feeds the editors of all three folder properties: job, NC and option.
    ''' </summary>
    Private _lstDirValues As New ObjectModel.ObservableCollection(Of String)
    Private _ImpDirJob As String                                    'ImpDirJob       'siehe Parameter-Beschreibung
    Private _ImpDirNc As String                                     'ImpDirNc        'siehe Parameter-Beschreibung
    Private _ImpDirOpt As String                                    'ImpDirOpt       'siehe Parameter-Beschreibung
    Private _ImpRowModeD As IClsDataExchange.enumExpRowModeD        'ImpRowModeD     'siehe Parameter-Beschreibung
    Private _DatStructurMode As enumCamDatStructurMode              'DatStructurMode 'siehe Parameter-Beschreibung
    Private _ImpFileOverwrite As Boolean                            'ImpFileOverwrite 'siehe Parameter-Beschreibung
    Private _ImpErrorIgnore As Boolean                              'ImpErrorIgnore  'siehe Parameter-Beschreibung

#Region "Eigenschaften"

    <DisplayName("ImpModeFiles")>
    <Description("ImpModeFiles")>
    <Category("General")>
    <LocalizedDisplayMode("401")>
    <TypeConverter(GetType(LocalizedEnumConverter))>
    Public Property ImpModeFiles As IClsDataExchange.enumImpModeFiles
        Get
            Return _ImpModeFiles
        End Get
        Set(ByVal value As IClsDataExchange.enumImpModeFiles)
            ' Setters compare before assigning, so writing the current value back does not mark
            ' the settings as changed.
            If _ImpModeFiles <> value Then
                _ImpModeFiles = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("ImpSearchOption")>
    <Description("ImpSearchOption")>
    <Category("General")>
    <LocalizedDisplayMode("402")>
    <TypeConverter(GetType(LocalizedEnumConverter))>
    Public Property ImpSearchOption As IO.SearchOption
        Get
            Return _ImpSearchOption
        End Get
        Set(ByVal value As IO.SearchOption)
            If _ImpSearchOption <> value Then
                _ImpSearchOption = value
                _SettingsChanged = True
            End If
        End Set
    End Property
    ''' <summary>
    ''' Not shown in the grid. The list-box editor on ImpFilter locates it by the name
    ''' "lstFilterValues".
    ''' </summary>
    <DisplayName("lstFilterValues")>
    <Description("lstFilterValues")>
    <Category("List")>
    <LocalizedDisplayMode("403")>
    <[ReadOnly](True)>
    <Browsable(False)>
    Public Property lstFilterValues As ObjectModel.ObservableCollection(Of String)
        Get
            Return _lstFilterValues
        End Get
        Set(value As ObjectModel.ObservableCollection(Of String))
            ' ObservableCollection does not override Equals, so this is a reference comparison:
            ' any other instance counts as a change, even with identical contents.
            If Not _lstFilterValues.Equals(value) Then
                _lstFilterValues = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' The LocalizedListBoxEditor attribute binds the editor to lstFilterValues, so the user picks
    ''' the filter from that list.
    ''' </summary>
    <DisplayName("ImpFilter")>
    <Description("ImpFilter")>
    <Category("General")>
    <LocalizedDisplayMode("404")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedListBox), GetType(System.Drawing.Design.UITypeEditor))>
    <LocalizedListBoxEditor("lstFilterValues", EnumDlgStrArray.Str)>
    Public Property ImpFilter As String
        Get
            Return _ImpFilter
        End Get
        Set(ByVal value As String)
            If _ImpFilter <> value Then
                _ImpFilter = value
                _SettingsChanged = True
            End If
        End Set
    End Property
    <DisplayName("lstDirValues")>
    <Description("lstDirValues")>
    <Category("List")>
    <LocalizedDisplayMode("405")>
    <[ReadOnly](True)>
    <Browsable(False)>
    Public Property lstDirValues As ObjectModel.ObservableCollection(Of String)
        Get
            Return _lstDirValues
        End Get
        Set(value As ObjectModel.ObservableCollection(Of String))
            If Not _lstDirValues.Equals(value) Then
                _lstDirValues = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' Picked from lstDirValues through the list-box editor. ImpDirNc and ImpDirOpt use the same
    ''' list.
    ''' </summary>
    <DisplayName("ImpDirJob")>
    <Description("ImpDirJob")>
    <Category("General")>
    <LocalizedDisplayMode("406")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedListBox), GetType(System.Drawing.Design.UITypeEditor))>
    <LocalizedListBoxEditor("lstDirValues", EnumDlgStrArray.Dir)>
    Public Property ImpDirJob As String
        Get
            Return _ImpDirJob
        End Get
        Set(ByVal value As String)
            If _ImpDirJob <> value Then
                _ImpDirJob = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("ImpDirNc")>
    <Description("ImpDirNc")>
    <Category("General")>
    <LocalizedDisplayMode("407")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedListBox), GetType(System.Drawing.Design.UITypeEditor))>
    <LocalizedListBoxEditor("lstDirValues", EnumDlgStrArray.Dir)>
    Public Property ImpDirNc As String
        Get
            Return _ImpDirNc
        End Get
        Set(ByVal value As String)
            If _ImpDirNc <> value Then
                _ImpDirNc = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("ImpDirOpt")>
    <Description("ImpDirOpt")>
    <Category("General")>
    <LocalizedDisplayMode("408")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <Editor(GetType(LocalizedListBox), GetType(System.Drawing.Design.UITypeEditor))>
    <LocalizedListBoxEditor("lstDirValues", EnumDlgStrArray.Dir)>
    Public Property ImpDirOpt As String
        Get
            Return _ImpDirOpt
        End Get
        Set(ByVal value As String)
            If _ImpDirOpt <> value Then
                _ImpDirOpt = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("ImpRowModeD")>
    <Description("ImpRowModeD")>
    <Category("General")>
    <LocalizedDisplayMode("409")>
    <TypeConverter(GetType(LocalizedEnumConverter))>
    Public Property ImpRowModeD As IClsDataExchange.enumExpRowModeD
        Get
            Return _ImpRowModeD
        End Get
        Set(ByVal value As IClsDataExchange.enumExpRowModeD)
            If _ImpRowModeD <> value Then
                _ImpRowModeD = value
                _SettingsChanged = True
            End If
        End Set
    End Property


    <DisplayName("DatStructurMode")>
    <Description("DatStructurMode")>
    <Category("General")>
    <LocalizedDisplayMode("410")>
    <TypeConverter(GetType(LocalizedEnumConverter))>
    Public Property DatStructurMode As enumCamDatStructurMode
        Get
            Return _DatStructurMode
        End Get
        Set(ByVal value As enumCamDatStructurMode)
            If _DatStructurMode <> value Then
                _DatStructurMode = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("ImpFileOverwrite")>
    <Description("ImpFileOverwrite")>
    <Category("General")>
    <LocalizedDisplayMode("411")>
    <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
    Public Property ImpFileOverwrite As Boolean
        Get
            Return _ImpFileOverwrite
        End Get
        Set(ByVal value As Boolean)
            If _ImpFileOverwrite <> value Then
                _ImpFileOverwrite = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("ImpErrorIgnore")>
    <Description("ImpErrorIgnore")>
    <Category("General")>
    <LocalizedDisplayMode("412")>
    <TypeConverter(GetType(LocalizedBoolYesNoConverter))>
    Public Property ImpErrorIgnore As Boolean
        Get
            Return _ImpErrorIgnore
        End Get
        Set(ByVal value As Boolean)
            If _ImpErrorIgnore <> value Then
                _ImpErrorIgnore = value
                _SettingsChanged = True
            End If
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Both stores must be non-Nothing before LoadSettings runs here; otherwise the load fails
    ''' inside its Try and only a message box appears.
    ''' </summary>
    Public Sub New(ByVal strKey As String, ByVal objStA As MelneNorSettings.MelneNorSettings, ByVal objStU As MelneNorSettings.MelneNorSettings)
        _Key = strKey
        _StA = objStA
        _StU = objStU
        LoadSettings()
    End Sub

    ''' <summary>
    ''' The defaults passed to st.Item below act only as fallbacks, since SettingsDefault has
    ''' already filled every missing entry. If an exception occurs, fields read before the failure
    ''' keep their new values and _SettingsChanged stays as it was.
    ''' </summary>
    Public Sub LoadSettings()
        Dim st As MelneNorSettings.MelneNorSettings
        Try
            ' Must come first, so that the first-entry defaults for ImpFilter and ImpDirJob exist
            ' when they are read below.
            SettingsDefault()
            st = _StU
            _ImpModeFiles = st.Item(_Key & "_ImpModeFiles", IClsDataExchange.enumImpModeFiles.DirJob)
            _ImpSearchOption = st.Item(_Key & "_ImpSearchOption", IO.SearchOption.TopDirectoryOnly)
            ' Entries are buffered before the field is cleared, so the load still works if the
            ' store hands back this very collection instance.
            Dim lstTmp As New List(Of Object)
            For Each objVal In st.Item(_Key & "_lstFilterValues", New ObjectModel.ObservableCollection(Of String))
                lstTmp.Add(objVal)
            Next
            ' The existing collection is cleared and refilled rather than replaced, so anything
            ' bound to it keeps the same object and gets change notifications.
            _lstFilterValues.Clear()
            For Each objVal In lstTmp
                ' CStr turns each buffered Object entry back into the String the collection holds.
                _lstFilterValues.Add(CStr(objVal))
            Next
            _ImpFilter = st.Item(_Key & "_ImpFilter", "")

            ' The buffer is reused for the folder list, with the same clear-then-refill steps as
            ' the filter list.
            lstTmp.Clear()
            For Each objVal In st.Item(_Key & "_lstDirValues", New ObjectModel.ObservableCollection(Of String))
                lstTmp.Add(objVal)
            Next
            _lstDirValues.Clear()
            For Each objVal In lstTmp
                _lstDirValues.Add(CStr(objVal))
            Next
            _ImpDirJob = st.Item(_Key & "_ImpDirJob", "")
            _ImpDirNc = st.Item(_Key & "_ImpDirNc", "")
            _ImpDirOpt = st.Item(_Key & "_ImpDirOpt", "")

            _ImpRowModeD = st.Item(_Key & "_ImpRowModeD", IClsDataExchange.enumExpRowModeD.AddUpdate)
            _DatStructurMode = st.Item(_Key & "_DatStructurMode", enumCamDatStructurMode.Nc)
            _ImpFileOverwrite = st.Item(_Key & "_ImpFileOverwrite", False)
            _ImpErrorIgnore = st.Item(_Key & "_ImpErrorIgnore", False)
            st = Nothing
            st = _StA
            ' Fields were set directly, so the freshly loaded state counts as unchanged.
            _SettingsChanged = False
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Writes every field to _StU under the same key names LoadSettings reads. Any persisting of
    ''' the store itself happens outside this method.
    ''' </summary>
    Public Sub SaveSettings()
        Dim st As MelneNorSettings.MelneNorSettings
        Try
            'data:
            st = _StU
            st.Item(_Key & "_ImpModeFiles") = _ImpModeFiles
            st.Item(_Key & "_ImpSearchOption") = _ImpSearchOption
            ' The collection object is assigned as is, which is why LoadSettings buffers entries
            ' before clearing its own list.
            st.Item(_Key & "_lstFilterValues") = _lstFilterValues
            st.Item(_Key & "_ImpFilter") = _ImpFilter

            st.Item(_Key & "_lstDirValues") = _lstDirValues
            st.Item(_Key & "_ImpDirJob") = _ImpDirJob
            st.Item(_Key & "_ImpDirNc") = _ImpDirNc
            st.Item(_Key & "_ImpDirOpt") = _ImpDirOpt
            st.Item(_Key & "_ImpRowModeD") = _ImpRowModeD
            st.Item(_Key & "_DatStructurMode") = _DatStructurMode
            st.Item(_Key & "_ImpFileOverwrite") = _ImpFileOverwrite
            st.Item(_Key & "_ImpErrorIgnore") = _ImpErrorIgnore
            st = _StA
            ' Reached only if every write succeeded. After an exception the flag stays set.
            _SettingsChanged = False
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Fills only what is missing, so user values are never overwritten. Scalar entries are tested
    ''' with ContainsKey. The two lists are tested by Count = 0, so an existing but empty list is
    ''' also replaced with its default.
    ''' </summary>
    Private Sub SettingsDefault()
        Try
            Dim strName As String = ""
            strName = _Key & "_ImpModeFiles"
            If Not _StU.ContainsKey(strName) Then _StU.Item(strName) = IClsDataExchange.enumImpModeFiles.DirJob

            strName = _Key & "_ImpSearchOption"
            If Not _StU.ContainsKey(strName) Then _StU.Item(strName) = IO.SearchOption.TopDirectoryOnly

            strName = _Key & "_lstFilterValues"
            ' A fresh store gets the one-entry list {"*.vdm"}.
            If _StU.Item(strName, New ObjectModel.ObservableCollection(Of String)).Count = 0 Then _StU.Item(strName) = New ObjectModel.ObservableCollection(Of String)({"*.vdm"})

            strName = _Key & "_ImpFilter"
            ' The list step just above gives the filter list at least one entry, so on a fresh
            ' store the filter defaults to that first entry, "*.vdm".
            If Not _StU.ContainsKey(strName) Then _StU.Item(strName) = _StU.Item(_Key & "_lstFilterValues", New ObjectModel.ObservableCollection(Of String))(0)

            strName = _Key & "_lstDirValues"
            ' The folder list defaults to the one entry returned by EvteVik.TmpDir.
            If _StU.Item(strName, New ObjectModel.ObservableCollection(Of String)).Count = 0 Then _StU.Item(strName) = New ObjectModel.ObservableCollection(Of String)({EvteVik.EvteVik.TmpDir()})

            strName = _Key & "_ImpDirJob"
            ' Same pattern as the filter: the job folder defaults to the first entry of the folder
            ' list.
            If Not _StU.ContainsKey(strName) Then _StU.Item(strName) = _StU.Item(_Key & "_lstDirValues", New ObjectModel.ObservableCollection(Of String))(0)

            strName = _Key & "_ImpDirNc"
            ' The NC and option folders start empty rather than taking a list entry.
            If Not _StU.ContainsKey(strName) Then _StU.Item(strName) = ("")
            strName = _Key & "_ImpDirOpt"
            If Not _StU.ContainsKey(strName) Then _StU.Item(strName) = ("")

            strName = _Key & "_ImpRowModeD"
            If Not _StU.ContainsKey(strName) Then _StU.Item(strName) = IClsDataExchange.enumExpRowModeD.AddUpdate

            strName = _Key & "_DatStructurMode"
            If Not _StU.ContainsKey(strName) Then _StU.Item(strName) = enumCamDatStructurMode.Nc

            strName = _Key & "_ImpFileOverwrite"
            If Not _StU.ContainsKey(strName) Then _StU.Item(strName) = False

            strName = _Key & "_ImpErrorIgnore"
            If Not _StU.ContainsKey(strName) Then _StU.Item(strName) = False

        Catch ex As Exception
            ' Any failure here is only reported. LoadSettings then still reads, falling back to
            ' the defaults it passes to st.Item.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
