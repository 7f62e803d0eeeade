''' <summary>
''' Holds the settings, the layout flag and the resource wrapper shared by all code in the assembly,
''' plus the default settings values.
''' </summary>
Module clsGlobal
  Public StA As MelneNorSettings.MelneNorSettings = Nothing
  Public LayoutSave As Boolean
  Public RmI As New MelneNorResources.MelneNorResources(My.Resources.ResourceManager)

  Public Sub SettingsDefault(ByRef St As MelneNorSettings.MelneNorSettings)
    St.Item("En") = "1252"
    St.Item("Han") = "0"
  End Sub

End Module
