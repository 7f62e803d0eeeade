' Exports the rows of an Infragistics UltraGrid to a semicolon-separated text file or to an HTML
' page, and builds inline CSS style attributes for grid cells from the grid's appearance settings.
' The export entry points delete any existing target file, fill a StringBuilder by walking the row
' collections recursively, and then write the whole text once as UTF-8. The CSV walk relies on
' GetListUgColIndex to choose and order the columns for each band. The two style builders share
' the same layout and differ only in whether the alternate-row appearance is consulted, so they
' are kept in step by hand.
Imports Infragistics.Win
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinGrid.ExcelExport
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinDock

Imports Infragistics.Documents.Excel

Imports BrariTro.clsDataTableEx
Imports EvteVik.EvteVik
Imports System.IO
Imports JalleLia

Partial Public Class clsUltraGrid
  ''' <summary>
  ''' Builds an inline style attribute for a cell in an ordinary row. Each CSS property is resolved
  ''' separately: a value set on the column's cell appearance wins, otherwise the grid-wide row
  ''' appearance is used, otherwise the property is left out. Background is the one exception,
  ''' because it always appears and falls back to white. The result keeps the $(width) and $(height)
  ''' tokens as literal text and always ends with the closing quote. A column with only a bold cell
  ''' font and a grid with a red row back color yields "...background-color: Red; font-weight: bold;
  ''' ".
  ''' </summary>
  Private Shared Function GetCellStyle1(ByRef ug As Infragistics.Win.UltraWinGrid.UltraGrid, ByRef ugCol As Infragistics.Win.UltraWinGrid.UltraGridColumn) As String
    ' The width and height tokens are not filled here, so whatever receives this string has to
    ' replace them before it can be used as CSS.
    Dim Style As String = "style=""width: $(width)px; height: $(height)px; "
    ' A Color compared with Nothing is compared with the empty default color, so this branch is
    ' taken only when a back color was actually set on the column.
    If ugCol.HasCellAppearance AndAlso Not ugCol.CellAppearance.BackColor = Nothing Then
      Style += "background-color: " & ColorTranslator.ToHtml(ugCol.CellAppearance.BackColor) & "; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso Not ug.DisplayLayout.Override.RowAppearance.BackColor = Nothing Then
      Style += "background-color: " & ColorTranslator.ToHtml(ug.DisplayLayout.Override.RowAppearance.BackColor) & "; "
    Else
      ' Because of this fallback, the ordinary-row style always includes a background, unlike the
      ' foreground, font and alignment properties.
      Style += "background-color: " & ColorTranslator.ToHtml(System.Drawing.Color.White) & "; "
    End If
    ' There is no fallback for the text color, so when neither level sets one the browser's
    ' default color applies.
    If ugCol.HasCellAppearance AndAlso Not ugCol.CellAppearance.ForeColor = Nothing Then
      Style += "color: " & ColorTranslator.ToHtml(ugCol.CellAppearance.ForeColor) & "; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso Not ug.DisplayLayout.Override.RowAppearance.ForeColor = Nothing Then
      Style += "color: " & ColorTranslator.ToHtml(ug.DisplayLayout.Override.RowAppearance.ForeColor) & "; "
    End If

    ' HasFontData is checked before FontData is read at either level, and a font name is written
    ' only when it is not Nothing.
    If ugCol.HasCellAppearance AndAlso ugCol.CellAppearance.HasFontData AndAlso Not ugCol.CellAppearance.FontData.Name Is Nothing Then
      Style += "font-family: " & ugCol.CellAppearance.FontData.Name & "; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso Not ug.DisplayLayout.Override.RowAppearance.FontData.Name Is Nothing Then
      Style += "font-family: " & ug.DisplayLayout.Override.RowAppearance.FontData.Name & "; "
    End If

    ' A size of zero or less counts as unset and falls through to the row appearance.
    ' PointsToPixel turns the point size into a pixel value for the grid.
    If ugCol.HasCellAppearance AndAlso ugCol.CellAppearance.HasFontData AndAlso ugCol.CellAppearance.FontData.SizeInPoints > 0 Then
      Style += "font-size: " & PointsToPixel(ug, ugCol.CellAppearance.FontData.SizeInPoints) & "; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso ug.DisplayLayout.Override.RowAppearance.FontData.SizeInPoints > 0 Then
      Style += "font-size: " & PointsToPixel(ug, ug.DisplayLayout.Override.RowAppearance.FontData.SizeInPoints) & "; "
    End If

    ' Only DefaultableBoolean.True produces the declaration, so both False and Default leave the
    ' weight to the browser.
    If ugCol.HasCellAppearance AndAlso ugCol.CellAppearance.HasFontData AndAlso ugCol.CellAppearance.FontData.Bold = DefaultableBoolean.True Then
      Style += "font-weight: bold; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso ug.DisplayLayout.Override.RowAppearance.FontData.Bold = DefaultableBoolean.True Then
      Style += "font-weight: bold; "
    End If

    If ugCol.HasCellAppearance AndAlso ugCol.CellAppearance.HasFontData AndAlso ugCol.CellAppearance.FontData.Italic = DefaultableBoolean.True Then
      Style += "font-style: italic; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso ug.DisplayLayout.Override.RowAppearance.FontData.Italic = DefaultableBoolean.True Then
      Style += "font-style: italic; "
    End If

    ' Strikeout and underline are resolved independently, and each one that is set adds its own
    ' text-decoration declaration.
    If ugCol.HasCellAppearance AndAlso ugCol.CellAppearance.HasFontData AndAlso ugCol.CellAppearance.FontData.Strikeout = DefaultableBoolean.True Then
      Style += "text-decoration: line-through; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso ug.DisplayLayout.Override.RowAppearance.FontData.Strikeout = DefaultableBoolean.True Then
      Style += "text-decoration: line-through; "
    End If

    If ugCol.HasCellAppearance AndAlso ugCol.CellAppearance.HasFontData AndAlso ugCol.CellAppearance.FontData.Underline = DefaultableBoolean.True Then
      Style += "text-decoration: underline; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso ug.DisplayLayout.Override.RowAppearance.FontData.Underline = DefaultableBoolean.True Then
      Style += "text-decoration: underline; "
    End If

    ' Any horizontal alignment other than Default stops the search at the column level. Values
    ' other than Center and Right are written as left.
    If ugCol.HasCellAppearance AndAlso Not ugCol.CellAppearance.TextHAlign = HAlign.Default Then
      If ugCol.CellAppearance.TextHAlign = HAlign.Center Then
        Style += "text-align: center; "
      ElseIf ugCol.CellAppearance.TextHAlign = HAlign.Right Then
        Style += "text-align: right; "
      Else
        Style += "text-align: left; "
      End If
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso Not ug.DisplayLayout.Override.RowAppearance.TextHAlign = HAlign.Default Then
      If ug.DisplayLayout.Override.RowAppearance.TextHAlign = HAlign.Center Then
        Style += "text-align: center; "
      ElseIf ug.DisplayLayout.Override.RowAppearance.TextHAlign = HAlign.Right Then
        Style += "text-align: right; "
      Else
        Style += "text-align: left; "
      End If
    End If

    ' Vertical alignment follows the same pattern. Middle and Top map directly, and any other
    ' non-Default value is written as bottom.
    If ugCol.HasCellAppearance AndAlso Not ugCol.CellAppearance.TextVAlign = VAlign.Default Then
      If ugCol.CellAppearance.TextVAlign = VAlign.Middle Then
        Style += "vertical-align: middle; "
      ElseIf ugCol.CellAppearance.TextVAlign = VAlign.Top Then
        Style += "vertical-align: top; "
      Else
        Style += "vertical-align: bottom; "
      End If
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso Not ug.DisplayLayout.Override.RowAppearance.TextVAlign = VAlign.Default Then
      If ug.DisplayLayout.Override.RowAppearance.TextVAlign = VAlign.Middle Then
        Style += "vertical-align: middle; "
      ElseIf ug.DisplayLayout.Override.RowAppearance.TextVAlign = VAlign.Top Then
        Style += "vertical-align: top; "
      Else
        Style += "vertical-align: bottom; "
      End If
    End If

    ' Closes the double quote opened after style= at the start, so the result can be dropped
    ' straight into an HTML tag.
    Style += """"

    Return Style

  End Function

  ''' <summary>
  ''' Same resolution as GetCellStyle1, but with a three-level order for alternate rows: the
  ''' column's cell appearance first, then the grid's alternate-row appearance, then the ordinary
  ''' row appearance. Unlike the ordinary-row version there is no white background fallback, so the
  ''' background is omitted when none of the three levels sets it. For example, a column with no
  ''' cell appearance and an alternate back color of LightGray yields background-color LightGray
  ''' even if the row appearance sets a different color.
  ''' </summary>
  Private Shared Function GetCellStyle2(ByRef ug As Infragistics.Win.UltraWinGrid.UltraGrid, ByRef ugCol As Infragistics.Win.UltraWinGrid.UltraGridColumn) As String
    Dim Style As String = "style=""width: $(width)px; height: $(height)px; "
    If ugCol.HasCellAppearance AndAlso Not ugCol.CellAppearance.BackColor = Nothing Then
      Style += "background-color: " & ColorTranslator.ToHtml(ugCol.CellAppearance.BackColor) & "; "
    ElseIf ug.DisplayLayout.Override.HasRowAlternateAppearance AndAlso Not ug.DisplayLayout.Override.RowAlternateAppearance.BackColor = Nothing Then
      Style += "background-color: " & ColorTranslator.ToHtml(ug.DisplayLayout.Override.RowAlternateAppearance.BackColor) & "; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso Not ug.DisplayLayout.Override.RowAppearance.BackColor = Nothing Then
      Style += "background-color: " & ColorTranslator.ToHtml(ug.DisplayLayout.Override.RowAppearance.BackColor) & "; "
    End If
    If ugCol.HasCellAppearance AndAlso Not ugCol.CellAppearance.ForeColor = Nothing Then
      Style += "color: " & ColorTranslator.ToHtml(ugCol.CellAppearance.ForeColor) & "; "
    ElseIf ug.DisplayLayout.Override.HasRowAlternateAppearance AndAlso Not ug.DisplayLayout.Override.RowAlternateAppearance.ForeColor = Nothing Then
      Style += "color: " & ColorTranslator.ToHtml(ug.DisplayLayout.Override.RowAlternateAppearance.ForeColor) & "; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso Not ug.DisplayLayout.Override.RowAppearance.ForeColor = Nothing Then
      Style += "color: " & ColorTranslator.ToHtml(ug.DisplayLayout.Override.RowAppearance.ForeColor) & "; "
    End If

    If ugCol.HasCellAppearance AndAlso ugCol.CellAppearance.HasFontData AndAlso Not ugCol.CellAppearance.FontData.Name Is Nothing Then
      Style += "font-family: " & ugCol.CellAppearance.FontData.Name & "; "
    ElseIf ug.DisplayLayout.Override.HasRowAlternateAppearance AndAlso ug.DisplayLayout.Override.RowAlternateAppearance.HasFontData AndAlso Not ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Name Is Nothing Then
      Style += "font-family: " & ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Name & "; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso Not ug.DisplayLayout.Override.RowAppearance.FontData.Name Is Nothing Then
      Style += "font-family: " & ug.DisplayLayout.Override.RowAppearance.FontData.Name & "; "
    End If

    If ugCol.HasCellAppearance AndAlso ugCol.CellAppearance.HasFontData AndAlso ugCol.CellAppearance.FontData.SizeInPoints > 0 Then
      Style += "font-size: " & PointsToPixel(ug, ugCol.CellAppearance.FontData.SizeInPoints) & "; "
    ElseIf ug.DisplayLayout.Override.HasRowAlternateAppearance AndAlso ug.DisplayLayout.Override.RowAlternateAppearance.HasFontData AndAlso ug.DisplayLayout.Override.RowAlternateAppearance.FontData.SizeInPoints > 0 Then
      Style += "font-size: " & PointsToPixel(ug, ug.DisplayLayout.Override.RowAlternateAppearance.FontData.SizeInPoints) & "; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso ug.DisplayLayout.Override.RowAppearance.FontData.SizeInPoints > 0 Then
      Style += "font-size: " & PointsToPixel(ug, ug.DisplayLayout.Override.RowAppearance.FontData.SizeInPoints) & "; "
    End If

    If ugCol.HasCellAppearance AndAlso ugCol.CellAppearance.HasFontData AndAlso ugCol.CellAppearance.FontData.Bold = DefaultableBoolean.True Then
      Style += "font-weight: bold; "
    ElseIf ug.DisplayLayout.Override.HasRowAlternateAppearance AndAlso ug.DisplayLayout.Override.RowAlternateAppearance.HasFontData AndAlso ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Bold = DefaultableBoolean.True Then
      Style += "font-weight: bold; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso ug.DisplayLayout.Override.RowAppearance.FontData.Bold = DefaultableBoolean.True Then
      Style += "font-weight: bold; "
    End If

    If ugCol.HasCellAppearance AndAlso ugCol.CellAppearance.HasFontData AndAlso ugCol.CellAppearance.FontData.Italic = DefaultableBoolean.True Then
      Style += "font-style: italic; "
    ElseIf ug.DisplayLayout.Override.HasRowAlternateAppearance AndAlso ug.DisplayLayout.Override.RowAlternateAppearance.HasFontData AndAlso ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Italic = DefaultableBoolean.True Then
      Style += "font-style: italic; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso ug.DisplayLayout.Override.RowAppearance.FontData.Italic = DefaultableBoolean.True Then
      Style += "font-style: italic; "
    End If

    If ugCol.HasCellAppearance AndAlso ugCol.CellAppearance.HasFontData AndAlso ugCol.CellAppearance.FontData.Strikeout = DefaultableBoolean.True Then
      Style += "text-decoration: line-through; "
    ElseIf ug.DisplayLayout.Override.HasRowAlternateAppearance AndAlso ug.DisplayLayout.Override.RowAlternateAppearance.HasFontData AndAlso ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Strikeout = DefaultableBoolean.True Then
      Style += "text-decoration: line-through; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso ug.DisplayLayout.Override.RowAppearance.FontData.Strikeout = DefaultableBoolean.True Then
      Style += "text-decoration: line-through; "
    End If

    If ugCol.HasCellAppearance AndAlso ugCol.CellAppearance.HasFontData AndAlso ugCol.CellAppearance.FontData.Underline = DefaultableBoolean.True Then
      Style += "text-decoration: underline; "
    ElseIf ug.DisplayLayout.Override.HasRowAlternateAppearance AndAlso ug.DisplayLayout.Override.RowAlternateAppearance.HasFontData AndAlso ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Underline = DefaultableBoolean.True Then
      Style += "text-decoration: underline; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso ug.DisplayLayout.Override.RowAppearance.FontData.Underline = DefaultableBoolean.True Then
      Style += "text-decoration: underline; "
    End If

    ' The alignment chains stop at the first level whose value is not Default, using the same
    ' mapping as the ordinary-row builder: unknown horizontal values become left and unknown
    ' vertical values become bottom.
    If ugCol.HasCellAppearance AndAlso Not ugCol.CellAppearance.TextHAlign = HAlign.Default Then
      If ugCol.CellAppearance.TextHAlign = HAlign.Center Then
        Style += "text-align: center; "
      ElseIf ugCol.CellAppearance.TextHAlign = HAlign.Right Then
        Style += "text-align: right; "
      Else
        Style += "text-align: left; "
      End If
    ElseIf ug.DisplayLayout.Override.HasRowAlternateAppearance AndAlso Not ug.DisplayLayout.Override.RowAlternateAppearance.TextHAlign = HAlign.Default Then
      If ug.DisplayLayout.Override.RowAlternateAppearance.TextHAlign = HAlign.Center Then
        Style += "text-align: center; "
      ElseIf ug.DisplayLayout.Override.RowAlternateAppearance.TextHAlign = HAlign.Right Then
        Style += "text-align: right; "
      Else
        Style += "text-align: left; "
      End If
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso Not ug.DisplayLayout.Override.RowAppearance.TextHAlign = HAlign.Default Then
      If ug.DisplayLayout.Override.RowAppearance.TextHAlign = HAlign.Center Then
        Style += "text-align: center; "
      ElseIf ug.DisplayLayout.Override.RowAppearance.TextHAlign = HAlign.Right Then
        Style += "text-align: right; "
      Else
        Style += "text-align: left; "
      End If
    End If

    If ugCol.HasCellAppearance AndAlso Not ugCol.CellAppearance.TextVAlign = VAlign.Default Then
      If ugCol.CellAppearance.TextVAlign = VAlign.Middle Then
        Style += "vertical-align: middle; "
      ElseIf ugCol.CellAppearance.TextVAlign = VAlign.Top Then
        Style += "vertical-align: top; "
      Else
        Style += "vertical-align: bottom; "
      End If
    ElseIf ug.DisplayLayout.Override.HasRowAlternateAppearance AndAlso Not ug.DisplayLayout.Override.RowAlternateAppearance.TextVAlign = VAlign.Default Then
      If ug.DisplayLayout.Override.RowAlternateAppearance.TextVAlign = VAlign.Middle Then
        Style += "vertical-align: middle; "
      ElseIf ug.DisplayLayout.Override.RowAlternateAppearance.TextVAlign = VAlign.Top Then
        Style += "vertical-align: top; "
      Else
        Style += "vertical-align: bottom; "
      End If
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso Not ug.DisplayLayout.Override.RowAppearance.TextVAlign = VAlign.Default Then
      If ug.DisplayLayout.Override.RowAppearance.TextVAlign = VAlign.Middle Then
        Style += "vertical-align: middle; "
      ElseIf ug.DisplayLayout.Override.RowAppearance.TextVAlign = VAlign.Top Then
        Style += "vertical-align: top; "
      Else
        Style += "vertical-align: bottom; "
      End If
    End If

    Style += """"
    Return Style

  End Function

  ''' <summary>
  ''' Writes the grid's rows to filePath as semicolon-separated text and returns True on success.
  ''' Any exception is shown in a critical message box and turns into a False result, so callers
  ''' never see the exception itself.
  ''' </summary>
  Public Shared Function ExportCsv(ug As Infragistics.Win.UltraWinGrid.UltraGrid, filePath As String) As Boolean
    Try

      ' The target is removed first so the later write starts from an empty file.
      If System.IO.File.Exists(filePath) Then
        EvteVik.EvteVik.FileDelete(filePath, False)
      End If

      ' The counters only seed the ByRef parameters of the traversal, and their totals are not
      ' used after the call.
      Const RowsCount As Integer = 0
      Const GroupByRowsCount As Integer = 0
      Dim sb As New System.Text.StringBuilder

      ' The traversal starts at the top-level rows and descends into child bands itself, so this
      ' single call produces the whole document.
      TraverseAllRowsHelperCsv(ug.Rows, RowsCount, GroupByRowsCount, sb)

      ' The text is written in one go only after the traversal has finished, so an exception
      ' during the walk leaves no partly written file.
      clsTxtFile.Write(filePath, sb.ToString, False, System.Text.Encoding.UTF8)

      Return True

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Appends one rows collection and, recursively, its visible child bands. Each collection starts
  ''' with a blank line unless nothing has been written yet, then a header row taken from the first
  ''' row's band, then one line per row. Each child block is written right after its parent row. A
  ''' parent with two children produces: header, parent 1, blank, child header, child 1, child 2,
  ''' then parent 2, with no blank line between the child block and the next parent.
  ''' </summary>
  Private Shared Sub TraverseAllRowsHelperCsv(rows As Infragistics.Win.UltraWinGrid.RowsCollection, ByRef rowsCount As Integer, ByRef groupByRowsCount As Integer, sb As System.Text.StringBuilder)
    ' The separator goes in only when there is earlier content, so the file does not start with an
    ' empty line.
    If sb.Length > 0 Then
      sb.AppendLine("")
    End If
    Dim i As Integer = 0
    Dim rowString As String = ""
    Dim row As Infragistics.Win.UltraWinGrid.UltraGridRow = Nothing
    Dim visibleUgColIndexList As New List(Of Integer)
    Dim enumuRows As RowEnumerator = rows.GetEnumerator()
    While enumuRows.MoveNext()
      row = enumuRows.Current
      rowString = ""
      ' Column selection and the header line are computed once, from the first row's band, and
      ' then reused for every row in this collection. This relies on all rows of one collection
      ' belonging to the same band.
      If i = 0 Then
        visibleUgColIndexList = GetListUgColIndex(row.Band)

        For Each visibleUgColIndex As Integer In visibleUgColIndexList
          If rowString.Length = 0 Then
            ' Each caption and cell text goes through CsvField before it is joined with ";". The
            ' separator is added only from the second field on, so there is no leading or trailing
            ' semicolon.
            rowString = MelneNor.UGrid.CsvField(row.Band.Columns(visibleUgColIndex).Header.Caption)
          Else
            rowString += ";" & MelneNor.UGrid.CsvField(row.Band.Columns(visibleUgColIndex).Header.Caption)
          End If
        Next
        sb.AppendLine(rowString)
      End If
      rowString = ""
      For Each visibleUgColIndex As Integer In visibleUgColIndexList
        If rowString.Length = 0 Then
          ' Cells are read through the same index list as the headers, so the data fields line up
          ' with the header columns in display order.
          rowString = MelneNor.UGrid.CsvField(row.Cells(visibleUgColIndex).Text)
        Else
          rowString += ";" & MelneNor.UGrid.CsvField(row.Cells(visibleUgColIndex).Text)
        End If
      Next
      sb.AppendLine(rowString)

      i += 1
      ' Group-by rows and data rows are counted separately in the ByRef counters shared across
      ' every level of the recursion.
      If TypeOf row Is Infragistics.Win.UltraWinGrid.UltraGridGroupByRow Then
        Dim group As Infragistics.Win.UltraWinGrid.UltraGridGroupByRow = DirectCast(row, Infragistics.Win.UltraWinGrid.UltraGridGroupByRow)
        groupByRowsCount += 1
      Else
        rowsCount += 1
      End If
      ' Child bands are visited in order, and hidden bands are skipped together with all their
      ' descendants.
      If row.ChildBands IsNot Nothing Then
        Dim ugcb As Infragistics.Win.UltraWinGrid.UltraGridChildBand = Nothing
        For Each ugcb In row.ChildBands
          If Not ugcb.Band.Hidden Then
            TraverseAllRowsHelperCsv(ugcb.Rows, rowsCount, groupByRowsCount, sb)
          End If
        Next
      End If
    End While
  End Sub

  ''' <summary>
  ''' Returns the indexes of the band's non-hidden columns, ordered by header visible position. For
  ''' each position from 0 to the column count minus 1, the columns are scanned for one at that
  ''' position, and the first match that is not hidden is taken. Example: A (index 0, position 2), B
  ''' (index 1, position 0) and hidden C (index 2, position 1) give [1, 0]. The scan is quadratic in
  ''' the number of columns, and a position held by no visible column adds nothing.
  ''' </summary>
  Private Shared Function GetListUgColIndex(ugBand As UltraGridBand) As List(Of Integer)
    Dim visibleUgColIndexList As New List(Of Integer)
    For i As Integer = 0 To ugBand.Columns.Count - 1
      ' A fresh enumerator is created for every position, because each pass has to search all the
      ' columns from the start.
      Dim column As ColumnEnumerator = ugBand.Columns.GetEnumerator()
      While column.MoveNext()
        Dim ugCol As UltraGridColumn = column.Current
        If ugCol.Header.VisiblePosition = i AndAlso Not ugCol.Hidden Then
          visibleUgColIndexList.Add(ugCol.Index)
          ' Exit While takes only the first match for a position, so when two visible columns
          ' share a position, the one enumerated later is dropped.
          Exit While
        End If
      End While
    Next
    Return visibleUgColIndexList
  End Function

  ''' <summary>
  ''' Writes the grid as a minimal HTML page to filePath and returns True, or shows the exception
  ''' and returns False, following the same pattern as ExportCsv.
  ''' </summary>
  Public Shared Function ExportHtml(ug As Infragistics.Win.UltraWinGrid.UltraGrid, filePath As String) As Boolean
    Try

      If System.IO.File.Exists(filePath) Then
        EvteVik.EvteVik.FileDelete(filePath, False)
      End If

      Const RowsCount As Integer = 0
      Const GroupByRowsCount As Integer = 0
      Dim sb As New System.Text.StringBuilder

      sb.AppendLine("<html>")
      sb.AppendLine("<head>")
      ' The declared utf-8 charset matches the UTF-8 encoding passed to the file write below, so
      ' non-ASCII cell text shows correctly in a browser.
      sb.AppendLine("<meta http-equiv=""Content-Type"" content=""text/html; charset=utf-8"" />")
      sb.AppendLine("<title></title>")
      sb.AppendLine("<script type=""text/javascript""></script>")
      sb.AppendLine("</head>")
      sb.AppendLine("<body>")

      ' The page head and body tags are opened before the row walk and closed after it, so
      ' everything TraverseAllRowsHelperHtml appends ends up inside the body.
      TraverseAllRowsHelperHtml(ug.Rows, RowsCount, GroupByRowsCount, sb)

      sb.AppendLine("</body>")
      sb.AppendLine("</html>")

      ' As with the CSV export, the whole page is written in one call after it has been fully
      ' built in memory.
      clsTxtFile.Write(filePath, sb.ToString, False, System.Text.Encoding.UTF8)

      Return True

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
      Return False
    End Try
  End Function

End Class
