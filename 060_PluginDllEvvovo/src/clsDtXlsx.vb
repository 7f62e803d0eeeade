' Loads the first worksheet of an .xlsx file into a DataTable named "XLSX" as soon as it is
' constructed, using the Open XML SDK. Columns are named after spreadsheet column letters and kept
' in column-index order through a sorted list. The first row defines the initial columns and is
' stored as data as well, and later rows add any new letters. Every value is stored as text, and
' rows whose cells are all empty are dropped. An optional MyTask receives progress keyed by the
' current task id and can cancel the load, and every error reaches the caller.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.Data
Imports SolmeFen
Imports DocumentFormat.OpenXml.Spreadsheet
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml
Imports System.Threading.Tasks
Imports System.Collections.Generic
Imports System.Text
Imports BrariTro

Public Class clsDtXlsx
    Inherits DataTable
    ''' <summary>
    ''' Optional; when Nothing, no progress is reported and the load cannot be cancelled.
    ''' </summary>
    Private _objTask As MyTask = Nothing
    Private _XlsxFile As String = ""

    Public Sub New(strXlsxFile As String, objMyTask As MyTask)
        MyBase.New()
        TableName = "XLSX"

        _XlsxFile = strXlsxFile
        _objTask = objMyTask

        ' Loading happens inside the constructor, so a bad file or a cancellation surfaces as an
        ' exception from New.
        DataLoad()

    End Sub

    Public ReadOnly Property XlsxFile As String
        Get
            Return _XlsxFile
        End Get
    End Property

    Private Sub DataLoad()
        Try
            ExcelToDataTable()

        Catch ex As Exception
            Throw
        End Try
        Exit Sub

    End Sub

    Private Sub ExcelToDataTable()
        Try
            ' Outside a running task CurrentId is Nothing, so the progress entry is looked up with
            ' id 0.
            Dim intTaskId As Integer = Task.CurrentId.GetValueOrDefault()
            Dim objGicProgressChangedEventArgs As LorvotroProgressChangedEventArgs = Nothing

            If _objTask IsNot Nothing Then
                objGicProgressChangedEventArgs = _objTask.Item(intTaskId)

                ' Both flags are combined so the receiver uses the text and the numeric value.
                objGicProgressChangedEventArgs.ProgressState = LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText Or LorvotroProgressChangedEventArgs.ProgressStateType.ProgressValue
                objGicProgressChangedEventArgs.ProgressText = clsGlobal.RmI.GetString("msg_XlsxLoad", "XLSX laden")
                objGicProgressChangedEventArgs.ProgressValue = 0
            End If

            ' Opened read-only (isEditable False); the file is closed when the Using block ends,
            ' even on cancellation.
            Using objDoc As SpreadsheetDocument = SpreadsheetDocument.Open(_XlsxFile, False)
                Dim objWbPart As WorkbookPart = objDoc.WorkbookPart
                ' Takes the first Sheet element in workbook order and resolves its relationship id
                ' to the worksheet part; a workbook without sheets throws here.
                Dim strRelId As String = objDoc.WorkbookPart.Workbook.GetFirstChild(Of Sheets).Elements(Of Sheet).First.Id.Value
                Dim worksheetPart As WorksheetPart = CType(objDoc.WorkbookPart.GetPartById(strRelId), WorksheetPart)

                Dim objRows As IEnumerable(Of Row) = worksheetPart.Worksheet.GetFirstChild(Of SheetData).Descendants(Of Row)()
                ' Excel-Datei in IEnumerable importieren
                If objGicProgressChangedEventArgs IsNot Nothing Then
                    objGicProgressChangedEventArgs.ProgressMax = objRows.Count
                End If

                ' Maps zero-based column index to letter name, sorted by index. If the first row
                ' holds A and C they get ordinals 0 and 1; a later B (index 1) sorts between them,
                ' IndexOfValue gives 1, and C moves to ordinal 2.
                Dim objColumnInfo As New SortedList(Of Integer, String)

                For rowIndex As Integer = 0 To objRows.Count - 1
                    Dim objRow As Row = objRows(rowIndex)

                    If rowIndex = 0 Then
                        ' A repeated column letter in this row would make SortedList.Add or
                        ' Columns.Add throw.
                        For Each objCell As Cell In objRow

                            Dim code As String = CStr(GetColumnIndexFromCell(objCell))
                            Dim strColumn As String = GetColumnNameFromCell(objCell)
                            objColumnInfo.Add(CInt(code), strColumn)
                            Me.Columns.Add(strColumn).SetOrdinal(objColumnInfo.IndexOfValue(strColumn))
                        Next
                    End If

                    Dim isEmptyRow As Boolean = False
                    Dim dataRow As DataRow = Me.NewRow()

                    ' Only cells stored in the file are visited, so absent cells leave DBNull in
                    ' their columns.
                    For i As Integer = 0 To objRow.Descendants(Of Cell)().Count - 1
                        Dim objCell As Cell = objRow.Descendants(Of Cell)().ElementAt(i)
                        Dim strColumn As String = GetColumnNameFromCell(objCell)

                        ' Add the column if it does not exist yet
                        If Not Me.Columns.Contains(strColumn) Then
                            Dim code As String = CStr(GetColumnIndexFromCell(objCell))
                            objColumnInfo.Add(CInt(code), strColumn)
                            Me.Columns.Add(strColumn).SetOrdinal(objColumnInfo.IndexOfValue(strColumn))

                        End If

                        Dim strText As String = Me.GetCellValue(objDoc, objCell)
                        ' Despite its name, the flag becomes True once any cell has text, and only
                        ' such rows are kept.
                        If strText.Length > 0 Then isEmptyRow = True
                        ' Columns created with only a name are String columns, so numbers and
                        ' dates are kept as text.
                        dataRow(strColumn) = strText
                    Next

                    If isEmptyRow Then Me.Rows.Add(dataRow)

                    ' Counts every row, dropped ones included, so the value reaches ProgressMax at
                    ' the end.
                    If objGicProgressChangedEventArgs IsNot Nothing Then objGicProgressChangedEventArgs.ProgressValue += 1

                    If _objTask IsNot Nothing Then
                        ' Checked once per row; the resulting OperationCanceledException is
                        ' rethrown to the caller.
                        If _objTask.Cts.Token.IsCancellationRequested Then
                            _objTask.Cts.Token.ThrowIfCancellationRequested()
                        End If
                    End If

                Next

            End Using

            ' Marks all loaded rows Unchanged, so GetChanges later reports only edits made after
            ' loading.
            Me.AcceptChanges()

        Catch ex As Exception
            Throw
        End Try
        Exit Sub

    End Sub

    ''' <summary>
    ''' Spaces go first, then umlauts become two letters, then - . ' ´ ` become underscores; "Ü-Wert
    ''' 2" gives "Ue_Wert2". Other characters, such as ß, stay as they are.
    ''' </summary>
    Private Function ReplaceInvalidStr(Expression As String) As String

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

    Private Shared Function GetColumnNameFromCell(ByRef cell As Cell) As String
        Dim strColumnName As New StringBuilder()

        ' A cell without a reference is named after its column index, e.g. 27 gives "AB".
        If cell.CellReference Is Nothing Then
            ' The decrement before each digit makes this bijective base 26: index 25 gives "Z" and
            ' index 26 gives "AA", not "BA".
            Dim intIdx As Integer = GetColumnIndexFromCell(cell) + 1
            Do While intIdx > 0
                intIdx -= 1
                strColumnName.Insert(0, Chr(65 + intIdx Mod 26))
                intIdx \= 26
            Loop
            Return strColumnName.ToString()
        End If

        ' Leading letters are kept up to the first digit, so "BC12" yields "BC".
        For Each c As Char In cell.CellReference.Value
            If Char.IsLetter(c) Then
                strColumnName.Append(c)
            Else
                Return strColumnName.ToString()
            End If
        Next

        Return strColumnName.ToString()
    End Function

    Private Shared Function GetColumnIndexFromCell(ByRef cell As Cell) As Integer
        Dim intAsciiCodeForA As Integer = 65
        Dim intPrevCharAscii As Integer = 0
        Dim intCodeIdx As Integer = 0

        ' A cell without a reference follows the cell before it.
        If cell.CellReference Is Nothing Then
            ' Walks back through siblings until one has a reference; if none has, the first cell
            ' counts as index 0.
            Dim objPrevCell As Cell = cell.PreviousSibling(Of Cell)()
            If objPrevCell Is Nothing Then Return 0
            Return GetColumnIndexFromCell(objPrevCell) + 1
        End If

        ' Zero-based: "A" is 0 and "Z" is 25; for "AB", A gives 0, then (0+1)*26+1 = 27. Uppercase
        ' letters are assumed, since Asc is measured from 65.
        For Each c As Char In cell.CellReference.Value
            If Char.IsLetter(c) Then
                Dim intCharAsciiCode As Integer = Asc(c) - intAsciiCodeForA
                If intCodeIdx = 0 Then
                    intPrevCharAscii = intCharAsciiCode
                Else
                    intPrevCharAscii = (intPrevCharAscii + 1) * 26 + intCharAsciiCode
                End If

                intCodeIdx += 1
            Else
                Return intPrevCharAscii
            End If
        Next

        Return intPrevCharAscii
    End Function

    Private Function GetCellValue(ByRef document As SpreadsheetDocument,
                                  ByRef cell As Cell) As String


        Try
            ' Inline strings carry their text in the cell itself, not in CellValue.
            If cell.DataType IsNot Nothing AndAlso cell.DataType.Value = CellValues.InlineString AndAlso cell.InlineString IsNot Nothing Then Return cell.InlineString.InnerText
            If IsNothing(cell.CellValue) Then Return ""
            Dim objSt As String = cell.CellValue.InnerText
            If cell.DataType IsNot Nothing AndAlso cell.DataType.Value = CellValues.SharedString Then
                ' The cell value is an index into the shared string table; InnerText joins every
                ' text run of a rich-text entry.
                Return document.WorkbookPart.SharedStringTablePart.SharedStringTable.ChildElements(Integer.Parse(objSt)).InnerText
            Else
                ' Other cells return the stored text, so numbers and dates come back in their raw
                ' stored form.
                Return objSt
            End If
        Catch
            ' Any failure, such as a bad index or a missing shared string part, yields "", so the
            ' cell counts as empty when rows are filtered.
            Return ""
        End Try

    End Function

End Class
