Imports Infragistics.Win.UltraWinGrid

''' <summary>
''' Shows a table in a grid: mode 0 only to look at, mode 1 the one row of settings, mode 2 a
''' list whose rows may be added and removed. The caller saves on OK.
''' </summary>
Public Class dlgCfg

    Public Sub UltraGridInit(ByVal dt As DataTable, ByVal mode As Integer)
        ' The settings file starts empty: its one row is made here to be filled in.
        If mode = 1 AndAlso dt.Rows.Count = 0 Then dt.Rows.Add(dt.NewRow)
        With UltraGrid1
            .DataSource = dt
            .DisplayLayout.Override.AllowUpdate = If(mode = 0, Infragistics.Win.DefaultableBoolean.False, Infragistics.Win.DefaultableBoolean.True)
            .DisplayLayout.Override.AllowAddNew = If(mode = 2, AllowAddNew.TemplateOnBottom, AllowAddNew.No)
            .DisplayLayout.Override.AllowDelete = If(mode = 2, Infragistics.Win.DefaultableBoolean.True, Infragistics.Win.DefaultableBoolean.False)
        End With
        Cancel_Button.Visible = mode > 0
    End Sub

    Private Sub dlgCfg_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Icon = My.Resources.SolreTix
        Cancel_Button.Text = clsGlobal.GetString("Button_Cancel_Text")
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        UltraGrid1.UpdateData()
    End Sub

End Class
