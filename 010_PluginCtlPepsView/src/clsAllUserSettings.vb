' Holds the plugin's all-users settings as editable properties with localized display attributes,
' mirrored from a MelneNorSettings store. The constructor keeps the store and loads every value
' from it at once. Each setter marks the object changed only when the value really differs.
' SaveSettings writes all fields back and saves the store, and HasChanges reports whether edits
' are pending since the last successful load or save. Errors in loading or saving are shown in a
' message box and are not passed on to the caller.
Imports GalbeVex
Imports System.ComponentModel
Imports System.ComponentModel.Design

<Serializable()>
<DefaultProperty("MySetting")>
Public Class clsAllUserSettings
    Inherits LocalizedObject
    Implements SettingsIface.ISettings
    Implements IDisposable

    ''' <summary>
    ''' Members take 0, 1 and 2 in order of declaration; SaveSettings stores them as they are and
    ''' LoadSettings casts them back.
    ''' </summary>
    Public Enum enumModeRegister
        <Description("Ignor")> mrIgnor
        <Description("Unequal")> mrUnequal
        <Description("Always")> mrAlways
    End Enum

    ''' <summary>
    ''' mfIgnor is set to -1, so mfDlg0 is 0, mfDlg1 is 1 and mfDlg2 is 2, and a field left at its
    ''' default value holds mfDlg0.
    ''' </summary>
    Public Enum enumModeFilebrowse
        <Description("Ignor")> mfIgnor = -1
        <Description("no JPG; original Windows Dialog")> mfDlg0
        <Description("no JPG; PEPS drawing zone as preview")> mfDlg1
        <Description("Generate JPG; own dialogue")> mfDlg2
    End Enum

#Region "Private class members"

    ''' <summary>
    ''' Dirty flag: any setter that changes a value sets it, and a LoadSettings or SaveSettings that
    ''' runs without error clears it.
    ''' </summary>
    Private _SettingsChanged As Boolean = False

    ''' <summary>
    ''' The store is left out when an instance is serialized; only the constructor assigns it.
    ''' </summary>
    <NonSerialized()>
    Private _MelneNorSettings As MelneNorSettings.MelneNorSettings

    Private _ProgId As String

    ''' <summary>
    ''' The defaults filled in by clsGlobal.SettingsDefault are 300 for this value, 300 for the next
    ''' and 2400 for SleepAfterGetIGeneral.
    ''' </summary>
    Private _SleepAfterCreateInstance As Integer = 0

    Private _SleepAfterSetWorkingEnv As Integer = 0

    Private _SleepAfterGetIGeneral As Integer = 0

    Private _MacroFileImport As String = ""

    ''' <summary>
    ''' clsGlobal.SettingsDefault fills in 200000000 when the key is missing.
    ''' </summary>
    Private _MaxFileLength As Long = 0

    Private _ModeRegister As enumModeRegister

    Private _ModeFilebrowse As enumModeFilebrowse

#End Region

#Region "Destructor"

#Region "IDisposable Support"
    Private disposedValue As Boolean

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' No resources are released; the method only records that Dispose has run, so calling it
        ' again does nothing more.
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

#End Region

#Region "Publics class functions and properties"

    <DisplayName("AllUsersSettingsPath")>
    <Description("AllUsersSettingsPath")>
    <Category("General")>
    <LocalizedDisplayModeAttribute("101")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public ReadOnly Property AllUsersSettingsPath As String
        Get
            Return _MelneNorSettings.Path
        End Get
    End Property

    <DisplayName("ProgId")>
    <Description("ProgId")>
    <Category("General")>
    <LocalizedDisplayModeAttribute("102")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property ProgId As String
        Get
            Return _ProgId
        End Get
        Set(value As String)
            ' Comparing before assigning keeps the flag clear when a value is set to itself. VB
            ' string comparison treats Nothing and "" as equal, so changing Nothing to "" is not
            ' counted as a change.
            If _ProgId <> value Then
                _ProgId = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("SleepAfterCreateInstance")>
    <Description("SleepAfterCreateInstance")>
    <Category("General")>
    <LocalizedDisplayModeAttribute("103")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property SleepAfterCreateInstance As Integer
        Get
            Return _SleepAfterCreateInstance
        End Get
        Set(value As Integer)
            If _SleepAfterCreateInstance <> value Then
                _SleepAfterCreateInstance = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("SleepAfterSetWorkingEnv")>
    <Description("SleepAfterSetWorkingEnv")>
    <Category("General")>
    <LocalizedDisplayModeAttribute("104")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property SleepAfterSetWorkingEnv As Integer
        Get
            Return _SleepAfterSetWorkingEnv
        End Get
        Set(value As Integer)
            If _SleepAfterSetWorkingEnv <> value Then
                _SleepAfterSetWorkingEnv = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("SleepAfterGetIGeneral")>
    <Description("SleepAfterGetIGeneral")>
    <Category("General")>
    <LocalizedDisplayModeAttribute("105")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property SleepAfterGetIGeneral As Integer
        Get
            Return _SleepAfterGetIGeneral
        End Get
        Set(value As Integer)
            If _SleepAfterGetIGeneral <> value Then
                _SleepAfterGetIGeneral = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("MacroFileImport")>
    <Description("MacroFileImport")>
    <Category("General")>
    <LocalizedDisplayModeAttribute("106")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property MacroFileImport As String
        Get
            Return _MacroFileImport
        End Get
        Set(value As String)
            If _MacroFileImport <> value Then
                _MacroFileImport = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("MaxFileLength")>
    <Description("MaxFileLength")>
    <Category("General")>
    <LocalizedDisplayModeAttribute("107")>
    <[ReadOnly](False)>
    <Browsable(True)>
    Public Property MaxFileLength As Long
        Get
            Return _MaxFileLength
        End Get
        Set(value As Long)
            If _MaxFileLength <> value Then
                _MaxFileLength = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("ModeRegister")>
    <Description("ModeRegister")>
    <Category("General")>
    <LocalizedDisplayModeAttribute("108")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedEnumConverter))>
    Public Property ModeRegister As enumModeRegister
        Get
            Return _ModeRegister
        End Get
        Set(value As enumModeRegister)
            If _ModeRegister <> value Then
                _ModeRegister = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    <DisplayName("ModeFilebrowse")>
    <Description("ModeFilebrowse")>
    <Category("General")>
    <LocalizedDisplayModeAttribute("109")>
    <[ReadOnly](False)>
    <Browsable(True)>
    <TypeConverter(GetType(LocalizedEnumConverter))>
    Public Property ModeFilebrowse As enumModeFilebrowse
        Get
            Return _ModeFilebrowse
        End Get
        Set(value As enumModeFilebrowse)
            If _ModeFilebrowse <> value Then
                _ModeFilebrowse = value
                _SettingsChanged = True
            End If
        End Set
    End Property

    ''' <summary>
    ''' For example, after a load, setting MaxFileLength from 200000000 to 100 makes this True, and
    ''' a successful SaveSettings makes it False again.
    ''' </summary>
    Public Function HasChanges() As Boolean Implements SettingsIface.ISettings.HasChanges
        Return _SettingsChanged
    End Function

    ''' <summary>
    ''' Because LoadSettings runs here, a new instance starts with the store's values and HasChanges
    ''' False. Running clsGlobal.SettingsDefault on the store first gives each of the eight keys a
    ''' value.
    ''' </summary>
    Sub New(objMelneNorSettings As MelneNorSettings.MelneNorSettings)
        MyBase.New()

        _MelneNorSettings = objMelneNorSettings
        LoadSettings()
    End Sub

    Public Sub LoadSettings() Implements SettingsIface.ISettings.LoadSettings
        Try
            With _MelneNorSettings
                ' If any conversion throws, the fields read before it keep their new values, the
                ' rest keep their old ones, and the dirty flag is not reset.
                _ProgId = CType(.Item("ProgId"), String)
                _SleepAfterCreateInstance = CType(.Item("SleepAfterCreateInstance"), Integer)
                _SleepAfterSetWorkingEnv = CType(.Item("SleepAfterSetWorkingEnv"), Integer)
                _SleepAfterGetIGeneral = CType(.Item("SleepAfterGetIGeneral"), Integer)
                _MacroFileImport = CType(.Item("MacroFileImport"), String)
                _MaxFileLength = CType(.Item("MaxFileLength"), Long)
                ' CType from a number to an enum does not check for a defined member, so an
                ' undefined stored number is kept as it is.
                _ModeRegister = CType(.Item("ModeRegister"), enumModeRegister)
                _ModeFilebrowse = CType(.Item("ModeFilebrowse"), enumModeFilebrowse)
            End With

            _SettingsChanged = False
        Catch ex As Exception
            ' The full exception text is shown to the user and then swallowed, so the caller
            ' cannot tell that loading failed.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>This is last step to call to safe from last settings to file.</summary>
    ''' <remarks>This Methos is defined in <see cref="SettingsIface.ISettings"/></remarks>
    Public Sub SaveSettings() Implements SettingsIface.ISettings.SaveSettings
        Try
            With _MelneNorSettings
                ' Every field is written back, not only the ones that changed.
                .Item("ProgId") = _ProgId
                .Item("SleepAfterCreateInstance") = _SleepAfterCreateInstance
                .Item("SleepAfterSetWorkingEnv") = _SleepAfterSetWorkingEnv
                .Item("SleepAfterGetIGeneral") = _SleepAfterGetIGeneral
                .Item("MacroFileImport") = _MacroFileImport
                .Item("MaxFileLength") = _MaxFileLength
                .Item("ModeRegister") = _ModeRegister
                .Item("ModeFilebrowse") = _ModeFilebrowse
                ' The flag is cleared only after Save returns without an exception, so a failed
                ' save leaves HasChanges True.
                .Save()
            End With

            _SettingsChanged = False
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region
End Class
