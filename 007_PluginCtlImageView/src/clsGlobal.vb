''' <summary>
''' Values known to all classes of the plug-in.
''' </summary>
Public Class clsGlobal
    ''' <summary>Resource manager of the plug-in (captions of the tools).</summary>
    Public Shared RmI As New MelneNorResources.MelneNorResourceManager(EvteVik.EvteVik.AsmName() & ".Resources", EvteVik.EvteVik.ResDir(), False)
    ''' <summary>Settings of the plug-in for all users.</summary>
    Public Shared StA As MelneNorSettings.MelneNorSettings
    ''' <summary>Layout is saved (set by the host through Plugin.Initialize).</summary>
    Public Shared LayoutSave As Boolean = True

    ''' <summary>
    ''' The image view reads no setting of its own: nothing to preset.
    ''' </summary>
    Public Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)
    End Sub
End Class
