' Holds shared state for the whole process: a resource manager, three settings objects, a 16×16
' size, a layout-save flag and a country code string.
Option Strict On
Option Explicit On

Public Class clsGlobal
    Public Shared Rm As MelneNorResources.MelneNorResourceManager
    Public Shared Size16 As New Size(16, 16)
    Public Shared StA As MelneNorSettings.MelneNorSettings
    Public Shared StU As MelneNorSettings.MelneNorSettings
    Public Shared StACam As MelneNorSettings.MelneNorSettings
    Public Shared LayoutSave As Boolean = True
    Public Shared Country As String = "049"
End Class
