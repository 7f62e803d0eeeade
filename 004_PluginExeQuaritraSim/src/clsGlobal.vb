Imports EvteVik

Public Class clsGlobal

    Public Shared StU As MelneNorSettings.MelneNorSettings
    Public Shared StACam As MelneNorSettings.MelneNorSettings
    Public Shared StAQuaritra As MelneNorSettings.MelneNorSettings

    ''' <summary>
    ''' The settings of the plug-in PluginDllQuaritra, whose import folder this simulation fills.
    ''' </summary>
    Public Shared Function AllUserSettingsFileQuaritra() As String
        Return PathCombine(ComDocsAppDir(), "PluginDllQuaritra.xml")
    End Function

    Public Shared LayoutSave As Boolean = True

End Class
