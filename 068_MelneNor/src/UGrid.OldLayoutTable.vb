' Shared helpers for the UltraGrid wrapper find the smallest visible cell height in a band,
' activate the first filtered-in row or a row by list index, turn the active cell's text into a
' Contains filter, and test whether a row is on screen. The largest routine converts a layout file
' in an older XML format into Grid, Band and Column rows of a fresh DsUg, then merges it into the
' caller's DsUg. The helpers share no state and can be called in any order; each works only on the
' grid or datasets passed in. The filter and import routines show exceptions in a message box
' instead of throwing them.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Drawing
Imports System.Windows.Forms
Imports XmlExt = MelneNor.EvteVik.Utils.XmlExt
Imports Inf = Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports MelneNor.EvteVik.Utils

Partial Public Class UGrid


  'minimum cell height
  Public Shared Function GetRowLayoutColumnInfoCellMinHeight(ByVal ugBand As UltraGridBand) As Integer
    'init minimum cell height
    Dim heiMin As Integer = 0
    ' A null band, or one whose columns are all hidden, returns 0.
    If ugBand IsNot Nothing Then
      For Each bandColumn In ugBand.Columns
        If Not bandColumn.Hidden Then
          'minimum height is defined in ActualCellSize
          If bandColumn.RowLayoutColumnInfo.ActualCellSize.Height < heiMin Or heiMin = 0 Then
            ' Zero doubles as the "nothing found yet" marker, so a zero height is replaced by the
            ' next visible column's height; for example, visible heights 20, 0, 15 end with 15.
            heiMin = bandColumn.RowLayoutColumnInfo.ActualCellSize.Height
          End If
        End If
      Next
    End If
    Return heiMin
  End Function

  ' aktivace prvniho radku v gridu s testem pro prazdny grid
  Public Shared Function FirstVisibleRowActivate(ByRef ug As Infragistics.Win.UltraWinGrid.UltraGrid) As Boolean
    ' The result reports only whether the first row was already the active row, not whether
    ' activation happened.
    Dim activateSame As Boolean = False
    ' An empty grid, or one where every row is filtered out, is left untouched and returns False.
    If ug.Rows.FilteredInRowCount > 0 Then
      ' Group-by rows are skipped, so the first real data row among the filtered-in rows is taken.
      Dim ugRow As Infragistics.Win.UltraWinGrid.UltraGridRow = ug.Rows.GetFilteredInNonGroupByRows()(0)
      ' Rows are compared by ListIndex, their position in the bound list, rather than by object
      ' identity.
      If ug.ActiveRow IsNot Nothing AndAlso ug.ActiveRow.ListIndex = ugRow.ListIndex Then
        activateSame = True
      End If
      ' Activate is called even when that row is already active.
      ugRow.Activate()
    End If
    Return activateSame
  End Function

  ' aktivace radku v gridu s testem pro radek
  Public Shared Function RowIndexActivate(ByRef ug As Infragistics.Win.UltraWinGrid.UltraGrid, index As Integer) As Boolean
    Dim activateSame As Boolean = False
    ' The index is the position in the underlying list, not the display order; if no row has that
    ' index, nothing is activated and False is returned.
    Dim ugRow As Infragistics.Win.UltraWinGrid.UltraGridRow = ug.Rows.GetRowWithListIndex(index)
    If ugRow IsNot Nothing Then
      If ug.ActiveRow IsNot Nothing AndAlso ug.ActiveRow.ListIndex = ugRow.ListIndex Then
        activateSame = True
      Else
        ' Activation happens only when the row differs from the active one, so re-selecting the
        ' same row does nothing.
        ugRow.Activate()
      End If
    End If
    Return activateSame
  End Function

  ' F3  !prazdny text nelze zarovnat, proto vraci prazdny cely sloupec
  Public Shared Sub FilterRowF3(ByVal ug As UltraGrid)
    ' The routine returns early without filtering when there is no active cell, when the cell is
    ' in the filter row or is not a data cell, or when its value is DBNull.
    Try
      Dim ugCell As UltraGridCell = ug.ActiveCell

      If ugCell Is Nothing Then
        Exit Sub
      End If

      'return for filter row 
      If ugCell.IsFilterRowCell Then
        Exit Sub
      End If

      'return for not data Cell
      If ugCell.IsDataCell = False Then
        Exit Sub
      End If

      'return for DBNull values
      If IsDBNull(ugCell.Value) Then
        Exit Sub
      End If

      ' Selected text, when any exists, takes precedence over the cell's whole display text.
      Dim txt As String = ugCell.Text
      If ugCell.SelText.Length > 0 Then
        txt = ugCell.SelText
      End If

      ' ! commit data
      ug.UpdateData()

      ' vlozeni kriteria do filru
      Dim ugColumn As UltraGridColumn = ugCell.Column
      ' The filter is always looked up on band 0 by the column key.
      Dim colFilter As ColumnFilter = ug.DisplayLayout.Bands(0).ColumnFilters(ugColumn.Key)
      If colFilter IsNot Nothing Then
        If colFilter.FilterConditions.Count > 0 Then
          ' Existing conditions are cleared, so one Contains condition with the chosen text is
          ' left on the column.
          colFilter.FilterConditions.Clear()
        End If
        Dim fc As New FilterCondition(ugColumn, FilterComparisionOperator.Contains, txt)
        colFilter.FilterConditions.Add(fc)
      End If
      ' The filter row is refreshed and the filters are then applied, so the displayed rows
      ' reflect the new condition.
      ug.Rows.FilterRow.Refresh()
      ug.Rows.FilterRow.ApplyFilters()
    Catch ex As Exception
      ' Any exception, including from UpdateData, is only shown to the user, so the caller never
      ' sees a failure.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Public Shared Function IsRowVisible(ugRow As UltraGridRow) As Boolean
    ' The row's RowUIElement is looked up; a row with no UI element, such as one scrolled out of
    ' view, counts as not visible.
    Dim ug As UltraGrid = ugRow.Band.Layout.Grid
    Dim uiel As Inf.UIElement = ug.DisplayLayout.UIElement.GetDescendant(GetType(RowUIElement), ugRow)
    If uiel IsNot Nothing Then
      ' Any overlap with the client area counts as visible, so a partly shown row returns True.
      If Not Rectangle.Intersect(ug.ClientRectangle, uiel.Rect).IsEmpty Then
        Return True
      End If
    End If
    Return False
  End Function

  ''' <summary>
  ''' import table definitions from old layout format (version) to new format (version)
  ''' </summary>
  Public Shared Sub OldLayoutImportTable(ByRef ds1 As DsUg, xmlFile2 As String, ByRef lstNcDataCols As List(Of String))
    Try
      'load old version of layout datasource
      Dim ds2 As New DataSet
      ' ReadXml infers the schema from the file, so the columns read below must exist in it under
      ' these exact names.
      ds2.ReadXml(xmlFile2)
      ds2.AcceptChanges()

      'create new version ds
      Dim ds As New DsUg
      Dim gridDt As DataTable = ds.Tables("Grid")
      Dim bandDt As DataTable = ds.Tables("Band")
      Dim columnDt As DataTable = ds.Tables("Column")

      'define source tables
      Dim tableDt As DataTable = ds2.Tables("Table")
      Dim headerDt As DataTable = ds2.Tables("Header")
      Dim ncColumnDt As DataTable = ds2.Tables("Column")

      'for each table, append grid, bandncdata and column
      For Each oTableDr As DataRow In tableDt.Rows
        ' Each old Table row yields one Grid row, one NcData Band row and one Column row for every
        ' name in lstNcDataCols.
        Dim tableId As Integer = CInt(oTableDr("Table_Id"))

        'definition data row from old version
        Dim headerRowArr As DataRow() = headerDt.Select("Table_Id = " & CStr(tableId) & "")

        'new version of grid rows
        Dim gridDr As DataRow = gridDt.NewRow
        ' The key has the form yyyyMMddHHmmss_Name, built from the first matching Header row; it
        ' links the grid, band and column rows of one table.
        Dim gridKey As String = Now.ToString("yyyyMMddHHmmss") & "_" & headerRowArr(0).Item("Name")
        gridDr.Item("Key") = gridKey
        gridDr.Item("CellSpacing") = 0
        gridDr.Item("RowSpacingAfter") = 0
        gridDr.Item("RowSpacingBefore") = 0

        gridDr.Item("HasAppearance") = True
        ' Old colors are stored as OLE color integers and are converted to ARGB integers here.
        gridDr.Item("Appearance_BackColor") = ColorTranslator.FromOle(CInt(headerRowArr(0).Item("BackColor"))).ToArgb
        gridDr.Item("Appearance_DataFont_Bold") = headerRowArr(0).Item("FontBold")
        gridDr.Item("Appearance_DataFont_Italic") = headerRowArr(0).Item("FontItalic")
        gridDr.Item("Appearance_DataFont_Name") = headerRowArr(0).Item("FontName")
        ' Val parses the leading number of the stored text and CInt rounds it; for example, "9.75"
        ' becomes 10.
        gridDr.Item("Appearance_DataFont_SizeInPoints") = CInt(Val(headerRowArr(0).Item("FontSize")))
        gridDr.Item("Appearance_DataFont_Strikeout") = headerRowArr(0).Item("FontStrikethrough")
        gridDr.Item("Appearance_DataFont_Underline") = headerRowArr(0).Item("FontUnderline")
        gridDr.Item("Appearance_ForeColor") = 0
        gridDr.Item("Appearance_TextHAlign") = 0
        gridDr.Item("Appearance_TextVAlign") = 0

        gridDr.Item("HasHeaderAppearance") = True
        gridDr.Item("HeaderAppearance_BackColor") = ColorTranslator.FromOle(CInt(headerRowArr(0).Item("BackColor"))).ToArgb
        gridDr.Item("HeaderAppearance_DataFont_Bold") = headerRowArr(0).Item("HeadFontBold")
        gridDr.Item("HeaderAppearance_DataFont_Italic") = headerRowArr(0).Item("HeadFontItalic")
        gridDr.Item("HeaderAppearance_DataFont_Name") = headerRowArr(0).Item("HeadFontName")
        gridDr.Item("HeaderAppearance_DataFont_SizeInPoints") = CInt(Val(headerRowArr(0).Item("HeadFontSize")))
        gridDr.Item("HeaderAppearance_DataFont_Strikeout") = headerRowArr(0).Item("HeadFontStrikethrough")
        gridDr.Item("HeaderAppearance_DataFont_Underline") = headerRowArr(0).Item("HeadFontUnderline")
        gridDr.Item("HeaderAppearance_ForeColor") = 0
        gridDr.Item("HeaderAppearance_TextHAlign") = 0
        gridDr.Item("HeaderAppearance_TextVAlign") = 0

        gridDr.Item("HasRowAlternateAppearance") = True
        ' Alternate rows take the old "Odd" colors and normal rows take the "Even" colors, while
        ' both keep the data font.
        gridDr.Item("RowAlternateAppearance_BackColor") = ColorTranslator.FromOle(CInt(headerRowArr(0).Item("BackColorOdd"))).ToArgb
        gridDr.Item("RowAlternateAppearance_DataFont_Bold") = headerRowArr(0).Item("FontBold")
        gridDr.Item("RowAlternateAppearance_DataFont_Italic") = headerRowArr(0).Item("FontItalic")
        gridDr.Item("RowAlternateAppearance_DataFont_Name") = headerRowArr(0).Item("FontName")
        gridDr.Item("RowAlternateAppearance_DataFont_SizeInPoints") = CInt(Val(headerRowArr(0).Item("FontSize")))
        gridDr.Item("RowAlternateAppearance_DataFont_Strikeout") = headerRowArr(0).Item("FontStrikethrough")
        gridDr.Item("RowAlternateAppearance_DataFont_Underline") = headerRowArr(0).Item("FontUnderline")
        gridDr.Item("RowAlternateAppearance_ForeColor") = ColorTranslator.FromOle(CInt(headerRowArr(0).Item("ForeColorOdd"))).ToArgb
        gridDr.Item("RowAlternateAppearance_TextHAlign") = 0
        gridDr.Item("RowAlternateAppearance_TextVAlign") = 0

        gridDr.Item("HasRowAppearance") = True
        gridDr.Item("RowAppearance_BackColor") = ColorTranslator.FromOle(CInt(headerRowArr(0).Item("BackColorEven"))).ToArgb
        gridDr.Item("RowAppearance_DataFont_Bold") = headerRowArr(0).Item("FontBold")
        gridDr.Item("RowAppearance_DataFont_Italic") = headerRowArr(0).Item("FontItalic")
        gridDr.Item("RowAppearance_DataFont_Name") = headerRowArr(0).Item("FontName")
        gridDr.Item("RowAppearance_DataFont_SizeInPoints") = CInt(Val(headerRowArr(0).Item("FontSize")))
        gridDr.Item("RowAppearance_DataFont_Strikeout") = headerRowArr(0).Item("FontStrikethrough")
        gridDr.Item("RowAppearance_DataFont_Underline") = headerRowArr(0).Item("FontUnderline")
        gridDr.Item("RowAppearance_ForeColor") = ColorTranslator.FromOle(CInt(headerRowArr(0).Item("ForeColorEven"))).ToArgb
        gridDr.Item("RowAppearance_TextHAlign") = 0
        gridDr.Item("RowAppearance_TextVAlign") = 0

        ' Row selector appearance is switched off, and its fields are filled with zeros and
        ' DBNull.
        gridDr.Item("HasRowSelectorAppearance") = False
        gridDr.Item("RowSelectorAppearance_BackColor") = 0
        gridDr.Item("RowSelectorAppearance_DataFont_Bold") = 0
        gridDr.Item("RowSelectorAppearance_DataFont_Italic") = 0
        gridDr.Item("RowSelectorAppearance_DataFont_Name") = DBNull.Value
        gridDr.Item("RowSelectorAppearance_DataFont_SizeInPoints") = 0
        gridDr.Item("RowSelectorAppearance_DataFont_Strikeout") = 0
        gridDr.Item("RowSelectorAppearance_DataFont_Underline") = 0
        gridDr.Item("RowSelectorAppearance_ForeColor") = 0
        gridDr.Item("RowSelectorAppearance_TextHAlign") = 0
        gridDr.Item("RowSelectorAppearance_TextVAlign") = 0

        'add new version grid row to grid datatable
        gridDt.Rows.Add(gridDr)
        ' Changes are accepted after each add, so the new rows are in the Unchanged state before
        ' the merge.
        gridDt.AcceptChanges()

        'new version of band rows
        Dim bandNcDataDr As DataRow = bandDt.NewRow
        bandNcDataDr.Item("Key") = gridKey
        ' Each imported grid gets one band named NcData; the column rows below refer to it through
        ' Band.
        bandNcDataDr.Item("Band") = "NcData"
        bandNcDataDr.Item("Hidden") = False
        bandNcDataDr.Item("RowLayoutStyle") = 0
        bandNcDataDr.Item("RowLayoutLabelPosition") = 0
        bandNcDataDr.Item("RowLayoutLabelStyle") = 0

        'add new version band row to band datatable
        bandDt.Rows.Add(bandNcDataDr)
        bandDt.AcceptChanges()

        'for each defined column, append column rows
        Dim ncolumnArr As DataRow() = Nothing
        ' The column list comes from the caller, not from the old file, so every listed name gets
        ' a row whether or not the old table defines it.
        For Each colName As String In lstNcDataCols
          'create new column
          Dim columnDr As DataRow = columnDt.NewRow

          'append new column row with actual key, band
          columnDr.Item("Key") = gridKey
          columnDr.Item("Band") = bandNcDataDr.Item("Band")

          'fill new column row with values from source tables
          columnDr.Item("Name") = colName

          'is defined column in old layout table
          ncolumnArr = ncColumnDt.Select("Table_Id = " & CStr(tableId) & " AND Name = '" & colName & "'")
          ' Old settings are used only when exactly one old column matches; zero or several
          ' matches fall back to the defaults below.
          If 1 = ncolumnArr.Length Then
            ' The old Visible flag becomes its negation in Hidden.
            columnDr.Item("Hidden") = Not CBool(ncolumnArr(0).Item("Visible"))
            columnDr.Item("VisiblePosition") = ncolumnArr(0).Item("Position")
            ' The old width is in twips and is converted to horizontal pixels.
            columnDr.Item("Width") = Measure.ConvertTwipsToPixels(CInt(Val(ncolumnArr(0).Item("Width"))), MeasureDirection.Horizontal)
            columnDr.Item("HasCellAppearance") = True
            columnDr.Item("CellAppearance_BackColor") = 0
            columnDr.Item("CellAppearance_DataFont_Bold") = 0
            columnDr.Item("CellAppearance_DataFont_Italic") = 0
            columnDr.Item("CellAppearance_DataFont_Name") = DBNull.Value
            columnDr.Item("CellAppearance_DataFont_SizeInPoints") = 0
            columnDr.Item("CellAppearance_DataFont_Strikeout") = 0
            columnDr.Item("CellAppearance_DataFont_Underline") = 0
            columnDr.Item("CellAppearance_ForeColor") = 0
            columnDr.Item("CellAppearance_TextHAlign") = 0
            columnDr.Item("CellAppearance_TextVAlign") = 0
            columnDr.Item("HasHeaderAppearance") = True
            columnDr.Item("HeaderAppearance_BackColor") = 0
            columnDr.Item("HeaderAppearance_DataFont_Bold") = 0
            columnDr.Item("HeaderAppearance_DataFont_Italic") = 0
            columnDr.Item("HeaderAppearance_DataFont_Name") = DBNull.Value
            columnDr.Item("HeaderAppearance_DataFont_SizeInPoints") = 0
            columnDr.Item("HeaderAppearance_DataFont_Strikeout") = 0
            columnDr.Item("HeaderAppearance_DataFont_Underline") = 0
            columnDr.Item("HeaderAppearance_ForeColor") = 0
            columnDr.Item("HeaderAppearance_TextHAlign") = 0
            columnDr.Item("HeaderAppearance_TextVAlign") = 0
          Else
            ' A column unknown to the old table is hidden, 900 twips wide, and placed at position
            ' 100 so that it sorts after the old positions.
            columnDr.Item("Hidden") = True
            columnDr.Item("VisiblePosition") = 100
            columnDr.Item("Width") = Measure.ConvertTwipsToPixels(900, MeasureDirection.Horizontal)
            columnDr.Item("HasCellAppearance") = True
            columnDr.Item("CellAppearance_BackColor") = 0
            columnDr.Item("CellAppearance_DataFont_Bold") = 0
            columnDr.Item("CellAppearance_DataFont_Italic") = 0
            columnDr.Item("CellAppearance_DataFont_Name") = DBNull.Value
            columnDr.Item("CellAppearance_DataFont_SizeInPoints") = 0
            columnDr.Item("CellAppearance_DataFont_Strikeout") = 0
            columnDr.Item("CellAppearance_DataFont_Underline") = 0
            columnDr.Item("CellAppearance_ForeColor") = 0
            columnDr.Item("CellAppearance_TextHAlign") = 0
            columnDr.Item("CellAppearance_TextVAlign") = 0
            columnDr.Item("HasHeaderAppearance") = True
            columnDr.Item("HeaderAppearance_BackColor") = 0
            columnDr.Item("HeaderAppearance_DataFont_Bold") = 0
            columnDr.Item("HeaderAppearance_DataFont_Italic") = 0
            columnDr.Item("HeaderAppearance_DataFont_Name") = DBNull.Value
            columnDr.Item("HeaderAppearance_DataFont_SizeInPoints") = 0
            columnDr.Item("HeaderAppearance_DataFont_Strikeout") = 0
            columnDr.Item("HeaderAppearance_DataFont_Underline") = 0
            columnDr.Item("HeaderAppearance_ForeColor") = 0
            columnDr.Item("HeaderAppearance_TextHAlign") = 0
            columnDr.Item("HeaderAppearance_TextVAlign") = 0
          End If

          'add new version column row to column datatable
          columnDt.Rows.Add(columnDr)
          columnDt.AcceptChanges()
        Next

        'fix visible position (define column order)
        Dim visPos As Integer = 0
        ' Apostrophes in the key are doubled so the filter expression stays valid; the view then
        ' shows only this grid's NcData columns.
        columnDt.DefaultView.RowFilter = "Key = '" & gridKey.Replace("'", "''") & "' AND Band = 'NcData'"
        ' Visible columns (Hidden = False) sort first, each group by old position; for example,
        ' visible columns at 3 and 1 and a hidden default at 100 become 1→0, 3→1, 100→2.
        columnDt.DefaultView.Sort = "Hidden ASC, VisiblePosition ASC"
        For Each oRowView As DataRowView In columnDt.DefaultView
          ' Positions are renumbered from 0 in view order, giving a gap-free column order.
          oRowView.Item("VisiblePosition") = visPos
          visPos += 1
        Next
      Next

      ' All imported tables are merged into the caller's DsUg in one step, then DataSave is called
      ' on it.
      ds1.Merge(ds)
      ds1.DataSave()

    Catch ex As Exception
      ' If an exception occurs before the merge, nothing reaches ds1; the error is shown in a
      ' message box.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub


End Class
