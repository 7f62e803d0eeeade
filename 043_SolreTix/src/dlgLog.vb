''' <summary>
''' Shows the entries of this run that clsGlobal.LogDs collected.
''' </summary>
Public Class dlgLog

    Private Sub dlgLog_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Icon = My.Resources.SolreTix
        Me.Text = clsGlobal.GetString(Me.Name & "_Text")
        clsGlobal.DsLocalize(clsGlobal.LogDs)
        UltraGrid1.DataSource = clsGlobal.LogDs.Tables("ITEM")
        UltraGrid1.DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
    End Sub

End Class
