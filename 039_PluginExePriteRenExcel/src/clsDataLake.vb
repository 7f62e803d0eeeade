' Turns a DataSet into XML text without schema and uploads content to a blob container, either
' from a local file or from a UTF-8 encoded string; both uploads overwrite any existing blob of
' the same name.
Imports gicaMelneNorSettings
Imports gicAppTools
Imports Azure.Storage.Blobs
Imports System.IO


Public Class clsDataLake
    Public Shared Function DsToString(ByRef ds As DataSet) As String
        ' The result stays empty when ds is Nothing or has no tables.
        DsToString = String.Empty
        If Not ds Is Nothing AndAlso ds.Tables.Count > 0 Then
            Using writer = New StringWriter()
                ds.WriteXml(writer, XmlWriteMode.IgnoreSchema)
                DsToString = writer.ToString()
            End Using
        End If
    End Function

    Public Shared Sub UploadFromFile(ByRef objBlobContainerClient As BlobContainerClient, localFilePath As String, blobName As String)
        Dim objBlobClient As BlobClient = objBlobContainerClient.GetBlobClient(blobName)
        objBlobClient.Upload(localFilePath, True)
    End Sub

    Public Shared Sub UploadFromStream(ByRef objBlobContainerClient As BlobContainerClient, strValue As String, localFilePath As String)
        ' Only the file name part of the path names the blob; the file itself is never read.
        Dim strBlobName = Path.GetFileName(localFilePath)
        Dim objBlobClient As BlobClient = objBlobContainerClient.GetBlobClient(strBlobName)

        Using objStream As New MemoryStream(Text.Encoding.UTF8.GetBytes(strValue))
            objBlobClient.Upload(objStream, True)
        End Using
    End Sub

End Class
