' Turns the rows of an Infragistics UltraGrid into export text: semicolon-separated CSV, or an
' HTML page whose body is filled by TraverseAllRowsHelperHtml, each written to a file as UTF-8.
' For every CSV block of rows, TraverseAllRowsHelperCsv asks GetListUgColIndex for the visible
' columns in display order, writes their captions once, then formats each cell through CsvField
' and recurses into visible child bands. ExportCsv and ExportHtml hand the same pair of counters
' through the whole traversal by reference. GetCellStyle1 and GetCellStyle2 build inline CSS style
' attributes from column, row and alternate-row appearances.
Imports System.Text
Imports Infragistics.Win

Partial Public Class UGrid
  ''' <summary>
  ''' Builds the style attribute for a normal row's cell. Each property is taken from the column's
  ''' CellAppearance when it sets one, else from the layout's RowAppearance, else left out, with
  ''' background colour as the one exception.
  ''' </summary>
  Private Shared Function GetCellStyle1(ByRef ug As Infragistics.Win.UltraWinGrid.UltraGrid, ByRef ugCol As Infragistics.Win.UltraWinGrid.UltraGridColumn) As String
    ' The width and height are kept as literal $(width) and $(height) tokens in the returned text;
    ' nothing in this method replaces them.
    Dim strCellStyle As String = "style=""width: $(width)px; height: $(height)px; "

    'backcolor
    If ugCol.HasCellAppearance AndAlso
       ugCol.CellAppearance.BackColor <> System.Drawing.Color.Empty Then
      ' ColorTranslator.ToHtml gives a name for named colours and #RRGGBB for others, so
      ' Color.FromArgb(255, 0, 0) becomes "#FF0000".
      strCellStyle &= "background-color: " & System.Drawing.ColorTranslator.ToHtml(ugCol.CellAppearance.BackColor) & "; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso
           ug.DisplayLayout.Override.RowAppearance.BackColor <> System.Drawing.Color.Empty Then
      strCellStyle &= "background-color: " & System.Drawing.ColorTranslator.ToHtml(ug.DisplayLayout.Override.RowAppearance.BackColor) & "; "
    Else
      ' Background colour alone has a final default, so a normal-row cell always carries a
      ' background-color, here "White" from ToHtml.
      strCellStyle &= "background-color: " & System.Drawing.ColorTranslator.ToHtml(Color.White) & "; "
    End If

    'forecolor
    If ugCol.HasCellAppearance AndAlso
       ugCol.CellAppearance.ForeColor <> System.Drawing.Color.Empty Then
      ' No default for text colour: if neither the column nor the row appearance sets one, no
      ' color property is written.
      strCellStyle &= "color: " & System.Drawing.ColorTranslator.ToHtml(ugCol.CellAppearance.ForeColor) & "; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso
           ug.DisplayLayout.Override.RowAppearance.ForeColor <> System.Drawing.Color.Empty Then
      strCellStyle &= "color: " & System.Drawing.ColorTranslator.ToHtml(ug.DisplayLayout.Override.RowAppearance.ForeColor) & "; "
    End If

    'font family
    If ugCol.HasCellAppearance AndAlso ugCol.CellAppearance.HasFontData AndAlso ugCol.CellAppearance.FontData.Name IsNot Nothing Then
      ' The font name is written raw, with no quotes, so a family with spaces goes out exactly as
      ' the appearance holds it.
      strCellStyle &= "font-family: " & ugCol.CellAppearance.FontData.Name & "; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso
           ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso
           ug.DisplayLayout.Override.RowAppearance.FontData.Name IsNot Nothing Then
      strCellStyle &= "font-family: " & ug.DisplayLayout.Override.RowAppearance.FontData.Name & "; "
    End If

    'font size
    If ugCol.HasCellAppearance AndAlso ugCol.CellAppearance.HasFontData AndAlso ugCol.CellAppearance.FontData.SizeInPoints > 0 Then
      ' A size of 0 counts as unset and falls through to the row appearance. PointsToPixel turns
      ' the point size into the pixel value written with "px".
      strCellStyle &= "font-size: " & PointsToPixel(ug, ugCol.CellAppearance.FontData.SizeInPoints) & "px; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso
           ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso
           ug.DisplayLayout.Override.RowAppearance.FontData.SizeInPoints > 0 Then
      strCellStyle &= "font-size: " & PointsToPixel(ug, ug.DisplayLayout.Override.RowAppearance.FontData.SizeInPoints) & "px; "
    End If

    'font bold
    If ugCol.HasCellAppearance AndAlso ugCol.CellAppearance.HasFontData AndAlso ugCol.CellAppearance.FontData.Bold = DefaultableBoolean.True Then
      ' Only DefaultableBoolean.True writes bold. A column set to False or Default does not stop a
      ' row appearance's True from applying, because the row branch is tested whenever the column
      ' branch fails.
      strCellStyle &= "font-weight: bold; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso
           ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso
           ug.DisplayLayout.Override.RowAppearance.FontData.Bold = DefaultableBoolean.True Then
      strCellStyle &= "font-weight: bold; "
    End If

    'font italic
    If ugCol.HasCellAppearance AndAlso ugCol.CellAppearance.HasFontData AndAlso ugCol.CellAppearance.FontData.Italic = DefaultableBoolean.True Then
      strCellStyle &= "font-style: italic; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso
           ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso
           ug.DisplayLayout.Override.RowAppearance.FontData.Italic = DefaultableBoolean.True Then
      strCellStyle &= "font-style: italic; "
    End If

    'strikeOut
    If ugCol.HasCellAppearance AndAlso ugCol.CellAppearance.HasFontData AndAlso ugCol.CellAppearance.FontData.Strikeout = DefaultableBoolean.True Then
      ' Strikeout and underline each write their own text-decoration entry, and the two blocks run
      ' one after the other, so both entries end up next to each other.
      strCellStyle &= "text-decoration: line-through; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso
           ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso
           ug.DisplayLayout.Override.RowAppearance.FontData.Strikeout = DefaultableBoolean.True Then
      strCellStyle &= "text-decoration: line-through; "
    End If

    'font underline
    If ugCol.HasCellAppearance AndAlso ugCol.CellAppearance.HasFontData AndAlso ugCol.CellAppearance.FontData.Underline = DefaultableBoolean.True Then
      strCellStyle &= "text-decoration: underline; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso
           ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso
           ug.DisplayLayout.Override.RowAppearance.FontData.Underline = DefaultableBoolean.True Then
      strCellStyle &= "text-decoration: underline; "
    End If
    ' Merges the two adjacent entries into one, because in CSS a second text-decoration
    ' declaration would replace the first. With both flags set the text becomes "text-decoration:
    ' line-through underline; ".
    strCellStyle = strCellStyle.Replace("text-decoration: line-through; text-decoration: underline; ", "text-decoration: line-through underline; ")

    'text horizontal align
    If ugCol.HasCellAppearance AndAlso ugCol.CellAppearance.TextHAlign <> Infragistics.Win.HAlign.Default Then
      ' Center and Right map directly. Any other value that is not Default, such as Left, is
      ' written as left.
      If ugCol.CellAppearance.TextHAlign = Infragistics.Win.HAlign.Center Then
        strCellStyle &= "text-align: center; "
      ElseIf ugCol.CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right Then
        strCellStyle &= "text-align: right; "
      Else
        strCellStyle &= "text-align: left; "
      End If
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso
           ug.DisplayLayout.Override.RowAppearance.TextHAlign <> Infragistics.Win.HAlign.Default Then
      If ug.DisplayLayout.Override.RowAppearance.TextHAlign = Infragistics.Win.HAlign.Center Then
        strCellStyle &= "text-align: center; "
      ElseIf ug.DisplayLayout.Override.RowAppearance.TextHAlign = Infragistics.Win.HAlign.Right Then
        strCellStyle &= "text-align: right; "
      Else
        strCellStyle &= "text-align: left; "
      End If
    End If

    'text vertical align
    If ugCol.HasCellAppearance AndAlso ugCol.CellAppearance.TextVAlign <> Infragistics.Win.VAlign.Default Then
      ' Middle and Top map directly. Any other value that is not Default is written as bottom.
      If ugCol.CellAppearance.TextVAlign = Infragistics.Win.VAlign.Middle Then
        strCellStyle &= "vertical-align: middle; "
      ElseIf ugCol.CellAppearance.TextVAlign = Infragistics.Win.VAlign.Top Then
        strCellStyle &= "vertical-align: top; "
      Else
        strCellStyle &= "vertical-align: bottom; "
      End If
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso
           ug.DisplayLayout.Override.RowAppearance.TextVAlign <> Infragistics.Win.VAlign.Default Then
      If ug.DisplayLayout.Override.RowAppearance.TextVAlign = Infragistics.Win.VAlign.Middle Then
        strCellStyle &= "vertical-align: middle; "
      ElseIf ug.DisplayLayout.Override.RowAppearance.TextVAlign = Infragistics.Win.VAlign.Top Then
        strCellStyle &= "vertical-align: top; "
      Else
        strCellStyle &= "vertical-align: bottom; "
      End If
    End If

    ' Closes the double quote opened after style= at the start, so the result is a complete
    ' attribute.
    strCellStyle &= """"

    Return strCellStyle
  End Function

  ''' <summary>
  ''' Builds the style attribute for an alternate row's cell. Each property is looked up in three
  ''' steps: the column's CellAppearance, then RowAlternateAppearance, then RowAppearance. Unlike
  ''' GetCellStyle1 there is no white default, so a cell with none of these background colours gets
  ''' no background-color at all.
  ''' </summary>
  Private Shared Function GetCellStyle2(ByRef ug As Infragistics.Win.UltraWinGrid.UltraGrid, ByRef ugCol As Infragistics.Win.UltraWinGrid.UltraGridColumn) As String
    Dim strCellStyle As String = "style=""width: $(width)px; height: $(height)px; "

    'backcolor
    If ugCol.HasCellAppearance AndAlso
       ugCol.CellAppearance.BackColor <> System.Drawing.Color.Empty Then
      ' The column's own appearance always wins over both row appearances, so a coloured column
      ' keeps its colour on alternate rows too.
      strCellStyle &= "background-color: " & System.Drawing.ColorTranslator.ToHtml(ugCol.CellAppearance.BackColor) & "; "
    ElseIf ug.DisplayLayout.Override.HasRowAlternateAppearance AndAlso
           ug.DisplayLayout.Override.RowAlternateAppearance.BackColor <> System.Drawing.Color.Empty Then
      strCellStyle &= "background-color: " & System.Drawing.ColorTranslator.ToHtml(ug.DisplayLayout.Override.RowAlternateAppearance.BackColor) & "; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso
           ug.DisplayLayout.Override.RowAppearance.BackColor <> System.Drawing.Color.Empty Then
      ' The plain row appearance is used only when the alternate appearance is missing or leaves
      ' the colour Empty.
      strCellStyle &= "background-color: " & System.Drawing.ColorTranslator.ToHtml(ug.DisplayLayout.Override.RowAppearance.BackColor) & "; "
    End If

    'forecolor
    If ugCol.HasCellAppearance AndAlso
       ugCol.CellAppearance.ForeColor <> System.Drawing.Color.Empty Then
      strCellStyle &= "color: " & System.Drawing.ColorTranslator.ToHtml(ugCol.CellAppearance.ForeColor) & "; "
    ElseIf ug.DisplayLayout.Override.HasRowAlternateAppearance AndAlso
           ug.DisplayLayout.Override.RowAlternateAppearance.ForeColor <> System.Drawing.Color.Empty Then
      strCellStyle &= "color: " & System.Drawing.ColorTranslator.ToHtml(ug.DisplayLayout.Override.RowAlternateAppearance.ForeColor) & "; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso
           ug.DisplayLayout.Override.RowAppearance.ForeColor <> System.Drawing.Color.Empty Then
      strCellStyle &= "color: " & System.Drawing.ColorTranslator.ToHtml(ug.DisplayLayout.Override.RowAppearance.ForeColor) & "; "
    End If

    'font family
    If ugCol.HasCellAppearance AndAlso ugCol.CellAppearance.HasFontData AndAlso ugCol.CellAppearance.FontData.Name IsNot Nothing Then
      strCellStyle &= "font-family: " & ugCol.CellAppearance.FontData.Name & "; "
    ElseIf ug.DisplayLayout.Override.HasRowAlternateAppearance AndAlso
           ug.DisplayLayout.Override.RowAlternateAppearance.HasFontData AndAlso
           ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Name IsNot Nothing Then
      strCellStyle &= "font-family: " & ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Name & "; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso
           ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso
           ug.DisplayLayout.Override.RowAppearance.FontData.Name IsNot Nothing Then
      strCellStyle &= "font-family: " & ug.DisplayLayout.Override.RowAppearance.FontData.Name & "; "
    End If

    'font size
    If ugCol.HasCellAppearance AndAlso ugCol.CellAppearance.HasFontData AndAlso ugCol.CellAppearance.FontData.SizeInPoints > 0 Then
      ' As in GetCellStyle1, a point size of 0 means unset and moves the lookup to the next
      ' appearance.
      strCellStyle &= "font-size: " & PointsToPixel(ug, ugCol.CellAppearance.FontData.SizeInPoints) & "px; "
    ElseIf ug.DisplayLayout.Override.HasRowAlternateAppearance AndAlso
           ug.DisplayLayout.Override.RowAlternateAppearance.HasFontData AndAlso
           ug.DisplayLayout.Override.RowAlternateAppearance.FontData.SizeInPoints > 0 Then
      strCellStyle &= "font-size: " & PointsToPixel(ug, ug.DisplayLayout.Override.RowAlternateAppearance.FontData.SizeInPoints) & "px; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso
           ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso
           ug.DisplayLayout.Override.RowAppearance.FontData.SizeInPoints > 0 Then
      strCellStyle &= "font-size: " & PointsToPixel(ug, ug.DisplayLayout.Override.RowAppearance.FontData.SizeInPoints) & "px; "
    End If

    'font bold
    If ugCol.HasCellAppearance AndAlso ugCol.CellAppearance.HasFontData AndAlso ugCol.CellAppearance.FontData.Bold = DefaultableBoolean.True Then
      ' Bold is written at most once, from the first of the three appearances that sets it to
      ' True.
      strCellStyle &= "font-weight: bold; "
    ElseIf ug.DisplayLayout.Override.HasRowAlternateAppearance AndAlso
           ug.DisplayLayout.Override.RowAlternateAppearance.HasFontData AndAlso
           ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Bold = DefaultableBoolean.True Then
      strCellStyle &= "font-weight: bold; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso
           ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso
           ug.DisplayLayout.Override.RowAppearance.FontData.Bold = DefaultableBoolean.True Then
      strCellStyle &= "font-weight: bold; "
    End If

    'font italic
    If ugCol.HasCellAppearance AndAlso ugCol.CellAppearance.HasFontData AndAlso ugCol.CellAppearance.FontData.Italic = DefaultableBoolean.True Then
      strCellStyle &= "font-style: italic; "
    ElseIf ug.DisplayLayout.Override.HasRowAlternateAppearance AndAlso
           ug.DisplayLayout.Override.RowAlternateAppearance.HasFontData AndAlso
           ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Italic = DefaultableBoolean.True Then
      strCellStyle &= "font-style: italic; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso
           ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso
           ug.DisplayLayout.Override.RowAppearance.FontData.Italic = DefaultableBoolean.True Then
      strCellStyle &= "font-style: italic; "
    End If

    'strikeOut
    If ugCol.HasCellAppearance AndAlso ugCol.CellAppearance.HasFontData AndAlso ugCol.CellAppearance.FontData.Strikeout = DefaultableBoolean.True Then
      strCellStyle &= "text-decoration: line-through; "
    ElseIf ug.DisplayLayout.Override.HasRowAlternateAppearance AndAlso
           ug.DisplayLayout.Override.RowAlternateAppearance.HasFontData AndAlso
           ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Strikeout = DefaultableBoolean.True Then
      strCellStyle &= "text-decoration: line-through; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso
           ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso
           ug.DisplayLayout.Override.RowAppearance.FontData.Strikeout = DefaultableBoolean.True Then
      strCellStyle &= "text-decoration: line-through; "
    End If

    'font underline
    If ugCol.HasCellAppearance AndAlso ugCol.CellAppearance.HasFontData AndAlso ugCol.CellAppearance.FontData.Underline = DefaultableBoolean.True Then
      strCellStyle &= "text-decoration: underline; "
    ElseIf ug.DisplayLayout.Override.HasRowAlternateAppearance AndAlso
           ug.DisplayLayout.Override.RowAlternateAppearance.HasFontData AndAlso
           ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Underline = DefaultableBoolean.True Then
      strCellStyle &= "text-decoration: underline; "
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso
           ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso
           ug.DisplayLayout.Override.RowAppearance.FontData.Underline = DefaultableBoolean.True Then
      strCellStyle &= "text-decoration: underline; "
    End If
    ' Same merge as in GetCellStyle1. It works because the strikeout and underline entries are
    ' always appended back to back.
    strCellStyle = strCellStyle.Replace("text-decoration: line-through; text-decoration: underline; ", "text-decoration: line-through underline; ")

    'text horizontal align
    If ugCol.HasCellAppearance AndAlso ugCol.CellAppearance.TextHAlign <> Infragistics.Win.HAlign.Default Then
      If ugCol.CellAppearance.TextHAlign = Infragistics.Win.HAlign.Center Then
        strCellStyle &= "text-align: center; "
      ElseIf ugCol.CellAppearance.TextHAlign = Infragistics.Win.HAlign.Right Then
        strCellStyle &= "text-align: right; "
      Else
        strCellStyle &= "text-align: left; "
      End If
    ElseIf ug.DisplayLayout.Override.HasRowAlternateAppearance AndAlso
           ug.DisplayLayout.Override.RowAlternateAppearance.TextHAlign <> Infragistics.Win.HAlign.Default Then
      ' Same mapping as the column branch: Center, Right, and left for any other value that is not
      ' Default.
      If ug.DisplayLayout.Override.RowAlternateAppearance.TextHAlign = Infragistics.Win.HAlign.Center Then
        strCellStyle &= "text-align: center; "
      ElseIf ug.DisplayLayout.Override.RowAlternateAppearance.TextHAlign = Infragistics.Win.HAlign.Right Then
        strCellStyle &= "text-align: right; "
      Else
        strCellStyle &= "text-align: left; "
      End If
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso
           ug.DisplayLayout.Override.RowAppearance.TextHAlign <> Infragistics.Win.HAlign.Default Then
      If ug.DisplayLayout.Override.RowAppearance.TextHAlign = Infragistics.Win.HAlign.Center Then
        strCellStyle &= "text-align: center; "
      ElseIf ug.DisplayLayout.Override.RowAppearance.TextHAlign = Infragistics.Win.HAlign.Right Then
        strCellStyle &= "text-align: right; "
      Else
        strCellStyle &= "text-align: left; "
      End If
    End If

    'text vertical align
    If ugCol.HasCellAppearance AndAlso ugCol.CellAppearance.TextVAlign <> Infragistics.Win.VAlign.Default Then
      If ugCol.CellAppearance.TextVAlign = Infragistics.Win.VAlign.Middle Then
        strCellStyle &= "vertical-align: middle; "
      ElseIf ugCol.CellAppearance.TextVAlign = Infragistics.Win.VAlign.Top Then
        strCellStyle &= "vertical-align: top; "
      Else
        strCellStyle &= "vertical-align: bottom; "
      End If
    ElseIf ug.DisplayLayout.Override.HasRowAlternateAppearance AndAlso
           ug.DisplayLayout.Override.RowAlternateAppearance.TextVAlign <> Infragistics.Win.VAlign.Default Then
      ' Middle and Top map directly, and any other value that is not Default becomes bottom.
      If ug.DisplayLayout.Override.RowAlternateAppearance.TextVAlign = Infragistics.Win.VAlign.Middle Then
        strCellStyle &= "vertical-align: middle; "
      ElseIf ug.DisplayLayout.Override.RowAlternateAppearance.TextVAlign = Infragistics.Win.VAlign.Top Then
        strCellStyle &= "vertical-align: top; "
      Else
        strCellStyle &= "vertical-align: bottom; "
      End If
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso
           ug.DisplayLayout.Override.RowAppearance.TextVAlign <> Infragistics.Win.VAlign.Default Then
      If ug.DisplayLayout.Override.RowAppearance.TextVAlign = Infragistics.Win.VAlign.Middle Then
        strCellStyle &= "vertical-align: middle; "
      ElseIf ug.DisplayLayout.Override.RowAppearance.TextVAlign = Infragistics.Win.VAlign.Top Then
        strCellStyle &= "vertical-align: top; "
      Else
        strCellStyle &= "vertical-align: bottom; "
      End If
    End If

    ' Ends the attribute value begun in the opening string.
    strCellStyle &= """"

    Return strCellStyle
  End Function

  ''' <summary>
  ''' Writes every row of the grid, including rows of visible child bands, to filePath as
  ''' semicolon-separated text. On any exception it shows the full exception text in a critical
  ''' message box and returns False instead of throwing, so callers only get the Boolean.
  ''' </summary>
  Public Shared Function ExportCsv(ByVal ug As Infragistics.Win.UltraWinGrid.UltraGrid, filePath As String) As Boolean
    Try
      ' An existing file at the path is removed first. TxtFile.Write is then called with False as
      ' its third argument.
      If System.IO.File.Exists(filePath) = True Then
        EvteVik.EvteVik.FileDelete(filePath, False)
      End If

      ' Both counters are passed by reference through the whole recursive traversal. Their totals
      ' are not used after it returns.
      Dim rowsCount As Int32 = 0
      Dim groupByRowsCount As Int32 = 0

      Dim sb As New StringBuilder

      ' The traversal starts at the grid's top-level rows. Child bands are reached through
      ' recursion from there.
      TraverseAllRowsHelperCsv(ug.Rows, rowsCount, groupByRowsCount, sb)

      ' The whole text is built in memory and written in one call as UTF-8.
      TxtFile.Write(filePath, sb.ToString, False, System.Text.Encoding.UTF8)
      Return True
    Catch exp As Exception
      MsgBox(exp.ToString, MsgBoxStyle.Critical)
      Return False
    End Try
  End Function

  ''' <summary>
  '''   Traverse all rows and write them as csv lines.
  ''' </summary>
  Private Shared Sub TraverseAllRowsHelperCsv(ByVal rows As Infragistics.Win.UltraWinGrid.RowsCollection, ByRef rowsCount As Int32, ByRef groupByRowsCount As Int32, ByVal sb As StringBuilder)
    ' Each nested call adds a blank line before its block once output exists, so a child band's
    ' rows stand apart from the parent lines before them.
    If sb.Length > 0 Then
      sb.AppendLine("")
    End If

    ' Counts rows within this one collection only, so that the header is written just for its
    ' first row.
    Dim intRowCount As Integer = 0
    Dim strLine As String = ""
    Dim ugRow As Infragistics.Win.UltraWinGrid.UltraGridRow = Nothing
    Dim listIndex As New List(Of Integer)

    ' Enumerates only the rows of this collection. Descendants are reached by the recursive call
    ' further down.
    Dim uRow As Infragistics.Win.UltraWinGrid.RowEnumerator = rows.GetEnumerator
    While uRow.MoveNext
      ugRow = uRow.Current
      strLine = ""

      'If intRowCount = 0 tulis header column
      If intRowCount = 0 Then
        ' The column list comes from the first row's band and is reused for every later row in
        ' this collection. It is still used for the data line below when it is not the header row.
        listIndex = GetListUgColIndex(ugRow.Band)

        For Each colIndex As Integer In listIndex
          If strLine.Length = 0 Then
            strLine = CsvField(ugRow.Band.Columns(colIndex).Header.Caption)
          Else
            ' Captions and cell text are joined with ";"; CsvField quotes a value that holds a
            ' semicolon, a quote or a line break, so it stays one field.
            strLine &= ";" & CsvField(ugRow.Band.Columns(colIndex).Header.Caption)
          End If
        Next

        sb.AppendLine(strLine)
      End If

      'tulis data
      strLine = ""
      ' Cells are taken in the same order as the captions, so each value sits under its caption.
      For Each colIndex As Integer In listIndex
        If strLine.Length = 0 Then
          strLine = CsvField(ugRow.Cells(colIndex).Text)
        Else
          strLine &= ";" & CsvField(ugRow.Cells(colIndex).Text)
        End If
      Next
      sb.AppendLine(strLine)

      intRowCount += 1

      ' Group-by rows and ordinary rows are counted separately. Both kinds still get a data line
      ' written above.
      If TypeOf ugRow Is Infragistics.Win.UltraWinGrid.UltraGridGroupByRow Then
        Dim ugGroupRow As Infragistics.Win.UltraWinGrid.UltraGridGroupByRow = CType(ugRow, Infragistics.Win.UltraWinGrid.UltraGridGroupByRow)

        groupByRowsCount += 1
      Else
        'used for autopaging
        rowsCount += 1
      End If

      ' For example, a parent row P1 with child rows C1 and C2 gives: the parent header, P1, a
      ' blank line, the child header, C1, C2. The next parent row P2 then follows directly, with
      ' no new header.
      If ugRow.ChildBands IsNot Nothing Then
        Dim cb As Infragistics.Win.UltraWinGrid.UltraGridChildBand = Nothing

        For Each cb In ugRow.ChildBands
          If cb.Band.Hidden = False Then
            ' Only child bands that are not hidden are exported. Their rows write their own header
            ' and columns through the same method.
            TraverseAllRowsHelperCsv(cb.Rows, rowsCount, groupByRowsCount, sb)
          End If
        Next
      End If
    End While
  End Sub

  ''' <summary>
  '''   A value as one CSV field: in quotes, with its quotes doubled, only when it holds the
  '''   separator ";", a quote or a line break; Nothing gives an empty field.
  ''' </summary>
  Public Shared Function CsvField(ByVal strValue As String) As String
    If strValue Is Nothing Then Return ""
    ' Text without a separator, quote or line break comes back unchanged, so abc stays abc.
    If strValue.IndexOfAny({";"c, """"c, ControlChars.Cr, ControlChars.Lf}) = -1 Then Return strValue
    ' Quotes are doubled, and the whole value is wrapped in quotes. For example, say "hi" becomes
    ' "say ""hi""", and a;b becomes "a;b".
    Return """" & strValue.Replace("""", """""") & """"
  End Function

  ''' <summary>
  ''' Returns the indexes of the band's non-hidden columns, sorted by their header's
  ''' VisiblePosition.
  ''' </summary>
  Private Shared Function GetListUgColIndex(ugBand As Infragistics.Win.UltraWinGrid.UltraGridBand) As List(Of Integer)
    Dim listInd As New List(Of Integer)

    ' Looks up each position from 0 to Count - 1 in turn and scans all columns for it. This costs
    ' columns squared, but it yields display order directly.
    For i As Integer = 0 To ugBand.Columns.Count - 1
      Dim eCol As Infragistics.Win.UltraWinGrid.ColumnEnumerator = ugBand.Columns.GetEnumerator

      While eCol.MoveNext
        Dim ugCol As Infragistics.Win.UltraWinGrid.UltraGridColumn = eCol.Current

        ' Only the first column found at a given position is taken. A hidden column at that
        ' position adds nothing, so hidden columns leave no gap in the list.
        If ugCol.Header.VisiblePosition = i AndAlso ugCol.Hidden = False Then
          listInd.Add(ugCol.Index)
          Exit While
        End If
      End While
    Next

    Return listInd
  End Function

  ''' <summary>
  ''' Writes the grid as an HTML page to filePath. It has the same file deletion and error handling
  ''' as ExportCsv: a message box on failure and a False result.
  ''' </summary>
  Public Shared Function ExportHtml(ByVal ug As Infragistics.Win.UltraWinGrid.UltraGrid, filePath As String) As Boolean
    Try
      If System.IO.File.Exists(filePath) = True Then
        EvteVik.EvteVik.FileDelete(filePath, False)
      End If

      Dim rowsCount As Int32 = 0
      Dim groupByRowsCount As Int32 = 0

      Dim sb As New StringBuilder

      ' Fixed page head: the meta tag declares UTF-8 to match the encoding used in the write
      ' below, and the title and script elements are left empty.
      sb.AppendLine("<html>")
      sb.AppendLine("<head>")
      sb.AppendLine("<meta http-equiv=""Content-Type"" content=""text/html; charset=utf-8"" />")
      sb.AppendLine("<title></title>")
      sb.AppendLine("<script type=""text/javascript""></script>")

      sb.AppendLine("</head>")
      sb.AppendLine("<body>")

      ' The body content comes entirely from TraverseAllRowsHelperHtml. It shares the same
      ' counters by reference, just as the CSV traversal does.
      TraverseAllRowsHelperHtml(ug.Rows, rowsCount, groupByRowsCount, sb)

      sb.AppendLine("</body>")
      sb.AppendLine("</html>")

      ' The page is written in one call as UTF-8, after the closing body and html tags are added.
      TxtFile.Write(filePath, sb.ToString, False, System.Text.Encoding.UTF8)
      Return True
    Catch exp As Exception
      MsgBox(exp.ToString, MsgBoxStyle.Critical)
      Return False
    End Try
  End Function

End Class
