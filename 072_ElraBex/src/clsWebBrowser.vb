''' <summary>
''' Helpers of the WebBrowser preview pane.
''' </summary>
Friend Class clsWebBrowser

    ''' <summary>
    ''' Empties the browser, so the preview file can be deleted and written again.
    ''' </summary>
    Public Shared Sub WebBrowserClear(wb As WebBrowser)
        If wb Is Nothing OrElse wb.IsDisposed Then Exit Sub
        Try
            wb.Navigate("about:blank")
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The address of a file for Navigate.
    ''' </summary>
    Public Shared Function GetWebBrowserFile(file As String) As String
        Return New Uri(IO.Path.GetFullPath(file)).AbsoluteUri
    End Function

End Class
