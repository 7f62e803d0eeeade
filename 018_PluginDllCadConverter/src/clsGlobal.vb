' Holds process-wide shared state: a 16x16 size, two settings stores (SettingsA supplies the
' converter's configuration), layout flags and a resource manager.
Imports MelneNor
Imports System.Drawing

Public Class clsGlobal

  Public Shared Size16 As New Size(16, 16)
  Public Shared SettingsA As MelneNorSettings.MelneNorSettings
  Public Shared SettingsU As MelneNorSettings.MelneNorSettings

  Public Shared bolLayoutRemove As Boolean = False
  Public Shared LayoutSave As Boolean = True

  Public Shared ReadOnly Property ResourceManager As MelneNorResources.MelneNorResourceManager
    Get
      ' Created lazily on first access from the assembly name and resource folder, then reused.
      If _RmI Is Nothing Then
        _RmI = New MelneNorResources.MelneNorResourceManager(EvteVik.EvteVik.AsmName & ".Resources", EvteVik.EvteVik.ResDir, False)
      End If
      Return _RmI
    End Get
  End Property
  Private Shared _RmI As MelneNorResources.MelneNorResourceManager = Nothing

End Class
