Module clsGlobal
  Public StA As MelneNorSettings.MelneNorSettings = Nothing
  Public StU As MelneNorSettings.MelneNorSettings = Nothing
  Public LayoutSave As Boolean
  Public RmI As New MelneNorResources.MelneNorResources(My.Resources.ResourceManager)

  ''' <summary>
  ''' The viewer has no settings for all users of its own: nothing to preset.
  ''' </summary>
  Public Sub SettingsDefault(ByRef St As MelneNorSettings.MelneNorSettings)
  End Sub

End Module
