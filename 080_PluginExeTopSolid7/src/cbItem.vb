''' <summary>
''' Holds one export file type read from a DataRow, with its index, name and extension, and shows
''' them as column-aligned text.
''' </summary>
Public Class cbItem

    Public ExportIx As Integer = -1
    Public FileTypeName As String = ""
    Public FileExtension As String = ""

    Public Sub New(ByVal dr As DataRow)
        ExportIx = CInt(dr("ExportIx"))
        FileTypeName = CStr(dr("FileTypeName"))
        FileExtension = CStr(dr("FileExtension"))
    End Sub

    Public Overrides Function ToString() As String
        ' Pads the name to 22 characters so extensions line up; for example, a 4-character name
        ' gets 18 spaces. Longer names are not cut.
        Return FileTypeName.PadRight(22, " "c) & "; " & FileExtension
    End Function

End Class
