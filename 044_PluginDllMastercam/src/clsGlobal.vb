''' <summary>
''' Values known to all classes of the plug-in.
''' </summary>
Public Class clsGlobal

    ' All-Users-Einstellungen des Plugins
    Public Shared StA As MelneNorSettings.MelneNorSettings
    ' Current-User-Einstellungen des Plugins
    Public Shared StU As MelneNorSettings.MelneNorSettings
    ' Icon-Größe für Buttons
    Public Shared Size16 As New Size(16, 16)
    ' Layout entfernen
    Public Shared bolLayoutRemove As Boolean = False
    ' Layout speichern (vom Host über Plugin.Initialize)
    Public Shared LayoutSave As Boolean = True
    ' ResourceManager des Plugins
    Public Shared RmI As New MelneNorResources.MelneNorResourceManager(EvteVik.EvteVik.AsmName() & ".Resources", EvteVik.EvteVik.ResDir(), False)

    ''' <summary>
    ''' The plug-in keeps no all-user setting of its own (the chosen template is a user setting): nothing to add.
    ''' </summary>
    Public Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)
    End Sub

    ''' <summary>
    ''' The program of a machine's call line: the first word, or the quoted path it starts with, e.g.
    ''' """C:\Mastercam 2023\Mastercam.exe"" ""$(FullFileJob)""" gives C:\Mastercam 2023\Mastercam.exe.
    ''' </summary>
    Public Shared Function GetPrgFromPrgCall(ByVal strPrgCall As String) As String
        strPrgCall = strPrgCall.Trim
        If strPrgCall.StartsWith("""") Then Return strPrgCall.Substring(1).Split(""""c)(0)
        Return strPrgCall.Split(" "c)(0)
    End Function

End Class
