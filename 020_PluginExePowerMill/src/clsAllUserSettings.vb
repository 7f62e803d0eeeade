Imports SettingsIface
Imports System.ComponentModel
Imports GalbeVex

''' <summary>
''' The two settings dlgRun reads: PowerMILL's class name and whether the project folder goes to the clipboard.
''' Edits stay in fields until SaveSettings writes them to the store.
''' </summary>
Public Class clsAllUserSettings
  Inherits LocalizedObject
  Implements ISettings

  ''' <summary>
  ''' Only a setter that gets a different value sets this; LoadSettings and SaveSettings clear it,
  ''' and HasChanges reports it.
  ''' </summary>
  Private _SettingsChanged As Boolean = False
  Private _MelneNorSettings As MelneNorSettings.MelneNorSettings
  Private _PmClassname As String
  Private _CopyDirToClipboard As Boolean

  Sub New(ByVal objMelneNorSettings As MelneNorSettings.MelneNorSettings)
    _MelneNorSettings = objMelneNorSettings
    ' The constructor loads at once, so the grid shows stored values, or "PowerMILL.Application"
    ' and False for keys not yet in the store.
    Call LoadSettings()
  End Sub

  <DisplayName("PmClassname"), Description("PmClassname")> _
  <Category("PowerMill")> _
  <LocalizedDisplayMode("101")> _
  Public Property PmClassname() As String
    Get
      Return _PmClassname
    End Get
    Set(ByVal value As String)
      ' Writing back an equal value, as the grid may, leaves the change flag untouched, so
      ' HasChanges stays False.
      If _PmClassname = value Then Exit Property
      _PmClassname = value
      _SettingsChanged = True
    End Set
  End Property

  <DisplayName("CopyDirToClipboard"), Description("CopyDirToClipboard")> _
  <Category("PowerMill")> _
  <LocalizedDisplayMode("102")> _
  <TypeConverter(GetType(LocalizedBoolYesNoConverter))> _
  Public Property CopyDirToClipboard() As Boolean
    Get
      Return _CopyDirToClipboard
    End Get
    Set(ByVal value As Boolean)
      If _CopyDirToClipboard = value Then Exit Property
      _CopyDirToClipboard = value
      _SettingsChanged = True
    End Set
  End Property

  Public Function HasChanges() As Boolean Implements ISettings.HasChanges
    Return _SettingsChanged
  End Function

  Public Sub LoadSettings() Implements ISettings.LoadSettings
    ' CStr and CBool convert whatever object the store holds; a value that does not convert throws
    ' out of the constructor.
    _PmClassname = CStr(_MelneNorSettings("PmClassname", "PowerMILL.Application"))
    _CopyDirToClipboard = CBool(_MelneNorSettings("CopyDirToClipboard", False))
    _SettingsChanged = False
  End Sub

  Public Sub SaveSettings() Implements ISettings.SaveSettings
    _MelneNorSettings("PmClassname") = _PmClassname
    _MelneNorSettings("CopyDirToClipboard") = _CopyDirToClipboard
    ' The fields reach the store only here, and Save writes it; the flag is cleared after Save, so
    ' if Save throws, HasChanges stays True.
    _MelneNorSettings.Save()
    _SettingsChanged = False
  End Sub

  ''' <summary>
  ''' Adds only keys that are missing, so stored values are never overwritten.
  ''' </summary>
  Public Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)
    ' These defaults equal LoadSettings' fallbacks, so a preset store and one without the keys
    ' load the same values.
    If Not objSt.ContainsKey("PmClassname") Then objSt("PmClassname") = "PowerMILL.Application"
    If Not objSt.ContainsKey("CopyDirToClipboard") Then objSt("CopyDirToClipboard") = False
  End Sub

End Class
