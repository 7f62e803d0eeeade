''' <summary>Helpers of the WebBrowser pane of frmData.</summary>
Public Class clsWebBrowser
  ''' <summary>Empties the browser, so a job without a matching file does not show the previous one.</summary>
  Public Shared Sub WebBrowserClear(wb As WebBrowser)
    If wb Is Nothing OrElse wb.IsDisposed Then Exit Sub
    Try
      wb.Navigate("about:blank")
    Catch ex As Exception
    End Try
  End Sub
End Class
