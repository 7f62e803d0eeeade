' Restores a saved UltraGrid layout (spacing, appearances, band settings and column positions,
' sizes and row-layout placement) from a DsUg dataset loaded from an XML file. The layout key is
' the one remembered in the oStL settings for this form, file and grid, or ugKey when none is
' remembered or its Grid row is missing, and the user may pick another key in dlgUg when showDlg
' is set. The chosen key then filters the Grid, Band and Column tables in turn, and each matching
' row is pushed onto the grid's DisplayLayout. Band visibility always ends up as lstBand dictates.
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars

Partial Public Class UGrid

#Region "Layout functions"

#Region "DefaultLayoutLoad"

  ''' <summary>
  ''' Returns True only when at least one Grid row matched the final key; returns False when the
  ''' dialog is cancelled, when no row matches, or when any exception is caught. ug is changed in
  ''' place, and oStL may get a new remembered key.
  ''' </summary>
  Public Shared Function DefaultLayoutLoad(ByVal fileName As String, ByRef oStU As MelneNorSettings.MelneNorSettings, ByVal bLayoutSave As Boolean, ByRef oStL As MelneNorSettings.MelneNorSettings, ByRef ug As UltraGrid, ByVal ugKey As String, ByVal lstBand As List(Of String), ByVal showDlg As Boolean) As Boolean

    Try

      ' Becomes True inside the Grid-row loop, so it stays False when the filtered Grid table is
      ' empty and the layout is left untouched.
      Dim bUgRead As Boolean = False

      ' Stays Nothing unless a visible band keyed NCDATA (in any letter case) exists, and the
      ' dialog receives it as it is.
      Dim lstNcDataCols As List(Of String) = Nothing

      'show bands
      For Each b As UltraGridBand In ug.DisplayLayout.Bands
        ' Band visibility is set from lstBand before any saved layout is read, so the NCDATA test
        ' below only sees bands the caller asked for.
        b.Hidden = Not lstBand.Contains(b.Key)

        'get columns for Ncdata
        If Not b.Hidden Then
          ' Both sides are lowered, so "NcData" and "ncdata" match as well.
          If b.Key.ToLower = "NCDATA".ToLower Then
            lstNcDataCols = New List(Of String)
            For Each c As UltraGridColumn In b.Columns
              lstNcDataCols.Add(c.Key)
            Next
          End If
        End If
      Next

      'get xml file
      Dim objDs As New DsUg
      ' The XML path comes from GetFileUg by fileName, and DataLoad fills the Grid, Band and
      ' Column tables that are read below.
      Dim xmlFile As String = EvteVik.EvteVik.GetFileUg(fileName)
      objDs.XmlFile = xmlFile
      objDs.DataLoad()


      'Grid key
      Dim frmName As String = ""
      ' A failure while reading the form name is only shown in a message box, and frmName keeps
      ' its empty value, so loading continues.
      Try
        frmName = ug.FindForm.Name
      Catch ex As Exception
        MsgBox(ex.Message)
      End Try
      ' Guards against a form with no Name, so the settings key below never contains a null part.
      If frmName Is Nothing Then frmName = ""

      ' The remembered layout key is read with ugKey passed as the second argument of the settings
      ' lookup. For example, form frmMain, fileName Orders and ugKey ug1 give the setting name
      ' DefaultLayout_frmMain_Orders_ug1.
      Dim ugKeyDefault As String = CStr(oStL(String.Format("DefaultLayout_{0}_{1}_{2}", frmName, fileName, ugKey), ugKey))

      'different key if grid does not exist
      Dim r As DataRow = objDs.Tables("Grid").Rows.Find(ugKeyDefault)
      ' A remembered key whose Grid row was deleted from the XML falls back to the grid's own key
      ' rather than loading nothing.
      If r Is Nothing Then ugKeyDefault = ugKey

      ' The dialog shares the same objDs, so rows added, edited or removed there are what the
      ' filters below read.
      If showDlg Then
        Dim dlg As New dlgUg
        With dlg
          .StU = oStU
          .LayoutSave = bLayoutSave
          .objDs = objDs
          .UgKeyDefault = ugKeyDefault
          .UgSaveAs = False
          .LstNcDataCols = lstNcDataCols
          ' Cancelling clears the key, which makes the next check return False without touching
          ' the grid or the settings.
          If .ShowDialog = DialogResult.OK Then ugKeyDefault = .UgKey Else ugKeyDefault = ""
          .Dispose()
        End With
        dlg = Nothing
      End If

      ' After this point the key is non-empty. It is then written back to oStL when it differs
      ' from ugKey or when the dialog was shown, so the next call without the dialog opens the
      ' same layout.
      If ugKeyDefault.Length = 0 Then Return False

      'default grid key
      If ugKey <> ugKeyDefault OrElse showDlg Then oStL(String.Format("DefaultLayout_{0}_{1}_{2}", frmName, fileName, ugKey), Nothing) = ugKeyDefault

      ' Only after a dialog choice is the grid reset to defaults, so properties that the chosen
      ' layout does not store do not carry over from the previous layout.
      If showDlg Then
        'reset 
        ug.ResetLayouts()
        ug.ResetDisplayLayout()
        ug.DisplayLayout.Reset()

        'if objDs changed during dialog, save it
        If objDs.HasChanges Then
          ' AcceptChanges runs before DataSave, so the dataset holds no pending changes once it
          ' has been written.
          objDs.AcceptChanges()
          objDs.DataSave()
        End If
      End If

      ' Keys are placed between single quotes in the filter, so a quote in a key is doubled.
      objDs.Tables("Grid").DefaultView.RowFilter = String.Format("Key = '{0}'", ugKeyDefault.Replace("'", "''"))

      'Tablas de trabajo:
      Dim tblGrid As DataTable = objDs.Tables("Grid").DefaultView.ToTable

      ' Normally there is at most one row per key. If there are more, each one is applied and the
      ' last one wins.
      For Each row_Grid As DataRow In tblGrid.Rows

        bUgRead = True 'OK, set properties
        ' Grid-wide spacing is set on the Override, so it applies to every band that does not
        ' override it itself.
        ug.DisplayLayout.Override.CellSpacing = CInt(row_Grid.Item("CellSpacing"))
        ug.DisplayLayout.Override.RowSpacingAfter = CInt(row_Grid.Item("RowSpacingAfter"))
        ug.DisplayLayout.Override.RowSpacingBefore = CInt(row_Grid.Item("RowSpacingBefore"))

        ' Each Has... flag guards a whole appearance group. When it is False, that group keeps its
        ' current or reset values.
        If CBool(row_Grid.Item("HasAppearance")) Then

          ' A null colour column leaves the current colour as it is, and a colour is only assigned
          ' when its ARGB value differs from the stored integer.
          If Not IsDBNull(row_Grid.Item("Appearance_BackColor")) Then
            If ug.DisplayLayout.Appearance.BackColor.ToArgb <> row_Grid.Item("Appearance_BackColor") Then ug.DisplayLayout.Appearance.BackColor = Color.FromArgb(CInt(row_Grid.Item("Appearance_BackColor")))
          End If
          ' The stored integers are assigned straight to the font and alignment properties, which
          ' depends on implicit Integer-to-enum conversion being allowed.
          ug.DisplayLayout.Appearance.FontData.Bold = CInt(row_Grid.Item("Appearance_DataFont_Bold"))
          ug.DisplayLayout.Appearance.FontData.Italic = CInt(row_Grid.Item("Appearance_DataFont_Italic"))
          ug.DisplayLayout.Appearance.FontData.Name = NZ(row_Grid.Item("Appearance_DataFont_Name"), Nothing)
          ug.DisplayLayout.Appearance.FontData.SizeInPoints = CSng(row_Grid.Item("Appearance_DataFont_SizeInPoints"))
          ug.DisplayLayout.Appearance.FontData.Strikeout = CInt(row_Grid.Item("Appearance_DataFont_Strikeout"))
          ug.DisplayLayout.Appearance.FontData.Underline = CInt(row_Grid.Item("Appearance_DataFont_Underline"))
          If Not IsDBNull(row_Grid.Item("Appearance_ForeColor")) Then
            If ug.DisplayLayout.Appearance.ForeColor.ToArgb <> row_Grid.Item("Appearance_ForeColor") Then ug.DisplayLayout.Appearance.ForeColor = Color.FromArgb(CInt(row_Grid.Item("Appearance_ForeColor")))
          End If
          ug.DisplayLayout.Appearance.TextHAlign = CInt(row_Grid.Item("Appearance_TextHAlign"))
          ug.DisplayLayout.Appearance.TextVAlign = CInt(row_Grid.Item("Appearance_TextVAlign"))

        End If

        ' The same pattern repeats for header, alternate row, row and row selector appearances,
        ' each on the grid-wide Override.
        If CBool(row_Grid.Item("HasHeaderAppearance")) Then

          If Not IsDBNull(row_Grid.Item("HeaderAppearance_BackColor")) Then
            If ug.DisplayLayout.Override.HeaderAppearance.BackColor.ToArgb <> row_Grid.Item("HeaderAppearance_BackColor") Then ug.DisplayLayout.Override.HeaderAppearance.BackColor = Color.FromArgb(CInt(row_Grid.Item("HeaderAppearance_BackColor")))
          End If
          ug.DisplayLayout.Override.HeaderAppearance.FontData.Bold = CInt(row_Grid.Item("HeaderAppearance_DataFont_Bold"))
          ug.DisplayLayout.Override.HeaderAppearance.FontData.Italic = CInt(row_Grid.Item("HeaderAppearance_DataFont_Italic"))
          ug.DisplayLayout.Override.HeaderAppearance.FontData.Name = NZ(row_Grid.Item("HeaderAppearance_DataFont_Name"), Nothing)
          ug.DisplayLayout.Override.HeaderAppearance.FontData.SizeInPoints = CSng(row_Grid.Item("HeaderAppearance_DataFont_SizeInPoints"))
          ug.DisplayLayout.Override.HeaderAppearance.FontData.Strikeout = CInt(row_Grid.Item("HeaderAppearance_DataFont_Strikeout"))
          ug.DisplayLayout.Override.HeaderAppearance.FontData.Underline = CInt(row_Grid.Item("HeaderAppearance_DataFont_Underline"))
          If Not IsDBNull(row_Grid.Item("HeaderAppearance_ForeColor")) Then
            If ug.DisplayLayout.Override.HeaderAppearance.ForeColor.ToArgb <> row_Grid.Item("HeaderAppearance_ForeColor") Then ug.DisplayLayout.Override.HeaderAppearance.ForeColor = Color.FromArgb(CInt(row_Grid.Item("HeaderAppearance_ForeColor")))
          End If
          ug.DisplayLayout.Override.HeaderAppearance.TextHAlign = CInt(row_Grid.Item("HeaderAppearance_TextHAlign"))
          ug.DisplayLayout.Override.HeaderAppearance.TextVAlign = CInt(row_Grid.Item("HeaderAppearance_TextVAlign"))

        End If

        If CBool(row_Grid.Item("HasRowAlternateAppearance")) Then
          If Not IsDBNull(row_Grid.Item("RowAlternateAppearance_BackColor")) Then
            If ug.DisplayLayout.Override.RowAlternateAppearance.BackColor.ToArgb <> row_Grid.Item("RowAlternateAppearance_BackColor") Then ug.DisplayLayout.Override.RowAlternateAppearance.BackColor = Color.FromArgb(CInt(row_Grid.Item("RowAlternateAppearance_BackColor")))
          End If
          ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Bold = CInt(row_Grid.Item("RowAlternateAppearance_DataFont_Bold"))
          ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Italic = CInt(row_Grid.Item("RowAlternateAppearance_DataFont_Italic"))
          ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Name = NZ(row_Grid.Item("RowAlternateAppearance_DataFont_Name"), Nothing)
          ug.DisplayLayout.Override.RowAlternateAppearance.FontData.SizeInPoints = CSng(row_Grid.Item("RowAlternateAppearance_DataFont_SizeInPoints"))
          ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Strikeout = CInt(row_Grid.Item("RowAlternateAppearance_DataFont_Strikeout"))
          ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Underline = CInt(row_Grid.Item("RowAlternateAppearance_DataFont_Underline"))
          If Not IsDBNull(row_Grid.Item("RowAlternateAppearance_ForeColor")) Then
            If ug.DisplayLayout.Override.RowAlternateAppearance.ForeColor.ToArgb <> row_Grid.Item("RowAlternateAppearance_ForeColor") Then ug.DisplayLayout.Override.RowAlternateAppearance.ForeColor = Color.FromArgb(CInt(row_Grid.Item("RowAlternateAppearance_ForeColor")))
          End If
          ug.DisplayLayout.Override.RowAlternateAppearance.TextHAlign = CInt(row_Grid.Item("RowAlternateAppearance_TextHAlign"))
          ug.DisplayLayout.Override.RowAlternateAppearance.TextVAlign = CInt(row_Grid.Item("RowAlternateAppearance_TextVAlign"))
        End If

        'Grid Row Appearence
        If CBool(row_Grid.Item("HasRowAppearance")) Then
          If Not IsDBNull(row_Grid.Item("RowAppearance_BackColor")) Then
            If ug.DisplayLayout.Override.RowAppearance.BackColor.ToArgb <> row_Grid.Item("RowAppearance_BackColor") Then ug.DisplayLayout.Override.RowAppearance.BackColor = Color.FromArgb(CInt(row_Grid.Item("RowAppearance_BackColor")))
          End If
          ug.DisplayLayout.Override.RowAppearance.FontData.Bold = CInt(row_Grid.Item("RowAppearance_DataFont_Bold"))
          ug.DisplayLayout.Override.RowAppearance.FontData.Italic = CInt(row_Grid.Item("RowAppearance_DataFont_Italic"))
          ug.DisplayLayout.Override.RowAppearance.FontData.Name = NZ(row_Grid.Item("RowAppearance_DataFont_Name"), Nothing)
          ug.DisplayLayout.Override.RowAppearance.FontData.SizeInPoints = CSng(row_Grid.Item("RowAppearance_DataFont_SizeInPoints"))
          ug.DisplayLayout.Override.RowAppearance.FontData.Strikeout = CInt(row_Grid.Item("RowAppearance_DataFont_Strikeout"))
          ug.DisplayLayout.Override.RowAppearance.FontData.Underline = CInt(row_Grid.Item("RowAppearance_DataFont_Underline"))
          If Not IsDBNull(row_Grid.Item("RowAppearance_ForeColor")) Then
            If ug.DisplayLayout.Override.RowAppearance.ForeColor.ToArgb <> row_Grid.Item("RowAppearance_ForeColor") Then ug.DisplayLayout.Override.RowAppearance.ForeColor = Color.FromArgb(CInt(row_Grid.Item("RowAppearance_ForeColor")))
          End If
          ug.DisplayLayout.Override.RowAppearance.TextHAlign = CInt(row_Grid.Item("RowAppearance_TextHAlign"))
          ug.DisplayLayout.Override.RowAppearance.TextVAlign = CInt(row_Grid.Item("RowAppearance_TextVAlign"))
        End If

        'Grid Row Selector Appearence
        If CBool(row_Grid.Item("HasRowSelectorAppearance")) Then
          If Not IsDBNull(row_Grid.Item("RowSelectorAppearance_BackColor")) Then
            If ug.DisplayLayout.Override.RowSelectorAppearance.BackColor.ToArgb <> row_Grid.Item("RowSelectorAppearance_BackColor") Then ug.DisplayLayout.Override.RowSelectorAppearance.BackColor = Color.FromArgb(CInt(row_Grid.Item("RowSelectorAppearance_BackColor")))
          End If
          ug.DisplayLayout.Override.RowSelectorAppearance.FontData.Bold = CInt(row_Grid.Item("RowSelectorAppearance_DataFont_Bold"))
          ug.DisplayLayout.Override.RowSelectorAppearance.FontData.Italic = CInt(row_Grid.Item("RowSelectorAppearance_DataFont_Italic"))
          ug.DisplayLayout.Override.RowSelectorAppearance.FontData.Name = NZ(row_Grid.Item("RowSelectorAppearance_DataFont_Name"), Nothing)
          ug.DisplayLayout.Override.RowSelectorAppearance.FontData.SizeInPoints = CSng(row_Grid.Item("RowSelectorAppearance_DataFont_SizeInPoints"))
          ug.DisplayLayout.Override.RowSelectorAppearance.FontData.Strikeout = CInt(row_Grid.Item("RowSelectorAppearance_DataFont_Strikeout"))
          ug.DisplayLayout.Override.RowSelectorAppearance.FontData.Underline = CInt(row_Grid.Item("RowSelectorAppearance_DataFont_Underline"))
          If Not IsDBNull(row_Grid.Item("RowSelectorAppearance_ForeColor")) Then
            If ug.DisplayLayout.Override.RowSelectorAppearance.ForeColor.ToArgb <> row_Grid.Item("RowSelectorAppearance_ForeColor") Then ug.DisplayLayout.Override.RowSelectorAppearance.ForeColor = Color.FromArgb(CInt(row_Grid.Item("RowSelectorAppearance_ForeColor")))
          End If
          ug.DisplayLayout.Override.RowSelectorAppearance.TextHAlign = CInt(row_Grid.Item("RowSelectorAppearance_TextHAlign"))
          ug.DisplayLayout.Override.RowSelectorAppearance.TextVAlign = CInt(row_Grid.Item("RowSelectorAppearance_TextVAlign"))
        End If

        ' The Band filter is set again for each Grid row, but it uses the same key each time, so
        ' every pass returns the same band rows.
        objDs.Tables("Band").DefaultView.RowFilter = String.Format("Key = '{0}'", ugKeyDefault.Replace("'", "''"))
        Dim tblBand As DataTable = objDs.Tables("Band").DefaultView.ToTable
        For Each row_Band As DataRow In tblBand.Rows
          Dim bandName As String = CStr(row_Band.Item("Band"))
          ' Saved bands that the grid no longer has are skipped silently, and so are saved columns
          ' further down.
          If ug.DisplayLayout.Bands.Exists(bandName) Then
            With ug.DisplayLayout.Bands(bandName)
              .Hidden = CBool(row_Band.Item("Hidden"))
              ' RowLayoutStyle and the label settings are stored as integers and converted to the
              ' grid's enums.
              .RowLayoutStyle = CInt(row_Band.Item("RowLayoutStyle"))
              .RowLayoutLabelPosition = CInt(row_Band.Item("RowLayoutLabelPosition"))
              .RowLayoutLabelStyle = CInt(row_Band.Item("RowLayoutLabelStyle"))

              ' In column layout, column swapping is turned off for the whole grid, a Default
              ' label position becomes Top, and labels are forced to appear with the cell data.
              ' These corrections override the stored values.
              If .RowLayoutStyle = RowLayoutStyle.ColumnLayout Then
                'update grid/band
                ug.DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
                If .RowLayoutLabelPosition = LabelPosition.Default Then .RowLayoutLabelPosition = LabelPosition.Top
                If .RowLayoutLabelStyle <> RowLayoutLabelStyle.WithCellData Then .RowLayoutLabelStyle = RowLayoutLabelStyle.WithCellData
              End If

              ' The column filter uses both key and band name, because different bands can have
              ' columns with the same name.
              objDs.Tables("Column").DefaultView.RowFilter = String.Format("Key = '{0}' and Band = '{1}'", ugKeyDefault.Replace("'", "''"), bandName)
              ' Sorting by VisiblePosition sets positions from lowest to highest, so each column
              ' lands at its stored slot instead of being pushed by later assignments. For
              ' example, stored positions 2, 0 and 1 are applied in the order 0, 1, 2.
              objDs.Tables("Column").DefaultView.Sort = "VisiblePosition ASC"
              Dim tblColumn As DataTable = objDs.Tables("Column").DefaultView.ToTable

              For Each row_Column As DataRow In tblColumn.Rows
                Dim colName As String = CStr(row_Column.Item("Name"))
                If .Columns.Exists(colName) Then
                  With .Columns(colName)
                    .Hidden = CBool(row_Column.Item("Hidden"))
                    ' Header.VisiblePosition sets the column order in non-row-layout mode, and
                    ' Width is applied whatever the style.
                    .Header.VisiblePosition = CInt(row_Column.Item("VisiblePosition"))
                    .Width = CInt(row_Column.Item("Width"))

                    ' The band's style is read again after the corrections above, so row-layout
                    ' placement is only restored for bands that ended up in ColumnLayout.
                    If ug.DisplayLayout.Bands.Item(bandName).RowLayoutStyle = RowLayoutStyle.ColumnLayout Then
                      .RowLayoutColumnInfo.LabelPosition = CInt(row_Column.Item("LabelPosition"))
                      .RowLayoutColumnInfo.LabelSpan = CInt(row_Column.Item("LabelSpan"))
                      ' OriginX and OriginY place the cell in the row-layout grid, and SpanX and
                      ' SpanY give how many layout units it covers, so a column with origin 0,0
                      ' and span 2,1 takes the first two units of the top line.
                      .RowLayoutColumnInfo.OriginX = CInt(row_Column.Item("OriginX"))
                      .RowLayoutColumnInfo.OriginY = CInt(row_Column.Item("OriginY"))
                      .RowLayoutColumnInfo.SpanX = CInt(row_Column.Item("SpanX"))
                      .RowLayoutColumnInfo.SpanY = CInt(row_Column.Item("SpanY"))
                      ' The actual cell and label sizes are rebuilt from separate width and height
                      ' columns.
                      .RowLayoutColumnInfo.ActualCellSize = New Size(CInt(row_Column.Item("ActualCellSizeWidth")), CInt(row_Column.Item("ActualCellSizeHeight")))
                      .RowLayoutColumnInfo.ActualLabelSize = New Size(CInt(row_Column.Item("ActualLabelSizeWidth")), CInt(row_Column.Item("ActualLabelSizeHeight")))
                    End If

                    ' Column-level cell and header appearances are read without null checks on
                    ' their colour columns, so both colours must be present whenever the matching
                    ' Has... flag is True.
                    If CBool(row_Column.Item("HasCellAppearance")) Then
                      If .CellAppearance.BackColor.ToArgb <> row_Column.Item("CellAppearance_BackColor") Then .CellAppearance.BackColor = Color.FromArgb(CInt(row_Column.Item("CellAppearance_BackColor")))
                      .CellAppearance.FontData.Bold = CInt(row_Column.Item("CellAppearance_DataFont_Bold"))
                      .CellAppearance.FontData.Italic = CInt(row_Column.Item("CellAppearance_DataFont_Italic"))
                      .CellAppearance.FontData.Name = NZ(row_Column.Item("CellAppearance_DataFont_Name"), Nothing)
                      .CellAppearance.FontData.SizeInPoints = CSng(row_Column.Item("CellAppearance_DataFont_SizeInPoints"))
                      .CellAppearance.FontData.Strikeout = CInt(row_Column.Item("CellAppearance_DataFont_Strikeout"))
                      .CellAppearance.FontData.Underline = CInt(row_Column.Item("CellAppearance_DataFont_Underline"))
                      If .CellAppearance.ForeColor.ToArgb <> row_Column.Item("CellAppearance_ForeColor") Then .CellAppearance.ForeColor = Color.FromArgb(CInt(row_Column.Item("CellAppearance_ForeColor")))
                      .CellAppearance.TextHAlign = CInt(row_Column.Item("CellAppearance_TextHAlign"))
                      .CellAppearance.TextVAlign = CInt(row_Column.Item("CellAppearance_TextVAlign"))
                    End If

                    If CBool(row_Column.Item("HasHeaderAppearance")) Then
                      If .Header.Appearance.BackColor.ToArgb <> row_Column.Item("HeaderAppearance_BackColor") Then .Header.Appearance.BackColor = Color.FromArgb(CInt(row_Column.Item("HeaderAppearance_BackColor")))
                      .Header.Appearance.FontData.Bold = CInt(row_Column.Item("HeaderAppearance_DataFont_Bold"))
                      .Header.Appearance.FontData.Italic = CInt(row_Column.Item("HeaderAppearance_DataFont_Italic"))
                      .Header.Appearance.FontData.Name = NZ(row_Column.Item("HeaderAppearance_DataFont_Name"), Nothing)
                      .Header.Appearance.FontData.SizeInPoints = CSng(row_Column.Item("HeaderAppearance_DataFont_SizeInPoints"))
                      .Header.Appearance.FontData.Strikeout = CInt(row_Column.Item("HeaderAppearance_DataFont_Strikeout"))
                      .Header.Appearance.FontData.Underline = CInt(row_Column.Item("HeaderAppearance_DataFont_Underline"))
                      If .Header.Appearance.ForeColor.ToArgb <> row_Column.Item("HeaderAppearance_ForeColor") Then .Header.Appearance.ForeColor = Color.FromArgb(CInt(row_Column.Item("HeaderAppearance_ForeColor")))
                      .Header.Appearance.TextHAlign = CInt(row_Column.Item("HeaderAppearance_TextHAlign"))
                      .Header.Appearance.TextVAlign = CInt(row_Column.Item("HeaderAppearance_TextVAlign"))
                    End If

                  End With 'column
                End If 'column.exists
              Next 'row_column
            End With 'Band
          End If 'Band.Exists
        Next 'Row_Band


      Next 'Row_Grid

      'hide bands not selected
      For Each b As UltraGridBand In ug.DisplayLayout.Bands
        ' Runs after the saved layout is applied, so any Hidden value stored for a band is
        ' overridden: bands in lstBand are shown and all others are hidden.
        b.Hidden = Not lstBand.Contains(b.Key)
      Next

      'grid load ok
      Return bUgRead

    Catch ex As Exception
      ' Any error in loading, filtering or converting is shown in full, and the method reports
      ' failure. Changes already applied to the grid stay in place.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
      Return False
    End Try

  End Function

#End Region

#End Region

End Class
