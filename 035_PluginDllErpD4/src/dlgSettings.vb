''' <summary>
''' The settings dialog: MelneNor's property grid over the plug-in's all-user settings; changes are
''' saved when it closes.
''' </summary>
Public Class dlgSettings
    Inherits MelneNor.dlgPropertyGrid

    Private _St As New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile)
    Private _Settings As clsAllUserSettings

    Public Sub New()
        clsAllUserSettings.SettingsDefault(_St)
        _Settings = New clsAllUserSettings(_St)
        LayoutSave = clsGlobal.LayoutSave
        Controls.OfType(Of GalsaRen.GalsaRen2).First.SelectedObject = _Settings
    End Sub

    Private Sub dlgSettings_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If _Settings.HasChanges Then _Settings.SaveSettings()
    End Sub

End Class
