Module clsGlobal
  Public StA As MelneNorSettings.MelneNorSettings = Nothing
  Public StACam As MelneNorSettings.MelneNorSettings = Nothing
  Public LayoutSave As Boolean
  Public RmI As New MelneNorResources.MelneNorResources(My.Resources.ResourceManager)

  ''' <summary>
  ''' The browser pane has no settings for all users of its own (the copy timeout is Camman's):
  ''' nothing to preset.
  ''' </summary>
  Public Sub SettingsDefault(ByRef St As MelneNorSettings.MelneNorSettings)
  End Sub

End Module
