Imports System.ComponentModel
Imports GalbeVex
Imports SettingsIface

''' <summary>
''' Settings of the plug-in for all users, shown in its settings dialog.
''' </summary>
<Serializable(), _
DefaultProperty("ProgId")> _
Public Class clsAllUserSettings
  Inherits LocalizedObject
  Implements ISettings

  ''' <summary>
  ''' Set by a setter only when the value really differs, and cleared by a load or a successful
  ''' save. HasChanges reports it, so the dialog saves only after real edits.
  ''' </summary>
  Private _SettingsChanged As Boolean
  ''' <summary>
  ''' NonSerialized keeps the store out of serialization, so a deserialized copy has Nothing here.
  ''' </summary>
  <NonSerialized()> Private _MelneNorSettings As MelneNorSettings.MelneNorSettings

  Public Sub New(ByVal objMelneNorSettings As MelneNorSettings.MelneNorSettings)
    _MelneNorSettings = objMelneNorSettings
    ' Loading in the constructor lets the grid show the stored values at once, starting with no
    ' changes.
    LoadSettings()
  End Sub

  <DisplayName("AllUsersSettingsPath"), _
   Description("AllUsersSettingsPath"), _
   Category("General"), _
   LocalizedDisplayMode("101"), _
   [ReadOnly](False), _
   Browsable(True)> _
  Public ReadOnly Property AllUsersSettingsPath() As String
    Get
      ' This has a getter only, so the grid shows the store's path but cannot edit it, and it is
      ' never saved.
      Return _MelneNorSettings.Path
    End Get
  End Property

  ''' <summary>ProgId of the viewer control the pane hosts.</summary>
  <DisplayName("ProgId"), _
   Description("ProgId"), _
   Category("General"), _
   LocalizedDisplayMode("102"), _
   [ReadOnly](False), _
   Browsable(True)> _
  Public Property ProgId() As String
    Get
      Return _ProgId
    End Get
    Set(ByVal value As String)
      ' VB's string <> treats Nothing and "" as equal, so setting "" over an empty value does not
      ' mark a change.
      If _ProgId <> value Then
        _ProgId = value
        _SettingsChanged = True
      End If
    End Set
  End Property
  Private _ProgId As String = ""

  ''' <summary>TopSolid's home folder, set as TOPHOME before the viewer starts (empty: TOPHOME stays).</summary>
  <DisplayName("TopHome"), _
   Description("TopHome"), _
   Category("General"), _
   LocalizedDisplayMode("103"), _
   [ReadOnly](False), _
   Browsable(True)> _
  Public Property TopHome() As String
    Get
      Return _TopHome
    End Get
    Set(ByVal value As String)
      If _TopHome <> value Then
        _TopHome = value
        _SettingsChanged = True
      End If
    End Set
  End Property
  Private _TopHome As String = ""

  Public Function HasChanges() As Boolean Implements ISettings.HasChanges
    Return _SettingsChanged
  End Function

  Public Sub LoadSettings() Implements ISettings.LoadSettings
    Try
      ' Missing keys read as "", and the flag is reset afterwards because assigning the fields
      ' directly bypasses the setters.
      _ProgId = _MelneNorSettings.Item("ProgId", "")
      _TopHome = _MelneNorSettings.Item("TopHome", "")
      _SettingsChanged = False
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Public Sub SaveSettings() Implements ISettings.SaveSettings
    Try
      _MelneNorSettings.Item("ProgId") = _ProgId
      _MelneNorSettings.Item("TopHome") = _TopHome
      ' The flag is cleared only after Save succeeds; if Save throws, HasChanges stays True and
      ' the next close tries again.
      _MelneNorSettings.Save()
      _SettingsChanged = False
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

End Class
