' Stand-in for Microsoft Word's typing cursor (Window.Selection) and the PDF export of a document (part of the Word
' stand-in in Word.vb): text typed and pictures added go at the cursor, which is the end of the document unless GoTo put it before a
' bookmark; tab stops are not kept; the page count is the number of page breaks + 1. The PDF export writes the
' paragraphs' text through the iText stand-in.
Imports W = DocumentFormat.OpenXml.Wordprocessing

Namespace Word

  Public Class Window
    Private ReadOnly _Doc As Document
    Public Property WindowState As Integer

    Friend Sub New(Optional doc As Document = Nothing)
      _Doc = doc
    End Sub

    Private _Selection As Selection

    Public ReadOnly Property Selection As Selection
      Get
        If _Selection Is Nothing Then _Selection = New Selection(_Doc)
        Return _Selection
      End Get
    End Property

    Public Sub Activate()
    End Sub
  End Class

  Public Class Selection
    Private ReadOnly _Doc As Document
    ''' <summary>The paragraph the cursor stands before, or Nothing at the end of the document.</summary>
    Private _Before As W.Paragraph
    Public ReadOnly Property Font As New SelectionFont
    Public ReadOnly Property ParagraphFormat As New ParagraphFormat

    Friend Sub New(doc As Document)
      _Doc = doc
    End Sub

    ''' <summary>The paragraph typed into: the last one at the end, else a new one before the cursor's.</summary>
    Private Function Paragraph() As W.Paragraph
      If _Before Is Nothing Then
        Return If(_Doc.Body.Elements(Of W.Paragraph).LastOrDefault, _Doc.Body.AppendChild(New W.Paragraph))
      End If
      Dim p = _Before.PreviousSibling(Of W.Paragraph)()
      Return If(p, _Before.InsertBeforeSelf(New W.Paragraph))
    End Function

    Friend Sub Add(el As DocumentFormat.OpenXml.OpenXmlElement)
      Dim r As New W.Run()
      If Font.Bold <> 0 Then r.AppendChild(New W.RunProperties(New W.Bold))
      r.AppendChild(el)
      Paragraph.AppendChild(r)
    End Sub

    ''' <summary>Text; a vertical tab is a line break, a tab a tab.</summary>
    Public Sub TypeText(Text As String)
      Dim parts = Text.Split(ChrW(11))
      For i = 0 To parts.Length - 1
        If i > 0 Then Add(New W.Break)
        Dim tabs = parts(i).Split(ControlChars.Tab)
        For j = 0 To tabs.Length - 1
          If j > 0 Then Add(New W.TabChar)
          If tabs(j).Length > 0 Then Add(New W.Text(tabs(j)) With {.Space = DocumentFormat.OpenXml.SpaceProcessingModeValues.Preserve})
        Next
      Next
    End Sub

    Public Sub TypeParagraph()
      If _Before Is Nothing Then _Doc.Body.AppendChild(New W.Paragraph) Else _Before.InsertBeforeSelf(New W.Paragraph)
    End Sub

    ''' <summary>7 (wdPageBreak) starts a new page at the cursor.</summary>
    Public Sub InsertBreak(Optional Type As Object = 7)
      Add(New W.Break With {.Type = W.BreakValues.Page})
      TypeParagraph()
    End Sub

    ''' <summary>4 (wdNumberOfPagesInDocument): the page breaks + 1; other questions give 0.</summary>
    Public ReadOnly Property Information(Type As Integer) As Integer
      Get
        If Type <> 4 Then Return 0
        Return _Doc.Body.Descendants(Of W.Break).Count(Function(b) b.Type IsNot Nothing AndAlso b.Type.Value = W.BreakValues.Page) + 1
      End Get
    End Property

    ''' <summary>The bookmarks of the document; one added here marks the cursor.</summary>
    Public ReadOnly Property Bookmarks As New SelectionBookmarks(Me)

    Friend Sub Mark(name As String)
      Dim id = (_Doc.Body.Descendants(Of W.BookmarkStart).Select(Function(x) CInt(x.Id.Value)).DefaultIfEmpty(0).Max + 1).ToString
      Dim p = Paragraph()
      p.AppendChild(New W.BookmarkStart With {.Name = name, .Id = id})
      p.AppendChild(New W.BookmarkEnd With {.Id = id})
    End Sub

    ''' <summary>-1 (wdGoToBookmark) with Name: before the bookmark's paragraph; 3 (wdGoToLine) with -1 (wdGoToLast): the end.</summary>
    Public Sub [GoTo](Optional What As Object = Nothing, Optional Which As Object = Nothing, Optional Count As Object = Nothing, Optional Name As Object = Nothing)
      If Name IsNot Nothing Then
        Dim s = _Doc.Body.Descendants(Of W.BookmarkStart).FirstOrDefault(Function(b) String.Equals(b.Name?.Value, CStr(Name), StringComparison.OrdinalIgnoreCase))
        _Before = s?.Ancestors(Of W.Paragraph).FirstOrDefault
      Else
        _Before = Nothing
      End If
    End Sub

    Public ReadOnly Property InlineShapes As InlineShapes
      Get
        Return New InlineShapes(_Doc, Nothing, Me)
      End Get
    End Property
  End Class

  Public Class SelectionBookmarks
    Private ReadOnly _Sel As Selection

    Friend Sub New(sel As Selection)
      _Sel = sel
    End Sub

    Public Sub Add(Name As String, Optional Range As Object = Nothing)
      _Sel.Mark(Name)
    End Sub
  End Class

  Public Class SelectionFont
    Public Property Bold As Integer
  End Class

  Public Class ParagraphFormat
    Public ReadOnly Property TabStops As New TabStops
  End Class

  ''' <summary>Tab stops are not kept.</summary>
  Public Class TabStops
    Public Sub Add(Position As Single, Optional Alignment As Object = Nothing, Optional Leader As Object = Nothing)
    End Sub
    Public Sub ClearAll()
    End Sub
  End Class

End Namespace
