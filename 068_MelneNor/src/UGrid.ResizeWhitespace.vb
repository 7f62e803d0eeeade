' Shared helpers for Infragistics UltraGrid: resizing rows and columns by a combinable flag mode,
' stripping whitespace from string values, handling the Enter key, and sorting cells
' alphanumerically. The whitespace routines all return at once unless the private RemoveWhitespace
' flag is True. They form a chain: dataset, then table, then row, then RemoveWhitespaceValue, with
' the active grid cell handled on its own. Each asks IsMultiline whether a column may keep line
' breaks, which uses the set filled by ColumnsMultilineInit or, when that set is Nothing, the
' column's MaxLength. KeyDownReturn reads the two shared mode fields and returns the mode it acted
' on, or 0.
Option Explicit On

Imports System.Linq

Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinEditors

Partial Public Class UGrid

    Public Shared DefaultRowHeight As Integer
    ''' <summary>
    ''' Number of extra rows above and below the visible window that RowColResize auto-sizes in
    ''' VisibleRows mode; as an Integer it starts at 0, so only the visible rows are sized until it
    ''' is set.
    ''' </summary>
    Public Shared RowTolerance As Integer

    ''' <summary>
    ''' Master switch for the whitespace routines; while False (the Boolean default) they change
    ''' nothing and RemoveWhitespaceValue returns its input as is.
    ''' </summary>
    Private Shared RemoveWhitespace As Boolean
    ''' <summary>
    ''' Column keys marked multiline, compared case-insensitively; Nothing means IsMultiline falls
    ''' back to the MaxLength rule.
    ''' </summary>
    Private Shared _ColumnsMultiline As HashSet(Of String)

    ''' <summary>
    ''' Read by KeyDownReturn when Enter is pressed in a filter row: 12 moves to the first data row,
    ''' 13 to the previous row, and any other value only leaves edit mode on the first cell.
    ''' </summary>
    Public Shared KeyDownReturnFilterMode As Integer
    ''' <summary>
    ''' Read by KeyDownReturn when Enter is pressed in a data row without Shift: 0, 21, 22 and 23
    ''' select the handling, and any other value does nothing but is still returned.
    ''' </summary>
    Public Shared KeyDownReturnMode As Integer

    Public Shared Sub SetColDateTimeMaskInput(ByRef ugCol As UltraGridColumn) 'Frees up format option so the user can change the DateTime setting.
        If ugCol.DataType Is GetType(DateTime) Then
            ugCol.Style = ColumnStyle.Edit
            ' Format is cleared before the mask is set, so the mask, not a format string, governs
            ' how the column is edited; non-DateTime columns are left untouched.
            If ugCol.Format IsNot Nothing Then ugCol.ResetFormat()
            ugCol.MaskInput = "{date} {longtime}"
            ugCol.MaskDataMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.Raw
            ugCol.MaskDisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludeBoth
        End If
    End Sub

#Region "RowColResize"
    ''' <summary>
    ''' iRowColResizeMode is a sum of enumRowColResize flags. For example, 5 (ColIncludeCells +
    ''' VisibleRows) sizes columns by cell content, auto-sizes the visible rows, then sizes the
    ''' columns again and scrolls the active row back into view. Any exception is shown in a message
    ''' box and not passed on.
    ''' </summary>
    Public Shared Sub RowColResize(ByRef ug As UltraGrid, iRowColResizeMode As Integer)
        Try
            'Code from help Infragistics russianWindows UltraWinGrid 2009 Vol 2\...\Programming Guide\Resizing Columns and Rows Interactively.htm
            'https://help.infragistics.com/Help/Doc/UltraWinGrid/2009.2/EN/WinForms/Programming_Guide/Resizing_Columns_and_Rows_Interactively.html

            'Note: Don´t edit resize code here.
            'Edit in RowColResizeRowColResize @ Namespace Lorvotro (= LorvotroOld\UGridResize.vb)
            'I moved this code here only to have the custom resize right after the core resize called inside the databand. Alternatively I could have called UgRowHeightReset from my own part of the code with IncludeCells as default.
            'Otherwise problems will occur in a layout file.

#Region "Reset RowColResize"
            ' Only an exact 0 resets; since 0 carries no row flags, the method then also ends in
            ' the Else branch at the bottom, which sets Synchronized sizing once more.
            If iRowColResizeMode = enumRowColResize.RowColSizeReset Then 'reset
                ug.DisplayLayout.Override.RowSizing = RowSizing.Sychronized
                ug.DisplayLayout.Override.DefaultRowHeight = 25
                ug.Update()
                ug.DisplayLayout.Override.RowSizing = RowSizing.Sychronized
                ug.DisplayLayout.Rows.FilterRow.Height = 25
                With ug.DisplayLayout.Bands.GetEnumerator
                    Do While .MoveNext
                        Dim ugBand = .Current
                        ' Hidden bands keep their column widths.
                        If ugBand.Hidden = False Then
                            With ugBand.Columns.GetEnumerator
                                Do While .MoveNext
                                    .Current.ResetWidth()
                                Loop
                            End With
                        End If
                    Loop
                End With
            Else
                ' Any nonzero mode switches to Free sizing so each row can keep its own height
                ' from PerformAutoSize.
                ug.DisplayLayout.Override.RowSizing = RowSizing.Free
            End If
#End Region

            '        Generally it is best to use .AllRowsInBand to perform the auto resize so
            '        you can guarantee that all cell content will be accommodated by the new flow layout.
            '        However, this can be slow if there are a very large number of rows.
            '        'https://help.infragistics.com/Help/Doc/UltraWinGrid/2017.2/EN/WinForms/{E2FC3F14-426B-4E32-9F48-257037735F1D}.htm#The_INF_WF_Performing_Automatic_Column_Sizing_Col

            If (iRowColResizeMode And CInt(enumRowColResize.ColIncludeCells Or enumRowColResize.ColIncludeHeader)) = CInt(enumRowColResize.ColIncludeCells Or enumRowColResize.ColIncludeHeader) Then
                ' Both column flags set: size by cells, header and summary rows; the branches
                ' below handle a single flag.
                ug.DisplayLayout.PerformAutoResizeColumns(False, PerformAutoSizeType.None, AutoResizeColumnWidthOptions.IncludeCells Or AutoResizeColumnWidthOptions.IncludeHeader Or AutoResizeColumnWidthOptions.IncludeSummaryRows)
            ElseIf (iRowColResizeMode And CInt(enumRowColResize.ColIncludeCells)) = CInt(enumRowColResize.ColIncludeCells) Then
                ug.DisplayLayout.PerformAutoResizeColumns(False, PerformAutoSizeType.None, AutoResizeColumnWidthOptions.IncludeCells)
            ElseIf (iRowColResizeMode And CInt(enumRowColResize.ColIncludeHeader)) = CInt(enumRowColResize.ColIncludeHeader) Then
                ug.DisplayLayout.PerformAutoResizeColumns(False, PerformAutoSizeType.None, AutoResizeColumnWidthOptions.IncludeHeader)
            End If
            ' The Integer result is converted to Boolean, so any nonzero bit, meaning either
            ' column flag, triggers the update.
            If (iRowColResizeMode And CInt(enumRowColResize.ColIncludeCells Or enumRowColResize.ColIncludeHeader)) Then
                ug.Update()
            End If

            Dim activerow As UltraGridRow = Nothing
            ' The active row is captured before the row heights change so it can be scrolled back
            ' into view at the end.
            If (iRowColResizeMode And CInt(enumRowColResize.VisibleRows Or enumRowColResize.SelectedRows)) Then
                activerow = ug.ActiveRow
            End If
#Region "Resize all rows in visible rows"
            If (iRowColResizeMode And CInt(enumRowColResize.VisibleRows)) = CInt(enumRowColResize.VisibleRows) Then
                Dim regionRows As Object()
                With ug.ActiveRowScrollRegion
                    regionRows = .VisibleRows.All
                End With
                If regionRows.Count > 0 Then
                    ' Starts from the first entry's index, then moves to the first data row,
                    ' skipping entries such as header or filter rows at the top of the region; if
                    ' none is a data row, the first entry's index stays.
                    Dim FirstVisibleRowIndex As Integer = CType(regionRows(0).Row.Index, Integer)
                    Dim RowIndexLast As Integer
                    For I As Integer = 0 To regionRows.Count - 1
                        If CType(regionRows(I).Row.IsDataRow, Boolean) Then
                            FirstVisibleRowIndex = CType(regionRows(I).Row.Index, Integer)
                            Exit For
                        End If
                    Next
                    RowIndexLast = CType(regionRows(regionRows.Count - 1).Row.Index, Integer)
                    ' Widens the visible window by RowTolerance on each side, then clamps it to
                    ' the rows of the grid. For example, visible rows 10..30 with
                    ' tolerance 5 become 5..35.
                    FirstVisibleRowIndex -= RowTolerance
                    RowIndexLast += RowTolerance
                    If FirstVisibleRowIndex < 0 Then
                        FirstVisibleRowIndex = 0
                    End If
                    ' The upper bound is capped at the row count minus one.
                    If RowIndexLast >= ug.Rows.Count Then
                        RowIndexLast = ug.Rows.Count - 1
                    End If
                    ' The indices address ug.Rows, and non-data rows in the range are skipped.
                    For I As Integer = FirstVisibleRowIndex To RowIndexLast
                        Dim tRow As UltraGridRow = ug.Rows(I)
                        If tRow.IsDataRow Then
                            tRow.PerformAutoSize()
                            ' Assigns the auto-sized height back to the row as its own Height
                            ' value.
                            tRow.Height = tRow.Height
                        End If
                    Next
                End If
            End If
#End Region
#Region "Resize all rows in selected rows"
            ' Selected rows are sized wherever they are, visible or not, with no data-row check.
            If (iRowColResizeMode And CInt(enumRowColResize.SelectedRows)) = CInt(enumRowColResize.SelectedRows) Then
                With ug.Selected.Rows.GetEnumerator()
                    Do While .MoveNext
                        Dim selectedRow As UltraGridRow = .Current
                        selectedRow.PerformAutoSize()
                        selectedRow.Height = selectedRow.Height
                    Loop
                End With
            End If
#End Region

            ' After any row pass the grid is updated and the same column pass as above is repeated
            ' on the new row heights.
            If (iRowColResizeMode And (CInt(enumRowColResize.VisibleRows Or enumRowColResize.SelectedRows))) Then
                'Deviation from help Infragistics 2009.2 page 493
                ug.Update()
                If (iRowColResizeMode And CInt(enumRowColResize.ColIncludeCells Or enumRowColResize.ColIncludeHeader)) = CInt(enumRowColResize.ColIncludeCells Or enumRowColResize.ColIncludeHeader) Then
                    ug.DisplayLayout.PerformAutoResizeColumns(False, PerformAutoSizeType.None, AutoResizeColumnWidthOptions.IncludeCells Or AutoResizeColumnWidthOptions.IncludeHeader Or AutoResizeColumnWidthOptions.IncludeSummaryRows)
                ElseIf (iRowColResizeMode And CInt(enumRowColResize.ColIncludeCells)) = CInt(enumRowColResize.ColIncludeCells) Then
                    ug.DisplayLayout.PerformAutoResizeColumns(False, PerformAutoSizeType.None, AutoResizeColumnWidthOptions.IncludeCells)
                ElseIf (iRowColResizeMode And CInt(enumRowColResize.ColIncludeHeader)) = CInt(enumRowColResize.ColIncludeHeader) Then
                    ug.DisplayLayout.PerformAutoResizeColumns(False, PerformAutoSizeType.None, AutoResizeColumnWidthOptions.IncludeHeader)
                End If
                If (iRowColResizeMode And CInt(enumRowColResize.ColIncludeCells Or enumRowColResize.ColIncludeHeader)) Then
                    ug.Update()
                End If
                ' IsRowVisible decides whether the active row captured earlier has to be scrolled
                ' back into the region.
                If activerow IsNot Nothing AndAlso IsRowVisible(activerow) = False Then
                    ug.ActiveRowScrollRegion.ScrollRowIntoView(activerow)
                End If
            Else
                ' Modes without row flags end here with Synchronized sizing. For example, mode 1
                ' set Free above, sized the columns, and returns to Synchronized now.
                ug.DisplayLayout.Override.RowSizing = RowSizing.Sychronized
                ug.Update()
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Values are powers of two so they can be combined; RowColSizeReset, being 0, only applies
    ''' when passed alone. XmlEnum stores each value as its number text.
    ''' </summary>
    Public Enum enumRowColResize
        <System.Xml.Serialization.XmlEnum("0")>
        <ComponentModel.Description("RowColSizeReset")> RowColSizeReset = 0
        <System.Xml.Serialization.XmlEnum("1")>
        <ComponentModel.Description("ColIncludeCells")> ColIncludeCells = 1
        <System.Xml.Serialization.XmlEnum("2")>
        <ComponentModel.Description("ColIncludeHeader")> ColIncludeHeader = 2
        <System.Xml.Serialization.XmlEnum("4")>
        <ComponentModel.Description("VisibleRows")> VisibleRows = 4
        <System.Xml.Serialization.XmlEnum("8")>
        <ComponentModel.Description("SelectedRows")> SelectedRows = 8
    End Enum
#End Region

#Region "RemoveWhitespace"
    ''' <summary>
    ''' Does nothing while the flag is False, leaving the previous set in place. A Nothing or empty
    ''' table sets the set to Nothing, so IsMultiline uses MaxLength. Otherwise the Key of every row
    ''' whose MultiLine column is True is added, and duplicates collapse in the HashSet. An error,
    ''' such as a missing column, is shown in a message box and can leave the set partly filled.
    ''' </summary>
    Public Shared Sub ColumnsMultilineInit(ByRef dtLayCol As DataTable)
        Try
            If RemoveWhitespace = False Then Exit Sub
            If dtLayCol Is Nothing OrElse dtLayCol.Rows.Count = 0 Then
                _ColumnsMultiline = Nothing
            Else
                _ColumnsMultiline = New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                For Each dr As DataRow In dtLayCol.Select("MultiLine = True")
                    _ColumnsMultiline.Add(dr("Key").ToString())
                Next
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Cleans every table, and with bolAcceptChanges each table and then the whole dataset accept
    ''' their changes, so the cleaned values become the new original values; a Nothing ds throws,
    ''' since nothing here catches.
    ''' </summary>
    Public Shared Sub RemoveWhitespaceModifiedDs(ByRef ds As DataSet, bolModified As Boolean, bolAcceptChanges As Boolean)
        If RemoveWhitespace = False Then Exit Sub
        For Each dt As DataTable In ds.Tables
            RemoveWhitespaceModifiedDt(dt, bolModified, bolAcceptChanges)
        Next
        If bolAcceptChanges Then
            ds.AcceptChanges()
        End If
    End Sub
    Public Shared Sub RemoveWhitespaceModifiedDt(ByRef dt As DataTable, bolModified As Boolean, bolAcceptChanges As Boolean)
        If RemoveWhitespace = False Then Exit Sub
        If bolModified Then
            ' Added rows plus the original view of modified rows are taken as an array, so value
            ' changes in the loop do not alter what is being enumerated.
            For Each dr As DataRow In dt.Select(Nothing, Nothing, DataViewRowState.Added Or DataViewRowState.ModifiedOriginal)
                RemoveWhitespaceModifiedDr(dr, bolModified)
            Next
        Else
            ' Here the row state is checked directly, which picks the same Added and Modified
            ' rows.
            For Each dr As DataRow In dt.Rows
                If dr.RowState = DataRowState.Added OrElse dr.RowState = DataRowState.Modified Then
                    RemoveWhitespaceModifiedDr(dr, bolModified)
                End If
            Next
        End If
        If bolAcceptChanges Then
            dt.AcceptChanges()
        End If
    End Sub
    ''' <summary>
    ''' Only String columns with a non-null current value are cleaned. With bolModified, Added rows
    ''' are always cleaned and Modified rows only in columns whose current value differs from the
    ''' original. For example, original "A" and current "A " become "A". Without it, a column is
    ''' cleaned when the row has no Original version or the value differs, so rows in any state
    ''' qualify.
    ''' </summary>
    Public Shared Sub RemoveWhitespaceModifiedDr(ByRef dr As DataRow, bolModified As Boolean)
        If RemoveWhitespace = False Then Exit Sub
        For Each dc As DataColumn In dr.Table.Columns
            If dc.DataType Is GetType(String) Then
                If bolModified Then
                    If dr.RowState = DataRowState.Added Then
                        If dr(dc.ColumnName, DataRowVersion.Current) IsNot DBNull.Value Then
                            dr(dc.ColumnName) = RemoveWhitespaceValue(dr(dc.ColumnName), IsMultiline(dc))
                        End If
                    ElseIf dr.RowState = DataRowState.Modified Then
                        If dr(dc.ColumnName, DataRowVersion.Current) IsNot DBNull.Value AndAlso dr(dc.ColumnName, DataRowVersion.Original).Equals(dr(dc.ColumnName, DataRowVersion.Current)) = False Then
                            dr(dc.ColumnName) = RemoveWhitespaceValue(dr(dc.ColumnName), IsMultiline(dc))
                        End If
                    End If
                Else
                    If dr(dc.ColumnName, DataRowVersion.Current) IsNot DBNull.Value AndAlso (dr.HasVersion(DataRowVersion.Original) = False OrElse dr(dc.ColumnName, DataRowVersion.Original).Equals(dr(dc.ColumnName, DataRowVersion.Current)) = False) Then
                        dr(dc.ColumnName) = RemoveWhitespaceValue(dr(dc.ColumnName), IsMultiline(dc))
                    End If
                End If
            End If
        Next
    End Sub
    ''' <summary>
    ''' Exchange line breaks with one space, then trim.
    ''' </summary>
    ''' <param name="ug">Grid</param>
    Public Shared Sub RemoveWhitespaceUgCell(ByRef ug As UltraGrid)
        If RemoveWhitespace = False Then Exit Sub
        Dim activeCell As UltraGridCell = ug.ActiveCell
        ' Only the active cell outside the filter row is considered, and only if its editor
        ' reports it is editable.
        If (activeCell IsNot Nothing) AndAlso ((activeCell.Row.IsFilterRow = False)) Then
            Dim element As Infragistics.Win.EmbeddableUIElementBase = Nothing
            Dim editable As Boolean
            activeCell.EditorResolved.GetEditStatus(element, editable)
            If editable AndAlso activeCell.EditorResolved.Value IsNot DBNull.Value AndAlso activeCell.Column.DataType Is GetType(String) Then
                ' The editor's value is rewritten, so the pending edit text is cleaned before it
                ' reaches the cell.
                activeCell.EditorResolved.Value = RemoveWhitespaceValue(activeCell.EditorResolved.Value, IsMultiline(activeCell.Column))
            End If
        End If
    End Sub
    ''' <summary>
    ''' Multiline values are only trimmed. Single-line values have each CR LF pair replaced by one
    ''' space and are then trimmed, so "a" CR LF "b " becomes "a b"; a lone CR or LF inside the text
    ''' stays. A result of length 0 becomes DBNull, and any exception returns the input unchanged.
    ''' </summary>
    Public Shared Function RemoveWhitespaceValue(ByRef orgValue As Object, bolMultiline As Boolean) As Object
        Try
            If RemoveWhitespace = False Then Return orgValue
            If (orgValue Is DBNull.Value) = True Then Return orgValue
            Dim result As Object = DBNull.Value
            If bolMultiline Then
                result = orgValue.ToString.Trim
            Else
                result = System.Text.RegularExpressions.Regex.Replace(orgValue.ToString, "\r\n", " ").ToString.Trim
            End If
            If result.ToString.Length = 0 Then result = DBNull.Value
            Return result
        Catch ex As Exception
            Return orgValue
        End Try
    End Function
    ''' <summary>
    ''' Without the set, MaxLength 1 to 255 means single-line and anything else, including -1 for
    ''' unlimited, means multiline: 50 gives False, -1 gives True. With the set, only listed column
    ''' names are multiline.
    ''' </summary>
    Private Shared Function IsMultiline(dc As DataColumn) As Boolean
        If _ColumnsMultiline Is Nothing Then
            If 0 < dc.MaxLength AndAlso dc.MaxLength <= 255 Then
                Return False
            Else
                Return True
            End If
        Else
            If _ColumnsMultiline.Contains(dc.ColumnName) Then
                Return True
            Else
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' Same rule as the DataColumn overload, matched by the grid column's Key.
    ''' </summary>
    Private Shared Function IsMultiline(ugCol As UltraGridColumn) As Boolean
        If _ColumnsMultiline Is Nothing Then
            If 0 < ugCol.MaxLength AndAlso ugCol.MaxLength <= 255 Then
                Return False
            Else
                Return True
            End If
        Else
            If _ColumnsMultiline.Contains(ugCol.Key) Then
                Return True
            Else
                Return False
            End If
        End If
    End Function
    ''' <summary>
    ''' Unlike the two private overloads, a missing set here gives False rather than a MaxLength
    ''' check.
    ''' </summary>
    Public Shared Function IsMultiline(columnName As String) As Boolean
        If _ColumnsMultiline Is Nothing Then Return False
        If _ColumnsMultiline.Contains(columnName) Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region
    ''' <summary>
    ''' Acts only on Enter. It returns the mode that was applied, 0 when nothing was handled, and
    ''' any exception goes back to the caller.
    ''' </summary>
    Public Shared Function KeyDownReturn(sender As Object, e As System.Windows.Forms.KeyEventArgs) As Integer
        Try
            If e.KeyCode = Keys.Enter Then
                Dim ug As UltraGrid = CType(sender, UltraGrid)
                If ug.ActiveCell IsNot Nothing AndAlso ug.ActiveRow.IsFilterRow Then
#Region "KeyDownReturnFilterMode"
                    Try
                        If ug.ActiveCell.EditorComponentResolved IsNot Nothing Then
                            ' If the editor is not an UltraControlContainerEditor, the casts yield
                            ' Nothing, the member access throws, and the empty Catch lets the
                            ' filter handling below run.
                            Dim uc As UserControl = TryCast(TryCast(ug.ActiveCell.EditorComponentResolved, UltraControlContainerEditor).EditingControl, UserControl)
                            If uc.ActiveControl IsNot Nothing AndAlso uc.ActiveControl.Name = "tb1" Then
                                ' Enter is left unsuppressed here, so the embedded control named
                                ' tb1 still receives it.
                                Return 0
                            End If
                        End If
                    Catch ex As Exception
                    End Try
                    ' The key press is suppressed so the grid does not also handle Enter in the
                    ' filter row.
                    e.SuppressKeyPress = True
                    ug.PerformAction(UltraGridAction.ExitEditMode)
                    ug.PerformAction(UltraGridAction.FirstCellInBand)
                    Select Case KeyDownReturnFilterMode
                        Case 12 '12 = Activate First Row DataRow
                            ug.PerformAction(UltraGridAction.FirstRowInBand)
                        Case 13 '13 = Activate First Row Filter Row (only Filter)
                            ug.PerformAction(UltraGridAction.PrevRow)
                    End Select
                    Return KeyDownReturnFilterMode
#End Region
                ElseIf e.Shift = False AndAlso ug.ActiveCell IsNot Nothing AndAlso ug.ActiveRow.IsDataRow AndAlso
                    (e.KeyCode = Keys.Enter AndAlso e.Shift = False) Then
#Region "KeyDownReturnMode"
                    Select Case KeyDownReturnMode
                        Case 0 '0 = No Auto Add
                        ' 21 only suppresses the key press and performs no grid action.
                        Case 21 '21 = Auto Add One Row Only
                            e.SuppressKeyPress = True
                        ' 22 leaves edit mode and moves to the first cell of the first row in the
                        ' band.
                        Case 22
                            e.SuppressKeyPress = True
                            ug.PerformAction(UltraGridAction.ExitEditMode)
                            ug.PerformAction(UltraGridAction.FirstCellInBand)
                            ug.PerformAction(UltraGridAction.FirstRowInBand)
                        ' 23 leaves edit mode and moves to the first cell of the current row.
                        Case 23
                            e.SuppressKeyPress = True
                            ug.PerformAction(UltraGridAction.ExitEditMode)
                            ug.PerformAction(UltraGridAction.FirstCellInBand)
                    End Select
                    Return KeyDownReturnMode
#End Region
                End If
            End If
            Return 0
        Catch ex As Exception
            Throw ex
        End Try
    End Function

    Public Enum enumGridLayoutMode
        Table = 0
        Detail = 1
    End Enum

End Class
#Region "Attached UgSortComparer"
''' <summary>
''' Sorts UltraGrid cells so that integer-looking text comes first in numeric order and all other
''' text follows in string order.
''' </summary>
Public Class UGridSortComparerAlphaNumeric
    Implements IComparer
    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        Dim cell1 As UltraGridCell = CType(x, UltraGridCell)
        Dim cell2 As UltraGridCell = CType(y, UltraGridCell)

        ' Values are read before the Try, so a cell whose Value is Nothing throws here instead of
        ' returning 0.
        Dim cellStr1 As String = cell1.Value.ToString()
        Dim cellStr2 As String = cell2.Value.ToString()

        Try
            Dim cellVal1 As Double = 0.0
            Dim cellVal2 As Double = 0.0

            ' Text counts as a number only if IsNumeric accepts it and it contains none of d, e,
            ' period or comma, which excludes exponent and decimal forms; all other text gets
            ' Double.MaxValue. The non-short-circuit And evaluates both tests.
            If IsNumeric(cellStr1) = True And If(cellStr1 Like "*[de.,]*", False, True) = True Then
                cellVal1 = Val(cellStr1)
            Else
                cellVal1 = Double.MaxValue
            End If

            If IsNumeric(cellStr2) = True And If(cellStr2 Like "*[de.,]*", False, True) = True Then
                cellVal2 = Val(cellStr2)
            Else
                cellVal2 = Double.MaxValue
            End If

            ' Example: "9" and "10" compare as 9 and 10, so "9" sorts first. "abc" and "10" give
            ' MaxValue against 10, so "10" comes first. Two non-numeric strings tie on MaxValue
            ' and fall back to String.CompareTo.
            Dim result As Integer = cellVal1.CompareTo(cellVal2)
            If result = 0 Then
                result = cellStr1.CompareTo(cellStr2)
            End If
            Return result

        Catch ex As Exception
            ' Any failure inside the Try reports the two cells as equal.
            Return 0
        End Try
    End Function
End Class
#End Region
