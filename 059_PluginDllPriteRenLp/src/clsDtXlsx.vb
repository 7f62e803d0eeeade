' Loads the first worksheet of an .xlsx file into this DataTable while the table is constructed,
' opening the file read-only through the Open XML SDK. The constructor stores the path and calls
' DataLoad, which runs ExcelToDataTable and turns any exception into a message box, so a failed
' load still leaves a table holding whatever was read. Sheet row 1 is skipped and row 2 supplies
' the column headers. Data rows follow until the first row that yields no text;
' GetColumnIndexFromCell places each cell by its letters and GetCellValue resolves its text.
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet

Public Class clsDtXlsx
    Inherits DataTable

#Region "Declarations"
    Private _XlsxFile As String = ""

#End Region


#Region "Constructor"
    ''' <summary>
    ''' constructor
    ''' </summary>
    ''' <param name="strXlsxFile"></param>
    ''' <remarks></remarks>
    Sub New(ByVal strXlsxFile As String)
        'base
        MyBase.New()

        'init
        Me.TableName = "XLSX"

        'values
        _XlsxFile = strXlsxFile

        'load data
        Call Me.DataLoad()
    End Sub
#End Region

#Region "Properties"
    ReadOnly Property XlsxFile() As String
        Get
            Return _XlsxFile
        End Get
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Errors are not passed on, so callers get a message box and a table that may be empty or only
    ''' partly filled.
    ''' </summary>
    Private Sub DataLoad()
        Try
            Call Me.ExcelToDataTable()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub ExcelToDataTable()
        Try
            'read excel file
            Using doc As SpreadsheetDocument = SpreadsheetDocument.Open(Me._XlsxFile, False)
                'workbook part refers to the excel object
                Dim workbookPart As WorkbookPart = doc.WorkbookPart

                'getting relation id, this isn't the value you see. You have to get it with this piece of code
                Dim relationId As String = doc.WorkbookPart.Workbook.GetFirstChild(Of Sheets)().Elements(Of Sheet)().First().Id.Value

                'create worksheet from relation id
                Dim worksheetPart As WorksheetPart = CType(doc.WorkbookPart.GetPartById(relationId), WorksheetPart)

                'select all rows, containing the cell we're looking for, from the sheets
                Dim rows As IEnumerable(Of Row) = worksheetPart.Worksheet.GetFirstChild(Of SheetData).Descendants(Of Row)()
                ' i% counts Row elements as stored, not sheet row numbers; rows with no content
                ' can be absent from the XML, so index 1 is sheet row 2 only when rows 1 and 2 are
                ' both present.
                For i% = 0 To rows.Count - 1
                    Dim row As Row = rows(i%)
                    'row 2
                    If i% = 1 Then
                        'columns
                        For Each cell As Cell In row
                            ' Header cells are added in the order they appear, while data cells
                            ' are placed by column letter, so the two line up only when the header
                            ' row has a cell in every column from A onward. A duplicate cleaned
                            ' name makes Columns.Add throw and ends the load, and an empty one
                            ' gets a default name such as Column1.
                            Dim strCaption As String = Me.GetCellValue(doc, cell)
                            Dim strColumn As String = ReplaceInvalidStr(strCaption)
                            Dim objCol = Me.Columns.Add(strColumn)
                            ' The caption keeps the raw header text for display, while the column
                            ' name is the cleaned form.
                            objCol.Caption = strCaption
                        Next cell
                    Else
                        'rows who contains data and will be ignore the first line  
                        If i% > 1 Then
                            Dim rowdata As DataRow = Me.NewRow()
                            Dim strRowQ As String = ""
                            ' The column letters of a cell reference give its place, e.g. "AA" 26.
                            For iC% = 0 To row.Descendants(Of Cell)().Count - 1
                                Dim Cell = row.Descendants(Of Cell)().ElementAt(iC%)
                                Dim columnIndex As Integer = Me.GetColumnIndexFromCell(Cell)
                                ' Cells to the right of the last header column are skipped, since
                                ' the row has no column to hold them.
                                If columnIndex < Me.Columns.Count Then
                                    rowdata.Item(columnIndex) = Me.GetCellValue(doc, Cell)
                                    ' strRowQ only records whether the row gave any text; its
                                    ' content is not used otherwise.
                                    strRowQ &= rowdata(columnIndex)
                                End If
                                ' Reading stops after as many cells as the table has columns,
                                ' counted by position in the row.
                                If iC% = Me.Columns.Count - 1 Then
                                    Exit For
                                End If
                            Next iC%
                            ' A row with no text ends the whole import, so rows after a blank one
                            ' are not loaded.
                            If strRowQ.Length Then
                                Me.Rows.Add(rowdata)
                            Else
                                Exit For
                            End If
                        End If
                    End If
                Next i%
            End Using
        Catch ex As Exception
            ' Rethrows to DataLoad for reporting; the Using block has already closed the file by
            ' then.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Turns header text into a column name: spaces are removed, German umlauts spelled out, and -
    ''' . ' ´ ` become underscores; e.g. Größe-Nr. 1 becomes Groeße_Nr_1, with ß kept as is.
    ''' </summary>
    Private Function ReplaceInvalidStr(ByVal Expression As String) As String
        Expression = Expression.Replace(" ", "")
        Expression = Expression.Replace("Ä", "Ae")
        Expression = Expression.Replace("ä", "ae")
        Expression = Expression.Replace("Ö", "Oe")
        Expression = Expression.Replace("ö", "oe")
        Expression = Expression.Replace("Ü", "Ue")
        Expression = Expression.Replace("ü", "ue")
        Expression = Expression.Replace("-", "_")
        Expression = Expression.Replace(".", "_")
        Expression = Expression.Replace("'", "_")
        Expression = Expression.Replace("´", "_")
        Expression = Expression.Replace("`", "_")
        Return Expression
    End Function

    ''' <summary>
    ''' Returns a zero-based column index by reading the reference letters as base 26 with A = 1,
    ''' e.g. C7 gives 3 - 1 = 2 and AB12 gives 1*26 + 2 - 1 = 27.
    ''' </summary>
    Private Function GetColumnIndexFromCell(ByVal cell As Cell) As Integer
        'define column names
        Dim columNames As New List(Of String) From {"A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z"}

        'get column "A", "B", etc. by removing the '1','2',... from "A1", "B1", ...
        'a cell without a reference follows the cell before it
        If cell.CellReference Is Nothing Then
            ' The recursion walks back to the nearest cell with a reference, or to the first cell
            ' in the row, which counts as column 0.
            Dim prevCell As Cell = cell.PreviousSibling(Of Cell)()
            If prevCell Is Nothing Then
                Return 0
            End If
            Return Me.GetColumnIndexFromCell(prevCell) + 1
        End If
        Dim strColumn As String = New String(cell.CellReference.Value.TakeWhile(Function(c) Char.IsLetter(c)).ToArray()).ToUpper
        Dim idx As Integer = 0
        For Each c As Char In strColumn
            idx = idx * 26 + columNames.IndexOf(c.ToString) + 1
        Next
        Return idx - 1
    End Function

    ''' <summary>
    ''' Any failure, such as a shared string index outside the table, returns an empty string
    ''' instead of throwing.
    ''' </summary>
    Private Function GetCellValue(ByVal document As SpreadsheetDocument, ByVal cell As Cell) As String
        Try
            If cell.DataType IsNot Nothing AndAlso cell.DataType.Value = CellValues.InlineString AndAlso cell.InlineString IsNot Nothing Then
                Return cell.InlineString.InnerText
            End If

            ' A cell with neither inline text nor a stored value, such as a formatted empty cell,
            ' yields an empty string.
            If IsNothing(cell.CellValue) Then
                Return ""
            End If

            Dim value As String = cell.CellValue.InnerText

            If cell.DataType IsNot Nothing AndAlso cell.DataType.Value = CellValues.SharedString Then
                ' For shared strings the cell stores an index, and the text is read from that
                ' entry of the workbook's shared string table.
                Return document.WorkbookPart.SharedStringTablePart.SharedStringTable.ChildElements(Integer.Parse(value)).InnerText
            Else
                ' Numbers, dates and booleans come back as stored text, so a date arrives as its
                ' serial number; no conversion takes place, because every column added here is
                ' String.
                Return value
            End If
        Catch ex As Exception
            Return ""
        End Try
    End Function
#End Region

End Class
