''' <summary>
''' The settings dialog of /cmd settings: MelneNor's property grid over this program's all-user settings;
''' changes are saved when it closes.
''' </summary>
Public Class dlgSettings
  Inherits MelneNor.dlgPropertyGrid

  Private _Settings As New clsAllUserSettings(clsGlobal.StA)

  Public Sub New()
    StU = clsGlobal.StU
    LayoutSave = clsGlobal.LayoutSave
    Controls.OfType(Of GalsaRen.GalsaRen2).First.SelectedObject = _Settings
  End Sub

  Private Sub dlgSettings_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
    If _Settings.HasChanges Then _Settings.SaveSettings()
  End Sub

End Class
