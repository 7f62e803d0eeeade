' Restores a saved UltraGrid layout from an XML-backed dataset and applies it to a live grid.
' DefaultLayoutLoad first works out which saved layout key to use: a remembered per-form default,
' the caller's own key, or the user's pick in a dialog. It then reads the Grid, Band and Column
' tables, filtered to that key, and copies their values onto the layout overrides, the bands and
' the columns, in that order. Band visibility is set from the caller's band list both before and
' after the saved rows are applied, so that list has the final say. The return value reports
' whether any Grid row for the chosen key was found.
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports System.Data
Imports System.Drawing

Partial Public Class clsUltraGrid

  ''' <summary>
  ''' Returns True only when at least one Grid row matches the resolved key. It returns False when
  ''' the dialog is cancelled, when no row matches, or when any exception is raised. showDlg decides
  ''' both whether the user picks the key and whether the grid layout is reset first. lstBand holds
  ''' the keys of bands to leave visible, and every other band is hidden.
  ''' </summary>
  Public Shared Function DefaultLayoutLoad( _
      ByVal fileName As String, _
      ByRef ug As UltraGrid, ByVal ugKey As String, _
      ByVal lstBand As Generic.List(Of String), ByVal showDlg As Boolean) As Boolean

    Try
      ' Set only inside the Grid row loop, so it stays False when the filter matches nothing,
      ' which the caller sees as no layout loaded.
      Dim HasDataLoad As Boolean = False
      For Each ugbLoop As Infragistics.Win.UltraWinGrid.UltraGridBand In ug.DisplayLayout.Bands
        ' Bands not named in lstBand are hidden before any saved data is read, so a band that the
        ' saved layout does not mention still ends up with the right visibility.
        ugbLoop.Hidden = Not lstBand.Contains(ugbLoop.Key)
      Next
      ' The layout store is loaded from the file path derived from fileName. DataLoad must run
      ' before any of its tables is read below.
      Dim objDs As New clsDsUg
      Dim strFileUg As String = clsGlobal.GetFileUg(fileName)
      objDs.XmlFile = strFileUg
      objDs.DataLoad()
      Dim strFormName As String = ""
      ' FindForm returns Nothing when the grid is not sited on a form. Reading Name then throws,
      ' the message is shown, and strFormName stays empty instead of the whole load being
      ' abandoned.
      Try
        strFormName = ug.FindForm.Name

      Catch ex As Exception
        MsgBox(ex.Message)
      End Try
      If strFormName Is Nothing Then strFormName = ""
      ' The remembered default is stored under a composite name. For example, form "frmMain", file
      ' "Orders" and ugKey "ug1" give "DefaultLayout_frmMain_Orders_ug1". ugKey is passed as the
      ' second argument of this read.
      Dim UgKeyDefault As String = StL(String.Format("DefaultLayout_{0}_{1}_{2}", strFormName, fileName, ugKey), ugKey)
      ' Rows.Find searches by the Grid table's primary key and throws if none is defined, which
      ' lands in the outer Catch. A remembered key with no matching Grid row falls back to the
      ' caller's own key.
      If objDs.Tables("Grid").Rows.Find(UgKeyDefault) Is Nothing Then
        UgKeyDefault = ugKey
      End If
      If showDlg Then
        Dim dlg As New dlgUg
        ' The dialog is handed the same dataset instance, so edits made in it show up in objDs and
        ' can be saved below.
        dlg.objDs = objDs
        dlg.UgKeyDefault = UgKeyDefault
        dlg.UgSaveAs = False
        If dlg.ShowDialog = DialogResult.OK Then
          UgKeyDefault = dlg.UgKey
        Else
          ' Cancelling clears the key, so the check that follows returns False without touching
          ' the grid.
          UgKeyDefault = ""
        End If
        dlg.Dispose()
        dlg = Nothing
      End If

      If UgKeyDefault.Length = 0 Then Return False
      ' The choice is written back when the dialog was shown or when it differs from ugKey.
      If showDlg OrElse ugKey <> UgKeyDefault Then
        StL(String.Format("DefaultLayout_{0}_{1}_{2}", strFormName, fileName, ugKey)) = UgKeyDefault
      End If

      'sacrificed to ensure current setting work
      '11/27/17 user reported sub Band stopped working. A multi tier lay out
      'turned out that re select key erased the tree previously created
      'the work around is to skip re select if nothing has changed
      If showDlg Then
        ' Only on the dialog path does the grid start again from defaults. Otherwise the saved
        ' values are laid over whatever layout the grid already has.
        ug.ResetLayouts()
        ug.ResetDisplayLayout()
        ug.DisplayLayout.Reset()
        ' Changes made through the dialog are accepted and written back to the XML file before the
        ' layout is read, so the file and the grid agree.
        If objDs.HasChanges Then
          objDs.AcceptChanges()
          objDs.DataSave()
        End If
      End If

      ' Single quotes in the key are doubled for the RowFilter expression, so O'Neil becomes Key =
      ' 'O''Neil'. The filter is set on the table's shared DefaultView and stays in place after
      ' the method returns.
      objDs.Tables("Grid").DefaultView.RowFilter = String.Format("Key = '{0}'", UgKeyDefault.Replace("'", "''"))
      ' ToTable copies only the filtered rows, so the loop below works on a snapshot that later
      ' filter changes to the view cannot alter.
      Dim dtGrid As DataTable = objDs.Tables("Grid").DefaultView.ToTable
      For Each rowGrid As DataRow In dtGrid.Rows
        HasDataLoad = True
        ' Values are read from the row as Object and converted at run time to each property's
        ' type.
        ug.DisplayLayout.Override.CellSpacing = rowGrid("CellSpacing")
        ug.DisplayLayout.Override.RowSpacingAfter = rowGrid("RowSpacingAfter")
        ug.DisplayLayout.Override.RowSpacingBefore = rowGrid("RowSpacingBefore")

        ' Each appearance block runs only when its Has flag is set, so a layout saved without that
        ' appearance leaves the grid's current one untouched.
        If CBool(rowGrid("HasAppearance")) Then
          ' A null stored colour means no colour was saved. Comparing with the current ARGB value
          ' skips assigning a colour that is already in effect. For example, a stored -16777216
          ' equals Color.Black.ToArgb, so nothing is written for a black background.
          If Not IsDBNull(rowGrid("Appearance_BackColor")) Then
            Dim clr As Color = ug.DisplayLayout.Appearance.BackColor
            If clr.ToArgb <> rowGrid("Appearance_BackColor") Then
              ' Color.FromArgb rebuilds the colour from the stored signed 32-bit ARGB integer.
              ug.DisplayLayout.Appearance.BackColor = Color.FromArgb(rowGrid("Appearance_BackColor"))
            End If
          End If
          ug.DisplayLayout.Appearance.FontData.Bold = rowGrid("Appearance_DataFont_Bold")
          ug.DisplayLayout.Appearance.FontData.Italic = rowGrid("Appearance_DataFont_Italic")
          ug.DisplayLayout.Appearance.FontData.Name = NZ(rowGrid("Appearance_DataFont_Name"))
          ug.DisplayLayout.Appearance.FontData.SizeInPoints = rowGrid("Appearance_DataFont_SizeInPoints")
          ug.DisplayLayout.Appearance.FontData.Strikeout = rowGrid("Appearance_DataFont_Strikeout")
          ug.DisplayLayout.Appearance.FontData.Underline = rowGrid("Appearance_DataFont_Underline")
          If Not IsDBNull(rowGrid("Appearance_ForeColor")) Then
            Dim clr As Color = ug.DisplayLayout.Appearance.ForeColor
            If clr.ToArgb <> rowGrid("Appearance_ForeColor") Then
              ug.DisplayLayout.Appearance.ForeColor = Color.FromArgb(rowGrid("Appearance_ForeColor"))
            End If
          End If
          ug.DisplayLayout.Appearance.TextHAlign = rowGrid("Appearance_TextHAlign")
          ug.DisplayLayout.Appearance.TextVAlign = rowGrid("Appearance_TextVAlign")
        End If

        ' The header, alternate row, row and row selector blocks below repeat the same pattern
        ' against the layout-wide Override. Their settings therefore reach every band rather than
        ' a single one.
        If CBool(rowGrid("HasHeaderAppearance")) Then
          If Not IsDBNull(rowGrid("HeaderAppearance_BackColor")) Then
            Dim clr As Color = ug.DisplayLayout.Override.HeaderAppearance.BackColor
            If clr.ToArgb <> rowGrid("HeaderAppearance_BackColor") Then
              ug.DisplayLayout.Override.HeaderAppearance.BackColor = Color.FromArgb(rowGrid("HeaderAppearance_BackColor"))
            End If
          End If
          ug.DisplayLayout.Override.HeaderAppearance.FontData.Bold = rowGrid("HeaderAppearance_DataFont_Bold")
          ug.DisplayLayout.Override.HeaderAppearance.FontData.Italic = rowGrid("HeaderAppearance_DataFont_Italic")
          ug.DisplayLayout.Override.HeaderAppearance.FontData.Name = NZ(rowGrid("HeaderAppearance_DataFont_Name"))
          ug.DisplayLayout.Override.HeaderAppearance.FontData.SizeInPoints = rowGrid("HeaderAppearance_DataFont_SizeInPoints")
          ug.DisplayLayout.Override.HeaderAppearance.FontData.Strikeout = rowGrid("HeaderAppearance_DataFont_Strikeout")
          ug.DisplayLayout.Override.HeaderAppearance.FontData.Underline = rowGrid("HeaderAppearance_DataFont_Underline")
          If Not IsDBNull(rowGrid("HeaderAppearance_ForeColor")) Then
            Dim clr As Color = ug.DisplayLayout.Override.HeaderAppearance.ForeColor
            If clr.ToArgb <> rowGrid("HeaderAppearance_ForeColor") Then
              ug.DisplayLayout.Override.HeaderAppearance.ForeColor = Color.FromArgb(rowGrid("HeaderAppearance_ForeColor"))
            End If
          End If
          ug.DisplayLayout.Override.HeaderAppearance.TextHAlign = rowGrid("HeaderAppearance_TextHAlign")
          ug.DisplayLayout.Override.HeaderAppearance.TextVAlign = rowGrid("HeaderAppearance_TextVAlign")

        End If


        If CBool(rowGrid("HasRowAlternateAppearance")) Then
          If Not IsDBNull(rowGrid("RowAlternateAppearance_BackColor")) Then
            Dim clr As Color = ug.DisplayLayout.Override.RowAlternateAppearance.BackColor
            If clr.ToArgb <> rowGrid("RowAlternateAppearance_BackColor") Then
              ug.DisplayLayout.Override.RowAlternateAppearance.BackColor = Color.FromArgb(rowGrid("RowAlternateAppearance_BackColor"))
            End If
          End If
          ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Bold = rowGrid("RowAlternateAppearance_DataFont_Bold")
          ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Italic = rowGrid("RowAlternateAppearance_DataFont_Italic")
          ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Name = NZ(rowGrid("RowAlternateAppearance_DataFont_Name"))
          ug.DisplayLayout.Override.RowAlternateAppearance.FontData.SizeInPoints = rowGrid("RowAlternateAppearance_DataFont_SizeInPoints")
          ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Strikeout = rowGrid("RowAlternateAppearance_DataFont_Strikeout")
          ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Underline = rowGrid("RowAlternateAppearance_DataFont_Underline")
          If Not IsDBNull(rowGrid("RowAlternateAppearance_ForeColor")) Then
            Dim clr As Color = ug.DisplayLayout.Override.RowAlternateAppearance.ForeColor
            If clr.ToArgb <> rowGrid("RowAlternateAppearance_ForeColor") Then
              ug.DisplayLayout.Override.RowAlternateAppearance.ForeColor = Color.FromArgb(rowGrid("RowAlternateAppearance_ForeColor"))
            End If
          End If
          ug.DisplayLayout.Override.RowAlternateAppearance.TextHAlign = rowGrid("RowAlternateAppearance_TextHAlign")
          ug.DisplayLayout.Override.RowAlternateAppearance.TextVAlign = rowGrid("RowAlternateAppearance_TextVAlign")
        End If

        If CBool(rowGrid("HasRowAppearance")) Then
          If Not IsDBNull(rowGrid("RowAppearance_BackColor")) Then
            Dim clr As Color = ug.DisplayLayout.Override.RowAppearance.BackColor
            If clr.ToArgb <> rowGrid("RowAppearance_BackColor") Then
              ug.DisplayLayout.Override.RowAppearance.BackColor = Color.FromArgb(rowGrid("RowAppearance_BackColor"))
            End If
          End If
          ug.DisplayLayout.Override.RowAppearance.FontData.Bold = rowGrid("RowAppearance_DataFont_Bold")
          ug.DisplayLayout.Override.RowAppearance.FontData.Italic = rowGrid("RowAppearance_DataFont_Italic")
          ug.DisplayLayout.Override.RowAppearance.FontData.Name = NZ(rowGrid("RowAppearance_DataFont_Name"))
          ug.DisplayLayout.Override.RowAppearance.FontData.SizeInPoints = rowGrid("RowAppearance_DataFont_SizeInPoints")
          ug.DisplayLayout.Override.RowAppearance.FontData.Strikeout = rowGrid("RowAppearance_DataFont_Strikeout")
          ug.DisplayLayout.Override.RowAppearance.FontData.Underline = rowGrid("RowAppearance_DataFont_Underline")
          If Not IsDBNull(rowGrid("RowAppearance_ForeColor")) Then
            Dim clr As Color = ug.DisplayLayout.Override.RowAppearance.ForeColor
            If clr.ToArgb <> rowGrid("RowAppearance_ForeColor") Then
              ug.DisplayLayout.Override.RowAppearance.ForeColor = Color.FromArgb(rowGrid("RowAppearance_ForeColor"))
            End If
          End If
          ug.DisplayLayout.Override.RowAppearance.TextHAlign = rowGrid("RowAppearance_TextHAlign")
          ug.DisplayLayout.Override.RowAppearance.TextVAlign = rowGrid("RowAppearance_TextVAlign")
        End If

        If CBool(rowGrid("HasRowSelectorAppearance")) Then
          If Not IsDBNull(rowGrid("RowSelectorAppearance_BackColor")) Then
            Dim clr As Color = ug.DisplayLayout.Override.RowSelectorAppearance.BackColor
            If clr.ToArgb <> rowGrid("RowSelectorAppearance_BackColor") Then
              ug.DisplayLayout.Override.RowSelectorAppearance.BackColor = Color.FromArgb(rowGrid("RowSelectorAppearance_BackColor"))
            End If
          End If
          ug.DisplayLayout.Override.RowSelectorAppearance.FontData.Bold = rowGrid("RowSelectorAppearance_DataFont_Bold")
          ug.DisplayLayout.Override.RowSelectorAppearance.FontData.Italic = rowGrid("RowSelectorAppearance_DataFont_Italic")
          ug.DisplayLayout.Override.RowSelectorAppearance.FontData.Name = NZ(rowGrid("RowSelectorAppearance_DataFont_Name"))
          ug.DisplayLayout.Override.RowSelectorAppearance.FontData.SizeInPoints = rowGrid("RowSelectorAppearance_DataFont_SizeInPoints")
          ug.DisplayLayout.Override.RowSelectorAppearance.FontData.Strikeout = rowGrid("RowSelectorAppearance_DataFont_Strikeout")
          ug.DisplayLayout.Override.RowSelectorAppearance.FontData.Underline = rowGrid("RowSelectorAppearance_DataFont_Underline")
          If Not IsDBNull(rowGrid("RowSelectorAppearance_ForeColor")) Then
            Dim clr As Color = ug.DisplayLayout.Override.RowSelectorAppearance.ForeColor
            If clr.ToArgb <> rowGrid("RowSelectorAppearance_ForeColor") Then
              ug.DisplayLayout.Override.RowSelectorAppearance.ForeColor = Color.FromArgb(rowGrid("RowSelectorAppearance_ForeColor"))
            End If
          End If
          ug.DisplayLayout.Override.RowSelectorAppearance.TextHAlign = rowGrid("RowSelectorAppearance_TextHAlign")
          ug.DisplayLayout.Override.RowSelectorAppearance.TextVAlign = rowGrid("RowSelectorAppearance_TextVAlign")
        End If


        ' Band rows are filtered to the same key, escaped the same way, and applied once for each
        ' matching Grid row.
        objDs.Tables("Band").DefaultView.RowFilter = String.Format("Key = '{0}'", UgKeyDefault.Replace("'", "''"))
        Dim dtBand As DataTable = objDs.Tables("Band").DefaultView.ToTable
        For Each rowBand As DataRow In dtBand.Rows
          Dim strBand As String = rowBand("Band")
          ' Saved bands that no longer exist in the grid are skipped instead of raising an error.
          If ug.DisplayLayout.Bands.Exists(strBand) Then
            Dim ugbLoop As UltraGridBand = ug.DisplayLayout.Bands(strBand)
            ' This saved Hidden value does not last. The loop after the Grid rows resets every
            ' band's visibility from lstBand.
            ugbLoop.Hidden = CBool(rowBand("Hidden"))
            ' CInt turns the stored numbers into the enum values. RowLayoutLabelPosition is
            ' assigned without a conversion and relies on run-time conversion.
            ugbLoop.RowLayoutStyle = CInt(rowBand("RowLayoutStyle"))
            ugbLoop.RowLayoutLabelPosition = rowBand("RowLayoutLabelPosition")
            ugbLoop.RowLayoutLabelStyle = CInt(rowBand("RowLayoutLabelStyle"))
            ' In column layout mode, labels are forced to sit with the cell data, and a default
            ' label position becomes Top. Column swapping is turned off on the layout-wide
            ' Override, so it applies to all bands, not just this one.
            If ugbLoop.RowLayoutStyle = RowLayoutStyle.ColumnLayout Then
              ug.DisplayLayout.Override.AllowColSwapping = AllowColSwapping.NotAllowed
              If ugbLoop.RowLayoutLabelPosition = LabelPosition.Default Then ugbLoop.RowLayoutLabelPosition = LabelPosition.Top
              If ugbLoop.RowLayoutLabelStyle <> RowLayoutLabelStyle.WithCellData Then
                ugbLoop.RowLayoutLabelStyle = RowLayoutLabelStyle.WithCellData
              End If
            End If

            ' The Column view is filtered again for each band. The key and the band name are both
            ' quote-escaped as above.
            objDs.Tables("Column").DefaultView.RowFilter = String.Format("Key = '{0}' and Band = '{1}'", UgKeyDefault.Replace("'", "''"), strBand.Replace("'", "''"))
            ' Sorting by VisiblePosition assigns header positions in ascending order, so each
            ' column is placed after the ones already positioned.
            objDs.Tables("Column").DefaultView.Sort = "VisiblePosition ASC"
            Dim dtColumn As DataTable = objDs.Tables("Column").DefaultView.ToTable
            For Each rowColumn As DataRow In dtColumn.Rows
              Dim strColumn As String = rowColumn("Name")
              ' Columns named in the saved layout but absent from the band are skipped.
              If ugbLoop.Columns.Exists(strColumn) Then
                Dim ugcLoop As UltraGridColumn = ugbLoop.Columns(strColumn)
                ugcLoop.Hidden = CBool(rowColumn("Hidden"))
                ugcLoop.Header.VisiblePosition = CInt(rowColumn("VisiblePosition"))
                ugcLoop.Width = rowColumn("Width")

                ' Cell placement within the row layout is restored only for ColumnLayout bands.
                ' Other styles rely on VisiblePosition and Width alone.
                If ugbLoop.RowLayoutStyle = RowLayoutStyle.ColumnLayout Then
                  ugcLoop.RowLayoutColumnInfo.LabelPosition = rowColumn("LabelPosition")
                  ugcLoop.RowLayoutColumnInfo.LabelSpan = CInt(rowColumn("LabelSpan"))
                  ugcLoop.RowLayoutColumnInfo.OriginX = CInt(rowColumn("OriginX"))
                  ugcLoop.RowLayoutColumnInfo.OriginY = CInt(rowColumn("OriginY"))
                  ugcLoop.RowLayoutColumnInfo.SpanX = CInt(rowColumn("SpanX"))
                  ugcLoop.RowLayoutColumnInfo.SpanY = CInt(rowColumn("SpanY"))
                  ' The actual cell and label sizes are rebuilt from width and height values
                  ' stored in separate columns.
                  ugcLoop.RowLayoutColumnInfo.ActualCellSize = New Size(rowColumn("ActualCellSizeWidth"), rowColumn("ActualCellSizeHeight"))
                  ugcLoop.RowLayoutColumnInfo.ActualLabelSize = New Size(rowColumn("ActualLabelSizeWidth"), rowColumn("ActualLabelSizeHeight"))
                End If

                ' Cell appearance is set on this column alone, using the same
                ' compare-before-assign rule for colours as the grid-level blocks.
                If CBool(rowColumn("HasCellAppearance")) Then
                  Dim clr As Color = ugcLoop.CellAppearance.BackColor
                  If clr.ToArgb <> rowColumn("CellAppearance_BackColor") Then
                    ugcLoop.CellAppearance.BackColor = Color.FromArgb(rowColumn("CellAppearance_BackColor"))
                  End If
                  ugcLoop.CellAppearance.FontData.Bold = rowColumn("CellAppearance_DataFont_Bold")
                  ugcLoop.CellAppearance.FontData.Italic = rowColumn("CellAppearance_DataFont_Italic")
                  ugcLoop.CellAppearance.FontData.Name = NZ(rowColumn("CellAppearance_DataFont_Name"))
                  ugcLoop.CellAppearance.FontData.SizeInPoints = rowColumn("CellAppearance_DataFont_SizeInPoints")
                  ugcLoop.CellAppearance.FontData.Strikeout = rowColumn("CellAppearance_DataFont_Strikeout")
                  ugcLoop.CellAppearance.FontData.Underline = rowColumn("CellAppearance_DataFont_Underline")
                  ' clr is reused for the fore colour comparison after the back colour has been
                  ' handled.
                  clr = ugcLoop.CellAppearance.ForeColor
                  If clr.ToArgb <> rowColumn("CellAppearance_ForeColor") Then
                    ugcLoop.CellAppearance.ForeColor = Color.FromArgb(rowColumn("CellAppearance_ForeColor"))
                  End If
                  ugcLoop.CellAppearance.TextHAlign = rowColumn("CellAppearance_TextHAlign")
                  ugcLoop.CellAppearance.TextVAlign = rowColumn("CellAppearance_TextVAlign")
                End If

                ' Column header appearance is set for each column, separately from the layout-wide
                ' HeaderAppearance applied earlier.
                If CBool(rowColumn("HasHeaderAppearance")) Then
                  Dim clr As Color = ugcLoop.Header.Appearance.BackColor
                  If clr.ToArgb <> rowColumn("HeaderAppearance_BackColor") Then
                    ugcLoop.Header.Appearance.BackColor = Color.FromArgb(rowColumn("HeaderAppearance_BackColor"))
                  End If
                  ugcLoop.Header.Appearance.FontData.Bold = rowColumn("HeaderAppearance_DataFont_Bold")
                  ugcLoop.Header.Appearance.FontData.Italic = rowColumn("HeaderAppearance_DataFont_Italic")
                  ugcLoop.Header.Appearance.FontData.Name = NZ(rowColumn("HeaderAppearance_DataFont_Name"))
                  ugcLoop.Header.Appearance.FontData.SizeInPoints = rowColumn("HeaderAppearance_DataFont_SizeInPoints")
                  ugcLoop.Header.Appearance.FontData.Strikeout = rowColumn("HeaderAppearance_DataFont_Strikeout")
                  ugcLoop.Header.Appearance.FontData.Underline = rowColumn("HeaderAppearance_DataFont_Underline")
                  clr = ugcLoop.Header.Appearance.ForeColor
                  If clr.ToArgb <> rowColumn("HeaderAppearance_ForeColor") Then
                    ugcLoop.Header.Appearance.ForeColor = Color.FromArgb(rowColumn("HeaderAppearance_ForeColor"))
                  End If
                  ugcLoop.Header.Appearance.TextHAlign = rowColumn("HeaderAppearance_TextHAlign")
                  ugcLoop.Header.Appearance.TextVAlign = rowColumn("HeaderAppearance_TextVAlign")
                End If

              End If

            Next

          End If

        Next

      Next
      ' Applies the lstBand visibility again after the saved Hidden values, so the caller's band
      ' list wins over what the layout stored.
      For Each ugbLoop As Infragistics.Win.UltraWinGrid.UltraGridBand In ug.DisplayLayout.Bands
        ugbLoop.Hidden = Not lstBand.Contains(ugbLoop.Key)
      Next
      ' True once any Grid row matched, even if none of its bands or columns existed in the grid.
      Return HasDataLoad

    Catch ex As Exception
      ' Any failure shows the full exception text and returns False. Settings applied before the
      ' failure stay on the grid.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
      Return False
    End Try
  End Function

End Class
