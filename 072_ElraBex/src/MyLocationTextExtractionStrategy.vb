' Collects text and image placements while iText parses one PDF page and hands them back as
' DataTable rows serialised to XML. EventOccurred stores each text chunk's baseline rectangle, and
' each image's bytes and rectangle, in two lists in content stream order. GetResultantText joins
' neighbouring text chunks into runs, adds the images, sorts the rows top to bottom and returns
' the table as XML. Shared helpers define the row schema, convert tables to and from XML, and
' localise column captions.
Imports System.IO
Imports System.Text
Imports itext.kernel.pdf
Imports System.Data
Imports System.Drawing
Imports System.Drawing.Imaging
Imports itext.kernel.pdf.canvas.parser.listener
Imports System.Windows.Forms
Imports MelneNorSettings
Imports MelneNorResources.RmLibResources
Imports ElraBex.LorvotroPdfExtraction

Public Class MyLocationTextExtractionStrategy
    Implements ITextExtractionStrategy

    ''' <summary>
    ''' Page number written into the Page column of every row.
    ''' </summary>
    Private _IPage As Integer = 0
    Private _LstTextChunk As List(Of MyTextChunk) = New List(Of MyTextChunk)()
    Private _LstImageChunk As List(Of MyImageChunk) = New List(Of MyImageChunk)()

    Public Sub New(intPage As Integer)
        _IPage = intPage
    End Sub

    Public Sub EventOccurred(ByVal data As iText.Kernel.Pdf.Canvas.Parser.Data.IEventData, type As iText.Kernel.Pdf.Canvas.Parser.EventType) Implements ITextExtractionStrategy.EventOccurred
        Select Case type
            Case iText.Kernel.Pdf.Canvas.Parser.EventType.RENDER_IMAGE
                Try
                    Dim renderInfo = CType(data, iText.Kernel.Pdf.Canvas.Parser.Data.ImageRenderInfo)
                    Dim pdfImage As iText.Kernel.Pdf.Xobject.PdfImageXObject = renderInfo.GetImage()
                    Dim ctm As iText.Kernel.Geom.Matrix = renderInfo.GetImageCtm
                    Dim filename As String = String.Empty
                    If pdfImage Is Nothing Then Exit Sub
                    Dim imagebytes As Byte() = Nothing
                    Try
                        ' If fetching the bytes throws, imagebytes stays Nothing and the image is
                        ' not recorded.
                        imagebytes = pdfImage.GetImageBytes(True)
                        Dim img As iText.IO.Image.ImageData = iText.IO.Image.ImageDataFactory.Create(imagebytes)
                        Select Case img.GetOriginalType()
                            Case iText.IO.Image.ImageType.BMP, iText.IO.Image.ImageType.GIF, iText.IO.Image.ImageType.JPEG, iText.IO.Image.ImageType.PNG, iText.IO.Image.ImageType.TIFF, iText.IO.Image.ImageType.JPEG2000
                            Case iText.IO.Image.ImageType.JBIG2, iText.IO.Image.ImageType.PS, iText.IO.Image.ImageType.WMF

                            Case Else
                        End Select

                    Catch ex As Exception

                    End Try
                    If Not imagebytes Is Nothing = True Then
                        ' Width is the horizontal scale of the image matrix, which is the drawn
                        ' width for an unrotated image. Height keeps the pixel aspect ratio: a 200
                        ' by 100 pixel image drawn 300 wide gets height 150.
                        Dim width As Single = renderInfo.GetImageCtm().Get(iText.Kernel.Geom.Matrix.I11)
                        Dim height As Single = (pdfImage.GetHeight() / pdfImage.GetWidth()) * width
                        ' The start point is the image origin in page space, which is the lower
                        ' left corner when the image is unrotated.
                        Dim rect As iText.Kernel.Geom.Rectangle = New iText.Kernel.Geom.Rectangle(renderInfo.GetStartPoint().Get(0), renderInfo.GetStartPoint().Get(1), width, height)
                        ' Name holds the file extension iText identifies for the image, and it
                        ' ends up in the Text column.
                        Dim imagechunk As MyImageChunk = New MyImageChunk(imagebytes, rect, pdfImage.IdentifyImageFileExtension)
                        _LstImageChunk.Add(imagechunk)
                    End If
                Catch ex As Exception
                End Try
            Case iText.Kernel.Pdf.Canvas.Parser.EventType.RENDER_TEXT
                Dim renderInfo = CType(data, iText.Kernel.Pdf.Canvas.Parser.Data.TextRenderInfo)
                Dim baseline As iText.Kernel.Geom.LineSegment = renderInfo.GetBaseline()
                ' A non-zero rise (superscript or subscript) is undone by moving the baseline down
                ' by the rise, so raised text lines up with the rest of its line.
                If renderInfo.GetRise() <> 0 Then

                    Dim riser As iText.Kernel.Geom.Matrix = New iText.Kernel.Geom.Matrix(0, -renderInfo.GetRise())
                    baseline = baseline.TransformBy(riser)
                End If

                ' Width and height are the baseline's deltas, so horizontal text gets height 0.
                ' Example: a baseline from (72, 700) to (150, 700) gives X 72, Y 700, width 78 and
                ' height 0.
                Dim rect As iText.Kernel.Geom.Rectangle = New iText.Kernel.Geom.Rectangle(baseline.GetStartPoint().Get(0), baseline.GetStartPoint().Get(1), baseline.GetEndPoint().Get(0) - baseline.GetStartPoint().Get(0), baseline.GetEndPoint().Get(1) - baseline.GetStartPoint().Get(1))
                Dim textChunk As New MyTextChunk(renderInfo.GetText(), rect, renderInfo.GetSingleSpaceWidth())

                Dim fnt = renderInfo.GetFont
                Dim strFont = ""
                If (Not fnt Is Nothing) Then
                    If (Not fnt.GetFontProgram() Is Nothing) Then
                        If (Not fnt.GetFontProgram().GetFontNames() Is Nothing) Then
                            strFont = fnt.GetFontProgram().GetFontNames().GetFontName()
                        End If
                    End If
                End If

                Dim fntSize = renderInfo.GetFontSize()
                _LstTextChunk.Add(textChunk)
            Case iText.Kernel.Pdf.Canvas.Parser.EventType.BEGIN_TEXT
            Case iText.Kernel.Pdf.Canvas.Parser.EventType.END_TEXT
            Case Else
        End Select
    End Sub

    Public Function GetResultantText() As String Implements ITextExtractionStrategy.GetResultantText
        ' A chunk joins the current run only if its rounded Y is strictly within the tolerance of
        ' the previous chunk's Y. Its X must also be within the tolerance of the previous chunk's
        ' rounded end.
        Dim tolerance As Single = 2
        Dim lastX As Single = 0
        Dim tmpY As Single = 0
        Dim strBuilder As New StringBuilder
        Dim tmpRect As New iText.Kernel.Geom.Rectangle(0, 0, 0, 0)

        Dim dtPageItem As DataTable = GetDataTable()
        ' Chunks are walked in the order iText reported them, unsorted, so a run grows only while
        ' the content stream draws adjacent pieces one after another.
        For Each textChunk As MyTextChunk In _LstTextChunk
            Dim x As Single = CSng(Math.Round((CDbl(textChunk.Rect.GetX())), 0))
            Dim y As Single = CSng(Math.Round((CDbl(textChunk.Rect.GetY())), 0))

            If (tmpY - tolerance < y) And (y < tmpY + tolerance) Then 'Y-Achse gleich
                If (lastX - tolerance < x) And (x < lastX + tolerance) Then  'X-Achse gleich
                    ' Example: a chunk at X 100.4, Y 700.2 and width 20 sets lastX to 120. The
                    ' next chunk at X 120.3, Y 700 rounds to 120, which lies between 118 and 122,
                    ' so its text joins the same run.
                    strBuilder.Append(textChunk.Text)
                Else    'Textbeginn X-Achse
                    ' Page, X and Y form the primary key, so a second row at the same position
                    ' is skipped.
                    AddPageRow(dtPageItem, {_IPage, tmpRect.GetX(), tmpRect.GetY(), tmpRect.GetWidth(), tmpRect.GetHeight(), strBuilder.ToString(), DBNull.Value})
                    ' A run's row takes the rectangle of its first chunk only, so the stored width
                    ' is that chunk's width, not the whole run's.
                    tmpRect = New iText.Kernel.Geom.Rectangle(textChunk.Rect)
                    strBuilder.Clear()
                    strBuilder.Append(textChunk.Text)
                End If
            Else  'Y-Achse verschieden
                ' The builder is empty only before the first run, so nothing is written in that
                ' case.
                If strBuilder.Length = 0 Then
                    tmpRect = New iText.Kernel.Geom.Rectangle(textChunk.Rect)
                    strBuilder.Clear()
                    strBuilder.Append(textChunk.Text)
                Else
                    AddPageRow(dtPageItem, {_IPage, tmpRect.GetX(), tmpRect.GetY(), tmpRect.GetWidth(), tmpRect.GetHeight(), strBuilder.ToString(), DBNull.Value})
                    tmpRect = New iText.Kernel.Geom.Rectangle(textChunk.Rect)
                    strBuilder.Clear()
                    strBuilder.Append(textChunk.Text)
                End If
            End If

            tmpY = y
            ' The run end used for the next X comparison is the rounded chunk start plus the chunk
            ' width.
            lastX = CSng(Math.Round((CDbl(x + textChunk.Rect.GetWidth())), 0))
        Next
        ' Writes the last run; with no text chunks at all, this writes one empty-text row at 0, 0.
        AddPageRow(dtPageItem, {_IPage, tmpRect.GetX(), tmpRect.GetY(), tmpRect.GetWidth(), tmpRect.GetHeight(), strBuilder.ToString(), DBNull.Value})

        For Each imgchunk As MyImageChunk In _LstImageChunk
            ' Image rows carry the file extension in Text and the raw bytes in Image.
            dtPageItem.Rows.Add({_IPage, imgchunk.Rect.GetX(), imgchunk.Rect.GetY(), imgchunk.Rect.GetWidth(), imgchunk.Rect.GetHeight(), imgchunk.Name, imgchunk.imageByte})
        Next

        ' PDF Y grows upward, so descending Y lists rows from top to bottom, then left to right.
        dtPageItem.DefaultView.Sort = "Page ASC, Y DESC, X ASC"
        Dim dtDefault As DataTable = dtPageItem.DefaultView.ToTable

        ' ITextExtractionStrategy must return a string, so the table travels as XML and PdfToTable
        ' parses it back with DsFromString.
        Return DsToString(dtDefault)
    End Function

    Private Shared Sub AddPageRow(dt As DataTable, values As Object())
        Try
            dt.Rows.Add(values)
        Catch ex As ConstraintException
        End Try
    End Sub

    ''' <summary>
    ''' IgnoreSchema writes only the row data, so the reader must supply a table with matching
    ''' columns and the name Item. Byte arrays are written as base64 text.
    ''' </summary>
    Public Shared Function DsToString(ByRef dt As DataTable) As String
        Dim strXmlData As String = ""
        Using sw As New StringWriter
            dt.WriteXml(sw, XmlWriteMode.IgnoreSchema)
            strXmlData = sw.ToString
        End Using
        Return strXmlData
    End Function

    Public Shared Sub DsFromString(ByRef dt As DataTable, ByRef xmlData As String)
        ' The table is cleared first, so null or empty XML yields an empty table. Read errors are
        ' swallowed, leaving the table empty or partly filled.
        dt.Clear()

        If xmlData Is Nothing OrElse xmlData.Length = 0 Then
            Exit Sub
        End If

        Try
            Using reader As New StringReader(xmlData)
                dt.ReadXml(reader)
            End Using
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Writes every raw chunk without joining runs; text rows give six values, so their Image
    ''' column stays null.
    ''' </summary>
    Public Sub GetResultantDataTable(ByRef dt As DataTable)
        Dim iRow As Integer = dt.Rows.Count
        For Each textChunk As MyTextChunk In _LstTextChunk
            iRow = 1
            dt.Rows.Add({iRow, textChunk.Rect.GetX(), textChunk.Rect.GetY(), textChunk.Rect.GetWidth(), textChunk.Rect.GetHeight(), textChunk.Text})
        Next

        For Each imgChunk As MyImageChunk In _LstImageChunk
            iRow = 1
            dt.Rows.Add({iRow, imgChunk.Rect.GetX(), imgChunk.Rect.GetY(), imgChunk.Rect.GetWidth(), imgChunk.Rect.GetHeight(), imgChunk.Name, imgChunk.imageByte})
        Next
    End Sub

#Region "Shared "
    Public Function GetSupportedEvents() As ICollection(Of iText.Kernel.Pdf.Canvas.Parser.EventType) Implements ITextExtractionStrategy.GetSupportedEvents
        ' Returning Nothing tells iText to deliver every event type to EventOccurred.
        Return Nothing
    End Function

    ''' <summary>
    ''' Row schema shared by the strategy and the extraction class. Page, X and Y form the primary
    ''' key, so a second row at the same position on a page is rejected. The table is returned as
    ''' Object, so callers cast it.
    ''' </summary>
    Public Shared Function GetDataTable() As Object
        Dim dtc As New DataTable("Item")

        With dtc
            .Columns.Add("Page", GetType(Single))
            .Columns.Add("X", GetType(Single))
            .Columns.Add("Y", GetType(Single))
            .Columns.Add("Width", GetType(Single))
            .Columns.Add("Height", GetType(Single))
            .Columns.Add("Text", GetType(String))
            .Columns.Add("Image", GetType(Byte()))

            .PrimaryKey = {.Columns("Page"), .Columns("X"), .Columns("Y")}
        End With

        Return dtc
    End Function

    Public Shared Sub Localize(ByRef dt As DataTable)
        Try
            For Each col As DataColumn In dt.Columns
                ' Example key: column X of table Item looks up
                ' DataSet_Pdf_Table_Item_Column_X_Caption; an empty result leaves the caption
                ' unchanged.
                Dim strCaption As String = clsGlobal.RmI.GetString(String.Format("DataSet_{0}_Table_{1}_Column_{2}_Caption", "Pdf", dt.TableName, col.ColumnName), "")
                If strCaption.Length > 0 Then
                    col.Caption = strCaption
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "Helper classes"
    ''' <summary>
    ''' Text piece with the baseline rectangle built in EventOccurred.
    ''' </summary>
    Friend Class MyTextChunk
        Public Property Text As String
        Public Property Rect As iText.Kernel.Geom.Rectangle
        Public Property SingleSpaceWidth As Single

        Public Sub New(ByVal s As String, ByVal r As iText.Kernel.Geom.Rectangle, ByVal w As Single)
            Text = s
            Rect = r
            SingleSpaceWidth = w
        End Sub
    End Class

    ''' <summary>
    ''' Image bytes with their placement rectangle and file extension.
    ''' </summary>
    Friend Class MyImageChunk
        Public Property imageByte As Byte()
        Public Property Rect As iText.Kernel.Geom.Rectangle
        Public Property Name As String

        Public Sub New(ByVal b As Byte(), ByVal r As iText.Kernel.Geom.Rectangle, ByVal n As String)
            imageByte = b
            Rect = r
            Name = n
        End Sub
    End Class
#End Region
End Class
