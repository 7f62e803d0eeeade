Imports MelneNorResources
Imports MelneNorSettings

Public Class clsGlobal

  Public Shared Size16 As New Size(16, 16)
  ''' <summary>
  ''' Set once in Main; Nothing until then.
  ''' </summary>
  Public Shared Rm As MelneNorResourceManager
  Public Shared StA As MelneNorSettings.MelneNorSettings
  Public Shared StU As MelneNorSettings.MelneNorSettings
  Public Shared StACam As MelneNorSettings.MelneNorSettings
  Public Shared LayoutSave As Boolean = True

End Class
