''' <summary>
''' The settings stores of the program: its own (StA, StU) and Camman's (StACam), and the resource manager.
''' </summary>
Public Class clsGlobal

  Public Shared Rm As MelneNorResources.MelneNorResourceManager
  Public Shared StA As MelneNorSettings.MelneNorSettings
  Public Shared StU As MelneNorSettings.MelneNorSettings
  Public Shared StACam As MelneNorSettings.MelneNorSettings

  Public Shared LayoutSave As Boolean = True

End Class
