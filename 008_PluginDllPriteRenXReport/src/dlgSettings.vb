''' <summary>
''' The plug-in's settings dialog: MelneNor's property grid over its all-user settings; its settings are saved when it closes.
''' </summary>
Public Class dlgSettings
    Inherits MelneNor.dlgPropertyGrid

    Private _Settings As clsAllUserSettings

    Public Sub New()
        If clsGlobal.StA Is Nothing Then
            clsGlobal.StA = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile)
            clsGlobal.SettingsDefault(clsGlobal.StA)
        End If
        If clsGlobal.StU Is Nothing Then clsGlobal.StU = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.UserSettingsFile)
        _Settings = New clsAllUserSettings(clsGlobal.StA)
        StU = clsGlobal.StU
        LayoutSave = clsGlobal.LayoutSave
        Controls.OfType(Of GalsaRen.GalsaRen2).First.SelectedObject = _Settings
    End Sub

    Private Sub dlgSettings_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        ' Saved every time: the grid's collection editors change the lists in place, which no setter (HasChanges) sees.
        _Settings.SaveSettings()
    End Sub

End Class
