''' <summary>
''' Orders files by their last write time, oldest first.
''' </summary>
Public Class clsFileInfoSorter
    Implements IComparer(Of IO.FileInfo)

    Public Function Compare(x As IO.FileInfo, y As IO.FileInfo) As Integer Implements IComparer(Of IO.FileInfo).Compare
        Return x.LastWriteTime.CompareTo(y.LastWriteTime)
    End Function

End Class
