' Opens a file through the Windows shell, so documents such as PDFs launch in their associated
' program, and shows the exception text when starting fails.
Namespace PluginExeMelneTec
Public Class clsPdf

#Region "Shell"
    Public Shared Sub ProcessExecute(fileName As String)
        Try
            Using p As Process = New Process()
                p.StartInfo = New ProcessStartInfo() With {
                    .FileName = fileName,
                .UseShellExecute = True,
                .WindowStyle = ProcessWindowStyle.Normal
            }
                p.Start()
            End Using
        Catch ex As Exception
            MsgBox(ex.ToString, vbCritical)
        End Try
    End Sub
#End Region

End Class
End Namespace
