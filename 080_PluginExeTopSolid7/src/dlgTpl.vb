''' <summary>
''' The project and document templates that TopSolid offers (clsTopSolid7.FillTpl), listed for the mapping dialog.
''' </summary>
Public Class dlgTpl
    Inherits Form

    Private grd As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False}

    Private Sub dlgTpl_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Text = clsGlobal.RmI.GetString(Name & "_Text", "TopSolid7 Vorlagen")
            Controls.Add(grd)
            Dim objTs As New clsTopSolid7
            objTs.TsConnect()
            Dim dt As DataTable = objTs.GetTpl()
            objTs.FillTpl(dt)
            objTs.TsDisconnect()
            grd.DataSource = dt
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
