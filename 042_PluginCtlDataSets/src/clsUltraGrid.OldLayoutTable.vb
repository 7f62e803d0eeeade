' Helpers for Infragistics UltraGrid controls: rebuilding named layout appearances from a
' dictionary, activating a row by filter order or list index, applying a quick "contains" filter
' from the active cell, and testing whether a row is on screen. OldLayoutImportTable converts an
' older XML layout file into new Grid, Band and Column rows in a clsDsUg dataset and merges them
' into the caller's layout store. Each imported table gets one key, built from the timestamp and
' header name, that links its Grid, Band and Column rows. Most routines catch exceptions and
' report them in a message box instead of rethrowing.
Imports GalbeVex
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports Camman

Partial Public Class clsUltraGrid

   ''' <summary>
   ''' Clears every appearance in the layout before adding, so only appearances from DicLay remain
   ''' afterwards. Each list entry becomes one keyed Appearance; an empty color is left unset so the
   ''' grid default applies. If Add or anything else throws, the appearances already added stay and
   ''' a message box reports the error.
   ''' </summary>
   Public Shared Sub LoadColCellApperance(ByRef ug As UltraGrid, ByRef DicLay As Dictionary(Of String, List(Of LayColCellAppearance)))
      Try
         ug.DisplayLayout.Appearances.Clear()
         For Each lAll As KeyValuePair(Of String, Generic.List(Of LayColCellAppearance)) In DicLay
            For Each lcc As LayColCellAppearance In lAll.Value
               Dim appN As New Appearance(lcc.AppearanceKey)
               If lcc.BackColor <> Color.Empty Then appN.BackColor = lcc.BackColor
               If lcc.ForeColor <> Color.Empty Then appN.ForeColor = lcc.ForeColor
               ug.DisplayLayout.Appearances.Add(appN)
            Next
         Next
      Catch ex As Exception
         MsgBox(ex.ToString, MsgBoxStyle.Critical)
      End Try
   End Sub

   ''' <summary>
   ''' Looks at the first filtered-in, non-group-by row and always activates it when at least one
   ''' filtered-in row exists. The result is True only if that row was already active beforehand.
   ''' With no filtered-in rows, nothing is activated and the result is False.
   ''' </summary>
   Public Shared Function FirstVisibleRowActivate(ByRef ug As UltraGrid) As Boolean
      Dim isAlreadyActivate As Boolean = False
      If ug.Rows.FilteredInRowCount > 0 Then
         Dim selr As UltraGridRow = ug.Rows.GetFilteredInNonGroupByRows()(0)
         If Not ug.ActiveRow Is Nothing AndAlso ug.ActiveRow.ListIndex = selr.ListIndex Then
            isAlreadyActivate = True
         End If
         selr.Activate()
      End If
      Return isAlreadyActivate
   End Function

   ''' <summary>
   ''' Finds the row by its index in the bound list, not by its on-screen order. An unknown index
   ''' gives Nothing, which returns False with no activation. Unlike FirstVisibleRowActivate, it
   ''' calls Activate only when the row is not already active.
   ''' </summary>
   Public Shared Function RowIndexActivate(ByRef ug As UltraGrid, ByVal index As Integer) As Boolean
      Dim isAlreadyActivate As Boolean = False
      Dim selr As UltraGridRow = ug.Rows.GetRowWithListIndex(index)
      If Not selr Is Nothing Then
         If Not ug.ActiveRow Is Nothing AndAlso ug.ActiveRow.ListIndex = selr.ListIndex Then
            isAlreadyActivate = True
         Else
            selr.Activate()
         End If
      End If
      Return isAlreadyActivate
   End Function

   ''' <summary>
   ''' Filters the grid on the active data cell's value: the selected part of the text if any,
   ''' otherwise the whole displayed text. Filter-row cells, non-data cells and null values end the
   ''' routine without changing any filter.
   ''' </summary>
   Public Shared Sub FilterRowF3(ug As UltraGrid)
      Try
         Dim ugc As UltraGridCell = ug.ActiveCell
         If ugc Is Nothing Then Return
         If ugc.IsFilterRowCell = True Then Return
         If ugc.IsDataCell = False Then Return
         If IsDBNull(ugc.Value) = True Then Return
         Dim valTxt As String = ugc.Text
         If ugc.SelText.Length > 0 Then valTxt = ugc.SelText
         ' Commits any pending cell edit before the filter is rebuilt, so the filter works against
         ' stored values.
         ug.UpdateData()
         Dim ugcol As UltraGridColumn = ugc.Column
         ' Only band 0's column filters are used, whatever band the active cell belongs to.
         Dim fc As ColumnFilter = ug.DisplayLayout.Bands(0).ColumnFilters(ugcol.Key)
         If Not fc Is Nothing Then
            ' Earlier conditions on this column are replaced, while filters on other columns are
            ' kept. For example, selecting "ab" in the text "cabin" filters this column to rows
            ' containing "ab".
            If fc.FilterConditions.Count > 0 Then
               fc.FilterConditions.Clear()
            End If
            Dim fci As New FilterCondition(ugcol, FilterComparisionOperator.Contains, valTxt)
            fc.FilterConditions.Add(fci)
         End If
         ug.Rows.FilterRow.Refresh()
         ug.Rows.FilterRow.ApplyFilters()
      Catch ex As Exception
         MsgBox(ex.ToString, MsgBoxStyle.Critical)
      End Try
   End Sub

   ''' <summary>
   ''' True when the row's rendered element overlaps the grid's client area even partly. A row that
   ''' currently has no UI element, such as one scrolled out of view, gives False.
   ''' </summary>
   Public Shared Function IsRowVisible(ugRow As UltraGridRow) As Boolean
      Dim ug As UltraGrid = ugRow.Band.Layout.Grid
      Dim rowUI As UIElement = ug.DisplayLayout.UIElement.GetDescendant(GetType(RowUIElement), ugRow)
      If Not rowUI Is Nothing Then
         Dim ugExtent As Rectangle = ug.ClientRectangle
         Dim rowExtent As Rectangle = rowUI.Rect
         Dim ri As Rectangle = Rectangle.Intersect(ugExtent, rowExtent)
         If ri.IsEmpty = False Then Return True
      End If
      Return False
   End Function

   ''' <summary>
   ''' Each row of the old "Table" table produces one Grid row, one Band row and one Column row per
   ''' column of the NcData table. Matching Header and Column rows are found by Table_Id. Everything
   ''' is built in a separate clsDsUg and merged into ds1 only after all tables succeed, so an error
   ''' partway through leaves ds1 unchanged.
   ''' </summary>
   Public Shared Sub OldLayoutImportTable(ByRef ds1 As clsDsUg, ByVal xmlFile2 As String)
      Try
         Dim dsOld As New clsDsNcData() 'Vecchio data secondo version 3
         Dim dtOld As DataTable = dsOld.Tables("NcData")
         Dim ds2 As New DataSet         'Vecchio layout secondo version 3
         ds2.ReadXml(xmlFile2)           'Carichiamo il DataSet dal file XML
         ds2.AcceptChanges()
         Dim ds3 As New clsDsUg        'Nuovo layout secondo version 3
         Dim dtGridN As DataTable = ds3.Tables("Grid")
         Dim dtBandN As DataTable = ds3.Tables("Band")
         Dim dtColumnN As DataTable = ds3.Tables("Column")
         Dim dtGridO As DataTable = ds2.Tables("Table")
         Dim dtHeadO As DataTable = ds2.Tables("Header")
         Dim dtColumnO As DataTable = ds2.Tables("Column")
         For Each drGo As DataRow In dtGridO.Rows
            Dim idTable As Integer = CInt(drGo("Table_Id"))
            ' The first matching header row supplies all fonts and colors below. If no header row
            ' matches, indexing drsHead(0) throws and the import stops at the catch.
            Dim drsHead() As DataRow = dtHeadO.Select("Table_Id = " & idTable & "")
            Dim row As DataRow = dtGridN.NewRow()
            ' The key joins the current time to the header name, and the Band and Column rows
            ' reuse it to link them to this Grid row.
            Dim idkey As String = Now.ToString("yyyyMMddHHmmss") & "_" & drsHead(0)("Name")
            row("Key") = idkey
            row("CellSpacing") = 0
            row("RowSpacingAfter") = 0
            row("RowSpacingBefore") = 0
            row("HasAppearance") = True
            ' Old colors are stored as OLE integers. FromOle followed by ToArgb converts them to
            ' the ARGB integer the new table stores.
            row("Appearance_BackColor") = ColorTranslator.FromOle(CInt(drsHead(0)("BackColor"))).ToArgb
            row("Appearance_DataFont_Bold") = drsHead(0)("FontBold")
            row("Appearance_DataFont_Italic") = drsHead(0)("FontItalic")
            row("Appearance_DataFont_Name") = drsHead(0)("FontName")
            ' Val reads the leading number of the text. For example, "12pt" becomes 12, and CInt
            ' turns 10.5 into 10 by rounding half to even.
            row("Appearance_DataFont_SizeInPoints") = CInt(Val(drsHead(0)("FontSize")))
            row("Appearance_DataFont_Strikeout") = drsHead(0)("FontStrikethrough")
            row("Appearance_DataFont_Underline") = drsHead(0)("FontUnderline")
            row("Appearance_ForeColor") = 0
            row("Appearance_TextHAlign") = 0
            row("Appearance_TextVAlign") = 0
            row("HasHeaderAppearance") = True
            row("HeaderAppearance_BackColor") = ColorTranslator.FromOle(CInt(drsHead(0)("BackColor"))).ToArgb
            row("HeaderAppearance_DataFont_Bold") = drsHead(0)("HeadFontBold")
            row("HeaderAppearance_DataFont_Italic") = drsHead(0)("HeadFontItalic")
            row("HeaderAppearance_DataFont_Name") = drsHead(0)("HeadFontName")
            row("HeaderAppearance_DataFont_SizeInPoints") = CInt(Val(drsHead(0)("HeadFontSize")))
            row("HeaderAppearance_DataFont_Strikeout") = drsHead(0)("HeadFontStrikethrough")
            row("HeaderAppearance_DataFont_Underline") = drsHead(0)("HeadFontUnderline")
            row("HeaderAppearance_ForeColor") = 0
            row("HeaderAppearance_TextHAlign") = 0
            row("HeaderAppearance_TextVAlign") = 0
            row("HasRowAlternateAppearance") = True
            row("RowAlternateAppearance_BackColor") = ColorTranslator.FromOle(CInt(drsHead(0)("BackColorOdd"))).ToArgb
            row("RowAlternateAppearance_DataFont_Bold") = drsHead(0)("FontBold")
            row("RowAlternateAppearance_DataFont_Italic") = drsHead(0)("FontItalic")
            row("RowAlternateAppearance_DataFont_Name") = drsHead(0)("FontName")
            row("RowAlternateAppearance_DataFont_SizeInPoints") = CInt(Val(drsHead(0)("FontSize")))
            row("RowAlternateAppearance_DataFont_Strikeout") = drsHead(0)("FontStrikethrough")
            row("RowAlternateAppearance_DataFont_Underline") = drsHead(0)("FontUnderline")
            row("RowAlternateAppearance_ForeColor") = ColorTranslator.FromOle(CInt(drsHead(0)("ForeColorOdd"))).ToArgb
            row("RowAlternateAppearance_TextHAlign") = 0
            row("RowAlternateAppearance_TextVAlign") = 0
            row("HasRowAppearance") = True
            row("RowAppearance_BackColor") = ColorTranslator.FromOle(CInt(drsHead(0)("BackColorEven"))).ToArgb
            row("RowAppearance_DataFont_Bold") = drsHead(0)("FontBold")
            row("RowAppearance_DataFont_Italic") = drsHead(0)("FontItalic")
            row("RowAppearance_DataFont_Name") = drsHead(0)("FontName")
            row("RowAppearance_DataFont_SizeInPoints") = CInt(Val(drsHead(0)("FontSize")))
            row("RowAppearance_DataFont_Strikeout") = drsHead(0)("FontStrikethrough")
            row("RowAppearance_DataFont_Underline") = drsHead(0)("FontUnderline")
            row("RowAppearance_ForeColor") = ColorTranslator.FromOle(CInt(drsHead(0)("ForeColorEven"))).ToArgb
            row("RowAppearance_TextHAlign") = 0
            row("RowAppearance_TextVAlign") = 0
            ' The row selector has no old counterpart, so it gets neutral placeholder values and
            ' is flagged as having no appearance.
            row("HasRowSelectorAppearance") = False
            row("RowSelectorAppearance_BackColor") = 0
            row("RowSelectorAppearance_DataFont_Bold") = 0
            row("RowSelectorAppearance_DataFont_Italic") = 0
            row("RowSelectorAppearance_DataFont_Name") = DBNull.Value
            row("RowSelectorAppearance_DataFont_SizeInPoints") = 0
            row("RowSelectorAppearance_DataFont_Strikeout") = 0
            row("RowSelectorAppearance_DataFont_Underline") = 0
            row("RowSelectorAppearance_ForeColor") = 0
            row("RowSelectorAppearance_TextHAlign") = 0
            row("RowSelectorAppearance_TextVAlign") = 0
            dtGridN.Rows.Add(row)
            dtGridN.AcceptChanges()
            Dim rBand As DataRow = dtBandN.NewRow()
            rBand("Key") = idkey
            rBand("Band") = "NcData"
            rBand("Hidden") = False
            rBand("RowLayoutStyle") = 0
            rBand("RowLayoutLabelPosition") = 0
            rBand("RowLayoutLabelStyle") = 0
            dtBandN.Rows.Add(rBand)
            dtBandN.AcceptChanges()
            Dim drsColumnO() As DataRow = Nothing
            ' The column list comes from the NcData table definition, not from the old file.
            ' Columns missing from the old layout still get a row.
            For Each col As DataColumn In dtOld.Columns
               Dim rCol As DataRow = dtColumnN.NewRow()
               rCol("Key") = idkey
               rCol("Band") = rBand("Band")
               rCol("Name") = col.ColumnName
               drsColumnO = dtColumnO.Select("Table_Id = " & idTable & " AND Name = '" & col.ColumnName & "'")
               ' Old settings are used only when exactly one old column row matches. No match, or
               ' a duplicate name, falls through to the hidden defaults.
               If drsColumnO.Length = 1 Then
                  rCol("Hidden") = Not CBool(drsColumnO(0)("Visible"))
                  rCol("VisiblePosition") = drsColumnO(0)("Position")
                  rCol("Width") = SomeUtils.ConvertTwipsToPixels(CInt(Val(drsColumnO(0)("Width"))), MeasureDirection.Horizontal)
                  rCol("HasCellAppearance") = True
                  rCol("CellAppearance_BackColor") = 0
                  rCol("CellAppearance_DataFont_Bold") = 0
                  rCol("CellAppearance_DataFont_Italic") = 0
                  rCol("CellAppearance_DataFont_Name") = DBNull.Value
                  rCol("CellAppearance_DataFont_SizeInPoints") = 0
                  rCol("CellAppearance_DataFont_Strikeout") = 0
                  rCol("CellAppearance_DataFont_Underline") = 0
                  rCol("CellAppearance_ForeColor") = 0
                  rCol("CellAppearance_TextHAlign") = 0
                  rCol("CellAppearance_TextVAlign") = 0
                  rCol("HasHeaderAppearance") = True
                  rCol("HeaderAppearance_BackColor") = 0
                  rCol("HeaderAppearance_DataFont_Bold") = 0
                  rCol("HeaderAppearance_DataFont_Italic") = 0
                  rCol("HeaderAppearance_DataFont_Name") = DBNull.Value
                  rCol("HeaderAppearance_DataFont_SizeInPoints") = 0
                  rCol("HeaderAppearance_DataFont_Strikeout") = 0
                  rCol("HeaderAppearance_DataFont_Underline") = 0
                  rCol("HeaderAppearance_ForeColor") = 0
                  rCol("HeaderAppearance_TextHAlign") = 0
                  rCol("HeaderAppearance_TextVAlign") = 0
               Else
                  rCol("Hidden") = True
                  rCol("VisiblePosition") = 100
                  ' A column without old settings is hidden, placed at position 100 and given a
                  ' width of 900 converted by the same helper as the matched widths.
                  rCol("Width") = SomeUtils.ConvertTwipsToPixels(900, MeasureDirection.Horizontal)
                  rCol("HasCellAppearance") = True
                  rCol("CellAppearance_BackColor") = 0
                  rCol("CellAppearance_DataFont_Bold") = 0
                  rCol("CellAppearance_DataFont_Italic") = 0
                  rCol("CellAppearance_DataFont_Name") = DBNull.Value
                  rCol("CellAppearance_DataFont_SizeInPoints") = 0
                  rCol("CellAppearance_DataFont_Strikeout") = 0
                  rCol("CellAppearance_DataFont_Underline") = 0
                  rCol("CellAppearance_ForeColor") = 0
                  rCol("CellAppearance_TextHAlign") = 0
                  rCol("CellAppearance_TextVAlign") = 0
                  rCol("HasHeaderAppearance") = True
                  rCol("HeaderAppearance_BackColor") = 0
                  rCol("HeaderAppearance_DataFont_Bold") = 0
                  rCol("HeaderAppearance_DataFont_Italic") = 0
                  rCol("HeaderAppearance_DataFont_Name") = DBNull.Value
                  rCol("HeaderAppearance_DataFont_SizeInPoints") = 0
                  rCol("HeaderAppearance_DataFont_Strikeout") = 0
                  rCol("HeaderAppearance_DataFont_Underline") = 0
                  rCol("HeaderAppearance_ForeColor") = 0
                  rCol("HeaderAppearance_TextHAlign") = 0
                  rCol("HeaderAppearance_TextVAlign") = 0
               End If
               dtColumnN.Rows.Add(rCol)
               dtColumnN.AcceptChanges()
            Next
            ' Renumbers this key's columns from 0 with visible columns first, kept in their old
            ' order. For example, visible Positions 3 and 1 plus an unmatched column at 100 become
            ' 1→0, 3→1 and 100→2.
            Dim iPos As Integer = 0
            dtColumnN.DefaultView.RowFilter = "Key = '" & idkey & "' AND Band = 'NcData'"
            dtColumnN.DefaultView.Sort = "Hidden ASC, VisiblePosition ASC"
            For Each rv As DataRowView In dtColumnN.DefaultView
               rv("VisiblePosition") = iPos
               iPos += 1
            Next
         Next
         ' The Grid, Band and Column rows were accepted as they were added, and only the
         ' renumbered columns carry changes. DataSave then persists the merged ds1.
         ds1.Merge(ds3)
         ds1.DataSave()
      Catch ex As Exception
         MsgBox(ex.ToString, MsgBoxStyle.Critical)
      End Try
   End Sub

End Class
