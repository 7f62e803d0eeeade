Module clsGlobal
  Public StA As MelneNorSettings.MelneNorSettings = Nothing
  Public LayoutSave As Boolean
  Public RmI As New MelneNorResources.MelneNorResources(My.Resources.ResourceManager)

  ''' <summary>
  ''' No viewer class is preset (ProgId empty: the pane shows that no viewer is found).
  ''' </summary>
  Public Sub SettingsDefault(ByRef St As MelneNorSettings.MelneNorSettings)
    St.Item("ProgId") = St.Item("ProgId", "")
  End Sub

End Module
