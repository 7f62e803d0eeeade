''' <summary>
''' The plug-in's settings dialog: MelneNor's property grid over its all-user settings; changes are saved when it closes.
''' </summary>
Public Class dlgSettings
    Inherits MelneNor.dlgPropertyGrid

    Private _Settings As clsAllUserSettings

    Public Sub New()
        Dim st As New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile)
        clsAllUserSettings.SettingsDefault(st)
        _Settings = New clsAllUserSettings(st)
        StU = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.UserSettingsFile)
        LayoutSave = clsGlobal.LayoutSave
        Controls.OfType(Of GalsaRen.GalsaRen2).First.SelectedObject = _Settings
    End Sub

    Private Sub dlgSettings_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If _Settings.HasChanges Then _Settings.SaveSettings()
    End Sub

End Class
