Imports System.IO
Imports CamToolingSheetPrint
Imports UglyToad.PdfPig

''' <summary>CamToolingSheetPrint (024): the records' NC files as one PDF with numbered pages.</summary>
Public Class CamToolingSheetPrintTests
    Implements IDisposable

    ''' <summary>
    ''' The folder is created when the field is initialised, before any test runs.
    ''' </summary>
    Private ReadOnly _Dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "CamToolingSheetPrintTests_" & Guid.NewGuid.ToString("N"))).FullName
    ''' <summary>
    ''' PATH as it stood when the test began; Dispose puts it back, so any change made during a
    ''' print ends with the test.
    ''' </summary>
    Private ReadOnly _Path As String = Environment.GetEnvironmentVariable("PATH")

    Public Sub Dispose() Implements IDisposable.Dispose
        Environment.SetEnvironmentVariable("PATH", _Path)
        Directory.Delete(_Dir, True)
    End Sub

    <Fact>
    Public Sub TwoTextFilesAreMergedIntoOneNumberedPdf()
        File.WriteAllText(Path.Combine(_Dir, "A.nc"), "O1000 (PART A)" & vbCrLf & "  G0 X0 Y0" & vbCrLf & "M30")
        ' A has 3 lines and B 80, so the expected 3 pages are one for A and two for B, with N80 on
        ' page 3.
        File.WriteAllLines(Path.Combine(_Dir, "B.nc"), Enumerable.Range(1, 80).Select(Function(i) "N" & i & " G1 X" & i))
        RunPrint("nc", "A.nc", "B.nc")

        ' Both tests read the merged PDF from one fixed path in the temp folder.
        Dim strPdf As String = Path.Combine(Path.GetTempPath(), "CamToolingSheetPrint", "CamToolingSheetPrint.pdf")
        Using pdf As PdfDocument = PdfDocument.Open(strPdf)
            ' Each page carries its record's filename, P1 on page 1 and P2 on page 3, and page 3
            ' ends with its number.
            Assert.Equal(3, pdf.NumberOfPages)
            Assert.Contains("O1000 (PART A)", pdf.GetPage(1).Text)
            Assert.Contains("P1", pdf.GetPage(1).Text)
            Assert.Contains("N80 G1 X80", pdf.GetPage(3).Text)
            Assert.Contains("P2", pdf.GetPage(3).Text)
            Assert.EndsWith("3", pdf.GetPage(3).Text)
        End Using
    End Sub

    ''' <summary>The machines' NC files are Word documents: Word's PDF of each is in the merged PDF.</summary>
    <Fact>
    Public Sub WordDocumentsAreConvertedIntoTheMergedPdf()
        For Each v In {({"A.docx", "SETUP SHEET A"}), ({"B.docx", "SETUP SHEET B"})}
            ' Each document is one paragraph of text, so each is expected to fill exactly one page
            ' of the merged PDF.
            Using doc = DocumentFormat.OpenXml.Packaging.WordprocessingDocument.Create(Path.Combine(_Dir, v(0)), DocumentFormat.OpenXml.WordprocessingDocumentType.Document)
                doc.AddMainDocumentPart().Document = New DocumentFormat.OpenXml.Wordprocessing.Document(New DocumentFormat.OpenXml.Wordprocessing.Body(
                    New DocumentFormat.OpenXml.Wordprocessing.Paragraph(New DocumentFormat.OpenXml.Wordprocessing.Run(New DocumentFormat.OpenXml.Wordprocessing.Text(v(1))))))
            End Using
        Next
        RunPrint("docx", "A.docx", "B.docx")

        Using pdf As PdfDocument = PdfDocument.Open(Path.Combine(Path.GetTempPath(), "CamToolingSheetPrint", "CamToolingSheetPrint.pdf"))
            Assert.Equal(2, pdf.NumberOfPages)
            Assert.Contains("SETUP SHEET A", pdf.GetPage(1).Text)
            Assert.Contains("SETUP SHEET B", pdf.GetPage(2).Text)
        End Using
    End Sub

    ''' <summary>
    ''' The records P1 and P2 of the machine Laser, whose NC files (NcFileExtension strExt) are strFile1 and strFile2 in
    ''' the test's folder, printed with /simulation.
    ''' </summary>
    Private Sub RunPrint(ByVal strExt As String, ByVal strFile1 As String, ByVal strFile2 As String)
        Dim strXml As String = Path.Combine(_Dir, "CamInfo.xml")
        ' Two records of machine Laser whose NC files use the extension strExt, with
        ' SetFileExtension set to pdf.
        Dim xml As New XElement("CamInfo",
            New XElement("NcData", New XElement("Filename", "P1"), New XElement("Machine", "Laser")),
            New XElement("NcData", New XElement("Filename", "P2"), New XElement("Machine", "Laser")),
            New XElement("NcMachine", New XElement("Machine", "Laser"), New XElement("NcFileExtension", strExt), New XElement("SetFileExtension", "pdf")))
        For Each v In {({"P1", strFile1}), ({"P2", strFile2})}
            ' One current file of type 1 for each record (-1 is True as a number), its FullFile in
            ' the test folder.
            xml.Add(New XElement("NcFile", New XElement("Filename", v(0)), New XElement("FileType", 1), New XElement("IsCurrent", -1), New XElement("FullFile", Path.Combine(_Dir, v(1)))))
        Next
        xml.Save(strXml)
        ' The query dialog is answered with "NC-Datei". Without a PDF viewer here the shell's open
        ' ends in the program's message; that one is closed, then the window.
        Dim tmr As New Timer With {.Interval = 100}
        ' The copy made by ToList lets forms be closed while the loop runs; every form other than
        ' dlgQyr and dlgPrint is closed, and dlgPrint after it, which ends ShowDialog.
        AddHandler tmr.Tick, Sub()
                                 For Each frm As Form In Application.OpenForms.Cast(Of Form).ToList()
                                     If TypeOf frm Is dlgQyr Then
                                         frm.DialogResult = DialogResult.Yes
                                     ElseIf Not TypeOf frm Is dlgPrint Then
                                         frm.Close()
                                         Application.OpenForms.OfType(Of dlgPrint).First().Close()
                                     End If
                                 Next
                             End Sub
        tmr.Start()
        ' /simulation (mdlMain is the program's Friend module).
        GetType(dlgPrint).Assembly.GetType("CamToolingSheetPrint.mdlMain").GetField("pSimulation").SetValue(Nothing, True)
        Using dlg As New dlgPrint(strXml)
            dlg.ShowDialog()
        End Using
        ' Disposed only after the dialog has returned, so the timer keeps answering prompts for
        ' the whole print.
        tmr.Dispose()
    End Sub

End Class
