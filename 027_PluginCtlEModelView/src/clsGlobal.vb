Module clsGlobal
  Public StA As MelneNorSettings.MelneNorSettings = Nothing
  Public LayoutSave As Boolean
  Public RmI As New MelneNorResources.MelneNorResources(My.Resources.ResourceManager)

  ''' <summary>
  ''' No viewer class is preset (ProgId empty: the pane shows that no viewer is found) and the
  ''' size limit is off (MaxFileLength 0).
  ''' </summary>
  Public Sub SettingsDefault(ByRef St As MelneNorSettings.MelneNorSettings)
    St.Item("ProgId") = St.Item("ProgId", "")
    St.Item("MaxFileLength") = St.Item("MaxFileLength", 0)
  End Sub

End Module
