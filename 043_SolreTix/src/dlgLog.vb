''' <summary>
''' Shows the entries of this run that clsGlobal.LogDs collected: dlgCfg's grid in its look-only mode.
''' </summary>
Public Class dlgLog
    Inherits dlgCfg

    Private Sub dlgLog_Load(sender As Object, e As EventArgs) Handles Me.Load
        Me.Name = "dlgLog"
        Me.Text = clsGlobal.GetString(Me.Name & "_Text")
        clsGlobal.DsLocalize(clsGlobal.LogDs)
        UltraGridInit(clsGlobal.LogDs.Tables("ITEM"), 0)
    End Sub

End Class
