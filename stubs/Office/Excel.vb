' Stand-in for Microsoft Excel, the host program that the programs reach by CreateObject/GetObject("Excel.Application")
' (Mono's CreateObject finds this class by its ProgId in the assemblies beside the program; its GetObject makes a new
' one too). No Excel runs: a visible application is a small window titled with its caption that lists the open
' workbooks; a workbook is opened from its file and written by ClosedXML; names, ranges and pictures are ClosedXML's.
' Printing has no printer here: PrintOut does nothing. A workbook of another name (.xls) is Open XML content under that name.
' A workbook has a VBA project when its package holds one (xl/vbaProject.bin). The PDF export writes the cells' text.
Imports System.IO
Imports System.Runtime.InteropServices
Imports ClosedXML.Excel

Namespace Excel

  <ProgId("Excel.Application")>
  Public Class Application
    Private _Window As Form
    Public ReadOnly Property Workbooks As New Workbooks(Me)
    Public Property Caption As String = "Microsoft Excel"
    Public ReadOnly Property Version As String = "16.0"
    Public Property ActivePrinter As String = ""
    Public Property WindowState As Integer = -4143
    Public Property DisplayAlerts As Boolean = True

    ''' <summary>The handle of the application's window (0 while it is hidden).</summary>
    Public ReadOnly Property Hwnd As Long
      Get
        Return If(_Window Is Nothing, 0L, _Window.Handle.ToInt64)
      End Get
    End Property

    Public Function FileDialog(FileDialogType As Integer) As Office.FileDialog
      Return New Office.FileDialog
    End Function

    ''' <summary>The user's template folder (as Excel's, under the application data; made when asked for).</summary>
    Public ReadOnly Property TemplatesPath As String
      Get
        Return Directory.CreateDirectory(Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Microsoft", "Templates")).FullName
      End Get
    End Property

    Public Property Visible As Boolean
      Get
        Return _Window IsNot Nothing AndAlso _Window.Visible
      End Get
      Set(value As Boolean)
        If value AndAlso _Window Is Nothing Then
          _Window = New Form With {.Text = Caption, .Size = New Size(360, 200), .ShowInTaskbar = True}
          _Window.Controls.Add(New ListBox With {.Dock = DockStyle.Fill, .Name = "Workbooks"})
          Refresh()
        End If
        If _Window IsNot Nothing Then _Window.Visible = value
      End Set
    End Property

    Friend Sub Refresh()
      If _Window Is Nothing Then Exit Sub
      Dim lb = CType(_Window.Controls("Workbooks"), ListBox)
      lb.Items.Clear()
      For Each wb In Workbooks.List
        lb.Items.Add(wb.Name)
      Next
    End Sub

    ''' <summary>The overlap of two ranges of one sheet, or Nothing.</summary>
    Public Function Intersect(r1 As Range, r2 As Range) As Range
      If r1.Worksheet.Sheet IsNot r2.Worksheet.Sheet Then Return Nothing
      Dim a = r1.XL.RangeAddress, b = r2.XL.RangeAddress
      Dim top = Math.Max(a.FirstAddress.RowNumber, b.FirstAddress.RowNumber), bottom = Math.Min(a.LastAddress.RowNumber, b.LastAddress.RowNumber)
      Dim left = Math.Max(a.FirstAddress.ColumnNumber, b.FirstAddress.ColumnNumber), right = Math.Min(a.LastAddress.ColumnNumber, b.LastAddress.ColumnNumber)
      If top > bottom OrElse left > right Then Return Nothing
      Return New Range(r1.Worksheet, r1.Worksheet.Sheet.Range(top, left, bottom, right))
    End Function

    Public Sub Quit()
      For Each wb In Workbooks.List.ToArray
        wb.Close(False)
      Next
      If _Window IsNot Nothing Then _Window.Close()
      _Window = Nothing
    End Sub
  End Class

  Public Class Workbooks
    Implements IEnumerable
    Private ReadOnly _App As Application
    Friend ReadOnly List As New List(Of Workbook)

    Public Sub New(app As Application)
      _App = app
    End Sub

    Public ReadOnly Property Count As Integer
      Get
        Return List.Count
      End Get
    End Property

    Default Public ReadOnly Property Item(index As Integer) As Workbook
      Get
        Return List(index - 1)
      End Get
    End Property

    ''' <summary>A new workbook: a copy of the template, or an empty one; it is named BookN until saved.</summary>
    Public Function Add(Optional Template As Object = Nothing) As Workbook
      Dim xl = If(Template Is Nothing, New XLWorkbook(), New XLWorkbook(CStr(Template)))
      If Template Is Nothing Then xl.AddWorksheet("Sheet1")
      Dim wb As New Workbook(_App, xl, Nothing, $"Book{List.Count + 1}", If(Template IsNot Nothing AndAlso CStr(Template).EndsWith("m", StringComparison.OrdinalIgnoreCase), Microsoft.Office.Interop.Excel.XlFileFormat.xlOpenXMLWorkbookMacroEnabled, Microsoft.Office.Interop.Excel.XlFileFormat.xlOpenXMLWorkbook), CStr(Template))
      List.Add(wb)
      _App.Refresh()
      Return wb
    End Function

    Public Function Open(Filename As String, Optional UpdateLinks As Object = Nothing, Optional [ReadOnly] As Object = Nothing, Optional Format As Object = Nothing,
                         Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing, Optional IgnoreReadOnlyRecommended As Object = Nothing,
                         Optional Origin As Object = Nothing, Optional Delimiter As Object = Nothing, Optional Editable As Object = Nothing) As Workbook
      Dim xl As XLWorkbook
      If Workbook.IsOpenXmlName(Filename) Then
        xl = New XLWorkbook(Filename)
      Else
        ' ClosedXML keeps the stream it loaded from for a later save: a copy in memory.
        xl = New XLWorkbook(New MemoryStream(File.ReadAllBytes(Filename)))
      End If
      Dim fileFormat As Integer = If(Filename.EndsWith(".xls", StringComparison.OrdinalIgnoreCase), Microsoft.Office.Interop.Excel.XlFileFormat.xlExcel8, If(Filename.EndsWith("m", StringComparison.OrdinalIgnoreCase), Microsoft.Office.Interop.Excel.XlFileFormat.xlOpenXMLWorkbookMacroEnabled, Microsoft.Office.Interop.Excel.XlFileFormat.xlOpenXMLWorkbook))
      Dim wb As New Workbook(_App, xl, Filename, Path.GetFileName(Filename), fileFormat, Filename)
      List.Add(wb)
      _App.Refresh()
      Return wb
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
      Return List.GetEnumerator
    End Function
  End Class

  Public Class Workbook
    Friend ReadOnly XL As XLWorkbook
    Public ReadOnly Property Parent As Application
    Public ReadOnly Property Application As Application
    Public Property Name As String
    Public Property FullName As String
    Public ReadOnly Property FileFormat As Integer
    Public ReadOnly Property HasVBProject As Boolean
    Public ReadOnly Property Windows As New List(Of Window) From {Nothing, New Window}

    ''' <summary>A workbook loaded from its file or template (source), or a new one (source Nothing).</summary>
    Friend Sub New(app As Application, xl As XLWorkbook, file As String, name As String, fileFormat As Integer, source As String)
      If source IsNot Nothing Then
        Using pkg = DocumentFormat.OpenXml.Packaging.SpreadsheetDocument.Open(source, False)
          HasVBProject = pkg.WorkbookPart.VbaProjectPart IsNot Nothing
        End Using
      End If
      Parent = app
      Application = app
      Me.XL = xl
      FullName = file
      Me.Name = name
      Me.FileFormat = fileFormat
    End Sub

    ''' <summary>The workbook's names and the sheets' own names.</summary>
    Public ReadOnly Property Names As List(Of Name)
      Get
        Dim lst As New List(Of Name)
        For Each n In XL.DefinedNames
          lst.Add(New Name(Me, n))
        Next
        For Each ws In XL.Worksheets
          For Each n In ws.DefinedNames
            lst.Add(New Name(Me, n))
          Next
        Next
        Return lst
      End Get
    End Property

    Public ReadOnly Property Worksheets As Sheets
      Get
        Return New Sheets(Me)
      End Get
    End Property

    Public ReadOnly Property Worksheets(index As Object) As Worksheet
      Get
        Return New Sheets(Me).Item(index)
      End Get
    End Property

    ''' <summary>True for the names ClosedXML writes and reads by path (.xlsx, .xlsm, .xltx, .xltm).</summary>
    Friend Shared Function IsOpenXmlName(file As String) As Boolean
      Return {".xlsx", ".xlsm", ".xltx", ".xltm"}.Contains(Path.GetExtension(file).ToLowerInvariant)
    End Function

    ''' <summary>Writes the workbook (xlsx/xlsm; other formats are written as Open XML under the name given).</summary>
    Public Sub SaveAs(Filename As Object, Optional FileFormat As Object = Nothing, Optional Password As Object = Nothing, Optional WriteResPassword As Object = Nothing,
                      Optional ReadOnlyRecommended As Object = Nothing, Optional CreateBackup As Object = Nothing, Optional AccessMode As Object = Nothing)
      If IsOpenXmlName(CStr(Filename)) Then
        XL.SaveAs(CStr(Filename))
      Else
        Using fs As New FileStream(CStr(Filename), FileMode.Create)
          XL.SaveAs(fs)
        End Using
      End If
      FullName = CStr(Filename)
      Name = Path.GetFileName(FullName)
      Parent.Refresh()
    End Sub

    Public Sub Save()
      XL.Save()
    End Sub

    ''' <summary>0 (xlTypePDF): the sheets' cell text as a PDF, a line per row with the cells apart by spaces (no layout, no pictures).</summary>
    Public Sub ExportAsFixedFormat(Type As Integer, Filename As Object, Optional Quality As Object = Nothing, Optional IncludeDocProperties As Object = Nothing,
                                   Optional IgnorePrintAreas As Object = Nothing, Optional From As Object = Nothing, Optional [To] As Object = Nothing, Optional OpenAfterPublish As Object = Nothing)
      Word.Document.WriteTextPdf(CStr(Filename), XL.Worksheets.Where(Function(ws) ws.RangeUsed IsNot Nothing).SelectMany(Function(ws) ws.RangeUsed.Rows.Select(Function(r) String.Join(" ", r.Cells.Select(Function(c) c.GetFormattedString)))))
    End Sub

    Public Sub PrintOut(Optional From As Object = Nothing, Optional [To] As Object = Nothing, Optional Copies As Object = Nothing, Optional Preview As Object = Nothing, Optional ActivePrinter As Object = Nothing, Optional PrintToFile As Object = Nothing, Optional Collate As Object = Nothing)
    End Sub

    Public Sub Activate()
    End Sub

    Public Sub Close(Optional SaveChanges As Object = Nothing)
      If SaveChanges IsNot Nothing AndAlso CBool(SaveChanges) AndAlso FullName IsNot Nothing Then Save()
      Parent.Workbooks.List.Remove(Me)
      Parent.Refresh()
      XL.Dispose()
    End Sub
  End Class

  ''' <summary>The sheets of a workbook: by number (from 1) or name; Add puts a new sheet first, as Excel does.</summary>
  Public Class Sheets
    Implements IEnumerable
    Private ReadOnly _Wb As Workbook

    Friend Sub New(wb As Workbook)
      _Wb = wb
    End Sub

    Default Public ReadOnly Property Item(index As Object) As Worksheet
      Get
        Return New Worksheet(If(TypeOf index Is String, _Wb.XL.Worksheet(CStr(index)), _Wb.XL.Worksheet(CInt(index))))
      End Get
    End Property

    Public ReadOnly Property Count As Integer
      Get
        Return _Wb.XL.Worksheets.Count
      End Get
    End Property

    Public Function Add() As Worksheet
      Dim n As Integer = Count + 1
      While _Wb.XL.Worksheets.Contains("Sheet" & n)
        n += 1
      End While
      Return New Worksheet(_Wb.XL.Worksheets.Add("Sheet" & n, 1))
    End Function

    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
      Return _Wb.XL.Worksheets.Select(Function(ws) New Worksheet(ws)).ToList.GetEnumerator
    End Function
  End Class

  Public Class Window
    Public Property WindowState As Integer = -4143
  End Class

  Public Class Name
    Private ReadOnly _Wb As Workbook
    Private ReadOnly _Xl As IXLDefinedName

    Friend Sub New(wb As Workbook, n As IXLDefinedName)
      _Wb = wb
      _Xl = n
    End Sub

    Public ReadOnly Property Name As String
      Get
        Return _Xl.Name
      End Get
    End Property

    Public ReadOnly Property Comment As String
      Get
        Return _Xl.Comment
      End Get
    End Property

    Public ReadOnly Property RefersToRange As Range
      Get
        Dim r = _Xl.Ranges.First
        Return New Range(New Worksheet(r.Worksheet), r)
      End Get
    End Property
  End Class

  Public Class Worksheet
    Friend ReadOnly Sheet As IXLWorksheet

    Friend Sub New(ws As IXLWorksheet)
      Sheet = ws
    End Sub

    Public Property Name As String
      Get
        Return Sheet.Name
      End Get
      Set(value As String)
        Sheet.Name = value
      End Set
    End Property

    ''' <summary>The used cells (cell A1 on an empty sheet).</summary>
    Public ReadOnly Property UsedRange As Range
      Get
        Return New Range(Me, If(Sheet.RangeUsed, Sheet.Range("A1")))
      End Get
    End Property

    Public ReadOnly Property Range(address As String) As Range
      Get
        Return New Range(Me, Sheet.Range(address.Replace("$", "")))
      End Get
    End Property

    Public ReadOnly Property Pictures As New Pictures(Me)

    ''' <summary>The sheet's shapes: here its pictures.</summary>
    Public ReadOnly Property Shapes As Pictures
      Get
        Return Pictures
      End Get
    End Property
  End Class

  Public Class Range
    Friend ReadOnly XL As IXLRange
    Public ReadOnly Property Worksheet As Worksheet

    Friend Sub New(ws As Worksheet, r As IXLRange)
      Worksheet = ws
      XL = r
    End Sub

    ''' <summary>Empties the cells, values and formats.</summary>
    Public Sub Clear()
      XL.Clear()
    End Sub

    ''' <summary>The first cell's value; setting writes every cell of the range (numbers stay numbers).</summary>
    Public Property Value As Object
      Get
        Return XL.FirstCell.Value.ToString
      End Get
      Set(v As Object)
        For Each c In XL.Cells
          Dim d As Double
          If TypeOf v Is String AndAlso Double.TryParse(CStr(v), Globalization.NumberStyles.Float, Globalization.CultureInfo.CurrentCulture, d) AndAlso Not CStr(v).StartsWith("0") Then
            c.Value = d
          Else
            c.Value = XLCellValue.FromObject(v)
          End If
        Next
      End Set
    End Property

    Public ReadOnly Property Address As String
      Get
        Return XL.RangeAddress.ToStringFixed
      End Get
    End Property

    ''' <summary>Position and size in points (column widths in characters * 7.5 / 1.33, rows in points).</summary>
    Public ReadOnly Property Left As Double
      Get
        Return Enumerable.Range(1, XL.FirstColumn.ColumnNumber - 1).Sum(Function(i) Worksheet.Sheet.Column(i).Width * 5.25 + 5)
      End Get
    End Property
    Public ReadOnly Property Top As Double
      Get
        Return Enumerable.Range(1, XL.FirstRow.RowNumber - 1).Sum(Function(i) Worksheet.Sheet.Row(i).Height)
      End Get
    End Property
    Public ReadOnly Property Width As Double
      Get
        Return XL.Columns.Sum(Function(c) Worksheet.Sheet.Column(c.ColumnNumber).Width * 5.25 + 5)
      End Get
    End Property
    Public ReadOnly Property Height As Double
      Get
        Return XL.Rows.Sum(Function(r) Worksheet.Sheet.Row(r.RowNumber).Height)
      End Get
    End Property
  End Class

  Public Class Pictures
    Private ReadOnly _Ws As Worksheet

    Friend Sub New(ws As Worksheet)
      _Ws = ws
    End Sub

    Public ReadOnly Property Count As Integer
      Get
        Return _Ws.Sheet.Pictures.Count
      End Get
    End Property

    Default Public ReadOnly Property Item(index As Integer) As Picture
      Get
        Return New Picture(_Ws, _Ws.Sheet.Pictures.ElementAt(index - 1))
      End Get
    End Property

    Public Function Insert(Filename As String) As Picture
      Return New Picture(_Ws, _Ws.Sheet.AddPicture(Filename).MoveTo(_Ws.Sheet.Cell(1, 1)))
    End Function

    ''' <summary>Shapes.AddPicture: the picture at the top left cell in its own size (position and size are set afterwards).</summary>
    Public Function AddPicture(Filename As String, LinkToFile As Object, SaveWithDocument As Object, Left As Object, Top As Object, Width As Object, Height As Object) As Picture
      Return Insert(Filename)
    End Function
  End Class

  Public Class Picture
    Private ReadOnly _Ws As Worksheet
    Private ReadOnly _Pic As Drawings.IXLPicture

    Friend Sub New(ws As Worksheet, pic As Drawings.IXLPicture)
      _Ws = ws
      _Pic = pic
    End Sub

    Public ReadOnly Property TopLeftCell As Range
      Get
        Return New Range(_Ws, _Pic.TopLeftCell.AsRange)
      End Get
    End Property
    Public ReadOnly Property BottomRightCell As Range
      Get
        Return New Range(_Ws, If(_Pic.BottomRightCell, _Pic.TopLeftCell).AsRange)
      End Get
    End Property

    ''' <summary>Top and Left in points: the picture is placed at the cell under that point.</summary>
    Public Property Top As Double
      Get
        Return _Pic.Top * 0.75
      End Get
      Set(value As Double)
        Dim r = 1, y = 0.0
        While y + _Ws.Sheet.Row(r).Height <= value
          y += _Ws.Sheet.Row(r).Height : r += 1
        End While
        _Pic.MoveTo(_Ws.Sheet.Cell(r, _Pic.TopLeftCell.Address.ColumnNumber), _Pic.Left, CInt((value - y) / 0.75))
      End Set
    End Property
    Public Property Left As Double
      Get
        Return _Pic.Left * 0.75
      End Get
      Set(value As Double)
        Dim c = 1, x = 0.0
        While x + _Ws.Sheet.Column(c).Width * 5.25 + 5 <= value
          x += _Ws.Sheet.Column(c).Width * 5.25 + 5 : c += 1
        End While
        _Pic.MoveTo(_Ws.Sheet.Cell(_Pic.TopLeftCell.Address.RowNumber, c), CInt((value - x) / 0.75), _Pic.Top)
      End Set
    End Property
    Public Property Width As Double
      Get
        Return _Pic.Width * 0.75
      End Get
      Set(value As Double)
        _Pic.Width = CInt(value / 0.75)
      End Set
    End Property
    Public Property Height As Double
      Get
        Return _Pic.Height * 0.75
      End Get
      Set(value As Double)
        _Pic.Height = CInt(value / 0.75)
      End Set
    End Property

    Public Property LockAspectRatio As Integer = -1

    Public Sub Delete()
      _Pic.Delete()
    End Sub
  End Class

End Namespace

' The XlFileFormat constants of Excel's interop assembly that the programs pass to SaveAs.
Namespace Microsoft.Office.Interop.Excel
  Public Enum XlFileFormat
    xlWorkbookNormal = -4143
    xlExcel12 = 50
    xlOpenXMLWorkbook = 51
    xlOpenXMLWorkbookMacroEnabled = 52
    xlExcel8 = 56
  End Enum
End Namespace
