' Keeps eight plugin options as attribute-described properties that a property grid can edit, and
' tracks whether any has changed since the last load or save. The constructor takes the store and
' loads from it at once. Each setter raises the dirty flag only when the value really differs.
' SaveSettings writes every field back, persists the store and clears the flag. The shared
' SettingsDefault seeds missing keys in a store, so calling it before construction gives
' LoadSettings a value for each key it reads.
Imports SettingsIface

''' <summary>
''' Holds the plugin's all-user settings in fields. It copies them to or from the
''' MelneNorSettings store only in LoadSettings and SaveSettings, and the setters never touch
''' the store.
''' </summary>
<Serializable(), System.ComponentModel.DefaultProperty("MySetting")> _
Public Class clsAllUserSettings
    Inherits GalbeVex.LocalizedObject
    Implements ISettings
    Implements IDisposable

    ''' <summary>
    ''' Each member carries an XmlEnum attribute, so XML serialization writes it as its number text,
    ''' for example "2" for ShellExecute, rather than as its name.
    ''' </summary>
    Public Enum enumSldOpenMode
        <System.Xml.Serialization.XmlEnum("0")> _
        <System.ComponentModel.Description("GetActiveObject")> _
        GetActiveObject = 0
        <System.Xml.Serialization.XmlEnum("1")> _
        <System.ComponentModel.Description("DcamcutAddin")> _
        DcamcutAddin = 1
        <System.Xml.Serialization.XmlEnum("2")> _
        <System.ComponentModel.Description("ShellExecute")> _
        ShellExecute = 2
    End Enum


    ''' <summary>
    ''' Dirty flag returned by HasChanges. Any setter that stores a new value sets it, and it is
    ''' reset only after a load or save finishes without an exception.
    ''' </summary>
    Private _SettingsChanged As Boolean = False
    ''' <summary>
    ''' The store that LoadSettings and SaveSettings copy to and from. It is marked NonSerialized,
    ''' so a serialized copy of this object keeps the field values and the dirty flag but not the
    ''' store.
    ''' </summary>
    <NonSerialized()> Private _MelneNorSettings As MelneNorSettings.MelneNorSettings

    Private _SldWorksClassname As String
    Private _SldWorksPrg As String
    Private _SldWorksArgs As String
    Private _SldWorksWrd As String
    Private _SldWorksWt As Integer
    Private _SldWorksTplDir As String
    Private _SldOpenMode As enumSldOpenMode
    Private _CopyDirToClipboard As Boolean
    Private disposedValue As Boolean

    ''' <summary>
    ''' Loading here means a new instance starts with the stored values and HasChanges False. If the
    ''' load throws, the error is shown in a message box and the instance is still created.
    ''' </summary>
    Sub New(ByVal objMelneNorSettings As MelneNorSettings.MelneNorSettings)
        _MelneNorSettings = objMelneNorSettings
        LoadSettings()
    End Sub

#Region "Start settings"
    <System.ComponentModel.DisplayName("AllUsersSettingsPath")> _
    <System.ComponentModel.Description("AllUsersSettingsPath")> _
    <System.ComponentModel.Category("General")> _
    <GalbeVex.LocalizedDisplayModeAttribute("101")> _
    <System.ComponentModel.ReadOnly(False)> _
    <System.ComponentModel.Browsable(True)> _
    Public ReadOnly Property AllUsersSettingsPath() As String
        Get
            ' Read straight from the store on each get, so it is never cached, never affects the
            ' dirty flag and is not copied by LoadSettings or SaveSettings.
            Return _MelneNorSettings.Path
        End Get
    End Property
#End Region

#Region "SldWorks"

    <System.ComponentModel.DisplayName("SldWorksClassname")> _
    <System.ComponentModel.Description("SldWorksClassname")> _
    <System.ComponentModel.Category("SldWorks")> _
    <GalbeVex.LocalizedDisplayModeAttribute("601")> _
    <System.ComponentModel.ReadOnly(False)> _
    <System.ComponentModel.Browsable(True)> _
    Public Property SldWorksClassname() As String
        Get
            Return _SldWorksClassname
        End Get
        Set(ByVal value As String)
            ' Comparing first keeps a reassignment of the same value from marking the settings
            ' dirty. Because VB's string = treats Nothing and "" as equal, replacing Nothing with
            ' "" also leaves HasChanges False. Every setter below follows this pattern.
            If _SldWorksClassname = value Then
                Exit Property
            End If
            _SldWorksClassname = value
            _SettingsChanged = True
        End Set
    End Property

    <System.ComponentModel.DisplayName("SldWorksPrg")> _
    <System.ComponentModel.Description("SldWorksPrg")> _
    <System.ComponentModel.Category("SldWorks")> _
        <GalbeVex.LocalizedDisplayModeAttribute("602")> _
    <System.ComponentModel.ReadOnly(False)> _
    <System.ComponentModel.Browsable(True)> _
         <System.ComponentModel.Editor(GetType(GalbeVex.LocalizedFileNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
         <GalbeVex.LocalizedFileNameEditorAttribute("Exe Files (*.exe)|*.exe", 0, True)> _
    Public Property SldWorksPrg() As String
        Get
            Return _SldWorksPrg
        End Get
        Set(ByVal value As String)
            If _SldWorksPrg = value Then
                Exit Property
            End If
            _SldWorksPrg = value
            _SettingsChanged = True
        End Set
    End Property

    <System.ComponentModel.DisplayName("SldWorksArgs")> _
    <System.ComponentModel.Description("SldWorksArgs")> _
    <System.ComponentModel.Category("SldWorks")> _
        <GalbeVex.LocalizedDisplayModeAttribute("603")> _
    <System.ComponentModel.ReadOnly(False)> _
    <System.ComponentModel.Browsable(True)> _
    Public Property SldWorksArgs() As String
        Get
            Return _SldWorksArgs
        End Get
        Set(ByVal value As String)
            If _SldWorksArgs = value Then
                Exit Property
            End If
            _SldWorksArgs = value
            _SettingsChanged = True
        End Set
    End Property

    <System.ComponentModel.DisplayName("SldWorksWrd")> _
    <System.ComponentModel.Description("SldWorksWrd")> _
    <System.ComponentModel.Category("SldWorks")> _
        <GalbeVex.LocalizedDisplayModeAttribute("604")> _
    <System.ComponentModel.ReadOnly(False)> _
    <System.ComponentModel.Browsable(True)> _
     <System.ComponentModel.Editor(GetType(GalbeVex.LocalizedFolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property SldWorksWrd() As String
        Get
            Return _SldWorksWrd
        End Get
        Set(ByVal value As String)
            If _SldWorksWrd = value Then
                Exit Property
            End If
            _SldWorksWrd = value
            _SettingsChanged = True
        End Set
    End Property

    <System.ComponentModel.DisplayName("SldWorksWt")> _
    <System.ComponentModel.Description("SldWorksWt")> _
    <System.ComponentModel.Category("SldWorks")> _
        <GalbeVex.LocalizedDisplayModeAttribute("605")> _
    <System.ComponentModel.ReadOnly(False)> _
    <System.ComponentModel.Browsable(True)> _
    Public Property SldWorksWt() As Integer
        Get
            Return _SldWorksWt
        End Get
        Set(ByVal value As Integer)
            ' With the default 1000 loaded, assigning 1000 exits here and HasChanges stays False,
            ' while assigning 1500 stores the new value and sets the flag.
            If _SldWorksWt = value Then
                Exit Property
            End If
            _SldWorksWt = value
            _SettingsChanged = True
        End Set
    End Property

    <System.ComponentModel.DisplayName("SldWorksTplDir")> _
    <System.ComponentModel.Description("SldWorksTplDir")> _
    <System.ComponentModel.Category("SldWorks")> _
        <GalbeVex.LocalizedDisplayModeAttribute("606")> _
        <System.ComponentModel.ReadOnly(False)> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.Editor(GetType(GalbeVex.LocalizedFolderNameEditor), GetType(System.Drawing.Design.UITypeEditor))> _
    Public Property SldWorksTplDir() As String
        Get
            Return _SldWorksTplDir
        End Get
        Set(ByVal value As String)
            If _SldWorksTplDir = value Then
                Exit Property
            End If
            _SldWorksTplDir = value
            _SettingsChanged = True
        End Set
    End Property

    ''' <summary>
    ''' Edited through LocalizedEnumConverter. The same compare-then-flag setter applies, so picking
    ''' the current mode again changes nothing.
    ''' </summary>
    <System.ComponentModel.DisplayName("DataEditMode")> _
    <System.ComponentModel.Description("DataEditMode")> _
    <System.ComponentModel.Category("Data")> _
    <GalbeVex.LocalizedDisplayModeAttribute("607")> _
    <System.ComponentModel.ReadOnly(False)> _
    <System.ComponentModel.Browsable(True)> _
    <System.ComponentModel.TypeConverterAttribute(GetType(GalbeVex.LocalizedEnumConverter))> _
    Public Property SldOpenMode() As enumSldOpenMode
        Get
            Return _SldOpenMode
        End Get
        Set(ByVal value As enumSldOpenMode)
            If _SldOpenMode = value Then
                Exit Property
            End If
            _SldOpenMode = value
            _SettingsChanged = True
        End Set
    End Property

    <System.ComponentModel.DisplayName("CopyDirToClipboard")> _
    <System.ComponentModel.Description("CopyDirToClipboard")> _
    <System.ComponentModel.Category("SldWorks")> _
        <GalbeVex.LocalizedDisplayModeAttribute("608")> _
        <System.ComponentModel.ReadOnly(False)> _
        <System.ComponentModel.Browsable(True)> _
        <System.ComponentModel.TypeConverterAttribute(GetType(GalbeVex.LocalizedBoolYesNoConverter))> _
    Public Property CopyDirToClipboard() As Boolean
        Get
            Return _CopyDirToClipboard
        End Get
        Set(ByVal value As Boolean)
            If _CopyDirToClipboard = value Then
                Exit Property
            End If
            _CopyDirToClipboard = value
            _SettingsChanged = True
        End Set
    End Property


#End Region


#Region "Standard Code (do not change anything here!!)"
    ''' <summary>
    ''' Reports only the flag and never compares the fields with the store, so edits made to the
    ''' store directly are not detected.
    ''' </summary>
    Public Function HasChanges() As Boolean Implements ISettings.HasChanges
        Return _SettingsChanged
    End Function
    ''' <summary>
    ''' Overwrites all eight fields from the store and clears the dirty flag, which discards any
    ''' unsaved edits.
    ''' </summary>
    Public Sub LoadSettings() Implements ISettings.LoadSettings
        Try

            With _MelneNorSettings
                ' Each Item result is assigned through VB's implicit conversion to the field's
                ' type. A stored value that can't convert to Integer, the enum or Boolean throws
                ' here.
                _SldWorksClassname = .Item("SldWorksClassname", Nothing)
                _SldWorksPrg = .Item("SldWorksPrg", Nothing)
                _SldWorksArgs = .Item("SldWorksArgs", Nothing)
                _SldWorksWrd = .Item("SldWorksWrd", Nothing)
                _SldWorksWt = .Item("SldWorksWt", Nothing)
                _SldWorksTplDir = .Item("SldWorksTplDir", Nothing)
                _SldOpenMode = .Item("SldOpenMode", Nothing)
                _CopyDirToClipboard = .Item("CopyDirToClipboard", Nothing)

            End With
            ' Reached only when all eight reads succeed. On an exception, the fields read before
            ' it keep their new values, the rest keep their old ones, and the flag is not cleared.
            _SettingsChanged = False
        Catch ex As Exception
            ' The error is shown to the user with the full exception text and is not rethrown, so
            ' a caller can't tell a failed load from a good one.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Writes every field whether or not HasChanges is True, then saves the store.
    ''' </summary>
    Public Sub SaveSettings() Implements ISettings.SaveSettings
        Try
            With _MelneNorSettings
                .Item("SldWorksClassname") = _SldWorksClassname
                .Item("SldWorksPrg") = _SldWorksPrg
                .Item("SldWorksArgs") = _SldWorksArgs
                .Item("SldWorksWrd") = _SldWorksWrd
                .Item("SldWorksWt") = _SldWorksWt
                .Item("SldWorksTplDir") = _SldWorksTplDir
                .Item("SldOpenMode") = _SldOpenMode
                .Item("CopyDirToClipboard") = _CopyDirToClipboard

                .Save()
            End With

            ' Cleared only after Save returns, so if any assignment or Save throws, HasChanges
            ' still reports the edits as unsaved.
            _SettingsChanged = False
        Catch ex As Exception
            ' As in LoadSettings, the failure is shown and swallowed rather than rethrown.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ' IDisposable
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' The disposing branch releases nothing and the store is not disposed here, so Dispose
        ' only sets disposedValue, and calling it again has no further effect.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Seeds defaults for the same eight keys LoadSettings reads, writing a key only when the store
    ''' lacks it, so values already stored are never overwritten. It does not call Save, so the
    ''' caller decides when the defaults are persisted.
    ''' </summary>
    Public Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)
        Try
            Dim strName As String = ""
            strName = "SldWorksClassname"
            If Not objSt.ContainsKey(strName) Then objSt.Item(strName) = "SldWorks.Application"
            strName = "SldWorksPrg"
            If Not objSt.ContainsKey(strName) Then objSt.Item(strName) = ""
            strName = "SldWorksArgs"
            If Not objSt.ContainsKey(strName) Then objSt.Item(strName) = ""
            strName = "SldWorksWrd"
            If Not objSt.ContainsKey(strName) Then objSt.Item(strName) = ""
            strName = "SldWorksWt"
            ' Stored as the Integer 1000, which LoadSettings converts back into _SldWorksWt.
            If Not objSt.ContainsKey(strName) Then objSt.Item(strName) = 1000
            strName = "SldWorksTplDir"
            If Not objSt.ContainsKey(strName) Then objSt.Item(strName) = ""
            strName = "SldOpenMode"
            ' Stored as the enum value, numerically 2, so a fresh store starts in ShellExecute
            ' mode.
            If Not objSt.ContainsKey(strName) Then objSt.Item(strName) = enumSldOpenMode.ShellExecute
            strName = "CopyDirToClipboard"
            If Not objSt.ContainsKey(strName) Then objSt.Item(strName) = True
        Catch ex As Exception
            ' Unlike LoadSettings and SaveSettings, this shows only the exception message. Keys
            ' seeded before the failure stay in the store.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

End Class
