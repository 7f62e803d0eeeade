Option Strict Off
Option Explicit On
Imports System.Runtime.InteropServices.Marshal
Imports System.Reflection
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports System.IO
Imports System.String
Imports System.Text

Imports DocumentFormat.OpenXml

''' <summary>
''' In-memory log store with a single ITEM table whose primary key is the first column, ID, so
''' adding a second row with an existing ID is rejected by the key constraint.
''' </summary>
Public Class clsDsLog
	Inherits DataSet

    Public Sub New()

        Call initialize()

    End Sub

    Private Sub initialize()

        Try
            DataSetName = "LOG"

            With Tables.Add("ITEM")

                .Columns.Add("ID", GetType(Long))
                .Columns.Add("SEVERITY", GetType(String))
                .Columns.Add("METHODE", GetType(String))
                .Columns.Add("MESSAGE", GetType(String))
                .Columns.Add("ADDITIONALINFO", GetType(String))
                .Columns.Add("DATE", GetType(Date))

                Dim adcPk(0 To 0) As DataColumn

                For i As Integer = 0 To adcPk.Length - 1
                    adcPk(i) = .Columns(i)
                Next

                .PrimaryKey = adcPk

            End With

        Catch ex As Exception
            ' Errors from building the schema propagate to the caller, unlike the sibling data
            ' sets, which show a message box instead.
            Throw
        End Try

    End Sub

End Class

''' <summary>
''' Run-information data set with an "info" table holding user, machine and timestamp.
''' </summary>
Public Class clsDsLogRun
	Inherits DataSet

    Public Sub New()

        Call initialize()

    End Sub

    Private Sub initialize()

        Try

            DataSetName = "log"

            With Tables.Add("info")

                .Columns.Add("UserName", GetType(String))
                .Columns.Add("MachineName", GetType(String))
                .Columns.Add("Date", GetType(DateTime))

                Dim adcPk(0 To 0) As DataColumn

                For i As Integer = 0 To adcPk.Length - 1
                    adcPk(i) = .Columns(i)
                Next

                ' The key is UserName, the first column, so the table holds at most one row per
                ' user name.
                .PrimaryKey = adcPk

            End With
		Catch ex As Exception
			' A schema failure is only shown to the user, and the constructor still returns the
			' partly built data set.
			MsgBox(ex.ToString, MsgBoxStyle.Critical)
		End Try

    End Sub

End Class

''' <summary>
''' Data set with one ITEM table that keeps, per file, the fields #00 to #30 plus #TEXT01 and
''' #MEMO04, all stored as strings.
''' </summary>
Public Class clsDsNc
    Inherits DataSet

#Region "Interna"

    Public Sub New()
        Call initialize()
    End Sub

    Private Sub initialize()
        Try
            DataSetName = "NC"

            With Tables.Add("ITEM")

                .Columns.Add("#FILENAME", GetType(String))

                .Columns.Add("#00", GetType(String))
                .Columns.Add("#01", GetType(String))
                .Columns.Add("#02", GetType(String))
                .Columns.Add("#03", GetType(String))
                .Columns.Add("#04", GetType(String))
                .Columns.Add("#05", GetType(String))
                .Columns.Add("#06", GetType(String))
                .Columns.Add("#07", GetType(String))
                .Columns.Add("#08", GetType(String))
                .Columns.Add("#09", GetType(String))

                .Columns.Add("#10", GetType(String))
                .Columns.Add("#11", GetType(String))
                .Columns.Add("#12", GetType(String))
                .Columns.Add("#13", GetType(String))
                .Columns.Add("#14", GetType(String))
                .Columns.Add("#15", GetType(String))
                .Columns.Add("#16", GetType(String))
                .Columns.Add("#17", GetType(String))
                .Columns.Add("#18", GetType(String))
                .Columns.Add("#19", GetType(String))

                .Columns.Add("#20", GetType(String))
                .Columns.Add("#21", GetType(String))
                .Columns.Add("#22", GetType(String))
                .Columns.Add("#23", GetType(String))
                .Columns.Add("#24", GetType(String))
                .Columns.Add("#25", GetType(String))
                .Columns.Add("#26", GetType(String))
                .Columns.Add("#27", GetType(String))
                .Columns.Add("#28", GetType(String))
                .Columns.Add("#29", GetType(String))

                .Columns.Add("#30", GetType(String))

                .Columns.Add("#TEXT01", GetType(String))
                .Columns.Add("#MEMO04", GetType(String))

                ' The key array takes the first column, #FILENAME, so each file name can appear in
                ' only one row.
                Dim adcPk(0 To 0) As DataColumn

                For i As Integer = 0 To adcPk.Length - 1
                    adcPk(i) = .Columns(i)
                Next

                .PrimaryKey = adcPk

                ' Each caption is the column name followed by a resource text looked up under the
                ' name with "#" replaced by "H", e.g. "#05" uses key "H05" and "#FILENAME" uses
                ' "HFILENAME"; when no such resource exists GetString returns Nothing and the
                ' caption becomes just "#05 ".
                For Each adc As DataColumn In .Columns
                    adc.Caption = adc.ColumnName & " " & My.Resources.ResourceManager.GetString(adc.ColumnName.Replace("#", "H"))
                Next

            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub
#End Region

End Class
''' <summary>
''' Table loaded at construction from either an .xlsx workbook or a semicolon-separated text file,
''' with the first seven columns then renamed to fixed names.
''' </summary>
Public Class clsDtXlsx
    Inherits DataTable

    Private _XlsxFile As String = ""

    ''' <summary>
    ''' Loading happens inside the constructor, so the table is filled (or left partly filled after
    ''' an error message) before the caller gets it.
    ''' </summary>
    Public Sub New(strXlsxFile As String)
        TableName = "XLSX"
        _XlsxFile = strXlsxFile
        DataLoad()
    End Sub

    Public ReadOnly Property XlsxFile As String
        Get
            Return _XlsxFile
        End Get
    End Property

#Region "Interna"

    Private Sub DataLoad()
        Try
            ' Any path not ending in ".xlsx", compared case-insensitively, is read as
            ' semicolon-separated text.
            If _XlsxFile.EndsWith(".xlsx", StringComparison.CurrentCultureIgnoreCase) Then
                Call ExcelToDataTable()
            Else
                Call TxtToDataTable()
            End If
            If Me IsNot Nothing Then
                ' Renaming needs at least seven columns; with fewer, the index error lands in the
                ' Catch below and is shown as a message.
                Me.Columns(0).ColumnName = "ProjectNumber"
                Me.Columns(1).ColumnName = "B"
                Me.Columns(2).ColumnName = "Name"
                Me.Columns(3).ColumnName = "D"
                Me.Columns(4).ColumnName = "E"
                Me.Columns(5).ColumnName = "DrawingNumber"
                Me.Columns(6).ColumnName = "G"
            End If
            DtLocalize(Me)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub ExcelToDataTable()
        Try
            ' Counts the header rows that were loaded as data and must be removed at the end.
            Dim intHeaderRows As Integer = 1
            Using spreadSheetDocument As Packaging.SpreadsheetDocument = Packaging.SpreadsheetDocument.Open(_XlsxFile, False)
                Dim workbookPart As Packaging.WorkbookPart = spreadSheetDocument.WorkbookPart
                ' Takes the relationship id of the first sheet in the workbook's sheet list and
                ' resolves it to that sheet's worksheet part.
                Dim rId As String = spreadSheetDocument.WorkbookPart.Workbook.GetFirstChild(Of Spreadsheet.Sheets)().Elements(Of Spreadsheet.Sheet)().First().Id.Value
                Dim rows As IEnumerable(Of Spreadsheet.Row) = CType(spreadSheetDocument.WorkbookPart.GetPartById(rId), Packaging.WorksheetPart).Worksheet.GetFirstChild(Of Spreadsheet.SheetData)().Descendants(Of Spreadsheet.Row)()
                If rows.Count > 1 Then
                    ' A first row with only one child element is treated as a title line, so the
                    ' column names come from the second row and two header rows are dropped later.
                    If rows.ElementAt(0).ChildElements.Count > 1 Then
                        For Each cell As Spreadsheet.Cell In rows.ElementAt(0)
                            ' Column names are the cell texts; a duplicate name makes Columns.Add
                            ' throw, and an empty one gets a default name.
                            Me.Columns.Add(GetCellValue(spreadSheetDocument, cell))
                        Next
                    Else
                        For Each cell As Spreadsheet.Cell In rows.ElementAt(1)
                            Me.Columns.Add(GetCellValue(spreadSheetDocument, cell))
                        Next
                        intHeaderRows = 2
                    End If
                End If
                ' Header rows are loaded like data rows here and removed after the loop.
                For Each row As Spreadsheet.Row In rows
                    Dim drData As DataRow = Me.NewRow
                    Dim strData As String = ""
                    For i As Integer = 0 To row.Descendants(Of Spreadsheet.Cell)().Count - 1
                        Dim cell As Spreadsheet.Cell = row.Descendants(Of Spreadsheet.Cell)().ElementAt(i)
                        Dim columnReference As Integer = GetColumnIndexFromCell(cell)
                        ' Cells are placed by their column letter rather than their position, so
                        ' gaps in sparse rows stay in the right column; cells beyond the known
                        ' columns are skipped.
                        If columnReference < Columns.Count Then
                            drData(columnReference) = GetCellValue(spreadSheetDocument, cell)
                            strData &= drData(columnReference)
                        End If
                        ' Stops after at most Columns.Count cells of the row have been visited.
                        If i = Columns.Count - 1 Then
                            Exit For
                        End If
                    Next
                    ' The first row whose in-range cells are all empty ends the import, and no
                    ' later rows are read.
                    If strData.Length = 0 Then
                        Exit For
                    End If
                    Me.Rows.Add(drData)
                Next
            End Using
            For h As Integer = 1 To intHeaderRows
                Rows.RemoveAt(0)
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Turns a cell reference into a zero-based column index, e.g. "AB12": A gives 0*26+1=1, B
    ''' gives 1*26+2=28, and 28-1 returns 27.
    ''' </summary>
    Private Function GetColumnIndexFromCell(cell As Spreadsheet.Cell) As Integer
        Dim ss As New List(Of String)({"A", "B", "C", "D", "E", "F", "G", "H", "I", "J", "K", "L", "M", "N", "O", "P", "Q", "R", "S", "T", "U", "V", "W", "X", "Y", "Z"})
        Dim str As String = New String(cell.CellReference.Value.TakeWhile(Function(c) Char.IsLetter(c)).ToArray()).ToUpper
        Dim idx As Integer = 0
        For Each c As Char In str
            idx = idx * 26 + ss.IndexOf(c.ToString) + 1
        Next
        Return idx - 1
    End Function

    ''' <summary>
    ''' Returns the displayed text of a cell: values of shared-string cells are indexes into the
    ''' workbook's shared string table, while other cells return their stored value text unchanged.
    ''' </summary>
    Private Function GetCellValue(document As Packaging.SpreadsheetDocument, cell As Spreadsheet.Cell) As String
        Try
            If IsNothing(cell.CellValue) Then
                Return ""
            End If
            Dim value As String = cell.CellValue.InnerXml

            If Not cell.DataType Is Nothing AndAlso cell.DataType.Value = Spreadsheet.CellValues.SharedString Then
                Dim sst As Spreadsheet.SharedStringTable = document.WorkbookPart.SharedStringTablePart.SharedStringTable
                Return sst.ChildElements(Integer.Parse(value)).InnerText
            Else
                Return value
            End If
        Catch
            ' Any lookup failure, such as a bad index or a missing string table, yields an empty
            ' string instead of aborting the import.
            Return ""
        End Try
    End Function

    Private Sub TxtToDataTable()
        Try
            '//ANSI
            Dim enc As Encoding = Encoding.GetEncoding(1252)

            ' Lines are split on LF only; the Trim calls below remove a trailing CR from CRLF
            ' files.
            Dim TextLine() As String = File.ReadAllText(_XlsxFile, enc).Split(ControlChars.Lf)
            If TextLine.Count > 0 Then
                ' The first line supplies the column names.
                Dim strItem As String = TextLine(0).Trim
                Dim ary() As String
                ary = strItem.Split(";")
                For Each strColumn As String In ary
                    Me.Columns.Add(strColumn.Trim)
                Next
                For Each strItem In TextLine
                    strItem = strItem.Trim
                    ' Blank lines and lines starting with "Artikel;Zeichnungsnummer",
                    ' case-insensitively, are skipped, so a first line without that prefix is also
                    ' kept as a data row.
                    If strItem.Length > 0 AndAlso Not strItem.StartsWith("Artikel;Zeichnungsnummer", StringComparison.CurrentCultureIgnoreCase) Then
                        ary = strItem.Split(";")
                        ' A line with more fields than columns makes Rows.Add throw; fewer fields
                        ' leave the remaining columns empty.
                        Me.Rows.Add(ary)
                    End If
                Next
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Returns a copy of this table whose DefaultView is sorted by strSort (a DataView sort
    ''' expression such as "Name ASC"); the copy's Rows keep their load order, so callers must read
    ''' the view for sorted output.
    ''' </summary>
    Public Function GetDtSort(strSort As String) As DataTable
        Dim dtClone As New DataTable(TableName)
        ' Merge into the empty table copies both schema and rows.
        dtClone.Merge(Me)
        ' Marks the copied rows as unchanged so they do not appear as added rows.
        dtClone.AcceptChanges()
        DtLocalize(Me)
        dtClone.DefaultView.Sort = strSort
        Return dtClone
    End Function

#End Region

End Class
