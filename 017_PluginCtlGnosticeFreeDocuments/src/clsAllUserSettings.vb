Imports System.ComponentModel
Imports GalbeVex
Imports SettingsIface

''' <summary>
''' Settings of the plug-in for all users, shown in its settings dialog: the viewer keeps none of its
''' own, the dialog shows where they are stored.
''' </summary>
<Serializable(), _
DefaultProperty("AllUsersSettingsPath")> _
Public Class clsAllUserSettings
  Inherits LocalizedObject
  Implements ISettings

  <NonSerialized()> Private _MelneNorSettings As MelneNorSettings.MelneNorSettings

  Public Sub New(ByVal objMelneNorSettings As MelneNorSettings.MelneNorSettings)
    _MelneNorSettings = objMelneNorSettings
  End Sub

  <DisplayName("AllUsersSettingsPath"), _
   Description("AllUsersSettingsPath"), _
   Category("General"), _
   LocalizedDisplayMode("101"), _
   [ReadOnly](False), _
   Browsable(True)> _
  Public ReadOnly Property AllUsersSettingsPath() As String
    Get
      Return _MelneNorSettings.Path
    End Get
  End Property

  Public Function HasChanges() As Boolean Implements ISettings.HasChanges
    Return False
  End Function

  Public Sub LoadSettings() Implements ISettings.LoadSettings
  End Sub

  Public Sub SaveSettings() Implements ISettings.SaveSettings
  End Sub

End Class
