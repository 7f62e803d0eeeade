' Holds program-wide shared state: four settings objects, an icon size, a layout flag and the
' resource manager, all exposed as Shared fields.
Imports EvteVik
Imports MelneNorSettings

Public Class clsGlobal

    Public Shared StA As MelneNorSettings.MelneNorSettings
    Public Shared StU As MelneNorSettings.MelneNorSettings
    Public Shared StACam As MelneNorSettings.MelneNorSettings
    Public Shared StAErpD4 As MelneNorSettings.MelneNorSettings

    ''' <summary>
    ''' Builds the XML settings path under ComDocsAppDir.
    ''' </summary>
    Public Shared Function AllUserSettingsFileDllErp4() As String
        Return PathCombine(ComDocsAppDir(), "PluginDllErpD4.xml")
    End Function

    Public Shared Size16 As Size = New Size(16, 16)
    Public Shared LayoutSave As Boolean = True
    ' ResourceManager of the program (captions of the order book)
    Public Shared RmI As New MelneNorResources.MelneNorResourceManager(AsmName() & ".Resources", ResDir(), False)

End Class
