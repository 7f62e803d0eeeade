Imports System.IO
Imports iText.Kernel.Pdf
Imports iText.Kernel.Utils

''' <summary>
''' Joins whole PDF files in the order given in sourceFiles.
''' </summary>
Public Class ClsPdfMerge

  ''' <summary>
  ''' Merges files into a single pdf file. 
  ''' </summary>
  ''' <param name="destinationFile">Path to the ultimate, single file. Parent directory must already exist.</param>
  ''' <param name="sourceFiles">Paths to source documents to merge.</param>
  Public Shared Sub MergeFiles(ByVal destinationFile As String, ByVal sourceFiles() As String)
    Dim writer As PdfWriter = Nothing
    Try
      'create output document
      writer = New PdfWriter(destinationFile)
      Dim pdf As New PdfDocument(writer)
      Dim merger As New PdfMerger(pdf)

      'add pages from the source documents
      For Each file As String In sourceFiles
        Dim sourcePdf As New PdfDocument(New PdfReader(file))
        Dim pages As Integer = sourcePdf.GetNumberOfPages()
        ' Pages 1 to pages copy the whole source, and each source is closed after its merge.
        merger.SetCloseSourceDocuments(True).Merge(sourcePdf, 1, pages)
      Next

      'close the output document
      pdf.Close()
    Catch ex As Exception
      ' Releases the destination file, which the unfinished document would keep open.
      If writer IsNot Nothing Then writer.Close()
      Throw ex
    End Try
  End Sub

End Class
