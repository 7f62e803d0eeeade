' Holds three user settings, an Excel file path, an HTML creation flag and an HTML subdirectory,
' for editing in a property grid. They are backed by a MelneNorSettings store passed to the
' constructor, which keeps the store and then loads the values from it by key. Each setter raises
' a shared change flag only when the value actually differs. SaveSettings writes the values back
' under the same keys, saves the store and clears the flag, so callers can ask HasChanges after
' editing. Load and save errors are shown in a message box instead of being thrown.
Option Strict On
Option Explicit On

Imports GalbeVex
Imports MelneNorSettings
Imports SettingsIface
Imports System.Xml.Serialization

<Serializable()>
<ComponentModel.DefaultProperty("MySetting")>
Public Class clsAllUserSettings
    Inherits LocalizedObject
    Implements ISettings
    Implements IDisposable
    '
    Private _SettingsChanged As Boolean = False '⇒ wird true gesetzt beim Laden oder Speichern der Einstellungen; wird von aussen als Ergebnis der Settingseingabe abgefragt
    '
    ' Non-Serialisierbar
    <NonSerialized()> Private _MelneNorSettings As MelneNorSettings.MelneNorSettings
    '
    '--------------------- Properties -------------------------
#Region "General"
    '
    <ComponentModel.Category("General"),
ComponentModel.Browsable(True),
ComponentModel.ReadOnly(False),
ComponentModel.DisplayName("AllUsersSettingsPath"),
ComponentModel.Description("AllUsersSettingsPath"),
LocalizedDisplayMode("101")>
    Public ReadOnly Property AllUsersSettingsPath As String
        Get
            ' Reads through to the store given to the constructor, so it depends on that reference
            ' being set.
            Return _MelneNorSettings.Path
        End Get
        '
    End Property
#End Region '"General"
#Region "Excel"
    Private _XlsFile As String
    <ComponentModel.Category("Excel"),
ComponentModel.Browsable(True),
ComponentModel.ReadOnly(False),
ComponentModel.Editor(GetType(LocalizedFileNameEditor), GetType(System.Drawing.Design.UITypeEditor)),
ComponentModel.DisplayName("XlsFile"),
ComponentModel.Description("XlsFile"),
LocalizedDisplayModeAttribute("201"),
LocalizedFileNameEditor("XLS Files (*.XLSX;*.XLSM)|*.XLSX;*.XLSM", 0, True)>
    Public Property XlsFile As String
        Get
            Return _XlsFile
        End Get
        '
        Set(value As String)
            ' VB string equality treats Nothing and "" as equal, so changing Nothing to "" does
            ' not mark the settings as changed.
            If _XlsFile = value Then Exit Property
            _XlsFile = value
            _SettingsChanged = True
        End Set
        '
    End Property
#End Region '"Excel"
#Region "CAMMAN"
    Private _HtmlCreate As Boolean
    <ComponentModel.Category("CAMMAN"),
ComponentModel.Browsable(True),
ComponentModel.ReadOnly(False),
ComponentModel.DisplayName("HtmlCreate"),
ComponentModel.Description("HtmlCreate"),
ComponentModel.TypeConverter(GetType(LocalizedBoolYesNoConverter)),
LocalizedDisplayModeAttribute("301")>
    Public Property HtmlCreate As Boolean
        Get
            Return _HtmlCreate
        End Get
        Set(value As Boolean)
            ' Setting the current value again leaves the flag as it is, so HasChanges reports only
            ' real edits.
            If _HtmlCreate <> value Then
                _HtmlCreate = value
                _SettingsChanged = True
            End If
        End Set
    End Property
    '
    Private _HtmlDirSub As String
    <ComponentModel.Category("CAMMAN"),
    ComponentModel.Browsable(True),
    ComponentModel.ReadOnly(False),
    ComponentModel.DisplayName("HtmlDirSub"),
    ComponentModel.Description("HtmlDirSub"),
    LocalizedDisplayModeAttribute("302")>
    Public Property HtmlDirSub As String
        Get
            Return _HtmlDirSub
        End Get
        Set(value As String)
            If _HtmlDirSub = value Then Exit Property
            _HtmlDirSub = value
            _SettingsChanged = True
        End Set
    End Property
    '
    '----------------- Ende Generelle Settings -------------------------------
    '
#End Region '"CAMMAN"
    '
#Region "INTERNAL"
    '----------------------------- Methoden die das Interface implementieren
    Public Function HasChanges() As Boolean Implements ISettings.HasChanges
        ' True after any setter changed a value since the last successful load or save.
        Return _SettingsChanged
    End Function
    '
    Public Sub LoadSettings() Implements ISettings.LoadSettings
        ' Fields are assigned directly rather than through the properties, so loading never sets
        ' the change flag.
        Try
            With _MelneNorSettings
                _XlsFile = CStr(.Value("XlsFile", Nothing))
                ' If the store returns Nothing here, CBool converts it to False.
                _HtmlCreate = CBool(.Value("HtmlCreate", Nothing))
                _HtmlDirSub = CStr(.Value("HtmlDirSub", Nothing))

            End With
            '
            _SettingsChanged = False
            '
        Catch ex As Exception
            ' On failure, fields read before the exception keep their new values and the flag is
            ' not reset.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    '
    Public Sub SaveSettings() Implements ISettings.SaveSettings
        Try
            With _MelneNorSettings
                ' Keys must match those in LoadSettings, otherwise saved values are not read back.
                .Value("XlsFile", Nothing) = _XlsFile
                .Value("HtmlCreate", Nothing) = _HtmlCreate
                .Value("HtmlDirSub", Nothing) = _HtmlDirSub
                '
                .Save()
            End With
            ' Reached only if Save returns normally; on an exception the flag stays set and
            ' unsaved edits still show up.
            _SettingsChanged = False
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    '----------------------------- Ende Methoden die das Interface implementieren
    '
    Public Sub New(objMelneNorSettings As MelneNorSettings.MelneNorSettings)
        _MelneNorSettings = objMelneNorSettings
        ' Needs the store assigned on the line above; it also starts a new instance with no
        ' pending changes.
        LoadSettings()
    End Sub
#Region "IDisposable Support"
    Private disposedValue As Boolean ' So ermitteln Sie überflüssige Aufrufe

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        ' Set on every call, so later calls skip the disposing branch.
        Me.disposedValue = True
    End Sub

    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Muster richtig zu implementieren.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Ändern Sie diesen Code nicht. Fügen Sie Bereinigungscode in Dispose(disposing As Boolean) weiter oben ein.
        Dispose(True)
        ' Tells the garbage collector no finalizer run is needed for this instance.
        GC.SuppressFinalize(Me)
    End Sub
#End Region
#End Region

End Class
