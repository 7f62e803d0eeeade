' Stand-in for ActiveReports_Viewer.exe, the report viewer of Mastercam's setup sheets, which the setup-sheet plug-in
' (044) starts as ActiveReports_Viewer.exe "<data.xml>" "<template.rpx>" "<out.pdf>" /pdf (copy it into Mastercam's
' common\reports folder). The report layout of the template is not rendered: the PDF lists the data file's elements,
' one "NAME: value" line each, through PDFsharp; then the program ends.
Imports System.IO
Imports System.Xml.Linq
Imports PdfSharp.Drawing
Imports PdfSharp.Fonts
Imports PdfSharp.Pdf

Module ActiveReportsViewer

  Sub Main(args As String())
    GlobalFontSettings.FontResolver = New FileFontResolver
    Dim font As New XFont("Sans", 9)
    Using doc As New PdfDocument
      Dim g As XGraphics = Nothing
      Dim y As Double = 0
      For Each el As XElement In XDocument.Load(args(0)).Root.Elements
        If g Is Nothing OrElse y > 800 Then
          If g IsNot Nothing Then g.Dispose()
          g = XGraphics.FromPdfPage(doc.AddPage)
          y = 40
        End If
        g.DrawString(el.Name.LocalName & ": " & el.Value.Replace(vbLf, " "), font, XBrushes.Black, 40, y)
        y += 12
      Next
      If g Is Nothing Then doc.AddPage()
      If g IsNot Nothing Then g.Dispose()
      doc.Save(args(2))
    End Using
  End Sub

  ''' <summary>Every font is DejaVu Sans (fonts-dejavu-core).</summary>
  Private Class FileFontResolver
    Implements IFontResolver

    Public Function ResolveTypeface(familyName As String, bold As Boolean, italic As Boolean) As FontResolverInfo Implements IFontResolver.ResolveTypeface
      Return New FontResolverInfo("regular")
    End Function

    Public Function GetFont(faceName As String) As Byte() Implements IFontResolver.GetFont
      Return File.ReadAllBytes("/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf")
    End Function
  End Class

End Module
