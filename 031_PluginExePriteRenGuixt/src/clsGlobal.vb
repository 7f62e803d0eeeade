' Shared, process-wide state for the plugin: a resource manager, three settings stores, an icon
' size, a layout-save flag and the command XML file path. These stores start as Nothing until
' other code assigns them.
Imports SettingsIface
Imports BrariTro
Imports MelneNorSettings
Imports GalbeVex
Imports EvteVik
Imports MelneNorResources

Public Class clsGlobal

    Public Shared Rm As MelneNorResourceManager
    Public Shared StA As MelneNorSettings.MelneNorSettings
    Public Shared StU As MelneNorSettings.MelneNorSettings
    Public Shared StACam As MelneNorSettings.MelneNorSettings

    Public Shared Size16 As Size = New Size(16, 16)
    Public Shared LayoutSave As Boolean = True

    Public Shared Function DsCmdFile() As String
        ' For assembly X, this gives "X_DsCmd.xml" inside ComDocsAppDir.
        Return EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppDir(), EvteVik.EvteVik.AsmName() & "_DsCmd.xml")
    End Function

End Class
