''' <summary>
''' Helpers for showing program files in a web browser control.
''' </summary>
Public Class MyWebBrowser

    ''' <summary>
    ''' Copies the file into a cache folder under the temp folder and returns the copy, so the
    ''' browser never holds the original open. While the file is in use the copy is retried for up
    ''' to copyTimeout milliseconds; if it still fails, the original path is returned. A cached copy
    ''' that is as new as the file is reused unless newCopy is True.
    ''' </summary>
    Public Shared Function GetWebBrowserFile(ByVal fileName As String, ByVal copyTimeout As Integer, ByVal newCopy As Boolean) As String
        Try
            Dim cacheDir As String = IO.Path.Combine(IO.Path.GetTempPath(), "MelneNorWebBrowser")
            IO.Directory.CreateDirectory(cacheDir)
            Dim cacheFile As String = IO.Path.Combine(cacheDir, IO.Path.GetFileName(fileName))
            If Not newCopy AndAlso IO.File.Exists(cacheFile) AndAlso
               IO.File.GetLastWriteTimeUtc(cacheFile) >= IO.File.GetLastWriteTimeUtc(fileName) Then
                Return cacheFile
            End If
            Dim sw As Stopwatch = Stopwatch.StartNew()
            Do
                Try
                    IO.File.Copy(fileName, cacheFile, True)
                    Return cacheFile
                Catch ex As IO.IOException When sw.ElapsedMilliseconds < copyTimeout
                    Threading.Thread.Sleep(100)
                End Try
            Loop
        Catch ex As Exception
            Return fileName
        End Try
    End Function

End Class
