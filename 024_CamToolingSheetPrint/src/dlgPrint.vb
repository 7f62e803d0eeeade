Imports iText.IO.Source
Imports iText.Kernel.Geom
Imports iText.Kernel.Pdf
Imports iText.Kernel.Font
Imports iText.Kernel.Utils
Imports iText.Layout
Imports iText.Layout.Element
Imports iText.Layout.Properties

Public Class dlgPrint

    Private _xmlFile As String
    Private _ds As DataSet = Nothing

    ' Global Font-Properties for PDF printing
    Private _PdfFontSize As Single = 11 'Font-Size, with CR
    Private _PdfLeading As Single = -1 'floatLeading always a distance relative to the baseline of the previous line
    Private _PdfMultipliedLeading As Single = 1 'floatLeading proportional to the standard leading for the current font.

    Public Sub New(xmlFile As String)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        _xmlFile = xmlFile

    End Sub

    ''' <summary>
    ''' All work runs on the UI thread once the form is visible, so the label and progress bar
    ''' repaint only through their explicit Refresh calls.
    ''' </summary>
    Private Sub dlgPrint_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Try

            'Load DataSet
            Dim ds As New DataSet()
            ' ReadXml infers the schema from the file, so the three tables exist only if the
            ' export contains them; a missing one closes the form silently.
            ds.ReadXml(_xmlFile)
            ds.AcceptChanges()

            Dim dtNcData As DataTable = ds.Tables("NcData")
            If IsNothing(dtNcData) Then
                Me.Close()
                Return
            End If

            Dim dtNcMachine As DataTable = ds.Tables("NcMachine")
            If IsNothing(dtNcMachine) Then
                Me.Close()
                Return
            End If

            Dim dtNcFile As DataTable = ds.Tables("NcFile")
            If IsNothing(dtNcFile) Then
                Me.Close()
                Return
            End If

            Dim searchExtension As String = ""
            Dim dlgQyr As New dlgQyr()
            Select Case dlgQyr.ShowDialog(Me)
                Case Windows.Forms.DialogResult.OK
                    ' The dlgQyr button decides which NcMachine column supplies the extension;
                    ' closing the dialog any other way ends here without printing.
                    searchExtension = "SetFileExtension"
                Case Windows.Forms.DialogResult.Yes
                    searchExtension = "NcFileExtension"
                Case Windows.Forms.DialogResult.Retry
                    searchExtension = ""
                Case Else
                    Me.Close()
                    Return

            End Select

            ' Folders
            Dim sb As New System.Text.StringBuilder()
            Dim folderTemp As String = System.IO.Path.Combine(System.IO.Path.GetTempPath(), My.Application.Info.AssemblyName)
            If Not System.IO.Directory.Exists(folderTemp) Then
                System.IO.Directory.CreateDirectory(folderTemp)
            End If
            ' Cleanup in tempFolder
            For Each f In System.IO.Directory.GetFiles(folderTemp, "*.pdf")
                ' This also removes the merged output of the previous run; a PDF still held open
                ' by a viewer makes Delete throw into the outer Catch.
                System.IO.File.Delete(f)
            Next

            ' All files to print
            Dim filesToPrint As New Dictionary(Of String, String)
            Dim outFileName As String = System.IO.Path.Combine(folderTemp, My.Application.Info.AssemblyName & ".pdf")

            ' Walk thru all NC-Data for given material
            Me.ProgressBar1.Value = 0
            ' Advances once per NcData row, whether or not any file matched.
            Me.ProgressBar1.Maximum = dtNcData.Rows.Count

            For Each drNcData As DataRow In dtNcData.Rows
                ' Walk thru all machines ...
                Dim drMachines As DataRow() = dtNcMachine.Select(String.Format("Machine = '{0}'", drNcData("Machine").ToString().Replace("'", "''")))
                For Each drMachine As DataRow In drMachines
                    Dim drNcFiles As DataRow()
                    ' Empty means the spreadsheet choice, which matches .xls or .xlsx for every
                    ' machine. Otherwise searchExtension names an NcMachine column holding the
                    ' extension without its dot. CInt(True) is -1 in VB, so IsCurrent is compared
                    ' with -1.
                    If searchExtension.Length = 0 Then
                        ' ignore machine Extensions
                        drNcFiles = dtNcFile.Select(String.Format("Filename = '{0}' and FileType = {1} and IsCurrent = {2} and (FullFile like '%.{3}' or FullFile like '%.{4}')", drNcData("Filename").ToString().Replace("'", "''"), 1, CInt(True), "xls", "xlsx"))
                    Else
                        ' Extension is Machinespecific
                        drNcFiles = dtNcFile.Select(String.Format("Filename = '{0}' and FileType = {1} and IsCurrent = {2} and FullFile like '%.{3}'", drNcData("Filename").ToString().Replace("'", "''"), 1, CInt(True), drMachine(searchExtension).ToString.Replace("'", "''")))
                    End If
                    For Each drNcFile As DataRow In drNcFiles
                        Dim sFullFile As String = drNcFile("FullFile").ToString()
                        Dim sFilename As String = drNcFile("Filename").ToString()

                        Me.Label1.Text = sFullFile
                        Me.Label1.Refresh()

                        Dim fileTarget As String = System.IO.Path.Combine(folderTemp, System.IO.Path.GetFileNameWithoutExtension(sFullFile) & "_" & filesToPrint.Count.ToString() & ".pdf")
                        ' Cleanup target file
                        If System.IO.File.Exists(fileTarget) Then
                            ' The folder was emptied at start and each target name carries its
                            ' list position, so no earlier source of this run shares it; any
                            ' leftover target is replaced.
                            System.IO.File.Delete(fileTarget)
                        End If
                        ' Keyed by full source path, so a source matched twice (e.g. two NcMachine
                        ' rows with the same Machine) throws ArgumentException and lands in the
                        ' outer message box with nothing printed.
                        filesToPrint.Add(sFullFile, fileTarget)

                        ' Convert all filetypes like *.txt, *.doc, *.xls to pdf files
                        If System.IO.Path.GetExtension(sFullFile).ToLower.StartsWith(".xls") Then
                            ' Microsoft Office
                            ExportWorkbookToPdf(sFullFile, fileTarget)
                        ElseIf System.IO.Path.GetExtension(sFullFile).ToLower.StartsWith(".doc") Then
                            ' Microsoft Office: Word saves the document as PDF (wdExportFormatPDF = 17)
                            Dim wordApplication As Object = CreateObject("Word.Application")
                            Try
                                Dim wordDocument As Object = wordApplication.Documents.Open(sFullFile)
                                wordDocument.ExportAsFixedFormat(fileTarget, 17)
                                wordDocument.Close(False)
                            Finally
                                wordApplication.Quit()
                            End Try
                        ElseIf System.IO.Path.GetExtension(sFullFile).ToLower = ".pdf" Then
                            'convert is not allowed
                            System.IO.File.Copy(sFullFile, fileTarget)
                        Else
                            ' Other Types like *.txt, plain text read and write pdf
                            TxtToPdf(sFullFile, fileTarget)
                            ' Add Header to Pdf File
                            PdfHeaderAdd(fileTarget, sFilename)

                        End If

                    Next
                Next

                Me.ProgressBar1.Value += 1
                Me.ProgressBar1.Refresh()

            Next

            If filesToPrint.Count > 0 Then
                ' Try to merge the outputFiles to one merged PDF
                Dim sourceFiles(filesToPrint.Count - 1) As String
                ' Pages are merged in the order of sourceFiles.
                filesToPrint.Values.CopyTo(sourceFiles, 0)
                MergeFiles(outFileName, sourceFiles)
                ' Add Page numbers
                PdfFooterAddPageNumber(outFileName)

                ' either print or show the result
                If mdlMain.pSimulation Then
                    'Debug
                    Dim psi As New ProcessStartInfo() With {
                        .WindowStyle = ProcessWindowStyle.Normal,
                        .FileName = outFileName,
                        .UseShellExecute = True
                    }
                    Diagnostics.Process.Start(psi)
                Else
                    'Print
                    Dim psi As New ProcessStartInfo() With {
                        .Verb = "print",
                        .WindowStyle = ProcessWindowStyle.Normal,
                        .FileName = outFileName,
                        .UseShellExecute = True
                    }
                    Diagnostics.Process.Start(psi)
                End If

            End If

            ' Return to the calling program
            Me.Close()

        Catch ex As Exception
            ' The form stays open after an error because Close is skipped.
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, My.Application.Info.AssemblyName)
        End Try

    End Sub

    Private Function FileVerbExsits(ByVal fileName As String, ByVal searchVerb As String) As Boolean

        If System.IO.File.Exists(fileName) Then
            Dim psi As New System.Diagnostics.ProcessStartInfo(fileName)
            For Each s In psi.Verbs
                If s.ToLower = searchVerb.ToLower Then
                    Return True
                End If
            Next
        End If

        Return False
    End Function

    Private Sub TxtToPdf(txtFile As String, pdfFile As String)

        'Open txtfile
        Using txtFileReader As New System.IO.StreamReader(txtFile, System.Text.Encoding.GetEncoding(1252))

            'Prepare pdfFile
            Dim writer As New PdfWriter(pdfFile)
            Dim pdf As New PdfDocument(writer)
            Dim docText1 As New Document(pdf)
            ' WinAnsi encoding matches the 1252 reader, so each text byte maps to one glyph.
            Dim font As PdfFont = MelneNor.CreateFont("Courier", "Windows-1252", MelneNor.EmbeddingStrategy.PREFER_EMBEDDED)
            docText1.SetFont(font)
            If _PdfFontSize >= 0 Then
                docText1.SetFontSize(_PdfFontSize)
            End If

            Dim strTxtText As String = txtFileReader.ReadToEnd()

            'IText7 moves text lines which begins with space chars to the next line
            'to prevent that, we add a null char at the beginning of the textline
            Dim arrLines As String() = strTxtText.Split(New String() {Environment.NewLine}, StringSplitOptions.None)
            ' Loop the arr, checking each line in turn.
            For i As Integer = 0 To arrLines.Length - 1
                ' Every line gets the prefix, empty ones included. Splitting is on CRLF only, so a
                ' file with bare LF stays one entry and gets a single prefix at its start.
                arrLines(i) = ControlChars.NullChar & arrLines(i)
            Next
            ' Joining with LF makes each source line a line break inside the one Paragraph.
            strTxtText = String.Join(ControlChars.Lf, arrLines)

            Dim PdfText As New Paragraph(strTxtText)

            ' Space between lines. always a distance relative to the baseline of the previous line
            If _PdfLeading >= 0 Then
                PdfText.SetFixedLeading(_PdfLeading)
            End If

            ' Space between lines. always proportional to the standard leading for the current font.
            If _PdfMultipliedLeading >= 0 Then
                ' If both are set, this later call replaces the fixed leading.
                PdfText.SetMultipliedLeading(_PdfMultipliedLeading)
            End If

            docText1.Add(PdfText)
            docText1.Flush()
            writer.Flush()
            ' Closing the PdfDocument writes and closes the target file; the Using block covers
            ' only the text reader.
            pdf.Close()

        End Using

    End Sub

    Private Sub ExportWorkbookToPdf(ByVal workbookPath As String, ByVal outputPath As String)

        If (String.IsNullOrEmpty(workbookPath)) Then Return
        If (String.IsNullOrEmpty(outputPath)) Then Return

        ' Late-bound COM needs Excel installed; if it is not, CreateObject throws into the
        ' caller's Catch.
        Dim excelApplication As Object = CreateObject("Excel.Application")
        excelApplication.ScreenUpdating = False
        excelApplication.DisplayAlerts = False

        ' Open the Workbook:
        Dim excelWorkbook As Object = Nothing
        Try
            excelWorkbook = excelApplication.Workbooks().Open(workbookPath)
        Catch
            excelApplication.Quit()
            Throw
        End Try
        If excelWorkbook Is Nothing Then
            excelApplication.Quit()
            excelApplication = Nothing
            excelWorkbook = Nothing
            Return
        End If

        Try
            ' Save the Workbook to PDF:
            ' xlTypePDF = 0
            excelWorkbook.ExportAsFixedFormat(0, outputPath)

        Finally
            excelApplication.DisplayAlerts = False
            ' False closes without saving changes to the source workbook.
            excelWorkbook.Close(False)
            excelApplication.Quit()
            excelWorkbook = Nothing
            excelApplication = Nothing

        End Try

    End Sub

    Private Sub MergeFiles(ByVal destinationFile As String, ByVal sourceFiles As String())

        Dim destinationWriter As PdfWriter = Nothing
        Try
            destinationWriter = New PdfWriter(destinationFile)
            Dim destinationPdfDocument As New PdfDocument(destinationWriter)
            Dim pdfMerger As New PdfMerger(destinationPdfDocument)

            For Each sourceFileName In sourceFiles
                Dim sourcePdfDocument As New PdfDocument(New PdfReader(sourceFileName))

                Dim numberOfPages As Integer = sourcePdfDocument.GetNumberOfPages()

                ' Closing each source after merging releases its file before the next one is
                ' opened.
                pdfMerger.SetCloseSourceDocuments(True).Merge(sourcePdfDocument, 1, numberOfPages)
            Next

            destinationPdfDocument.Close()
        Catch ex As Exception
            If destinationWriter IsNot Nothing Then destinationWriter.Close()
            Throw ex

        End Try

    End Sub

    ''' <summary>
    ''' Numbers run 1..n across the merged document, not per source file.
    ''' </summary>
    Private Sub PdfFooterAddPageNumber(ByVal pdfFile As String)
        Dim font As PdfFont = MelneNor.CreateFont("Courier", "Windows-1252", MelneNor.EmbeddingStrategy.PREFER_EMBEDDED)

        ' The whole file is read into memory first so the same path can be overwritten at the end
        ' while reader and writer never share it.
        Dim bytes As Byte() = System.IO.File.ReadAllBytes(pdfFile)
        Dim src As IRandomAccessSource = New RandomAccessSourceFactory().CreateSource(bytes)
        Dim baos As New ByteArrayOutputStream()
        Dim props As New ReaderProperties()
        Dim reader As New PdfReader(src, props)
        Dim writer As New PdfWriter(baos)
        Dim pdfDocument As New PdfDocument(reader, writer)
        Dim document As New Document(pdfDocument)

        Dim n As Integer = pdfDocument.GetNumberOfPages()
        For i As Integer = 1 To n
            Dim pag As PdfPage = pdfDocument.GetPage(i)
            Dim pageSize As iText.Kernel.Geom.Rectangle = pag.GetPageSize()
            ' With the default 36 pt margins on A4 (595 × 842): x = 595 − 36 = 559, right-aligned;
            ' y = 0 + 36 / 2 = 18.
            Dim x As Single = (pageSize.GetWidth() - document.GetLeftMargin())
            Dim y As Single = (pageSize.GetBottom() + document.GetBottomMargin() / 2)
            Dim p As New Paragraph(i.ToString)
            p.SetFont(font)
            If _PdfFontSize >= 0 Then
                document.SetFontSize(_PdfFontSize)
            End If

            ' Space between lines. always a distance relative to the baseline of the previous line
            If _PdfLeading >= 0 Then
                p.SetFixedLeading(_PdfLeading)
            End If

            ' Space between lines. always proportional to the standard leading for the current font.
            If _PdfMultipliedLeading >= 0 Then
                p.SetMultipliedLeading(_PdfMultipliedLeading)
            End If

            ' The canvas draws over the existing page content.
            Dim canvas As New Canvas(pag, pageSize)
            canvas.ShowTextAligned(p, x, y, TextAlignment.RIGHT)
            canvas.Flush()
            canvas.Close()
            'Flushes the page and its content stream
            pag.Flush()
        Next
        ' Closing writes the finished PDF into baos, so ToArray must come after this.
        document.Close()
        baos.Flush()
        writer.Flush()
        pdfDocument.Close()

        ' need to write the final result into a file
        System.IO.File.WriteAllBytes(pdfFile, baos.ToArray())

        ' close the open streams
        reader.Close()
        writer.Close()
        baos.Close()

    End Sub

    ''' <summary>
    ''' Stamps the NcFile Filename on every page; called before merging, so only converted text
    ''' files get it.
    ''' </summary>
    Private Sub PdfHeaderAdd(ByVal pdfFile As String, ByVal sHeaderText As String)
        Dim font As PdfFont = MelneNor.CreateFont("Courier", "Windows-1252", MelneNor.EmbeddingStrategy.PREFER_EMBEDDED)

        Dim bytes As Byte() = System.IO.File.ReadAllBytes(pdfFile)
        Dim src As IRandomAccessSource = New RandomAccessSourceFactory().CreateSource(bytes)
        Dim baos As New ByteArrayOutputStream()
        Dim props As New ReaderProperties()
        Dim reader As New PdfReader(src, props)
        Dim writer As New PdfWriter(baos)
        Dim pdfDocument As New PdfDocument(reader, writer)
        Dim document As New Document(pdfDocument)

        Dim n As Int32 = pdfDocument.GetNumberOfPages()
        For i As Integer = 1 To n
            Dim pag As PdfPage = pdfDocument.GetPage(i)
            Dim pageSize As iText.Kernel.Geom.Rectangle = pag.GetPageSize()
            ' A4 example: x = 595 / 2 − 36 = 261.5, center-aligned; y = 842 − 36 = 806.
            Dim x As Single = (pageSize.GetWidth() / 2 - document.GetLeftMargin())
            Dim y As Single = (pageSize.GetHeight() - document.GetTopMargin())
            Dim p As New Paragraph(sHeaderText)
            p.SetFont(font)
            If _PdfFontSize >= 0 Then
                document.SetFontSize(_PdfFontSize)
            End If

            ' Space between lines. always a distance relative to the baseline of the previous line
            If _PdfLeading >= 0 Then
                p.SetFixedLeading(_PdfLeading)
            End If

            ' Space between lines. always proportional to the standard leading for the current font.
            If _PdfMultipliedLeading >= 0 Then
                p.SetMultipliedLeading(_PdfMultipliedLeading)
            End If

            Dim canvas As New Canvas(pag, pageSize)
            canvas.ShowTextAligned(p, x, y, TextAlignment.CENTER)
            canvas.Flush()
            canvas.Close()
            'Flushes the page and its content stream
            pag.Flush()
        Next
        document.Close()
        baos.Flush()
        writer.Flush()
        pdfDocument.Close()

        ' need to write the final result into a file
        System.IO.File.WriteAllBytes(pdfFile, baos.ToArray())

        ' close the open streams
        reader.Close()
        writer.Close()
        baos.Close()

    End Sub

End Class
