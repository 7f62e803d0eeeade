Module clsGlobal
  Public StA As MelneNorSettings.MelneNorSettings = Nothing
  Public LayoutSave As Boolean
  Public RmI As New MelneNorResources.MelneNorResources(My.Resources.ResourceManager)

  ''' <summary>
  ''' No viewer class is preset (ProgId empty: the pane shows that no viewer is found) and TOPHOME
  ''' is left as it is (TopHome empty).
  ''' </summary>
  Public Sub SettingsDefault(ByRef St As MelneNorSettings.MelneNorSettings)
    St.Item("ProgId") = St.Item("ProgId", "")
    St.Item("TopHome") = St.Item("TopHome", "")
  End Sub

End Module
