' Renders the first band of an UltraGrid as an HTML page in which each top-level row becomes its
' own table, laid out with the band's row layout. exportToHtmlDetail first gathers each visible
' column's layout origin, spans, sizes and style strings. It splits each column into a label piece
' and a value piece by its label position, then places those pieces on a cell matrix. From that
' matrix it builds two table templates whose value slots hold $(key) placeholders. Each grid row
' copies one template, picked by its visible index, and fills the placeholders with encoded text
' or base64 images, while GetHtmlStyle and GetTableStyle turn grid fonts and colors into inline
' CSS style attributes.
Imports System.IO
Imports System.Math
Imports System.Text
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid

Partial Public Class UGrid

#Region "Public Methods"

  ''' <summary>
  ''' Writes the export to filePath, replacing any existing file, and reports any failure in a
  ''' message box instead of throwing, so callers get no error signal. Only columns of band 0 that
  ''' are not Hidden take part. The title is HTML-encoded into both the page title and the heading,
  ''' and the heading also carries the current short date and time.
  ''' </summary>
  Public Shared Sub exportToHtmlDetail(title As String, ByRef grid As UltraGrid, filePath As String)
    Try
      ' Scratch variables, used first to store each column's style strings and later to read them
      ' back per piece and hold them after $(height)/$(width) substitution.
      Dim labelStyle = ""
      Dim cellStyle1 = ""
      Dim cellStyle2 = ""

      ' Staging table with one row per visible column, holding the resolved layout values so the
      ' columns can be sorted before any pieces are generated.
      Dim tmp As New DataTable("Item")
      tmp.Columns.Add("Key", GetType(String))
      tmp.Columns.Add("Caption", GetType(String))
      tmp.Columns.Add("LabelPosition", GetType(Integer))
      tmp.Columns.Add("LabelSpan", GetType(Integer))
      tmp.Columns.Add("OriginX", GetType(Integer))
      tmp.Columns.Add("OriginY", GetType(Integer))
      tmp.Columns.Add("SpanX", GetType(Integer))
      tmp.Columns.Add("SpanY", GetType(Integer))
      tmp.Columns.Add("ActualCellSizeWidth", GetType(Integer))
      tmp.Columns.Add("ActualCellSizeHeight", GetType(Integer))
      tmp.Columns.Add("ActualLabelSizeWidth", GetType(Integer))
      tmp.Columns.Add("ActualLabelSizeHeight", GetType(Integer))
      tmp.Columns.Add("DataType", GetType(String))
      tmp.Columns.Add("LabelStyle", GetType(String))
      tmp.Columns.Add("CellStyle1", GetType(String))
      tmp.Columns.Add("CellStyle2", GetType(String))
      For Each column In grid.DisplayLayout.Bands(0).Columns
        If Not column.Hidden Then
          Dim tr = tmp.NewRow
          tr("Key") = column.Key
          tr("Caption") = column.Header.Caption
          ' Default takes the band's RowLayoutLabelPosition. A band left at Default gives
          ' LeftOfCell with WithCellData labels, otherwise TopOfCell.
          If column.RowLayoutColumnInfo.LabelPosition = LabelPosition.Default Then
            tr("LabelPosition") = grid.DisplayLayout.Bands(0).RowLayoutLabelPosition
            If grid.DisplayLayout.Bands(0).RowLayoutLabelPosition = LabelPosition.Default Then
              tr("LabelPosition") = If(grid.DisplayLayout.Bands(0).RowLayoutLabelStyle = RowLayoutLabelStyle.WithCellData, LabelPosition.LeftOfCell, LabelPosition.TopOfCell)
            End If
          Else
            tr("LabelPosition") = column.RowLayoutColumnInfo.LabelPosition
          End If
          tr("LabelSpan") = column.RowLayoutColumnInfo.LabelSpan
          tr("OriginX") = column.RowLayoutColumnInfo.OriginX
          tr("OriginY") = column.RowLayoutColumnInfo.OriginY
          tr("SpanX") = column.RowLayoutColumnInfo.SpanX
          tr("SpanY") = column.RowLayoutColumnInfo.SpanY
          tr("ActualCellSizeWidth") = column.RowLayoutColumnInfo.ActualCellSize.Width
          tr("ActualCellSizeHeight") = column.RowLayoutColumnInfo.ActualCellSize.Height
          tr("ActualLabelSizeWidth") = column.RowLayoutColumnInfo.ActualLabelSize.Width
          tr("ActualLabelSizeHeight") = column.RowLayoutColumnInfo.ActualLabelSize.Height
          tr("DataType") = column.DataType.ToString
          ' Any $(height) and $(width) tokens in these strings are filled in per piece further
          ' down, because the label piece and the value piece of one column have different sizes.
          labelStyle = GetHeaderStyle(grid, column)
          tr("LabelStyle") = labelStyle
          cellStyle1 = GetCellStyle1(grid, column)
          tr("CellStyle1") = cellStyle1
          cellStyle2 = GetCellStyle2(grid, column)
          tr("CellStyle2") = cellStyle2
          tmp.Rows.Add(tr)
        End If
      Next
      tmp.AcceptChanges()

      ' Builds "OriginY ASC, OriginX ASC", so columns are read top to bottom and then left to
      ' right; ToTable materializes that order as a new table.
      Dim sort = String.Format("{0} {2}, {1} {2}", "OriginY", "OriginX", "ASC")
      tmp.DefaultView.Sort = sort
      tmp = tmp.DefaultView.ToTable

      Dim maxRow = 0
      Dim maxCol = 0

      ' Pieces table, where each row is one rectangle on the cell matrix in matrix units (row,
      ' col, spans) plus a pixel size. Text is the encoded caption for a label piece or $(key) for
      ' a value piece, and later steps use that difference to tell the two apart.
      Dim data As New DataTable("Item")
      data.Columns.Add("row", GetType(Integer))
      data.Columns.Add("col", GetType(Integer))
      data.Columns.Add("rowspan", GetType(Integer))
      data.Columns.Add("colspan", GetType(Integer))
      data.Columns.Add("width", GetType(Integer))
      data.Columns.Add("height", GetType(Integer))
      data.Columns.Add("text", GetType(String))
      data.Columns.Add("datatype", GetType(String))
      data.Columns.Add("LabelStyle", GetType(String))
      data.Columns.Add("CellStyle1", GetType(String))
      data.Columns.Add("CellStyle2", GetType(String))
      Dim row = 0
      Dim col = 0
      Dim rowspan = 0
      Dim colspan = 0
      Dim width = 0
      Dim height = 0
      Dim text = ""
      Dim datatype = ""
      ' Subtracted from every actual size, so a cell with an actual width of 120 and spacing 2
      ' gets width 118.
      Dim cellspacing = grid.DisplayLayout.Override.CellSpacing
      ' Holds the size of the value slot of the last Byte() column processed, and every picture in
      ' the export is fitted against that one slot.
      Dim imgHeight = 0
      Dim imgWidth = 0

      For Each r As DataRow In tmp.Rows
        Dim key = CType(r("Key"), String)
        Dim caption = System.Net.WebUtility.HtmlEncode(CType(r("Caption"), String))
        Dim labelPos = CType(r("LabelPosition"), LabelPosition)
        Dim labelSpan = CType(r("LabelSpan"), Integer)
        Dim originX = CType(r("OriginX"), Integer)
        Dim originY = CType(r("OriginY"), Integer)
        Dim spanX = CType(r("SpanX"), Integer)
        Dim spanY = CType(r("SpanY"), Integer)
        Dim actCellSizeWidth = CType(r("ActualCellSizeWidth"), Integer)
        Dim actCellSizeHeight = CType(r("ActualCellSizeHeight"), Integer)
        Dim actLabelSizeWidth = CType(r("ActualLabelSizeWidth"), Integer)
        Dim actLabelSizeHeight = CType(r("ActualLabelSizeHeight"), Integer)
        datatype = CType(r("DataType"), String)
        labelStyle = CType(r("LabelStyle"), String)
        cellStyle1 = CType(r("CellStyle1"), String)
        cellStyle2 = CType(r("CellStyle2"), String)

        ' None gives the value the whole span, and LabelOnly gives the label the whole span.
        If labelPos = LabelPosition.None Then

          row = originY
          col = originX
          rowspan = spanY
          colspan = spanX
          width = actCellSizeWidth - cellspacing
          height = actCellSizeHeight - cellspacing
          text = String.Format("$({0})", key)
          data.Rows.Add(row, col, rowspan, colspan, width, height, text, datatype, labelStyle, cellStyle1, cellStyle2)
          ' maxRow and maxCol end up as the furthest bottom and right edges of any piece, and they
          ' size the matrices below.
          If maxRow < row + rowspan Then maxRow = row + rowspan
          If maxCol < col + colspan Then maxCol = col + colspan
          If datatype = GetType(Byte()).ToString Then
            imgWidth = width
            imgHeight = height
          End If

        ElseIf labelPos = LabelPosition.LeftOfCell Then

          ' The label takes the first labelSpan columns and the value takes the rest. For example,
          ' OriginX 0, SpanX 4 and LabelSpan 1 give a label at col 0 with colspan 1 and a value at
          ' col 1 with colspan 3.
          row = originY
          col = originX
          rowspan = spanY
          colspan = labelSpan
          width = actLabelSizeWidth - cellspacing
          height = actLabelSizeHeight - cellspacing
          text = caption
          data.Rows.Add(row, col, rowspan, colspan, width, height, text, datatype, labelStyle, cellStyle1, cellStyle2)
          If maxRow < row + rowspan Then maxRow = row + rowspan
          If maxCol < col + colspan Then maxCol = col + colspan

          row = originY
          col = originX + labelSpan
          rowspan = spanY
          colspan = spanX - labelSpan
          width = actCellSizeWidth - cellspacing
          height = actCellSizeHeight - cellspacing
          text = String.Format("$({0})", key)
          data.Rows.Add(row, col, rowspan, colspan, width, height, text, datatype, labelStyle, cellStyle1, cellStyle2)
          If maxRow < row + rowspan Then maxRow = row + rowspan
          If maxCol < col + colspan Then maxCol = col + colspan
          If datatype = GetType(Byte()).ToString Then
            imgWidth = width
            imgHeight = height
          End If

        ElseIf labelPos = LabelPosition.RightOfCell Then

          ' Mirror of LeftOfCell: with OriginX 0, SpanX 4 and LabelSpan 1, the label sits at col 0
          ' + (4 - 1) = 3 and the value starts at col 0 with colspan 3.
          row = originY
          col = originX + (spanX - labelSpan)
          rowspan = spanY
          colspan = labelSpan
          width = actLabelSizeWidth - cellspacing
          height = actLabelSizeHeight - cellspacing
          text = caption
          data.Rows.Add(row, col, rowspan, colspan, width, height, text, datatype, labelStyle, cellStyle1, cellStyle2)
          If maxRow < row + rowspan Then maxRow = row + rowspan
          If maxCol < col + colspan Then maxCol = col + colspan

          row = originY
          col = originX
          rowspan = spanY
          colspan = spanX - labelSpan
          width = actCellSizeWidth - cellspacing
          height = actCellSizeHeight - cellspacing
          text = String.Format("$({0})", key)
          data.Rows.Add(row, col, rowspan, colspan, width, height, text, datatype, labelStyle, cellStyle1, cellStyle2)
          If maxRow < row + rowspan Then maxRow = row + rowspan
          If maxCol < col + colspan Then maxCol = col + colspan
          If datatype = GetType(Byte()).ToString Then
            imgWidth = width
            imgHeight = height
          End If

        ElseIf labelPos = LabelPosition.TopOfCell Then

          ' The label takes the top labelSpan rows across the full width. For example, OriginY 0,
          ' SpanY 4 and LabelSpan 2 put the label on rows 0-1 and the value at row 2 with rowspan
          ' 2.
          row = originY
          col = originX
          rowspan = labelSpan
          colspan = spanX
          width = actLabelSizeWidth - cellspacing
          height = actLabelSizeHeight - cellspacing
          text = caption
          data.Rows.Add(row, col, rowspan, colspan, width, height, text, datatype, labelStyle, cellStyle1, cellStyle2)
          If maxRow < row + rowspan Then maxRow = row + rowspan
          If maxCol < col + colspan Then maxCol = col + colspan

          row = originY + labelSpan
          col = originX
          rowspan = spanY - labelSpan
          colspan = spanX
          width = actCellSizeWidth - cellspacing
          height = actCellSizeHeight - cellspacing
          text = String.Format("$({0})", key)
          data.Rows.Add(row, col, rowspan, colspan, width, height, text, datatype, labelStyle, cellStyle1, cellStyle2)
          If maxRow < row + rowspan Then maxRow = row + rowspan
          If maxCol < col + colspan Then maxCol = col + colspan
          If datatype = GetType(Byte()).ToString Then
            imgWidth = width
            imgHeight = height
          End If

        ElseIf labelPos = LabelPosition.BottomOfCell Then

          ' The label takes the bottom labelSpan rows: with OriginY 0, SpanY 4 and LabelSpan 2,
          ' the label starts at row 2 and the value keeps rows 0-1.
          row = originY + (spanY - labelSpan)
          col = originX
          rowspan = labelSpan
          colspan = spanX
          width = actLabelSizeWidth - cellspacing
          height = actLabelSizeHeight - cellspacing
          text = caption
          data.Rows.Add(row, col, rowspan, colspan, width, height, text, datatype, labelStyle, cellStyle1, cellStyle2)
          If maxRow < row + rowspan Then maxRow = row + rowspan
          If maxCol < col + colspan Then maxCol = col + colspan

          row = originY
          col = originX
          rowspan = spanY - labelSpan
          colspan = spanX
          width = actCellSizeWidth - cellspacing
          height = actCellSizeHeight - cellspacing
          text = String.Format("$({0})", key)
          data.Rows.Add(row, col, rowspan, colspan, width, height, text, datatype, labelStyle, cellStyle1, cellStyle2)
          If maxRow < row + rowspan Then maxRow = row + rowspan
          If maxCol < col + colspan Then maxCol = col + colspan
          If datatype = GetType(Byte()).ToString Then
            imgWidth = width
            imgHeight = height
          End If

        ElseIf labelPos = LabelPosition.LabelOnly Then

          ' No $(key) placeholder is emitted here, so no data value from the rows ever appears for
          ' this column. A label position that matches none of the branches adds no piece at all.
          row = originY
          col = originX
          rowspan = spanY
          colspan = spanX
          width = actLabelSizeWidth - cellspacing
          height = actLabelSizeHeight - cellspacing
          text = caption
          data.Rows.Add(row, col, rowspan, colspan, width, height, text, datatype, labelStyle, cellStyle1, cellStyle2)
          If maxRow < row + rowspan Then maxRow = row + rowspan
          If maxCol < col + colspan Then maxCol = col + colspan

        End If
      Next

      ' When pieces overlap, the piece placed later clears every slot it covers, so this
      ' row-then-col order decides which piece survives.
      sort = String.Format("{0} {2}, {1} {2}", "row", "col", "ASC")
      data.DefaultView.Sort = sort
      data = data.DefaultView.ToTable

      ' The matrix is indexed (col, row). Every slot starts as an invisible filler cell, so
      ' positions that no piece covers still take up a column in the table. With no visible
      ' columns both bounds are -1 and the arrays are empty.
      Dim data1(maxCol - 1, maxRow - 1) As String
      For y = data1.GetLowerBound(1) To data1.GetUpperBound(1)
        For x = data1.GetLowerBound(0) To data1.GetUpperBound(0)
          data1(x, y) = "<td style=""border: hidden;"">&nbsp</td>"
        Next
      Next
      ' This second matrix ends up identical to the first except that value pieces carry
      ' cellStyle2, which gives the alternate-row template.
      Dim data2(maxCol - 1, maxRow - 1) As String
      For y = data2.GetLowerBound(1) To data2.GetUpperBound(1)
        For x = data2.GetLowerBound(0) To data2.GetUpperBound(0)
          data2(x, y) = "<td style=""border: hidden;"">&nbsp</td>"
        Next
      Next

      For Each r As DataRow In data.Rows
        row = CType(r("row"), Integer)
        col = CType(r("col"), Integer)
        rowspan = CType(r("rowspan"), Integer)
        colspan = CType(r("colspan"), Integer)
        width = CType(r("width"), Integer)
        height = CType(r("height"), Integer)
        text = CType(r("text"), String)
        datatype = CType(r("datatype"), String)
        labelStyle = CType(r("LabelStyle"), String)
        cellStyle1 = CType(r("CellStyle1"), String)
        cellStyle2 = CType(r("CellStyle2"), String)
        ' This piece's own pixel size is substituted into all three styles before one of them is
        ' chosen.
        labelStyle = labelStyle.Replace("$(height)", CType(height, String))
        labelStyle = labelStyle.Replace("$(width)", CType(width, String))
        cellStyle1 = cellStyle1.Replace("$(height)", CType(height, String))
        cellStyle1 = cellStyle1.Replace("$(width)", CType(width, String))
        cellStyle2 = cellStyle2.Replace("$(height)", CType(height, String))
        cellStyle2 = cellStyle2.Replace("$(width)", CType(width, String))

        Dim td = "<td"
        If colspan > 1 Then td &= String.Format(" colspan=""{0}""", colspan)
        If rowspan > 1 Then td &= String.Format(" rowspan=""{0}""", rowspan)
        ' Text without "$(" marks a label piece, which gets labelStyle; a value piece gets
        ' cellStyle1.
        If text.IndexOf("$(") = -1 Then
          td &= " " & labelStyle
        Else
          td &= " " & cellStyle1
        End If
        td &= ">"
        td &= text
        td &= "</td>"
        ' Every slot the piece spans is emptied, and then the td goes into its top-left slot, so
        ' the td is written once and the slots the browser fills through colspan/rowspan are
        ' skipped. For example, col 1, colspan 3, row 0 leaves the td in (1,0) and empties (2,0)
        ' and (3,0).
        For x = col To col + colspan - 1
          For y = row To row + rowspan - 1
            data1(x, y) = ""
          Next
        Next
        data1(col, row) = td

        ' Same placement for the second template; the only difference is that value pieces use
        ' cellStyle2.
        td = "<td"
        If colspan > 1 Then td &= String.Format(" colspan=""{0}""", colspan)
        If rowspan > 1 Then td &= String.Format(" rowspan=""{0}""", rowspan)
        If text.IndexOf("$(") = -1 Then
          td &= " " & labelStyle
        Else
          td &= " " & cellStyle2
        End If
        td &= ">"
        td &= text
        td &= "</td>"
        For x = col To col + colspan - 1
          For y = row To row + rowspan - 1
            data2(x, y) = ""
          Next
        Next
        data2(col, row) = td

      Next

      Dim sb As New StringBuilder

      Dim html = "<Html>" & vbLf
      html &= "<head>" & vbLf
      html &= "<title>" & vbLf
      html &= System.Net.WebUtility.HtmlEncode(title)
      html &= "</title>" & vbLf
      html &= "</head>" & vbLf
      html &= String.Format("<body {0}>", GetHtmlStyle(grid)) & vbLf
      sb.Append(html)

      ' The heading repeats the encoded title and stamps it with the local date and time of the
      ' export.
      html = String.Format("<h1>{0} - [{1} {2}]</h1>", System.Net.WebUtility.HtmlEncode(title), DateAndTime.Now.ToShortDateString, DateAndTime.Now.ToShortTimeString) & vbLf
      sb.Append(html)

      ' First template; its table tag carries the attributes from GetRowStyle1.
      Dim htmlTableStyle1 = String.Format("<table border=""1"" {0}>", GetRowStyle1(grid)) & vbLf
      Dim body = ""

      ' The outer loop walks dimension 1 (matrix rows) into each <tr> and the inner loop walks
      ' dimension 0 (columns), so x and y are swapped compared with the placement loops. Empty
      ' slots are skipped because a spanning cell already covers them.
      For x = data1.GetLowerBound(1) To data1.GetUpperBound(1)
        body &= vbTab & "<tr>" & vbLf
        For y = data1.GetLowerBound(0) To data1.GetUpperBound(0)
          If data1(y, x).Length > 0 Then
            body &= vbTab & vbTab & data1(y, x) & vbLf
          End If
        Next
        body &= vbTab & "</tr>" & vbLf
      Next
      htmlTableStyle1 &= body
      htmlTableStyle1 &= "</table>" & vbLf

      ' Second template, built the same way from data2 and carrying the attributes from
      ' GetRowStyle2.
      Dim htmlTableStyle2 = String.Format("<table border=""1"" {0}>", GetRowStyle2(grid)) & vbLf
      body = ""
      For x = data2.GetLowerBound(1) To data1.GetUpperBound(1)
        body &= vbTab & "<tr>" & vbLf
        For y = data2.GetLowerBound(0) To data2.GetUpperBound(0)
          If data2(y, x).Length > 0 Then
            body &= vbTab & vbTab & data2(y, x) & vbLf
          End If
        Next
        body &= vbTab & "</tr>" & vbLf
      Next
      htmlTableStyle2 &= body
      htmlTableStyle2 &= "</table>" & vbLf

      ' Each top-level row starts from a fresh copy of a template. Strings are immutable, so
      ' Replace on html never alters htmlTableStyle1 or htmlTableStyle2. Rows for which Odd
      ' returns true on VisibleIndex use the first template and all others use the second.
      For Each gridRow As UltraGridRow In grid.Rows
        If Odd(gridRow.VisibleIndex) Then
          html = htmlTableStyle1
        Else
          html = htmlTableStyle2
        End If
        For Each c As UltraGridCell In gridRow.Cells
          ' Hidden columns got no placeholder in the layout, so there is nothing to replace for
          ' them.
          If Not c.Column.Hidden Then
            If c.Column.DataType Is GetType(Byte()) Then
              If IsDBNull(c.Value) Then
                ' An empty picture or empty text becomes &nbsp so the cell keeps its box.
                html = html.Replace("$(" & c.Column.Key & ")", "&nbsp")
              Else
                ' The bytes are embedded as a data URI labelled PNG, and the bitmap is opened only
                ' to read its proportions before being disposed.
                Dim mydata = CType(c.Value, Byte())
                Dim imgStr = Convert.ToBase64String(mydata)
                Using bmp = MyImage.BitmapFromByteArray(mydata)
                  ' Chooses the dimension to fit by comparing height/width ratios: a picture
                  ' relatively taller than the slot is fitted by height, otherwise by width. For
                  ' example, a 100x300 picture (ratio 3) in a 100-wide, 150-high slot (ratio 1.5)
                  ' gets height: inherit.
                  If CType(bmp.Height, Double) / CType(bmp.Width, Double) > CType(imgHeight, Double) / CType(imgWidth, Double) Then
                    html = html.Replace("$(" & c.Column.Key & ")", " <img style=""height: inherit; "" src=""data:image/png;base64," & imgStr & """>")
                  Else
                    html = html.Replace("$(" & c.Column.Key & ")", " <img style=""width: inherit; "" src=""data:image/png;base64," & imgStr & """>")
                  End If
                End Using
              End If
            Else
              ' Uses the cell's display text rather than its raw value, and encodes it so any
              ' markup in the data stays literal text.
              If c.Text.Length = 0 Then
                html = html.Replace("$(" & c.Column.Key & ")", "&nbsp")
              Else
                html = html.Replace("$(" & c.Column.Key & ")", System.Net.WebUtility.HtmlEncode(c.Text))
              End If
            End If
          End If
        Next
        ' The filled tables are appended one after another, in grid row order, inside the single
        ' body.
        sb.Append(html)
      Next
      html = "</body>" & vbLf
      html &= "</html>" & vbLf
      sb.Append(html)
      html = sb.ToString

      ' Any existing file is removed through EvteVik.EvteVik.FileDelete before the whole page is
      ' written in one call as UTF-8.
      If File.Exists(filePath) Then EvteVik.EvteVik.FileDelete(filePath, True)
      File.WriteAllText(filePath, html, Encoding.UTF8)

    Catch ex As Exception
      ' Any exception from building the page or writing the file is shown in full in a critical
      ' message box and then swallowed.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

#End Region

#Region "Private implementations"

  ''' <summary>
  ''' Builds the body's style attribute from the grid's font family, font size and back color. The
  ''' result looks like style="font-family: 'Name'; font-size: Npx; background-color: #RRGGBB;" with
  ''' the closing quote included.
  ''' </summary>
  Private Shared Function GetHtmlStyle(ByRef ug As UltraGrid) As String
    Dim htmlStyle = "style="""

    Dim fontFamily = ug.Font.FontFamily.Name
    htmlStyle &= String.Format("font-family: '{0}'; ", fontFamily)

    ' The point size is converted through PointsToPixel using this grid, so the px value depends
    ' on that helper.
    Dim fontSize = PointsToPixel(ug, ug.Font.SizeInPoints)
    htmlStyle &= String.Format("font-size: {0}px; ", fontSize)

    Dim bgColer = System.Drawing.ColorTranslator.ToHtml(ug.BackColor)
    htmlStyle &= String.Format("background-color: {0};", bgColer)
    htmlStyle &= """"

    Return htmlStyle

  End Function

  ''' <summary>
  ''' Builds a table style attribute from the grid's appearance. Background, text color, font family
  ''' and font size each come from the first source that sets them: band 0's override row
  ''' appearance, then the layout-wide override row appearance, then the grid's own color or font.
  ''' </summary>
  Private Shared Function GetTableStyle(ByRef ug As UltraGrid) As String
    Dim tableStyle = "style="""

    ' Padding is written only for positive cell spacing, so zero spacing leaves the browser
    ' default.
    If ug.DisplayLayout.Override.CellSpacing > 0 Then
      tableStyle &= String.Format("padding: {0}px; ", ug.DisplayLayout.Override.CellSpacing)
    End If

    ' The border color is fixed at black and does not follow any grid setting.
    Dim bordercolor = System.Drawing.ColorTranslator.ToHtml(Color.Black)
    tableStyle &= String.Format("border-color: {0}; ", bordercolor)

    If ug.DisplayLayout.Bands(0).Override.HasRowAppearance AndAlso
        Not ug.DisplayLayout.Bands(0).Override.RowAppearance.BackColor = Color.Empty Then
      Dim backcolor = System.Drawing.ColorTranslator.ToHtml(ug.DisplayLayout.Bands(0).Override.RowAppearance.BackColor)
      tableStyle &= String.Format("background-color: {0}; ", backcolor)
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso
        Not ug.DisplayLayout.Override.RowAppearance.BackColor = Color.Empty Then
      Dim backcolor = System.Drawing.ColorTranslator.ToHtml(ug.DisplayLayout.Override.RowAppearance.BackColor)
      tableStyle &= String.Format("background-color: {0}; ", backcolor)
    Else
      Dim backcolor = System.Drawing.ColorTranslator.ToHtml(ug.BackColor)
      tableStyle &= String.Format("background-color: {0}; ", backcolor)
    End If

    If ug.DisplayLayout.Bands(0).Override.HasRowAppearance AndAlso
        Not ug.DisplayLayout.Bands(0).Override.RowAppearance.ForeColor = Color.Empty Then
      Dim forecolor = System.Drawing.ColorTranslator.ToHtml(ug.DisplayLayout.Bands(0).Override.RowAppearance.ForeColor)
      tableStyle &= String.Format("color: {0}; ", forecolor)
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso
        Not ug.DisplayLayout.Override.RowAppearance.ForeColor = Color.Empty Then
      Dim forecolor = System.Drawing.ColorTranslator.ToHtml(ug.DisplayLayout.Override.RowAppearance.ForeColor)
      tableStyle &= String.Format("color: {0}; ", forecolor)
    Else
      Dim forecolor = System.Drawing.ColorTranslator.ToHtml(ug.ForeColor)
      tableStyle &= String.Format("color: {0}; ", forecolor)
    End If

    ' A font name counts as set only when it is not Nothing, and a font size (below) only when it
    ' is greater than 0; otherwise the next source in the chain is used.
    If ug.DisplayLayout.Bands(0).Override.HasRowAppearance AndAlso
        ug.DisplayLayout.Bands(0).Override.RowAppearance.HasFontData AndAlso
        ug.DisplayLayout.Bands(0).Override.RowAppearance.FontData.Name IsNot Nothing Then
      tableStyle &= String.Format("font-family: '{0}'; ", ug.DisplayLayout.Bands(0).Override.RowAppearance.FontData.Name)
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso
        ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso
        ug.DisplayLayout.Override.RowAppearance.FontData.Name IsNot Nothing Then
      tableStyle &= String.Format("font-family: '{0}'; ", ug.DisplayLayout.Override.RowAppearance.FontData.Name)
    Else
      tableStyle &= String.Format("font-family: '{0}'; ", ug.Font.FontFamily.Name)
    End If

    If ug.DisplayLayout.Bands(0).Override.HasRowAppearance AndAlso
        ug.DisplayLayout.Bands(0).Override.RowAppearance.HasFontData AndAlso
        ug.DisplayLayout.Bands(0).Override.RowAppearance.FontData.SizeInPoints > 0 Then
      tableStyle &= String.Format("font-size: {0}px; ", PointsToPixel(ug, ug.DisplayLayout.Bands(0).Override.RowAppearance.FontData.SizeInPoints))
    ElseIf ug.DisplayLayout.Override.HasRowAppearance AndAlso
        ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso
        ug.DisplayLayout.Override.RowAppearance.FontData.SizeInPoints > 0 Then
      tableStyle &= String.Format("font-size: {0}px; ", PointsToPixel(ug, ug.DisplayLayout.Override.RowAppearance.FontData.SizeInPoints))
    Else
      tableStyle &= String.Format("font-size: {0}px; ", PointsToPixel(ug, ug.Font.SizeInPoints))
    End If

    ' Closes the attribute's quote, giving a value like style="border-color: #000000; ...
    ' font-size: 12px; ".
    tableStyle &= """"
    Return tableStyle
  End Function

#End Region

End Class
