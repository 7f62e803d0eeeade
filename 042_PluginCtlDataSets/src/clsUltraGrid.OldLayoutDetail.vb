' Imports grid layouts from XML files into a clsDsUg layout data set. OldLayoutImportDetail reads
' an older form description of Table and Row records. For each Table it builds one Grid row, one
' NcData Band row and one Column row per column of the NcData table. It then derives column
' origins and visible order from the positions of the controls. LayoutImport reads a file already
' in clsDsUg form and only prefixes its grid keys. Both merge into the caller's data set, call
' DataSave, and show any exception in a message box instead of rethrowing it.
Imports System.Xml
Imports JalleLia

Partial Public Class clsUltraGrid

#Region "Layout"

  ''' <summary>
  ''' x and y are snapping tolerances in the same units as the rounded Left and Top values. Two
  ''' cells whose Left (or Top) values differ by at most x (or y) fall into the same column (or row)
  ''' group.
  ''' </summary>
  Public Shared Sub OldLayoutImportDetail(ByRef ds1 As clsDsUg, ByVal xmlFile2 As String, ByVal x As Integer, ByVal y As Integer)

    Dim cloneTable As DataTable
    Dim xmlDoc As XmlDocument

    Dim newDs As clsDsUg
    Dim xmlReader As XmlNodeReader

    Dim GridTable As DataTable
    Dim BandTable As DataTable
    Dim ColumnTable As DataTable
    Dim TableTable As DataTable
    Dim RowTable As DataTable

    Dim TempRows() As DataRow
    Dim GridKey As String

    Try
      ' The column set of the NcData table here decides which Column rows are created. Only its
      ' columns are given layout rows, whatever controls the file holds.
      Dim myDs As New clsDsNcData
      cloneTable = myDs.Tables("NcData")

      xmlDoc = New XmlDocument
      ' With no resolver, loading does not fetch external resources such as DTDs named in the
      ' file.
      xmlDoc.XmlResolver = Nothing

      xmlDoc.Load(xmlFile2)
      ' Bare text directly inside each child of the root is wrapped in a Name element. ReadXml
      ' then infers it as a Name column, which is later read for the grid key. ReplaceChild keeps
      ' the child count unchanged, so the index loop stays valid while the nodes are swapped.
      For Each oNode As XmlNode In xmlDoc.DocumentElement.ChildNodes
        For i As Integer = 0 To oNode.ChildNodes.Count - 1
          Dim tmpNode As XmlNode = oNode.ChildNodes(i)
          If tmpNode.NodeType = XmlNodeType.Text Then
            Dim ttNode As XmlNode = xmlDoc.CreateNode(XmlNodeType.Element, "Name", "")
            ttNode.AppendChild(xmlDoc.CreateTextNode(tmpNode.Value.Trim))
            oNode.ReplaceChild(ttNode, tmpNode)
          End If
        Next
      Next

      xmlReader = New XmlNodeReader(xmlDoc)

      Dim temp As New DataSet
      ' ReadXml infers the schema from nesting. Nested Row elements become a Row table linked to
      ' Table by the generated Table_Id column. Inferred columns hold strings, which is why the
      ' numbers below are converted with Val and CInt.
      temp.ReadXml(xmlReader)
      temp.AcceptChanges()

      newDs = New clsDsUg

      GridTable = newDs.Tables("Grid")
      BandTable = newDs.Tables("Band")
      ColumnTable = newDs.Tables("Column")
      TableTable = temp.Tables("Table")
      RowTable = temp.Tables("Row")

      Dim tmp As Integer
      Dim t As Integer = 10

      ' Left and Top are snapped to multiples of 10 and zero-padded to five digits, so the string
      ' sorts used later match numeric order. Example: "1234" gives 123.4, which rounds to 123 and
      ' becomes "01230". Math.Round rounds halves to even, so 1225 becomes "01220" and 1235
      ' becomes "01240".
      For Each RowTableRow As DataRow In RowTable.Rows
        RowTableRow("Left") = CInt(Math.Round(Val(RowTableRow("Left")) / t) * t).ToString.PadLeft(5, "0"c)
        RowTableRow("Top") = CInt(Math.Round(Val(RowTableRow("Top")) / t) * t).ToString.PadLeft(5, "0"c)
      Next
      RowTable.AcceptChanges()

      For Each rowTableTableRow As DataRow In TableTable.Rows

        tmp = CInt(rowTableTableRow("Table_Id"))

        ' The single ControlType -1 row of this table supplies the grid, header and row
        ' appearance. If there is none, TempRows(0) throws, and the Catch ends the whole import
        ' before anything is merged.
        TempRows = RowTable.Select("Table_Id = " & CStr(tmp) & " AND ControlType = -1")

        Dim r As DataRow = GridTable.NewRow

        Dim d As Date = Now
        ' The key is the current time to the second, plus "_" and the table's Name. Importing the
        ' same file again in a later second therefore yields distinct keys.
        GridKey = d.ToString("yyyyMMddHHmmss") & "_" & rowTableTableRow("Name")
        r("Key") = GridKey
        r("CellSpacing") = 1
        r("RowSpacingAfter") = 1
        r("RowSpacingBefore") = 8

        r("HasAppearance") = True
        ' OLE colour values are turned into System.Drawing colours and stored as ARGB integers.
        r("Appearance_BackColor") = ColorTranslator.FromOle(CInt(TempRows(0)("BackColor"))).ToArgb
        r("Appearance_DataFont_Bold") = TempRows(0)("FontBold")
        r("Appearance_DataFont_Italic") = TempRows(0)("FontItalic")
        r("Appearance_DataFont_Name") = TempRows(0)("FontName")
        r("Appearance_DataFont_SizeInPoints") = CInt(Val(TempRows(0)("FontSize")))
        r("Appearance_DataFont_Strikeout") = TempRows(0)("FontStrikethrough")
        r("Appearance_DataFont_Underline") = TempRows(0)("FontUnderline")
        r("Appearance_ForeColor") = ColorTranslator.FromOle(CInt(TempRows(0)("ForeColor"))).ToArgb
        r("Appearance_TextHAlign") = 0
        r("Appearance_TextVAlign") = 0

        r("HasHeaderAppearance") = True
        r("HeaderAppearance_BackColor") = ColorTranslator.FromOle(CInt(TempRows(0)("BackColor"))).ToArgb
        r("HeaderAppearance_DataFont_Bold") = TempRows(0)("FontBold")
        r("HeaderAppearance_DataFont_Italic") = TempRows(0)("FontItalic")
        r("HeaderAppearance_DataFont_Name") = TempRows(0)("FontName")
        r("HeaderAppearance_DataFont_SizeInPoints") = CInt(Val(TempRows(0)("FontSize")))
        r("HeaderAppearance_DataFont_Strikeout") = TempRows(0)("FontStrikethrough")
        r("HeaderAppearance_DataFont_Underline") = TempRows(0)("FontUnderline")
        r("HeaderAppearance_ForeColor") = ColorTranslator.FromOle(CInt(TempRows(0)("ForeColor"))).ToArgb
        r("HeaderAppearance_TextHAlign") = 0
        r("HeaderAppearance_TextVAlign") = 0

        ' Alternate-row and row-selector appearances are switched off. Their fields are filled
        ' with zeros or DBNull so that every column of the row has a value.
        r("HasRowAlternateAppearance") = False
        r("RowAlternateAppearance_BackColor") = 0
        r("RowAlternateAppearance_DataFont_Bold") = 0
        r("RowAlternateAppearance_DataFont_Italic") = 0
        r("RowAlternateAppearance_DataFont_Name") = DBNull.Value
        r("RowAlternateAppearance_DataFont_SizeInPoints") = 0
        r("RowAlternateAppearance_DataFont_Strikeout") = 0
        r("RowAlternateAppearance_DataFont_Underline") = 0
        r("RowAlternateAppearance_ForeColor") = 0
        r("RowAlternateAppearance_TextHAlign") = 0
        r("RowAlternateAppearance_TextVAlign") = 0

        r("HasRowAppearance") = True
        r("RowAppearance_BackColor") = ColorTranslator.FromOle(CInt(TempRows(0)("BackColor"))).ToArgb
        r("RowAppearance_DataFont_Bold") = TempRows(0)("FontBold")
        r("RowAppearance_DataFont_Italic") = TempRows(0)("FontItalic")
        r("RowAppearance_DataFont_Name") = TempRows(0)("FontName")
        r("RowAppearance_DataFont_SizeInPoints") = CInt(Val(TempRows(0)("FontSize")))
        r("RowAppearance_DataFont_Strikeout") = TempRows(0)("FontStrikethrough")
        r("RowAppearance_DataFont_Underline") = TempRows(0)("FontUnderline")
        r("RowAppearance_ForeColor") = ColorTranslator.FromOle(CInt(TempRows(0)("ForeColor"))).ToArgb
        r("RowAppearance_TextHAlign") = 0
        r("RowAppearance_TextVAlign") = 0

        r("HasRowSelectorAppearance") = False
        r("RowSelectorAppearance_BackColor") = 0
        r("RowSelectorAppearance_DataFont_Bold") = 0
        r("RowSelectorAppearance_DataFont_Italic") = 0
        r("RowSelectorAppearance_DataFont_Name") = DBNull.Value
        r("RowSelectorAppearance_DataFont_SizeInPoints") = 0
        r("RowSelectorAppearance_DataFont_Strikeout") = 0
        r("RowSelectorAppearance_DataFont_Underline") = 0
        r("RowSelectorAppearance_ForeColor") = 0
        r("RowSelectorAppearance_TextHAlign") = 0
        r("RowSelectorAppearance_TextVAlign") = 0

        GridTable.Rows.Add(r)
        GridTable.AcceptChanges()

        Dim rowb As DataRow = BandTable.NewRow
        rowb("Key") = GridKey
        rowb("Band") = "NcData"
        rowb("Hidden") = False
        rowb("RowLayoutStyle") = 1
        rowb("RowLayoutLabelPosition") = 2
        rowb("RowLayoutLabelStyle") = 1

        BandTable.Rows.Add(rowb)
        BandTable.AcceptChanges()

        ' Declared with explicit Nothing inside the table loop, so lastCellRow is reset for each
        ' table. A header style never carries over from another grid.
        Dim labeltemprows() As DataRow = Nothing
        Dim cellTempRows() As DataRow = Nothing
        Dim lastCellRow As DataRow = Nothing

        ' Each NcData column is matched by name to one cell control (ControlType 3). It is also
        ' matched to one label control named "Lb_" plus the column name (ControlType 2). A column
        ' counts as placed only when exactly one cell control matches.
        For Each col As DataColumn In cloneTable.Columns
          Dim row As DataRow = ColumnTable.NewRow
          row("Key") = GridKey
          row("Band") = rowb("Band")
          row("Name") = col.ColumnName

          cellTempRows = RowTable.Select("Table_Id = " & CStr(tmp) & " AND Key = '" & col.ColumnName & "' AND ControlType = 3")
          labeltemprows = RowTable.Select("Table_Id = " & CStr(tmp) & " AND Key = '" & "Lb_" & col.ColumnName & "' AND ControlType = 2")

          If cellTempRows.Length = 1 Then
            row("Hidden") = False
            ' 100 is a placeholder. Every column of this grid is renumbered in the VisiblePosition
            ' passes after the origin passes.
            row("VisiblePosition") = 100

            row("Width") = SomeUtils.ConvertTwipsToPixels(CInt(Val(cellTempRows(0)("Width"))), MeasureDirection.Horizontal)
            If labeltemprows.Length = 1 Then
              row("LabelPosition") = 0
            Else
              row("LabelPosition") = 0
            End If

            row("LabelSpan") = 1
            ' OriginX and OriginY start at -1 and are filled in by the position passes below.
            ' SpanX and SpanY of 2 match the step of 2 used there between groups.
            row("OriginX") = -1
            row("OriginY") = -1
            row("SpanX") = 2
            row("SpanY") = 2
            row("ActualCellSizeHeight") = SomeUtils.ConvertTwipsToPixels(CInt(cellTempRows(0)("Height")), MeasureDirection.Vertical)
            row("ActualCellSizeWidth") = SomeUtils.ConvertTwipsToPixels(CInt(cellTempRows(0)("Width")), MeasureDirection.Horizontal)
            If labeltemprows.Length = 1 Then
              row("ActualLabelSizeHeight") = SomeUtils.ConvertTwipsToPixels(CInt(labeltemprows(0)("Height")), MeasureDirection.Vertical)
              row("ActualLabelSizeWidth") = SomeUtils.ConvertTwipsToPixels(CInt(labeltemprows(0)("Width")), MeasureDirection.Horizontal)
            Else
              row("ActualLabelSizeHeight") = 0
              row("ActualLabelSizeWidth") = 0
            End If

            row("HasCellAppearance") = True
            row("CellAppearance_BackColor") = ColorTranslator.FromOle(CInt(cellTempRows(0)("BackColor"))).ToArgb
            row("CellAppearance_DataFont_Bold") = cellTempRows(0)("FontBold")
            row("CellAppearance_DataFont_Italic") = cellTempRows(0)("FontItalic")
            row("CellAppearance_DataFont_Name") = cellTempRows(0)("FontName")
            row("CellAppearance_DataFont_SizeInPoints") = CInt(Val(cellTempRows(0)("FontSize")))
            row("CellAppearance_DataFont_Strikeout") = cellTempRows(0)("FontStrikethrough")
            row("CellAppearance_DataFont_Underline") = cellTempRows(0)("FontUnderline")
            row("CellAppearance_ForeColor") = ColorTranslator.FromOle(CInt(cellTempRows(0)("ForeColor"))).ToArgb
            row("CellAppearance_TextHAlign") = 0
            row("CellAppearance_TextVAlign") = 0

            ' A column with its own label uses that label's style and remembers it in lastCellRow.
            ' A later column without a label inherits the header style of the most recent labelled
            ' column, in NcData column order. Columns before any label get no header appearance.
            If labeltemprows.Length = 1 Then
              row("HasHeaderAppearance") = True
              row("HeaderAppearance_BackColor") = ColorTranslator.FromOle(CInt(labeltemprows(0)("BackColor"))).ToArgb
              row("HeaderAppearance_DataFont_Bold") = labeltemprows(0)("FontBold")
              row("HeaderAppearance_DataFont_Italic") = labeltemprows(0)("FontItalic")
              row("HeaderAppearance_DataFont_Name") = labeltemprows(0)("FontName")
              row("HeaderAppearance_DataFont_SizeInPoints") = CInt(Val(labeltemprows(0)("FontSize")))
              row("HeaderAppearance_DataFont_Strikeout") = labeltemprows(0)("FontStrikethrough")
              row("HeaderAppearance_DataFont_Underline") = labeltemprows(0)("FontUnderline")
              row("HeaderAppearance_ForeColor") = ColorTranslator.FromOle(CInt(labeltemprows(0)("ForeColor"))).ToArgb
              row("HeaderAppearance_TextHAlign") = 1
              row("HeaderAppearance_TextVAlign") = 0
              lastCellRow = labeltemprows(0)
            Else
              If lastCellRow Is Nothing Then
                row("HasHeaderAppearance") = False
                row("HeaderAppearance_BackColor") = 0
                row("HeaderAppearance_DataFont_Bold") = 0
                row("HeaderAppearance_DataFont_Italic") = 0
                row("HeaderAppearance_DataFont_Name") = DBNull.Value
                row("HeaderAppearance_DataFont_SizeInPoints") = 0
                row("HeaderAppearance_DataFont_Strikeout") = 0
                row("HeaderAppearance_DataFont_Underline") = 0
                row("HeaderAppearance_ForeColor") = 0
                row("HeaderAppearance_TextHAlign") = 1
                row("HeaderAppearance_TextVAlign") = 0
              Else
                row("HasHeaderAppearance") = True
                row("HeaderAppearance_BackColor") = ColorTranslator.FromOle(CInt(lastCellRow("BackColor"))).ToArgb
                row("HeaderAppearance_DataFont_Bold") = lastCellRow("FontBold")
                row("HeaderAppearance_DataFont_Italic") = lastCellRow("FontItalic")
                row("HeaderAppearance_DataFont_Name") = lastCellRow("FontName")
                row("HeaderAppearance_DataFont_SizeInPoints") = CInt(Val(lastCellRow("FontSize")))
                row("HeaderAppearance_DataFont_Strikeout") = lastCellRow("FontStrikethrough")
                row("HeaderAppearance_DataFont_Underline") = lastCellRow("FontUnderline")
                row("HeaderAppearance_ForeColor") = ColorTranslator.FromOle(CInt(lastCellRow("ForeColor"))).ToArgb
                row("HeaderAppearance_TextHAlign") = 1
                row("HeaderAppearance_TextVAlign") = 0
              End If
            End If
          Else
            ' A column with no matching cell control is hidden and gets a fixed width. Its sizes
            ' and appearance values are zeroed.
            row("Hidden") = True
            row("VisiblePosition") = 100

            row("Width") = SomeUtils.ConvertTwipsToPixels(900, MeasureDirection.Horizontal)
            row("LabelPosition") = 0
            row("LabelSpan") = 1
            row("OriginX") = -1
            row("OriginY") = -1
            row("SpanX") = 2
            row("SpanY") = 2
            row("ActualCellSizeHeight") = 0
            row("ActualCellSizeWidth") = 0
            row("ActualLabelSizeHeight") = 0
            row("ActualLabelSizeWidth") = 0

            row("HasCellAppearance") = True
            row("CellAppearance_BackColor") = 0
            row("CellAppearance_DataFont_Bold") = 0
            row("CellAppearance_DataFont_Italic") = 0
            row("CellAppearance_DataFont_Name") = DBNull.Value
            row("CellAppearance_DataFont_SizeInPoints") = 0
            row("CellAppearance_DataFont_Strikeout") = 0
            row("CellAppearance_DataFont_Underline") = 0
            row("CellAppearance_ForeColor") = 0
            row("CellAppearance_TextHAlign") = 0
            row("CellAppearance_TextVAlign") = 0

            row("HasHeaderAppearance") = True
            row("HeaderAppearance_BackColor") = 0
            row("HeaderAppearance_DataFont_Bold") = 0
            row("HeaderAppearance_DataFont_Italic") = 0
            row("HeaderAppearance_DataFont_Name") = DBNull.Value
            row("HeaderAppearance_DataFont_SizeInPoints") = 0
            row("HeaderAppearance_DataFont_Strikeout") = 0
            row("HeaderAppearance_DataFont_Underline") = 0
            row("HeaderAppearance_ForeColor") = 0
            row("HeaderAppearance_TextHAlign") = 0
            row("HeaderAppearance_TextVAlign") = 0

          End If

          ColumnTable.Rows.Add(row)
          ColumnTable.AcceptChanges()
        Next

        ' Only this table's cell controls are copied into t2. Its DefaultView can then be
        ' re-sorted twice without touching RowTable.
        Dim t2 As DataTable = RowTable.Select("Table_Id = " & CStr(tmp) & " AND ControlType = 3").CopyToDataTable
        Dim tmpOriginX As Integer = 0
        Dim tmpOriginY As Integer = -1
        Dim tmpOldX As Integer = -1

        t2.DefaultView.RowFilter = "ControlType = 3"
        t2.DefaultView.Sort = "Left ASC, Top ASC"
        ' Cells are walked in Left order, each compared with the previous cell's Left rather than
        ' with the start of its group. Within x, a cell stays in the current column group;
        ' otherwise OriginX rises by 2. Example with x = 50: Lefts 100, 130 and 170 all get 0, and
        ' a following 400 gets 2.
        For Each t2Row As DataRowView In t2.DefaultView
          tmpOldX = CInt(t2Row("Left"))

          If tmpOriginY = -1 Or (tmpOriginY - x <= tmpOldX And tmpOldX <= tmpOriginY + x) Then
            tmpOriginY = tmpOldX
          Else
            tmpOriginY = tmpOldX
            tmpOriginX = tmpOriginX + 2
          End If

          ' Find looks up the Column row by grid key, band and column name. Cell controls whose
          ' Key names no NcData column are skipped.
          Dim colRow As DataRow = ColumnTable.Rows.Find(New Object() {GridKey, "NcData", t2Row("Key")})
          If Not IsNothing(colRow) Then
            colRow("OriginX") = tmpOriginX
          End If
        Next

        Dim tmpOriginX2 As Integer = 0
        Dim tmpOriginY2 As Integer = -1
        Dim tmpOldY2 As Integer = -1

        t2.DefaultView.RowFilter = "ControlType = 3"
        t2.DefaultView.Sort = "Top ASC, Left ASC"
        ' This pass uses the same chaining logic on Top with tolerance y to number row groups in
        ' steps of 2. The group number is written into OriginY. Example with y = 50: Tops 0 and 40
        ' get 0, and 300 gets 2.
        For Each t2Row As DataRowView In t2.DefaultView
          tmpOldY2 = CInt(t2Row("Top"))

          If tmpOriginY2 = -1 Or (tmpOriginY2 - y <= tmpOldY2 And tmpOldY2 <= tmpOriginY2 + y) Then
            tmpOriginY2 = tmpOldY2
          Else
            tmpOriginY2 = tmpOldY2
            tmpOriginX2 = tmpOriginX2 + 2
          End If

          Dim colRow As DataRow = ColumnTable.Rows.Find(New Object() {GridKey, "NcData", t2Row("Key")})
          If Not IsNothing(colRow) Then
            colRow("OriginY") = tmpOriginX2
          End If
        Next

        ' Visible columns are numbered from 0 in OriginX and then OriginY order, and hidden
        ' columns continue the same count after them. The filters escape quotes in the key.
        ' Editing VisiblePosition, which is outside the filter and sort, leaves the view's order
        ' stable during the loop.
        Dim i2 As Integer = 0
        ColumnTable.DefaultView.RowFilter = "Key = '" & GridKey.Replace("'", "''") & "' AND Band = 'NcData' AND Hidden = False"
        ColumnTable.DefaultView.Sort = "OriginX ASC, OriginY ASC"
        For Each cv As DataRowView In ColumnTable.DefaultView
          cv("VisiblePosition") = i2
          i2 += 1
        Next

        ColumnTable.DefaultView.RowFilter = "Key = '" & GridKey.Replace("'", "''") & "' AND Band = 'NcData' AND Hidden = True"
        ColumnTable.DefaultView.Sort = "OriginX ASC, OriginY ASC"
        For Each cv As DataRowView In ColumnTable.DefaultView
          cv("VisiblePosition") = i2
          i2 += 1
        Next
      Next

      ' Merging happens only after every table has been converted without error, so a failure
      ' leaves ds1 unmerged.
      ds1.Merge(newDs)

      ds1.DataSave()

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try

  End Sub

  ''' <summary>
  ''' The file is read with clsDsUg's own schema, so no reshaping is done. Only each Grid row's key
  ''' is prefixed with the current time to the second.
  ''' </summary>
  Public Shared Sub LayoutImport(ByRef ds1 As clsDsUg, ByVal xmlFile2 As String)
    Try
      Dim tmpDs As clsDsUg = New clsDsUg
      tmpDs.ReadXml(xmlFile2)

      tmpDs.AcceptChanges()

      For Each gridRow As DataRow In tmpDs.Tables("Grid").Rows
        ' DataRow column lookup ignores case when the name is unambiguous, so "key" reaches the
        ' Key column.
        gridRow("key") = Now.ToString("yyyyMMddHHmmss") & "_" & gridRow("key")
      Next

      tmpDs.AcceptChanges()

      ' The renamed grids merge into ds1 and are saved. Any failure while reading, renaming or
      ' saving is shown in a message box.
      ds1.Merge(tmpDs)
      ds1.DataSave()

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

#End Region

End Class
