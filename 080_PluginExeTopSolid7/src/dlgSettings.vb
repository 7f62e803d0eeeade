''' <summary>
''' The settings dialog of /cmd settings: MelneNor's property grid over this program's all-user settings;
''' changes are saved when it closes. Its button opens the mapping of CAMMAN fields to TopSolid parameters and
''' user properties (dlgPropsSet).
''' </summary>
Public Class dlgSettings
    Inherits MelneNor.dlgPropertyGrid

    Private _Settings As New clsAllUserSettings(clsGlobal.StA)
    Private WithEvents btn_PropsSet As New Button With {.Dock = DockStyle.Bottom}

    Public Sub New()
        StU = clsGlobal.StU
        LayoutSave = clsGlobal.LayoutSave
        Controls.OfType(Of GalsaRen.GalsaRen2).First.SelectedObject = _Settings
        btn_PropsSet.Text = clsGlobal.RmI.GetString("dlgPropsSet_Text", "TopSolid7 Eigenschaften")
        Controls.Add(btn_PropsSet)
    End Sub

    Private Sub btn_PropsSet_Click(sender As Object, e As EventArgs) Handles btn_PropsSet.Click
        Using dlg As New dlgPropsSet
            dlg.ShowDialog(Me)
        End Using
    End Sub

    Private Sub dlgSettings_FormClosed(sender As Object, e As FormClosedEventArgs) Handles Me.FormClosed
        If _Settings.HasChanges Then _Settings.SaveSettings()
    End Sub

End Class
