' Turns PDF files into plain text, or into a table of positioned text and image rows, and reads
' named field values out of the first page by matching configured rectangles. PdfToTable runs the
' custom extraction strategy on each page. The strategy returns its rows as XML, which is read
' back into a table. Coordinates are then rounded and flipped so Y counts down from the top edge,
' and pages are merged in order. GetPdfParameterDictionary loads the XML settings once per path
' into the shared fields. It picks the first field group whose marker text is found, then collects
' the text lying inside each of that group's named boxes.
Imports System.IO
Imports System.Text
Imports itext.kernel.pdf
Imports itext.forms
Imports System.Data
Imports itext.pdfimage
Imports System.Drawing
Imports System.Drawing.Imaging
Imports itext.kernel.pdf.canvas.parser.listener
Imports System.Windows.Forms
Imports System.Xml

Imports MelneNorSettings.clsGlobal
Imports MelneNorResources.RmLibResources

Public Class LorvotroPdfExtraction
    ''' <summary>
    ''' Settings dataset shared by all callers; it is reloaded only when the requested settings path
    ''' differs from the one last loaded.
    ''' </summary>
    Public Shared _DsPdfExtraction As clsDsPdfExtraction = Nothing
    ''' <summary>
    ''' Path whose contents are held in _DsPdfExtraction. It is reset to empty when the file is
    ''' missing, so the same path is tried again on the next call.
    ''' </summary>
    Public Shared _PdfExtractionFile As String = String.Empty

#Region "Functions"
    ''' <summary>
    ''' Shows the settings dialog modally for the given file; errors go to a message box instead of
    ''' being thrown.
    ''' </summary>
    Public Shared Sub PdfSettings(strPdfExtractionFile As String)
        Try
            Dim dlgFrmPdfSettings As New dlgPdfExtractionSettings(strPdfExtractionFile)
            dlgFrmPdfSettings.ShowDialog()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Builds an empty table with the columns PdfToTable returns when image mode bit 1 is set, with
    ''' captions taken from resources.
    ''' </summary>
    Public Shared Function GetDataTablePdf() As DataTable
        Dim dtPdf As DataTable = CType(MyLocationTextExtractionStrategy.GetDataTable(), DataTable)
        dtPdf.Columns.Add("ImageX", GetType(Image))
        MyLocationTextExtractionStrategy.Localize(dtPdf)
        Return dtPdf
    End Function

    ''' <summary>
    ''' Returns each page's text as one block, using iText's stock location strategy, with line
    ''' feeds widened to CR LF. Reading stops after the page equal to intPageCount; -1, 0 or a count
    ''' above the page total reads every page. On error a message box is shown and an empty string
    ''' is returned.
    ''' </summary>
    Public Shared Function PdfToString(pdfFile As String, intPageCount As Integer) As String
        Try
            Dim PdfText As New StringBuilder()
            Using reader As New PdfReader(pdfFile)
                Using document As New PdfDocument(reader)
                    For Page = 1 To document.GetNumberOfPages
                        Dim strategy As iText.Kernel.Pdf.Canvas.Parser.Listener.LocationTextExtractionStrategy = New iText.Kernel.Pdf.Canvas.Parser.Listener.LocationTextExtractionStrategy()
                        Dim CurrentText As String = iText.Kernel.Pdf.Canvas.Parser.PdfTextExtractor.GetTextFromPage(document.GetPage(Page), strategy)
                        PdfText.AppendLine(CurrentText.Replace(ControlChars.Lf, ControlChars.CrLf))
                        If intPageCount > -1 AndAlso intPageCount = Page Then
                            Exit For
                        End If
                    Next
                    document.Close()
                End Using
                reader.Close()
            End Using
            Return PdfText.ToString()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' intPdfPageCount limits pages as in PdfToString. intPdfImageMode is a bit set: 1 adds an
    ''' ImageX column decoded from the stored image bytes, and 2 renders each page to a bitmap
    ''' stored in dicPdfPageImage under its page number. Errors show a message box and return the
    ''' rows merged so far.
    ''' </summary>
    Public Shared Function PdfToTable(pdfFile As String, intPdfPageCount As Integer, intPdfImageMode As Integer, dicPdfPageImage As Dictionary(Of Integer, Bitmap)) As DataTable
        Dim dtPdfAll As DataTable = CType(MyLocationTextExtractionStrategy.GetDataTable(), DataTable)
        Try
            Dim pdfimgconv As PdfToImageConverter = Nothing
            ' An existing dictionary is emptied first, so adding page 1 onward cannot hit a
            ' duplicate key.
            If (intPdfImageMode And 2) = 2 Then
                pdfimgconv = New PdfToImageConverter()
                If dicPdfPageImage Is Nothing Then
                    dicPdfPageImage = New Dictionary(Of Integer, Bitmap)
                Else
                    dicPdfPageImage.Clear()
                End If
            End If

            Using reader As New PdfReader(pdfFile)
                Using document As New PdfDocument(reader)
                    For Page = 1 To document.GetNumberOfPages
                        ' A fresh strategy per page keeps its chunk lists and page number for this
                        ' page only.
                        Dim strategy As New MyLocationTextExtractionStrategy(Page)
                        Dim curPage As PdfPage = document.GetPage(Page)
                        Dim sizR As iText.Kernel.Geom.Rectangle = curPage.GetPageSize()
                        ' The strategy returns its rows serialised as XML, not readable text;
                        ' DsFromString parses them back into a table with the same schema.
                        Dim CurrentText As String = iText.Kernel.Pdf.Canvas.Parser.PdfTextExtractor.GetTextFromPage(curPage, strategy)
                        Dim dtPdfPage As DataTable = CType(MyLocationTextExtractionStrategy.GetDataTable(), DataTable)
                        MyLocationTextExtractionStrategy.DsFromString(dtPdfPage, CurrentText)

                        For Each drv As DataRow In dtPdfPage.Rows
                            drv("X") = Math.Round(drv("X"), 0)
                            ' PDF Y grows upward from the bottom, so subtracting from the page
                            ' height makes Y the distance from the top. Example: on a page 842
                            ' high, a baseline at 700 becomes 142.
                            drv("Y") = Math.Round(sizR.GetHeight - drv("Y"), 0)                 'Höhe
                            drv("Width") = Math.Round(drv("Width"), 0)
                            drv("Height") = Math.Round(drv("Height"), 0)

                            ' Image rows start at their lower left corner, so after the flip their
                            ' height is taken off to reach the top edge. Example: a bottom at 100
                            ' with height 50 on an 842 page gives 742, then 692. Text rows keep
                            ' the baseline.
                            If Not ((drv("Image") Is DBNull.Value) OrElse (drv("Image").ToString.Length = 0)) Then
                                drv("Y") = drv("Y") - drv("Height")             'Abstand zur Bildoberkante
                            End If
                        Next
                        dtPdfPage.AcceptChanges()
                        ' After the flip, ascending Y orders rows top to bottom, then left to
                        ' right.
                        dtPdfPage.DefaultView.Sort = "Page, Y, X"

                        ' Merge matches rows on the Page, X, Y primary key; each page has its own
                        ' page number, so rows from different pages stay separate.
                        dtPdfAll.Merge(dtPdfPage.DefaultView.ToTable())

                        If (intPdfImageMode And 2) = 2 Then
                            Dim bmp As Bitmap = pdfimgconv.ConvertToBitmap(curPage)
                            ' The rendered bitmap is copied at the page width and height in points
                            ' and the original is disposed, so the dictionary holds only the
                            ' copies.
                            dicPdfPageImage.Add(Page, New Bitmap(bmp, New Size(CInt(curPage.GetPageSize.GetWidth()), CInt(curPage.GetPageSize.GetHeight()))))
                            bmp.Dispose()
                        End If

                        If intPdfPageCount > -1 AndAlso intPdfPageCount = Page Then
                            Exit For
                        End If
                    Next
                    document.Close()
                End Using
                reader.Close()
            End Using

            ' ImageConverter turns the stored encoded bytes into Image objects for display.
            If (intPdfImageMode And 1) = 1 Then
                Dim drv As DataRow = Nothing
                Dim conv1 As New ImageConverter()
                dtPdfAll.Columns.Add("ImageX", GetType(Image))
                For Each drv In dtPdfAll.Rows
                    If Not ((drv("Image") Is DBNull.Value) OrElse (drv("Image").ToString.Length = 0)) Then
                        drv("ImageX") = conv1.ConvertFrom(drv("Image"))
                    End If
                Next
                dtPdfAll.AcceptChanges()
            End If

            Return dtPdfAll
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return dtPdfAll
        End Try
    End Function
#End Region

#Region "Pdf Extraction"
    ''' <summary>
    ''' The settings XML is read only when pdfExtractionFile differs from the path last loaded.
    ''' Repeated calls with the same path reuse the cached dataset without touching the file.
    ''' </summary>
    Public Shared Function GetPdfParameterDictionary(pdfFile As String, intPageCount As Integer, pdfExtractionFile As String) As Dictionary(Of String, String)
        Dim DicPdfParameter As New Dictionary(Of String, String)
        Try
            'Pdf Parametrierung absichern
            If _DsPdfExtraction Is Nothing Then _DsPdfExtraction = New clsDsPdfExtraction
            If _PdfExtractionFile <> pdfExtractionFile Then
                _DsPdfExtraction.Clear()
                _PdfExtractionFile = String.Empty
                If System.IO.File.Exists(pdfExtractionFile) = True Then
                    _DsPdfExtraction.ReadXml(pdfExtractionFile)
                    _PdfExtractionFile = pdfExtractionFile
                End If
                _DsPdfExtraction.AcceptChanges()
            End If

            DicPdfParameter = GetPdfParameterDictionary(pdfFile, intPageCount, _DsPdfExtraction)
            Return DicPdfParameter
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return DicPdfParameter
        End Try
    End Function

    ''' <summary>
    ''' Works in two passes. The first pass finds the first field group in table 0 where any child
    ''' marker row (via relation 0) has a text row inside its box containing the marker value. The
    ''' second pass takes each row of table 2 with that group's Id as a named box and joins all text
    ''' rows inside it under that name. If no group matches, the dictionary stays empty.
    ''' </summary>
    Public Shared Function GetPdfParameterDictionary(pdfFile As String, intPageCount As Integer, ByRef dsPdfExtraction As clsDsPdfExtraction) As Dictionary(Of String, String)
        Dim DicPdfParameter As New Dictionary(Of String, String)
        Try
            'Alle Parameter(Text) aus der PDF-Datei lesen
            Dim dtPdf = PdfToTable(pdfFile, 1, 0, Nothing)
            Dim strKey As String = String.Empty  'Suchbegriffe der xml-Datei

            Dim drvs As DataRow() = Nothing
            For Each drvFieldGroup As DataRow In dsPdfExtraction.Tables(0).Rows
                strKey = String.Empty
                Dim drPdfFieldRegexs As DataRow() = drvFieldGroup.GetChildRows(dsPdfExtraction.Relations(0))
                For Each drPdfFields As DataRow In drPdfFieldRegexs
                    ' Example box test: a marker with x 100, y 50, w 200 and h 20 matches text
                    ' rows with X from 100 to 300 and Y from 50 to 70 whose Text contains the
                    ' value. Single quotes are doubled for the filter syntax, and image rows are
                    ' excluded.
                    drvs = dtPdf.Select(String.Format("X >= {0} AND Y >= {1} AND X <= {2} AND Y <= {3} AND Text like '%{4}%' AND Image IS NULL",
                                        drPdfFields("x"), drPdfFields("y"), drPdfFields("x") + drPdfFields("w"), drPdfFields("y") + drPdfFields("h"), drPdfFields("value").ToString.Replace("'", "''")))
                    If drvs.Count > 0 Then
                        strKey = drvFieldGroup("Id").ToString
                        Exit For
                    Else
                        strKey = String.Empty
                    End If
                Next
                ' Stops at the first group that matched, so group order in the settings decides
                ' when several groups match.
                If strKey.Length > 0 Then Exit For
            Next
            If strKey.Length > 0 Then
                Dim drvFieldRegexs As DataRow() = dsPdfExtraction.Tables(2).Select(String.Format("Id = '{0}'", strKey.Replace("'", "''")))
                For Each drPdfFields As DataRow In drvFieldRegexs
                    drvs = dtPdf.Select(String.Format("X >= {0} AND Y >= {1} AND X <= {2} AND Y <= {3} AND Image IS NULL",
                                        drPdfFields("x"), drPdfFields("y"), drPdfFields("x") + drPdfFields("w"), drPdfFields("y") + drPdfFields("h")))
                    If drvs.Count > 0 Then
                        ' Several text runs inside one box are joined under the same field name.
                        For Each dr In drvs
                            DicAddItemStr(DicPdfParameter, drPdfFields("Name").ToString, dr("Text").ToString.Trim)
                        Next
                    End If
                Next
            End If
            Return DicPdfParameter
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return DicPdfParameter
        End Try
    End Function

    ''' <summary>
    ''' Appends to an existing key with one space, or replaces the value if it is empty. Example:
    ''' adding "Main" then "Street" under one key yields "Main Street".
    ''' </summary>
    Private Shared Sub DicAddItemStr(ByRef d As Dictionary(Of String, String), key As String, value As String)
        If d.ContainsKey(key) Then
            If d(key).Length = 0 Then
                d(key) = value
            Else
                d(key) += " " + value
            End If
        Else
            d.Add(key, value)
        End If
    End Sub
#End Region
End Class
