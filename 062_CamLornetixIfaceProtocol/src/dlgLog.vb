''' <summary>
''' Shows the entries of this run that clsGlobal.Log collected.
''' </summary>
Public Class dlgLog

    Private Sub dlgLog_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Me.Text = GetString(Me.Name & "_Text")
            Me.OK_Button.Image = My.Resources.Button_Accept.ToBitmap
            Me.TextBox1.Text = clsGlobal.Log.ToString
            Me.TextBox1.Select(0, 0)
        Catch ex As Exception
            LogWriteException(ex, TraceEventType.Error, GetMethod, "")
        End Try
    End Sub

End Class
