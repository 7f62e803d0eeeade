' Holds state shared by the whole process: the resource manager, three settings stores opened in
' clsMain.Main, a 16x16 size, and two layout flags.
Imports EvteVik
Imports MelneNorSettings
Imports MelneNorResources

Public Class clsGlobal
    Public Shared Rm As MelneNorResourceManager
    Public Shared StA As MelneNorSettings.MelneNorSettings
    Public Shared StU As MelneNorSettings.MelneNorSettings
    Public Shared StACam As MelneNorSettings.MelneNorSettings

    Public Shared ReadOnly Size16 As New Drawing.Size With {.Height = 16, .Width = 16}
    Public Shared bolLayoutRemove As Boolean = False
    Public Shared LayoutSave As Boolean = True
End Class
