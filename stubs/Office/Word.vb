' Stand-in for Microsoft Word, the host program that the programs reach by CreateObject/GetObject("Word.Application")
' (found by its ProgId like the Excel stand-in). No Word runs: a document is a copy of its file or template held open
' by DocumentFormat.OpenXml and written on SaveAs; bookmarks, the results of fields, REF fields and inline pictures are
' the document's own Open XML elements. Printing has no printer here: PrintOut does nothing.
Imports System.IO
Imports System.Runtime.InteropServices
Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging
Imports W = DocumentFormat.OpenXml.Wordprocessing
Imports DW = DocumentFormat.OpenXml.Drawing.Wordprocessing
Imports A = DocumentFormat.OpenXml.Drawing
Imports PIC = DocumentFormat.OpenXml.Drawing.Pictures

Namespace Word

  <ProgId("Word.Application")>
  Public Class Application
    Public ReadOnly Property Documents As New Documents(Me)
    Private _Visible As Boolean

    ''' <summary>A visible Word stays open for the user with the documents, who saves them. No Word runs on here after the
    ''' program: the documents still open that have a file are written back to it when the program ends.</summary>
    Public Property Visible As Boolean
      Get
        Return _Visible
      End Get
      Set(value As Boolean)
        If value AndAlso Not _Visible Then AddHandler AppDomain.CurrentDomain.ProcessExit, Sub() Array.ForEach(Documents.List.Where(Function(d) d.FullName IsNot Nothing).ToArray, Sub(d) d.SaveAs(d.FullName))
        _Visible = value
      End Set
    End Property
    Public Property WindowState As Integer
    Public Property ActivePrinter As String = ""
    Public ReadOnly Property Version As String = "16.0"
    Public ReadOnly Property Caption As String = "Microsoft Word"
    ''' <summary>
    ''' FileDialogType is ignored, so every type gives the open dialog; Word gives a Save As dialog
    ''' for 2 and a folder picker for 4.
    ''' </summary>
    Public Function FileDialog(FileDialogType As Integer) As Office.FileDialog
      Return New Office.FileDialog
    End Function

    ''' <summary>The global templates: Normal's, in the user's template folder.</summary>
    Public ReadOnly Property Templates As New List(Of Template) From {Nothing, New Template}

    Public Sub Activate()
    End Sub

    Public Function CentimetersToPoints(Centimeters As Single) As Single
      Return Centimeters * 72 / 2.54F
    End Function

    ''' <summary>The folder of file dialogs: there are none here.</summary>
    Public Sub ChangeFileOpenDirectory(Path As String)
    End Sub

    ''' <summary>
    ''' Quit takes no SaveChanges argument here and closes every document without saving; Word by
    ''' default asks whether to save changed documents.
    ''' </summary>
    Public Sub Quit()
      For Each d In Documents.List.ToArray
        d.Close(False)
      Next
    End Sub
  End Class

  Public Class Template
    Public ReadOnly Property Path As String
      Get
        Return Directory.CreateDirectory(IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Microsoft", "Templates")).FullName
      End Get
    End Property
  End Class

  Public Class Documents
    Implements IEnumerable
    Private ReadOnly _App As Application
    Friend ReadOnly List As New List(Of Document)

    Public Sub New(app As Application)
      _App = app
    End Sub

    Public ReadOnly Property Count As Integer
      Get
        Return List.Count
      End Get
    End Property

    ''' <summary>A new document from the template (the template file stays as it is); it is named DocumentN until saved.</summary>
    Public Function Add(Optional Template As Object = Nothing) As Document
      ' With no template, the new document is one empty paragraph, not based on Normal. N is the
      ' open count plus one, so after a close a name can recur, which Word avoids.
      Return Load(If(String.IsNullOrEmpty(CStr(Template)), Nothing, CStr(Template)), Nothing, $"Document{List.Count + 1}")
    End Function

    Public Function Open(FileName As Object) As Document
      Return Load(CStr(FileName), CStr(FileName), Path.GetFileName(CStr(FileName)))
    End Function

    Private Function Load(file As String, fullName As String, name As String) As Document
      Dim ms As New MemoryStream
      If file Is Nothing Then
        Using w = WordprocessingDocument.Create(ms, WordprocessingDocumentType.Document)
          w.AddMainDocumentPart().Document = New W.Document(New W.Body(New W.Paragraph))
        End Using
      Else
        Dim b = IO.File.ReadAllBytes(file)
        ms.Write(b, 0, b.Length)
      End If
      Dim x = WordprocessingDocument.Open(ms, True)
      Dim macro = x.DocumentType = WordprocessingDocumentType.MacroEnabledDocument OrElse x.DocumentType = WordprocessingDocumentType.MacroEnabledTemplate
      If x.DocumentType = WordprocessingDocumentType.Template Then x.ChangeDocumentType(WordprocessingDocumentType.Document)
      If x.DocumentType = WordprocessingDocumentType.MacroEnabledTemplate Then x.ChangeDocumentType(WordprocessingDocumentType.MacroEnabledDocument)
      Dim d As New Document(_App, ms, x, fullName, name, macro)
      List.Add(d)
      Return d
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
      Return List.ToArray.GetEnumerator
    End Function
  End Class

  Public Class Document
    Private ReadOnly _App As Application
    Private ReadOnly _Stream As MemoryStream
    Friend ReadOnly X As WordprocessingDocument
    Public Property FullName As String
    Public Property Name As String
    Public ReadOnly Property HasVBProject As Boolean
    Public ReadOnly Property Windows As New List(Of Window) From {Nothing, New Window}

    Friend Sub New(app As Application, ms As MemoryStream, x As WordprocessingDocument, fullName As String, name As String, macro As Boolean)
      _App = app
      _Stream = ms
      Me.X = x
      Me.FullName = fullName
      Me.Name = name
      HasVBProject = macro AndAlso x.MainDocumentPart.VbaProjectPart IsNot Nothing
    End Sub

    Friend ReadOnly Property Body As W.Body
      Get
        Return X.MainDocumentPart.Document.Body
      End Get
    End Property

    ''' <summary>12 (docx), 13 (docm).</summary>
    Public ReadOnly Property SaveFormat As Integer
      Get
        Return If(X.DocumentType = WordprocessingDocumentType.MacroEnabledDocument, 13, 12)
      End Get
    End Property

    Public ReadOnly Property Bookmarks As New Bookmarks(Me)
    Public ReadOnly Property InlineShapes As New InlineShapes(Me, Nothing)
    Public Property DefaultTabStop As Single = 36
    Private _ActiveWindow As Window

    Public ReadOnly Property ActiveWindow As Window
      Get
        If _ActiveWindow Is Nothing Then _ActiveWindow = New Window(Me)
        Return _ActiveWindow
      End Get
    End Property

    ''' <summary>17 (wdExportFormatPDF): the paragraphs' text as a PDF, one line each (no layout, no pictures).</summary>
    Public Sub ExportAsFixedFormat(OutputFileName As String, ExportFormat As Integer, Optional OpenAfterExport As Object = Nothing, Optional OptimizeFor As Object = Nothing,
                                   Optional Range As Object = Nothing, Optional From As Object = Nothing, Optional [To] As Object = Nothing, Optional Item As Object = Nothing,
                                   Optional IncludeDocProps As Object = Nothing, Optional KeepIRM As Object = Nothing, Optional CreateBookmarks As Object = Nothing,
                                   Optional DocStructureTags As Object = Nothing, Optional BitmapMissingFonts As Object = Nothing, Optional UseISO19005_1 As Object = Nothing)
      ' ExportFormat is ignored, so 18 (wdExportFormatXPS) also gives this text PDF.
      WriteTextPdf(OutputFileName, Body.Elements(Of W.Paragraph).Select(Function(p) String.Concat(p.Descendants.Select(Function(e) If(TypeOf e Is W.Text, e.InnerText, If(TypeOf e Is W.TabChar, vbTab, If(TypeOf e Is W.Break, vbLf, "")))))))
    End Sub

    ''' <summary>Lines of text as a PDF, one after the other over the pages (also Excel's export).</summary>
    Friend Shared Sub WriteTextPdf(OutputFileName As String, lines As IEnumerable(Of String))
      Dim pdf As New iText.Layout.Document(New iText.Kernel.Pdf.PdfDocument(New iText.Kernel.Pdf.PdfWriter(OutputFileName)))
      pdf.Add(New iText.Layout.Element.Paragraph(String.Join(vbLf, lines)))
      pdf.Close()
    End Sub

    ''' <summary>The main text story; headers and footers are not searched.</summary>
    Public ReadOnly Property StoryRanges As Range()
      Get
        Return {New Range(Me, Nothing, Nothing, Body)}
      End Get
    End Property

    ''' <summary>
    ''' Word asks for a file name for a document that has none yet; here there is no dialog, and
    ''' SaveAs gets FullName as it stands.
    ''' </summary>
    Public Sub Save()
      SaveAs(FullName)
    End Sub

    ''' <summary>
    ''' FileFormat is ignored and the package is written as it is, so a .doc or .rtf name gets docx
    ''' content; Word converts.
    ''' </summary>
    Public Sub SaveAs(FileName As Object, Optional FileFormat As Object = Nothing)
      X.Save()
      IO.File.WriteAllBytes(CStr(FileName), _Stream.ToArray)
      FullName = CStr(FileName)
      Name = Path.GetFileName(FullName)
    End Sub

    ''' <summary>17 (wdFormatPDF) exports the text as a PDF; other formats save the document.</summary>
    Public Sub SaveAs2(FileName As Object, Optional FileFormat As Object = Nothing)
      If FileFormat IsNot Nothing AndAlso CInt(FileFormat) = 17 Then ExportAsFixedFormat(CStr(FileName), 17) Else SaveAs(FileName)
    End Sub

    Public Sub PrintOut()
    End Sub

    Public Sub Activate()
    End Sub

    ''' <summary>
    ''' Without SaveChanges the document closes unsaved; Word then asks whether to save changes.
    ''' </summary>
    Public Sub Close(Optional SaveChanges As Object = Nothing)
      If SaveChanges IsNot Nothing AndAlso CBool(SaveChanges) AndAlso FullName IsNot Nothing Then SaveAs(FullName)
      _App.Documents.List.Remove(Me)
      X.Dispose()
    End Sub
  End Class

  Public Class Bookmarks
    Implements IEnumerable
    Private ReadOnly _Doc As Document
    Private ReadOnly _Range As Range

    Friend Sub New(doc As Document, Optional range As Range = Nothing)
      _Doc = doc
      _Range = range
    End Sub

    ''' <summary>The bookmarks of the document, or those enclosing the range.</summary>
    Private Function List() As List(Of Bookmark)
      ' Only the bookmark named _GoBack is left out; Word hides every bookmark whose name begins
      ' with an underscore, such as _Toc ones, unless ShowHidden is set.
      Dim lst = _Doc.Body.Descendants(Of W.BookmarkStart).Where(Function(s) s.Name?.Value <> "_GoBack").Select(Function(s) New Bookmark(_Doc, s)).ToList
      If _Range Is Nothing Then Return lst
      Dim els = _Range.Elements
      Return lst.Where(Function(b) b.Range.Elements.Intersect(els).Any).ToList
    End Function

    Public ReadOnly Property Count As Integer
      Get
        Return List.Count
      End Get
    End Property

    ''' <summary>By name (case ignored, as Word's names are).</summary>
    Default Public ReadOnly Property Item(Index As Object) As Bookmark
      Get
        Dim b = List.FirstOrDefault(Function(x) String.Equals(x.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
        If b Is Nothing Then Throw New COMException("The requested member of the collection does not exist.")
        Return b
      End Get
    End Property

    ''' <summary>Marks the range under the name; a bookmark of that name is moved there.</summary>
    Public Function Add(Name As String, Optional Range As Object = Nothing) As Bookmark
      Dim r = CType(Range, Range)
      Dim old = List.FirstOrDefault(Function(x) String.Equals(x.Name, Name, StringComparison.OrdinalIgnoreCase))
      If old IsNot Nothing Then
        If old.Start Is r.StartMark AndAlso old.EndMark Is r.EndMark Then Return old
        old.EndMark?.Remove()
        old.Start.Remove()
      End If
      Dim id = (_Doc.Body.Descendants(Of W.BookmarkStart).Select(Function(x) CInt(x.Id.Value)).DefaultIfEmpty(0).Max + 1).ToString
      Dim s As New W.BookmarkStart With {.Name = Name, .Id = id}
      r.StartMark.InsertAfterSelf(s)
      r.EndMark.InsertBeforeSelf(New W.BookmarkEnd With {.Id = id})
      Return New Bookmark(_Doc, s)
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
      Return List.GetEnumerator
    End Function
  End Class

  Public Class Bookmark
    Private ReadOnly _Doc As Document
    Friend ReadOnly Start As W.BookmarkStart

    Friend Sub New(doc As Document, s As W.BookmarkStart)
      _Doc = doc
      Start = s
    End Sub

    Friend ReadOnly Property EndMark As W.BookmarkEnd
      Get
        Return _Doc.Body.Descendants(Of W.BookmarkEnd).FirstOrDefault(Function(e) e.Id.Value = Start.Id.Value)
      End Get
    End Property

    Public ReadOnly Property Name As String
      Get
        Return Start.Name.Value
      End Get
    End Property

    Public ReadOnly Property Range As Range
      Get
        Return New Range(_Doc, Start, EndMark)
      End Get
    End Property
  End Class

  ''' <summary>The text between two marks of the body, or all of one element (the body, a run, a simple field).</summary>
  Public Class Range
    Private ReadOnly _Doc As Document
    Friend ReadOnly StartMark As OpenXmlElement
    Friend ReadOnly EndMark As OpenXmlElement
    Private ReadOnly _Container As OpenXmlElement

    Friend Sub New(doc As Document, startMark As OpenXmlElement, endMark As OpenXmlElement, Optional container As OpenXmlElement = Nothing)
      _Doc = doc
      Me.StartMark = startMark
      Me.EndMark = endMark
      _Container = container
    End Sub

    ''' <summary>The elements of the range, in document order.</summary>
    Friend Function Elements() As List(Of OpenXmlElement)
      If _Container IsNot Nothing Then Return _Container.Descendants.ToList
      Dim all = _Doc.Body.Descendants.ToList
      Dim a = all.IndexOf(StartMark), b = If(EndMark Is Nothing, all.Count, all.IndexOf(EndMark))
      Return all.Skip(a + 1).Take(b - a - 1).ToList
    End Function

    Public Property Text As String
      Get
        ' Only the text of text elements is joined, so tabs, breaks and paragraph ends add
        ' nothing; Word's Range.Text has a character for each.
        Return String.Concat(Elements.OfType(Of W.Text).Select(Function(t) t.Text))
      End Get
      Set(value As String)
        ' Line breaks in the value stay characters of one text element rather than new paragraphs
        ' as in Word, and the whole value takes the first run's formatting.
        Dim ts = Elements.OfType(Of W.Text).ToList
        If ts.Count = 0 Then
          Dim t As New W.Text(value) With {.Space = SpaceProcessingModeValues.Preserve}
          If _Container IsNot Nothing Then _Container.AppendChild(New W.Run(t)) Else StartMark.InsertAfterSelf(New W.Run(t))
        Else
          ts(0).Text = value
          ts(0).Space = SpaceProcessingModeValues.Preserve
          For Each t In ts.Skip(1)
            t.Remove()
          Next
        End If
      End Set
    End Property

    Public ReadOnly Property Fields As Fields
      Get
        Return New Fields(_Doc, Elements)
      End Get
    End Property

    Public ReadOnly Property Bookmarks As Bookmarks
      Get
        Return New Bookmarks(_Doc, Me)
      End Get
    End Property

    Public ReadOnly Property InlineShapes As InlineShapes
      Get
        Return New InlineShapes(_Doc, Me)
      End Get
    End Property

    Public ReadOnly Property NextStoryRange As Range
      Get
        Return Nothing
      End Get
    End Property
  End Class

  ''' <summary>The fields of a range: simple fields and fields of begin/separate/end characters.</summary>
  Public Class Fields
    Private ReadOnly _Doc As Document
    Private ReadOnly _List As New List(Of Field)

    Friend Sub New(doc As Document, els As List(Of OpenXmlElement))
      _Doc = doc
      For Each e In els
        If TypeOf e Is W.SimpleField Then
          Dim f = CType(e, W.SimpleField)
          _List.Add(New Field(f.Instruction.Value, New Range(doc, Nothing, Nothing, f)))
        ElseIf TypeOf e Is W.FieldChar AndAlso CType(e, W.FieldChar).FieldCharType.Value = W.FieldCharValues.Begin Then
          Dim after = _Doc.Body.Descendants.SkipWhile(Function(x) x IsNot e).ToList
          Dim sep = after.OfType(Of W.FieldChar).FirstOrDefault(Function(c) c.FieldCharType.Value = W.FieldCharValues.Separate)
          Dim fin = after.OfType(Of W.FieldChar).FirstOrDefault(Function(c) c.FieldCharType.Value = W.FieldCharValues.End)
          If sep Is Nothing OrElse fin Is Nothing Then Continue For
          Dim code = String.Concat(after.TakeWhile(Function(x) x IsNot sep).OfType(Of W.FieldCode).Select(Function(c) c.Text))
          _List.Add(New Field(code, New Range(doc, sep.Parent, fin.Parent)))
        End If
      Next
    End Sub

    Public ReadOnly Property Count As Integer
      Get
        Return _List.Count
      End Get
    End Property

    Default Public ReadOnly Property Item(Index As Integer) As Field
      Get
        Return _List(Index - 1)
      End Get
    End Property

    ''' <summary>REF fields show the text of their bookmark again; others keep their result.</summary>
    Public Sub Update()
      ' Only REF fields whose bookmark exists change. A REF to a missing bookmark keeps its old
      ' result, where Word shows "Error! Reference source not found.", and fields such as DATE or
      ' PAGE are not recalculated.
      For Each f In _List
        Dim p = f.Code.Trim.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
        If p.Length > 1 AndAlso p(0).Equals("REF", StringComparison.OrdinalIgnoreCase) Then
          Dim b = New Bookmarks(_Doc).Cast(Of Bookmark).FirstOrDefault(Function(x) String.Equals(x.Name, p(1), StringComparison.OrdinalIgnoreCase))
          If b IsNot Nothing Then f.Result.Text = b.Range.Text
        End If
      Next
    End Sub
  End Class

  Public Class Field
    Friend ReadOnly Code As String
    Private ReadOnly _Result As Range

    Friend Sub New(code As String, result As Range)
      Me.Code = code
      _Result = result
    End Sub

    Public ReadOnly Property Result As Range
      Get
        Return _Result
      End Get
    End Property
  End Class

  ''' <summary>The inline pictures of the document or of a range; a selection's are the document's.</summary>
  Public Class InlineShapes
    Private ReadOnly _Doc As Document
    Private ReadOnly _Range As Range
    Private ReadOnly _Sel As Selection

    Friend Sub New(doc As Document, range As Range, Optional sel As Selection = Nothing)
      _Doc = doc
      _Range = range
      _Sel = sel
    End Sub

    Private Function List() As List(Of DW.Inline)
      If _Range Is Nothing Then Return _Doc.Body.Descendants(Of DW.Inline).ToList
      Return _Range.Elements.OfType(Of DW.Inline).ToList
    End Function

    Public ReadOnly Property Count As Integer
      Get
        Return List.Count
      End Get
    End Property

    Default Public ReadOnly Property Item(Index As Integer) As InlineShape
      Get
        Return New InlineShape(_Doc, List(Index - 1))
      End Get
    End Property

    ''' <summary>Embeds the picture at the start of the range or at the selection's cursor, at its own size (96 dpi).</summary>
    Public Function AddPicture(FileName As String, Optional LinkToFile As Object = Nothing, Optional SaveWithDocument As Object = Nothing) As InlineShape
      ' The content type comes only from the extension, so any name other than .png or .bmp is
      ' stored as image/jpeg. LinkToFile is ignored, so the picture is always embedded.
      Dim part = _Doc.X.MainDocumentPart.AddImagePart(If(FileName.EndsWith(".png", StringComparison.OrdinalIgnoreCase), "image/png", If(FileName.EndsWith(".bmp", StringComparison.OrdinalIgnoreCase), "image/bmp", "image/jpeg")))
      Dim cx, cy As Long
      Using fs = IO.File.OpenRead(FileName)
        Using img = System.Drawing.Image.FromStream(fs)
          cx = img.Width * 9525L : cy = img.Height * 9525L
        End Using
        fs.Position = 0
        part.FeedData(fs)
      End Using
      Dim id = CUInt(_Doc.Body.Descendants(Of DW.DocProperties).Count + 1)
      Dim inl As New DW.Inline(New DW.Extent With {.Cx = cx, .Cy = cy}, New DW.DocProperties With {.Id = id, .Name = Path.GetFileName(FileName)},
        New A.Graphic(New A.GraphicData(New PIC.Picture(
          New PIC.NonVisualPictureProperties(New PIC.NonVisualDrawingProperties With {.Id = id, .Name = Path.GetFileName(FileName)}, New PIC.NonVisualPictureDrawingProperties),
          New PIC.BlipFill(New A.Blip With {.Embed = _Doc.X.MainDocumentPart.GetIdOfPart(part)}, New A.Stretch(New A.FillRectangle)),
          New PIC.ShapeProperties(New A.Transform2D(New A.Offset With {.X = 0, .Y = 0}, New A.Extents With {.Cx = cx, .Cy = cy}), New A.PresetGeometry With {.Preset = A.ShapeTypeValues.Rectangle}))) With {.Uri = "http://schemas.openxmlformats.org/drawingml/2006/picture"}))
      If _Sel IsNot Nothing Then _Sel.Add(New W.Drawing(inl)) Else _Range.StartMark.InsertAfterSelf(New W.Run(New W.Drawing(inl)))
      Return New InlineShape(_Doc, inl)
    End Function
  End Class

  Public Class InlineShape
    Private ReadOnly _Doc As Document
    Private ReadOnly _Inline As DW.Inline

    Friend Sub New(doc As Document, inl As DW.Inline)
      _Doc = doc
      _Inline = inl
    End Sub

    ''' <summary>The run of the picture.</summary>
    Public ReadOnly Property Range As Range
      Get
        Return New Range(_Doc, Nothing, Nothing, _Inline.Ancestors(Of W.Run).First)
      End Get
    End Property

    ''' <summary>Size in percent of the picture's own size.</summary>
    Public Property ScaleHeight As Double
      Get
        Return 100.0 * _Inline.Extent.Cy.Value / _Inline.Descendants(Of A.Extents).First.Cy.Value
      End Get
      Set(value As Double)
        _Inline.Extent.Cy = CLng(_Inline.Descendants(Of A.Extents).First.Cy.Value * value / 100)
      End Set
    End Property
    Public Property ScaleWidth As Double
      Get
        Return 100.0 * _Inline.Extent.Cx.Value / _Inline.Descendants(Of A.Extents).First.Cx.Value
      End Get
      Set(value As Double)
        _Inline.Extent.Cx = CLng(_Inline.Descendants(Of A.Extents).First.Cx.Value * value / 100)
      End Set
    End Property

    Public Sub Delete()
      ' The whole run holding the picture is removed, with any text in that run; Word deletes only
      ' the picture.
      _Inline.Ancestors(Of W.Run).First.Remove()
    End Sub
  End Class

End Namespace
