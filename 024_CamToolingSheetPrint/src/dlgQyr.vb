''' <summary>
''' Returns the user's choice of file kind as a DialogResult, and each button closes the form at
''' once: cmd_set gives OK, cmd_nc gives Yes, cmd_xls gives Retry. dlgPrint then searches by the
''' machine's SetFileExtension, its NcFileExtension, or xls/xlsx only, and stops on Cancel or any
''' other result.
''' </summary>
Public Class dlgQyr

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As EventArgs)
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub cmd_set_Click(sender As Object, e As EventArgs) Handles cmd_set.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub cmd_nc_Click(sender As Object, e As EventArgs) Handles cmd_nc.Click
        Me.DialogResult = Windows.Forms.DialogResult.Yes
        Me.Close()
    End Sub

    Private Sub cmd_xls_Click(sender As Object, e As EventArgs) Handles cmd_xls.Click
        Me.DialogResult = Windows.Forms.DialogResult.Retry
        Me.Close()
    End Sub
End Class
