' Stand-in for the Windows shell thumbnail provider (IShellItemImageFactory of shell32), which does
' not exist here: the shell offers no thumbnail for any file, so the caller shows its own picture.

Public Enum ThumbnailOptions
    None = 0
End Enum

Public Class WindowsThumbnailProvider
    ''' <summary>No shell, no thumbnail: always Nothing.</summary>
    Public Shared Function GetThumbnail(ByVal fileName As String, ByVal width As Integer, ByVal height As Integer, ByVal options As ThumbnailOptions) As Bitmap
        Return Nothing
    End Function
End Class
