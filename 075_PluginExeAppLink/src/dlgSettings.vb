Imports Infragistics.Win.DataVisualization

''' <summary>
''' The settings dialog of /cmd settings: MelneNor's property grid over this program's all-user settings,
''' whose barcode pages edit three barcode controls made for it; changes are saved when it closes.
''' </summary>
Public Class dlgSettings
  Inherits MelneNor.dlgPropertyGrid

  Private _Settings As New clsAllUserSettings(clsGlobal.StA, New UltraQRCodeBarcode, New UltraCode128Barcode, New UltraCode39Barcode)

  Public Sub New()
    StU = clsGlobal.StU
    LayoutSave = clsGlobal.LayoutSave
    Controls.OfType(Of GalsaRen.GalsaRen2).First.SelectedObject = _Settings
  End Sub

  Private Sub dlgSettings_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
    If _Settings.HasChanges Then _Settings.SaveSettings()
  End Sub

End Class
