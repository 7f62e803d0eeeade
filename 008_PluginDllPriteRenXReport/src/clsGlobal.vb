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
    ''' Adds only missing keys: the report columns "Name=Width;CharCode" (Filename and Machine).
    ''' </summary>
    Public Shared Sub SettingsDefault(ByRef objSt As MelneNorSettings.MelneNorSettings)
        Try
            Dim strT As String = "lstReportColumns"
            If Not objSt.ContainsKey(strT) Then objSt.Item(strT) = New ObjectModel.ObservableCollection(Of String)({"Filename=20;124", "Machine=20;124"})
        Catch exError As Exception
            MsgBox(exError.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
