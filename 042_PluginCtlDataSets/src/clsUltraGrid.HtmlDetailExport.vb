' Renders band 0 of an UltraGrid as an HTML detail page: one small table per grid row, laid out
' like the grid's row-layout design. exportToHtmlDetail first collects each visible column's
' row-layout origin, span, label position, pixel sizes and style templates into a table sorted by
' position. It then splits each column into label and cell slots on a row/column lattice. From
' that lattice it builds two template tables that differ only in row and cell styles, and each
' grid row fills a copy of one of them by replacing $(Key) placeholders with its cell values.
' GetHtmlStyle and GetTableStyle turn grid appearance into inline CSS style attributes.
Imports System.Text
Imports System.Windows.Forms
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid

Partial Public Class clsUltraGrid

  ''' <summary>
  ''' Writes the HTML file at filePath and replaces any existing file. Every failure inside is
  ''' caught and shown in a message box, so the caller receives no exception and no result.
  ''' </summary>
  Public Shared Sub exportToHtmlDetail(ByVal title As String, ByRef grid As Infragistics.Win.UltraWinGrid.UltraGrid, ByVal filePath As String)
    Try
      ' These style strings are reused three times: per column while collecting, then per layout
      ' slot, then per placed element.
      Dim strHeaderStyle As String = ""
      Dim strCellStyle1 As String = ""
      Dim strCellStyle2 As String = ""

      ' Holds one row per visible column of band 0, with the row-layout geometry and style
      ' templates needed to place its label and cell.
      Dim dt As New DataTable("Item")
      dt.Columns.Add("Key", GetType(String))
      dt.Columns.Add("Caption", GetType(String))
      dt.Columns.Add("LabelPosition", GetType(Integer))
      dt.Columns.Add("LabelSpan", GetType(Integer))
      dt.Columns.Add("OriginX", GetType(Integer))
      dt.Columns.Add("OriginY", GetType(Integer))
      dt.Columns.Add("SpanX", GetType(Integer))
      dt.Columns.Add("SpanY", GetType(Integer))
      dt.Columns.Add("ActualCellSizeWidth", GetType(Integer))
      dt.Columns.Add("ActualCellSizeHeight", GetType(Integer))
      dt.Columns.Add("ActualLabelSizeWidth", GetType(Integer))
      dt.Columns.Add("ActualLabelSizeHeight", GetType(Integer))
      dt.Columns.Add("DataType", GetType(String))
      dt.Columns.Add("LabelStyle", GetType(String))
      dt.Columns.Add("CellStyle1", GetType(String))
      dt.Columns.Add("CellStyle2", GetType(String))

      ' Only band 0 is read, so child bands are not exported. Hidden columns get no row here, so
      ' they produce no slot and no placeholder.
      For Each gridColumn As UltraGridColumn In grid.DisplayLayout.Bands(0).Columns
        If gridColumn.Hidden Then
          Continue For
        End If

        Dim newRow As DataRow = dt.NewRow()
        newRow.Item("Key") = gridColumn.Key
        newRow.Item("Caption") = gridColumn.Header.Caption

        ' Resolves the effective label position. A column left at Default takes the band's
        ' RowLayoutLabelPosition. If that is also Default, a WithCellData label style gives Left
        ' and any other style gives Top, so the stored value is never Default.
        If gridColumn.RowLayoutColumnInfo.LabelPosition = LabelPosition.Default Then
          newRow.Item("LabelPosition") = grid.DisplayLayout.Bands(0).RowLayoutLabelPosition
          If grid.DisplayLayout.Bands(0).RowLayoutLabelPosition = LabelPosition.Default Then
            newRow.Item("LabelPosition") = If(grid.DisplayLayout.Bands(0).RowLayoutLabelStyle = RowLayoutLabelStyle.WithCellData, LabelPosition.Left, LabelPosition.Top)
          End If
        Else
          newRow.Item("LabelPosition") = gridColumn.RowLayoutColumnInfo.LabelPosition
        End If

        newRow.Item("LabelSpan") = gridColumn.RowLayoutColumnInfo.LabelSpan
        newRow.Item("OriginX") = gridColumn.RowLayoutColumnInfo.OriginX
        newRow.Item("OriginY") = gridColumn.RowLayoutColumnInfo.OriginY
        newRow.Item("SpanX") = gridColumn.RowLayoutColumnInfo.SpanX
        newRow.Item("SpanY") = gridColumn.RowLayoutColumnInfo.SpanY
        ' Actual sizes are pixel sizes; they later become slot width and height once cell spacing
        ' is subtracted.
        newRow.Item("ActualCellSizeWidth") = gridColumn.RowLayoutColumnInfo.ActualCellSize.Width
        newRow.Item("ActualCellSizeHeight") = gridColumn.RowLayoutColumnInfo.ActualCellSize.Height
        newRow.Item("ActualLabelSizeWidth") = gridColumn.RowLayoutColumnInfo.ActualLabelSize.Width
        newRow.Item("ActualLabelSizeHeight") = gridColumn.RowLayoutColumnInfo.ActualLabelSize.Height
        newRow.Item("DataType") = gridColumn.DataType.ToString()
        ' Style templates may carry $(height) and $(width) tokens, which are filled in later for
        ' each placed slot.
        strHeaderStyle = GetHeaderStyle(grid, gridColumn)
        newRow.Item("LabelStyle") = strHeaderStyle
        strCellStyle1 = GetCellStyle1(grid, gridColumn)
        newRow.Item("CellStyle1") = strCellStyle1
        strCellStyle2 = GetCellStyle2(grid, gridColumn)
        newRow.Item("CellStyle2") = strCellStyle2

        dt.Rows.Add(newRow)
      Next
      dt.AcceptChanges()
      ' The format yields "OriginY ASC, OriginX ASC", and ToTable copies the rows in that order,
      ' so columns are processed top to bottom, then left to right.
      dt.DefaultView.Sort = String.Format("{0} {2}, {1} {2}", "OriginY", "OriginX", "ASC")
      dt = dt.DefaultView.ToTable()

      'Construct table html to display grid
      Dim cellRow As Integer = 0
      ' cellRow and cellCol grow to the largest row+rowspan and col+colspan of any slot. They give
      ' the lattice height and width used to size the cell arrays.
      Dim cellCol As Integer = 0

      ' Holds one row per placed slot, either a label or a value cell, with its lattice position,
      ' spans, pixel size and text. A cell's text is the placeholder $(Key); a label's text is the
      ' encoded caption.
      Dim dtData As New DataTable("Item")
      dtData.Columns.Add("row", GetType(Integer))
      dtData.Columns.Add("col", GetType(Integer))
      dtData.Columns.Add("rowspan", GetType(Integer))
      dtData.Columns.Add("colspan", GetType(Integer))
      dtData.Columns.Add("width", GetType(Integer))
      dtData.Columns.Add("height", GetType(Integer))
      dtData.Columns.Add("text", GetType(String))
      dtData.Columns.Add("datatype", GetType(String))
      dtData.Columns.Add("LabelStyle", GetType(String))
      dtData.Columns.Add("CellStyle1", GetType(String))
      dtData.Columns.Add("CellStyle2", GetType(String))

      Dim row As Integer = 0
      Dim col As Integer = 0
      Dim rowspan As Integer = 0
      Dim colspan As Integer = 0
      Dim width As Integer = 0
      Dim height As Integer = 0
      Dim text As String = ""
      Dim datatype As String = ""
      ' Every slot's pixel width and height is reduced by the grid's cell spacing.
      Dim cellSpacing As Integer = grid.DisplayLayout.Override.CellSpacing
      ' Holds the size of the last image (Byte()) cell slot in layout order; every image column
      ' shares it when deciding how to scale pictures.
      Dim imageHeight As Integer = 0
      Dim imageWidth As Integer = 0

      For Each drData As DataRow In dt.Rows
        ''Key, Caption, LabelPosition, LabelSpan, OriginX, OriginY, SpanX, SpanY, 
        '' ActualCellSizeWidth, ActualCellSizeHeight, ActualLabelSizeWidth, ActualLabelSizeHeight
        ''DataType, 
        ' LabelStyle, CellStyle1, CellStyle2
        Dim key As String = drData.Item("Key")
        ' The caption is HTML-encoded here, so label text goes into the markup as is.
        Dim caption As String = System.Net.WebUtility.HtmlEncode(CStr(drData.Item("Caption")))
        Dim labelPos As LabelPosition = drData.Item("LabelPosition")
        Dim labelSpan As Integer = drData.Item("LabelSpan")
        Dim originX As Integer = drData.Item("OriginX")
        Dim originY As Integer = drData.Item("OriginY")
        Dim spanX As Integer = drData.Item("SpanX")
        Dim spanY As Integer = drData.Item("SpanY")
        Dim actualCellSizeWidth As Integer = drData.Item("ActualCellSizeWidth")
        Dim actualCellSizeHeight As Integer = drData.Item("ActualCellSizeHeight")
        Dim actualLabelSizeWidth As Integer = drData.Item("ActualLabelSizeWidth")
        Dim actualLabelSizeHeight As Integer = drData.Item("ActualLabelSizeHeight")
        datatype = drData.Item("DataType")
        strHeaderStyle = drData.Item("LabelStyle")
        strCellStyle1 = drData.Item("CellStyle1")
        strCellStyle2 = drData.Item("CellStyle2")

        ' None places only the cell, covering the whole span, with no label slot.
        If labelPos = LabelPosition.None Then
          row = originY
          col = originX
          rowspan = spanY
          colspan = spanX
          width = actualCellSizeWidth - cellSpacing
          height = actualCellSizeHeight - cellSpacing
          text = String.Format("$({0})", key)
          dtData.Rows.Add(row, col, rowspan, colspan, width, height, text, datatype, strHeaderStyle, strCellStyle1, strCellStyle2)
          If cellRow < (row + rowspan) Then
            cellRow = (row + rowspan)
          End If
          If cellCol < (col + colspan) Then
            cellCol = (col + colspan)
          End If
          ' Byte() columns hold images; their slot size is kept for the aspect-ratio check when
          ' rows are filled.
          If datatype = GetType(Byte()).ToString() Then
            imageWidth = width
            imageHeight = height
          End If
        ElseIf labelPos = LabelPosition.Left Then
          'assumes cell is set to column width
          'label rowspan = same, colspan = labelspan
          'cell rowspan = same, colspan = spanX - labelspan
          row = originY
          ' The label takes the first labelSpan columns and the cell the rest. Example: OriginX 0,
          ' SpanX 4, LabelSpan 1 gives a label at column 0 spanning 1 and a cell at column 1
          ' spanning 3, both over all SpanY rows.
          col = originX
          rowspan = spanY
          colspan = labelSpan
          width = actualLabelSizeWidth - cellSpacing
          height = actualLabelSizeHeight - cellSpacing
          text = caption
          dtData.Rows.Add(row, col, rowspan, colspan, width, height, text, datatype, strHeaderStyle, strCellStyle1, strCellStyle2)
          If cellRow < (row + rowspan) Then
            cellRow = (row + rowspan)
          End If
          If cellCol < (col + colspan) Then
            cellCol = (col + colspan)
          End If

          row = originY
          col = originX + labelSpan
          rowspan = spanY
          colspan = spanX - labelSpan
          width = actualCellSizeWidth - cellSpacing
          height = actualCellSizeHeight - cellSpacing
          text = String.Format("$({0})", key)
          dtData.Rows.Add(row, col, rowspan, colspan, width, height, text, datatype, strHeaderStyle, strCellStyle1, strCellStyle2)
          If cellRow < (row + rowspan) Then
            cellRow = (row + rowspan)
          End If
          If cellCol < (col + colspan) Then
            cellCol = (col + colspan)
          End If
          If datatype = GetType(Byte()).ToString() Then
            imageWidth = width
            imageHeight = height
          End If
        ElseIf labelPos = LabelPosition.Right Then
          'assumes cell is set to column width
          'label rowspan = same, colspan = labelspan
          'cell rowspan = same, colspan = spanX - labelspan
          row = originY
          ' Right mirrors Left, with the label on the last labelSpan columns. With OriginX 0,
          ' SpanX 4 and LabelSpan 1, the label sits at column 3 and the cell at column 0 spanning
          ' 3.
          col = originX + (spanX - labelSpan)
          rowspan = spanY
          colspan = labelSpan
          width = actualLabelSizeWidth - cellSpacing
          height = actualLabelSizeHeight - cellSpacing
          text = caption
          dtData.Rows.Add(row, col, rowspan, colspan, width, height, text, datatype, strHeaderStyle, strCellStyle1, strCellStyle2)
          If cellRow < (row + rowspan) Then
            cellRow = (row + rowspan)
          End If
          If cellCol < (col + colspan) Then
            cellCol = (col + colspan)
          End If

          row = originY
          col = originX
          rowspan = spanY
          colspan = spanX - labelSpan
          width = actualCellSizeWidth - cellSpacing
          height = actualCellSizeHeight - cellSpacing
          text = String.Format("$({0})", key)
          dtData.Rows.Add(row, col, rowspan, colspan, width, height, text, datatype, strHeaderStyle, strCellStyle1, strCellStyle2)
          If cellRow < (row + rowspan) Then
            cellRow = (row + rowspan)
          End If
          If cellCol < (col + colspan) Then
            cellCol = (col + colspan)
          End If
          If datatype = GetType(Byte()).ToString() Then
            imageWidth = width
            imageHeight = height
          End If
        ElseIf labelPos = LabelPosition.Top Then
          'assumes cell is set to column width
          'label rowspan = labelspan, colspan = same
          'cell rowspan = spanY - labelspan, colspan = same
          row = originY
          ' The label takes the first labelSpan rows and the cell the rest. Example: OriginY 0,
          ' OriginX 2, SpanY 3, SpanX 2, LabelSpan 1 gives a label at row 0 spanning 1 row and a
          ' cell at row 1 spanning 2 rows, both over columns 2 to 3. cellRow and cellCol then
          ' reach at least 3 and 4.
          col = originX
          rowspan = labelSpan
          colspan = spanX
          width = actualLabelSizeWidth - cellSpacing
          height = actualLabelSizeHeight - cellSpacing
          text = caption
          dtData.Rows.Add(row, col, rowspan, colspan, width, height, text, datatype, strHeaderStyle, strCellStyle1, strCellStyle2)
          If cellRow < (row + rowspan) Then
            cellRow = (row + rowspan)
          End If
          If cellCol < (col + colspan) Then
            cellCol = (col + colspan)
          End If

          row = originY + labelSpan
          col = originX
          rowspan = spanY - labelSpan
          colspan = spanX
          width = actualCellSizeWidth - cellSpacing
          height = actualCellSizeHeight - cellSpacing
          text = String.Format("$({0})", key)
          dtData.Rows.Add(row, col, rowspan, colspan, width, height, text, datatype, strHeaderStyle, strCellStyle1, strCellStyle2)
          If cellRow < (row + rowspan) Then
            cellRow = (row + rowspan)
          End If
          If cellCol < (col + colspan) Then
            cellCol = (col + colspan)
          End If
          If datatype = GetType(Byte()).ToString() Then
            imageWidth = width
            imageHeight = height
          End If
        ElseIf labelPos = LabelPosition.Bottom Then
          'assumes cell is set to column width
          'label rowspan = labelspan, colspan = same
          'cell rowspan = spanY - labelspan, colspan = same
          row = originY + (spanY - labelSpan)
          col = originX
          rowspan = labelSpan
          colspan = spanX
          width = actualLabelSizeWidth - cellSpacing
          height = actualLabelSizeHeight - cellSpacing
          text = caption
          dtData.Rows.Add(row, col, rowspan, colspan, width, height, text, datatype, strHeaderStyle, strCellStyle1, strCellStyle2)
          If cellRow < (row + rowspan) Then
            cellRow = (row + rowspan)
          End If
          If cellCol < (col + colspan) Then
            cellCol = (col + colspan)
          End If

          row = originY
          col = originX
          rowspan = spanY - labelSpan
          colspan = spanX
          width = actualCellSizeWidth - cellSpacing
          height = actualCellSizeHeight - cellSpacing
          text = String.Format("$({0})", key)
          dtData.Rows.Add(row, col, rowspan, colspan, width, height, text, datatype, strHeaderStyle, strCellStyle1, strCellStyle2)
          If cellRow < (row + rowspan) Then
            cellRow = (row + rowspan)
          End If
          If cellCol < (col + colspan) Then
            cellCol = (col + colspan)
          End If
          If datatype = GetType(Byte()).ToString() Then
            imageWidth = width
            imageHeight = height
          End If
        ElseIf labelPos = LabelPosition.LabelOnly Then
          ' LabelOnly fills the whole span with the caption at the label's size. No placeholder is
          ' produced, so no value of this column appears.
          row = originY
          col = originX
          rowspan = spanY
          colspan = spanX
          width = actualLabelSizeWidth - cellSpacing
          height = actualLabelSizeHeight - cellSpacing
          text = caption
          dtData.Rows.Add(row, col, rowspan, colspan, width, height, text, datatype, strHeaderStyle, strCellStyle1, strCellStyle2)
          If cellRow < (row + rowspan) Then
            cellRow = (row + rowspan)
          End If
          If cellCol < (col + colspan) Then
            cellCol = (col + colspan)
          End If

        End If

      Next
      ' Slots are ordered by row, then column. Where slots overlap, a later slot in this order
      ' blanks or overwrites the array entries of earlier ones.
      dtData.DefaultView.Sort = String.Format("{0} {2}, {1} {2}", "row", "col", "ASC")
      dtData = dtData.DefaultView.ToTable()
      ' Arrays are indexed (column, row): the first dimension is cellCol, the second cellRow.
      ' Array 1 uses CellStyle1 and array 2 uses CellStyle2; otherwise they are filled
      ' identically.
      Dim strTdCellArray1(,) As String = New String(cellCol - 1, cellRow - 1) {}

      ' Pre-fills every lattice position with a hidden-border blank cell, so positions that no
      ' slot covers still keep the table columns aligned.
      For x As Integer = strTdCellArray1.GetLowerBound(1) To strTdCellArray1.GetUpperBound(1)
        For y As Integer = strTdCellArray1.GetLowerBound(0) To strTdCellArray1.GetUpperBound(0)
          strTdCellArray1(y, x) = "<td style=""border: hidden;"">&nbsp</td>"
        Next

      Next
      Dim strTdCellArray2(,) As String = New String(cellCol - 1, cellRow - 1) {}
      For x As Integer = strTdCellArray2.GetLowerBound(1) To strTdCellArray2.GetUpperBound(1)
        For y As Integer = strTdCellArray2.GetLowerBound(0) To strTdCellArray2.GetUpperBound(0)
          strTdCellArray2(y, x) = "<td style=""border: hidden;"">&nbsp</td>"
        Next

      Next

      Dim strTd1 As String
      Dim strTd2 As String
      For Each drData As DataRow In dtData.Rows
        'row, col, rowspan, colspan, width, height, text
        row = drData.Item("row")
        col = drData.Item("col")
        rowspan = drData.Item("rowspan")
        colspan = drData.Item("colspan")
        width = drData.Item("width")
        height = drData.Item("height")
        text = drData.Item("text")
        datatype = drData.Item("datatype")
        strHeaderStyle = drData.Item("LabelStyle")
        strCellStyle1 = drData.Item("CellStyle1")
        strCellStyle2 = drData.Item("CellStyle2")
        ' Fills the size tokens in the style templates with this slot's pixel width and height.
        strHeaderStyle = strHeaderStyle.Replace("$(height)", height)
        strHeaderStyle = strHeaderStyle.Replace("$(width)", width)
        strCellStyle1 = strCellStyle1.Replace("$(height)", height)
        strCellStyle1 = strCellStyle1.Replace("$(width)", width)
        strCellStyle2 = strCellStyle2.Replace("$(height)", height)
        strCellStyle2 = strCellStyle2.Replace("$(width)", width)

        strTd1 = "<td"
        If colspan > 1 Then
          strTd1 &= String.Format(" colspan=""{0}""", colspan)
        End If
        If rowspan > 1 Then
          strTd1 &= String.Format(" rowspan=""{0}""", rowspan)
        End If
        ' Text without a $( token is a label and gets the header style; text with a placeholder is
        ' a value cell and gets the cell style.
        If (text.IndexOf("$(") = -1) Then
          strTd1 &= " " & strHeaderStyle
        Else
          strTd1 &= " " & strCellStyle1
        End If
        strTd1 &= ">"
        strTd1 &= text
        strTd1 &= "</td>"
        ' Blanks every position the span covers, then puts the element at its top-left position.
        ' Blank entries are skipped on output because the colspan and rowspan already occupy them.
        For x As Integer = col To col + colspan - 1
          For y As Integer = row To row + rowspan - 1
            strTdCellArray1(x, y) = ""
          Next
        Next
        strTdCellArray1(col, row) = strTd1

        strTd2 = "<td"
        If colspan > 1 Then
          strTd2 &= String.Format(" colspan=""{0}""", colspan)
        End If
        If rowspan > 1 Then
          strTd2 &= String.Format(" rowspan=""{0}""", rowspan)
        End If
        If (text.IndexOf("$(") = -1) Then
          strTd2 &= " " & strHeaderStyle
        Else
          strTd2 &= " " & strCellStyle2
        End If
        strTd2 &= ">"
        strTd2 &= text
        strTd2 &= "</td>"
        For x As Integer = col To col + colspan - 1
          For y As Integer = row To row + rowspan - 1
            strTdCellArray2(x, y) = ""
          Next
        Next
        strTdCellArray2(col, row) = strTd2
      Next

      Dim strBuilder As New StringBuilder()
      Dim strContent As String = ""
      '0. Head, title
      strContent = "<Html>" & vbLf
      strContent &= "<head>" & vbLf
      strContent &= "<title>" & vbLf
      strContent &= System.Net.WebUtility.HtmlEncode(title)
      strContent &= "</title>" & vbLf
      strContent &= "</head>" & vbLf
      ' The body's font and background come from the grid's own font and back color.
      strContent &= String.Format("<body {0}>", GetHtmlStyle(grid)) & vbLf
      strBuilder.Append(strContent)
      '1. Header info, date, short date and time
      strContent = String.Format("<h1>{0} - [{1} {2}]</h1>", System.Net.WebUtility.HtmlEncode(title), System.Net.WebUtility.HtmlEncode(Now.ToShortDateString()), System.Net.WebUtility.HtmlEncode(Now.ToShortTimeString())) & vbLf
      ' The heading shows the encoded title plus the export's short date and time.
      strBuilder.Append(strContent)
      '3. Table started with row label, each col name
      Dim strTrStart1 As String = String.Format("<table border=""1"" {0}>", GetRowStyle1(grid)) & vbLf
      ' Lays out template 1 with one <tr> per lattice row, emitting that row's non-blank entries
      ' from left to right.
      strTd1 = ""
      For y As Integer = strTdCellArray1.GetLowerBound(1) To strTdCellArray1.GetUpperBound(1)
        strTd1 &= vbTab & "<tr>" & vbLf
        For x As Integer = strTdCellArray1.GetLowerBound(0) To strTdCellArray1.GetUpperBound(0)
          If strTdCellArray1(x, y).Length > 0 Then
            strTd1 &= vbTab & vbTab & strTdCellArray1(x, y) & vbLf
          End If
        Next
        strTd1 &= vbTab & "</tr>" & vbLf
      Next
      strTrStart1 &= strTd1
      strTrStart1 &= "</table>" & vbLf

      ' Template 2 is built the same way from the second array, with GetRowStyle2 on the table
      ' element.
      Dim strTrStart2 As String = String.Format("<table border=""1"" {0}>", GetRowStyle2(grid)) & vbLf
      strTd2 = ""
      For y As Integer = strTdCellArray2.GetLowerBound(1) To strTdCellArray1.GetUpperBound(1)
        strTd2 &= vbTab & "<tr>" & vbLf
        For x As Integer = strTdCellArray2.GetLowerBound(0) To strTdCellArray2.GetUpperBound(0)
          If strTdCellArray2(x, y).Length > 0 Then
            strTd2 &= vbTab & vbTab & strTdCellArray2(x, y) & vbLf
          End If
        Next
        strTd2 &= vbTab & "</tr>" & vbLf
      Next
      strTrStart2 &= strTd2
      strTrStart2 &= "</table>" & vbLf


      '4. Iterate through grid rows, get each cell value and create a tr element
      For Each row2 As UltraGridRow In grid.Rows
        ' Each top-level grid row becomes its own table. Rows for which Odd(VisibleIndex) holds
        ' use template 1 and the others use template 2, which alternates the styles.
        If Odd(row2.VisibleIndex) Then
          strContent = strTrStart1
        Else
          strContent = strTrStart2
        End If

        For Each cell As UltraGridCell In row2.Cells
          If cell.Column.Hidden Then
            Continue For
          End If
          ' Image columns are embedded as base64 data URIs; a DBNull value leaves a non-breaking
          ' space instead.
          If cell.Column.DataType = GetType(Byte()) Then
            If IsDBNull(cell.Value) Then
              strContent = strContent.Replace("$(" & cell.Column.Key & ")", "&nbsp")
            Else
              Dim arrData As Byte() = cell.Value
              Dim imageData As String = Convert.ToBase64String(arrData)
              Using bmp As Bitmap = clsImage.BitmapFromByteArray(arrData)
                ' Compares aspect ratios. If the picture is relatively taller than the image slot,
                ' it is scaled by height, otherwise by width. Example: a 200x100 slot has ratio
                ' 0.5, and a 100x100 picture has ratio 1, so height: inherit is used.
                If bmp.Height / bmp.Width > imageHeight / imageWidth Then
                  strContent = strContent.Replace("$(" & cell.Column.Key & ")", " <img style=""height: inherit; "" src=""data:image/png;base64," & imageData & """>")
                Else
                  strContent = strContent.Replace("$(" & cell.Column.Key & ")", " <img style=""width: inherit; "" src=""data:image/png;base64," & imageData & """>")
                End If
              End Using
            End If
          Else
            ' Non-image cells use the display text rather than the raw value, HTML-encoded. Empty
            ' text becomes a non-breaking space so the cell keeps its shape.
            If cell.Text.Length = 0 Then
              strContent = strContent.Replace("$(" & cell.Column.Key & ")", "&nbsp")
            Else
              strContent = strContent.Replace("$(" & cell.Column.Key & ")", System.Net.WebUtility.HtmlEncode(cell.Text))
            End If
          End If

        Next
        strBuilder.Append(strContent)
      Next

      '5. ending <body>
      strContent = "</body>" & vbLf
      strContent &= "</html>" & vbLf
      strBuilder.Append(strContent)

      strContent = strBuilder.ToString()

      ' An existing file is removed first, then the whole page is written as UTF-8.
      If System.IO.File.Exists(filePath) Then
        Call EvteVik.EvteVik.FileDelete(filePath, True)
      End If
      System.IO.File.WriteAllText(filePath, strContent, System.Text.Encoding.UTF8)
    Catch ex As Exception
      ' Any error, including write failures, is shown with its full exception text and is not
      ' passed on.
      MsgBox(ex.ToString(), MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Builds the body style attribute from the grid's font family and back color; the font size is
  ''' converted from points through PointsToPixel.
  ''' </summary>
  Private Shared Function GetHtmlStyle(ByRef ug As UltraGrid) As String
    Dim Str As String
    Str = "style="""
    Str &= "font-family: '" & ug.Font.FontFamily.Name & "'; "
    Str &= "font-size: " & PointsToPixel(ug, ug.Font.SizeInPoints) & "px; "
    Str &= "background-color: " & System.Drawing.ColorTranslator.ToHtml(ug.BackColor) & ";"
    Str &= """"
    Return Str
  End Function

  ''' <summary>
  ''' Builds a table style attribute by inheritance. Background, text color, font name and font size
  ''' are each taken from band 0's override RowAppearance if set there, otherwise from the
  ''' layout-wide override, otherwise from the grid itself. Padding is emitted only when cell
  ''' spacing is positive, and the border color is always black.
  ''' </summary>
  Private Shared Function GetTableStyle(ByRef ug As UltraGrid) As String
    Dim Str As String
    Str = "style="""

    If (ug.DisplayLayout.Override.CellSpacing > 0) Then
      Str &= "padding: " & ug.DisplayLayout.Override.CellSpacing & "px; "
    End If
    Str &= "border-color: " & System.Drawing.ColorTranslator.ToHtml(System.Drawing.Color.Black) & "; "
    ' A color counts only if HasRowAppearance is true and the color is not Color.Empty. Because of
    ' AndAlso, RowAppearance is read only when HasRowAppearance is true.
    If (ug.DisplayLayout.Bands(0).Override.HasRowAppearance AndAlso
        Not ug.DisplayLayout.Bands(0).Override.RowAppearance.BackColor = Color.Empty) Then
      Str &= "background-color: " & System.Drawing.ColorTranslator.ToHtml(ug.DisplayLayout.Bands(0).Override.RowAppearance.BackColor) & "; "
    ElseIf (ug.DisplayLayout.Override.HasRowAppearance AndAlso
            ug.DisplayLayout.Override.RowAppearance.BackColor <> Color.Empty) Then
      Str &= "background-color: " & System.Drawing.ColorTranslator.ToHtml(ug.DisplayLayout.Override.RowAppearance.BackColor) & "; "
    Else
      Str &= "background-color: " & System.Drawing.ColorTranslator.ToHtml(ug.BackColor) & "; "
    End If
    If (ug.DisplayLayout.Bands(0).Override.HasRowAppearance AndAlso
        ug.DisplayLayout.Bands(0).Override.RowAppearance.ForeColor <> Color.Empty) Then
      Str &= "color: " & System.Drawing.ColorTranslator.ToHtml(ug.DisplayLayout.Bands(0).Override.RowAppearance.ForeColor) & "; "
    ElseIf (ug.DisplayLayout.Override.HasRowAppearance AndAlso
            Not ug.DisplayLayout.Override.RowAppearance.ForeColor = Color.Empty) Then
      Str &= "color: " & System.Drawing.ColorTranslator.ToHtml(ug.DisplayLayout.Override.RowAppearance.ForeColor) & "; "
    Else
      Str &= "color: " & System.Drawing.ColorTranslator.ToHtml(ug.ForeColor) & "; "
    End If

    ' The font name falls back in the same order; a FontData name of Nothing counts as not set.
    If (ug.DisplayLayout.Bands(0).Override.HasRowAppearance AndAlso
        ug.DisplayLayout.Bands(0).Override.RowAppearance.HasFontData AndAlso
        ug.DisplayLayout.Bands(0).Override.RowAppearance.FontData.Name IsNot Nothing) Then
      Str &= "font-family: '" & ug.DisplayLayout.Bands(0).Override.RowAppearance.FontData.Name & "'; "
    ElseIf (ug.DisplayLayout.Override.HasRowAppearance AndAlso
            ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso
            ug.DisplayLayout.Override.RowAppearance.FontData.Name IsNot Nothing) Then
      Str &= "font-family: '" & ug.DisplayLayout.Override.RowAppearance.FontData.Name & "'; "
    Else
      Str &= "font-family: '" & ug.Font.FontFamily.Name & "'; "
    End If

    ' A font size of 0 or less counts as not set and falls through to the next level.
    If (ug.DisplayLayout.Bands(0).Override.HasRowAppearance AndAlso
        ug.DisplayLayout.Bands(0).Override.RowAppearance.HasFontData AndAlso
        ug.DisplayLayout.Bands(0).Override.RowAppearance.FontData.SizeInPoints > 0) Then
      Str &= "font-size: " & PointsToPixel(ug, ug.DisplayLayout.Bands(0).Override.RowAppearance.FontData.SizeInPoints) & "px; "
    ElseIf (ug.DisplayLayout.Override.HasRowAppearance AndAlso
            ug.DisplayLayout.Override.RowAppearance.HasFontData AndAlso
            ug.DisplayLayout.Override.RowAppearance.FontData.SizeInPoints > 0) Then
      Str &= "font-size: " & PointsToPixel(ug, ug.DisplayLayout.Override.RowAppearance.FontData.SizeInPoints) & "px; "
    Else
      Str &= "font-size: " & PointsToPixel(ug, ug.Font.SizeInPoints) & "px; "
    End If

    Str &= """"
    Return Str
  End Function

End Class
