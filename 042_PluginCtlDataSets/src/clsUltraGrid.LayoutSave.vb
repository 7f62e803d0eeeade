' Saves the current look of an Infragistics UltraGrid as a named layout in a data set that is read
' from, and written back to, a file derived from fileName. It loads the stored layouts, proposes
' the name last used for this form, file and grid, and lets the user confirm or change it in a
' dialog. It then replaces that name's Grid row and adds Band and Column rows for the listed bands
' before saving. The remembered name is kept through StL, keyed by form, file and grid key.
' Appearance values are captured only where the grid reports one as set, and row-layout geometry
' only for bands in ColumnLayout style.
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinToolbars

Partial Public Class clsUltraGrid

    ''' <summary>
    ''' Shared entry point; ug is never reassigned here, so ByRef has no effect on the caller.
    ''' lstBand decides which bands are written, and ugKey is both the fallback layout name and part
    ''' of the remembered-default key.
    ''' </summary>
    Public Shared Sub DefaultLayoutSave(fileName As String,
                                        ByRef ug As UltraGrid,
                                        ugKey As String,
                                        lstBand As List(Of String))

        Try
            ' Loading the existing store first means other saved layouts survive; only the chosen
            ' name's Grid row is replaced.
            Dim dsUg As New clsDsUg

            dsUg.XmlFile = GetFileUg(fileName)
            dsUg.DataLoad()

            ' Used only to build the remembered-default key, so the same grid key on different
            ' forms keeps separate defaults.
            Dim frm As String = ug.FindForm.Name
            If frm Is Nothing Then
                frm = ""
            End If
            Dim ugKeyTmp As String
            ' StL is read with ugKey as the fallback. Example: form "frmOrders", fileName
            ' "Orders", ugKey "Main" read "DefaultLayout_frmOrders_Orders_Main" and yield "Main"
            ' when nothing is remembered.
            ugKeyTmp = CType(StL($"DefaultLayout_{frm}_{fileName}_{ugKey}", ugKey), String)

            ' If the remembered name no longer has a Grid row, for example because it was removed
            ' from the store, the proposal falls back to ugKey. Rows.Find relies on the Grid table
            ' having Key as its primary key.
            If dsUg.Tables("Grid").Rows.Find(ugKeyTmp) Is Nothing Then
                ugKeyTmp = ugKey
            End If

            ' The dialog receives the whole data set and the proposed name; with UgSaveAs set, it
            ' is used to pick or type the name to save under.
            Dim dlg As New dlgUg
            dlg.objDs = dsUg
            dlg.UgKeyDefault = ugKeyTmp
            dlg.UgSaveAs = True
            ' Cancelling turns the name into an empty string, which the check below treats as "do
            ' not save".
            If dlg.ShowDialog = DialogResult.OK Then
                ugKeyTmp = dlg.UgKey
            Else
                ugKeyTmp = ""
            End If
            ' A form shown with ShowDialog is not disposed when it closes, so it is released
            ' explicitly once UgKey has been read.
            dlg.Dispose()
            dlg = Nothing

            ' Returning here leaves the store and the remembered default untouched, so a cancelled
            ' save changes nothing.
            If ugKeyTmp.Length = 0 Then
                Return
            End If
            ' The chosen name is written as the remembered default; saving under ugKey resets it.
            StL($"DefaultLayout_{frm}_{fileName}_{ugKey}", Nothing) = ugKeyTmp

            Dim dtg As DataTable = dsUg.Tables("Grid")
            Dim dtb As DataTable = dsUg.Tables("Band")
            Dim dtc As DataTable = dsUg.Tables("Column")
            Dim drwg, drwb, drwc As DataRow

            ' An existing layout with the same name is removed so that the row built below
            ' replaces it rather than clashing on the primary key.
            drwg = dtg.Rows.Find(ugKeyTmp)
            If Not drwg Is Nothing Then
                drwg.Delete()
            End If

            ' Commits the deletion so the old row is gone from the table before the new row with
            ' the same Key is added.
            dsUg.AcceptChanges()

            drwg = dtg.NewRow
            drwg("Key") = ugKeyTmp
            ' Spacing values are stored for every layout, whether or not any appearance is set.
            drwg("CellSpacing") = ug.DisplayLayout.Override.CellSpacing
            drwg("RowSpacingAfter") = ug.DisplayLayout.Override.RowSpacingAfter
            drwg("RowSpacingBefore") = ug.DisplayLayout.Override.RowSpacingBefore

            ' The Has flag records whether a grid-level appearance exists. When it is False, the
            ' Appearance_ columns stay at their column defaults, so the flag tells apart "not set"
            ' from stored values.
            drwg("HasAppearance") = ug.DisplayLayout.HasAppearance
            If ug.DisplayLayout.HasAppearance Then
                ' Colors are stored as ARGB integers. Example: an opaque pure red gives ToArgb =
                ' -65536, which Color.FromArgb turns back into the same color.
                drwg("Appearance_BackColor") = ug.DisplayLayout.Appearance.BackColor.ToArgb
                drwg("Appearance_DataFont_Bold") = ug.DisplayLayout.Appearance.FontData.Bold
                drwg("Appearance_DataFont_Italic") = ug.DisplayLayout.Appearance.FontData.Italic
                drwg("Appearance_DataFont_Name") = ug.DisplayLayout.Appearance.FontData.Name
                drwg("Appearance_DataFont_SizeInPoints") = ug.DisplayLayout.Appearance.FontData.SizeInPoints
                drwg("Appearance_DataFont_Strikeout") = ug.DisplayLayout.Appearance.FontData.Strikeout
                drwg("Appearance_DataFont_Underline") = ug.DisplayLayout.Appearance.FontData.Underline
                drwg("Appearance_ForeColor") = ug.DisplayLayout.Appearance.ForeColor.ToArgb
                drwg("Appearance_TextHAlign") = ug.DisplayLayout.Appearance.TextHAlign
                drwg("Appearance_TextVAlign") = ug.DisplayLayout.Appearance.TextVAlign
            End If

            ' Header, alternate-row, row and row-selector appearances follow the same pattern: a
            ' Has flag, then ten values under a matching column prefix, filled only when the flag
            ' is True.
            drwg("HasHeaderAppearance") = ug.DisplayLayout.Override.HasHeaderAppearance
            If ug.DisplayLayout.Override.HasHeaderAppearance Then
                drwg("HeaderAppearance_BackColor") = ug.DisplayLayout.Override.HeaderAppearance.BackColor.ToArgb
                drwg("HeaderAppearance_DataFont_Bold") = ug.DisplayLayout.Override.HeaderAppearance.FontData.Bold
                drwg("HeaderAppearance_DataFont_Italic") = ug.DisplayLayout.Override.HeaderAppearance.FontData.Italic
                drwg("HeaderAppearance_DataFont_Name") = ug.DisplayLayout.Override.HeaderAppearance.FontData.Name
                drwg("HeaderAppearance_DataFont_SizeInPoints") = ug.DisplayLayout.Override.HeaderAppearance.FontData.SizeInPoints
                drwg("HeaderAppearance_DataFont_Strikeout") = ug.DisplayLayout.Override.HeaderAppearance.FontData.Strikeout
                drwg("HeaderAppearance_DataFont_Underline") = ug.DisplayLayout.Override.HeaderAppearance.FontData.Underline
                drwg("HeaderAppearance_ForeColor") = ug.DisplayLayout.Override.HeaderAppearance.ForeColor.ToArgb
                drwg("HeaderAppearance_TextHAlign") = ug.DisplayLayout.Override.HeaderAppearance.TextHAlign
                drwg("HeaderAppearance_TextVAlign") = ug.DisplayLayout.Override.HeaderAppearance.TextVAlign
            End If

            drwg("HasRowAlternateAppearance") = ug.DisplayLayout.Override.HasRowAlternateAppearance
            If ug.DisplayLayout.Override.HasRowAlternateAppearance Then
                drwg("RowAlternateAppearance_BackColor") = ug.DisplayLayout.Override.RowAlternateAppearance.BackColor.ToArgb
                drwg("RowAlternateAppearance_DataFont_Bold") = ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Bold
                drwg("RowAlternateAppearance_DataFont_Italic") = ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Italic
                drwg("RowAlternateAppearance_DataFont_Name") = ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Name
                drwg("RowAlternateAppearance_DataFont_SizeInPoints") = ug.DisplayLayout.Override.RowAlternateAppearance.FontData.SizeInPoints
                drwg("RowAlternateAppearance_DataFont_Strikeout") = ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Strikeout
                drwg("RowAlternateAppearance_DataFont_Underline") = ug.DisplayLayout.Override.RowAlternateAppearance.FontData.Underline
                drwg("RowAlternateAppearance_ForeColor") = ug.DisplayLayout.Override.RowAlternateAppearance.ForeColor.ToArgb
                drwg("RowAlternateAppearance_TextHAlign") = ug.DisplayLayout.Override.RowAlternateAppearance.TextHAlign
                drwg("RowAlternateAppearance_TextVAlign") = ug.DisplayLayout.Override.RowAlternateAppearance.TextVAlign
            End If

            drwg("HasRowAppearance") = ug.DisplayLayout.Override.HasRowAppearance
            If ug.DisplayLayout.Override.HasRowAppearance Then
                drwg("RowAppearance_BackColor") = ug.DisplayLayout.Override.RowAppearance.BackColor.ToArgb
                drwg("RowAppearance_DataFont_Bold") = ug.DisplayLayout.Override.RowAppearance.FontData.Bold
                drwg("RowAppearance_DataFont_Italic") = ug.DisplayLayout.Override.RowAppearance.FontData.Italic
                drwg("RowAppearance_DataFont_Name") = ug.DisplayLayout.Override.RowAppearance.FontData.Name
                drwg("RowAppearance_DataFont_SizeInPoints") = ug.DisplayLayout.Override.RowAppearance.FontData.SizeInPoints
                drwg("RowAppearance_DataFont_Strikeout") = ug.DisplayLayout.Override.RowAppearance.FontData.Strikeout
                drwg("RowAppearance_DataFont_Underline") = ug.DisplayLayout.Override.RowAppearance.FontData.Underline
                drwg("RowAppearance_ForeColor") = ug.DisplayLayout.Override.RowAppearance.ForeColor.ToArgb
                drwg("RowAppearance_TextHAlign") = ug.DisplayLayout.Override.RowAppearance.TextHAlign
                drwg("RowAppearance_TextVAlign") = ug.DisplayLayout.Override.RowAppearance.TextVAlign
            End If

            drwg("HasRowSelectorAppearance") = ug.DisplayLayout.Override.HasRowSelectorAppearance
            If ug.DisplayLayout.Override.HasRowSelectorAppearance Then
                drwg("RowSelectorAppearance_BackColor") = ug.DisplayLayout.Override.RowSelectorAppearance.BackColor.ToArgb
                drwg("RowSelectorAppearance_DataFont_Bold") = ug.DisplayLayout.Override.RowSelectorAppearance.FontData.Bold
                drwg("RowSelectorAppearance_DataFont_Italic") = ug.DisplayLayout.Override.RowSelectorAppearance.FontData.Italic
                drwg("RowSelectorAppearance_DataFont_Name") = ug.DisplayLayout.Override.RowSelectorAppearance.FontData.Name
                drwg("RowSelectorAppearance_DataFont_SizeInPoints") = ug.DisplayLayout.Override.RowSelectorAppearance.FontData.SizeInPoints
                drwg("RowSelectorAppearance_DataFont_Strikeout") = ug.DisplayLayout.Override.RowSelectorAppearance.FontData.Strikeout
                drwg("RowSelectorAppearance_DataFont_Underline") = ug.DisplayLayout.Override.RowSelectorAppearance.FontData.Underline
                drwg("RowSelectorAppearance_ForeColor") = ug.DisplayLayout.Override.RowSelectorAppearance.ForeColor.ToArgb
                drwg("RowSelectorAppearance_TextHAlign") = ug.DisplayLayout.Override.RowSelectorAppearance.TextHAlign
                drwg("RowSelectorAppearance_TextVAlign") = ug.DisplayLayout.Override.RowSelectorAppearance.TextVAlign
            End If

            ' The Grid row is committed on its own before the band loop, so it stays in the table
            ' even if a later band or column step throws.
            dtg.Rows.Add(drwg)
            dtg.AcceptChanges()

            ' Only bands whose Key is in lstBand get Band and Column rows; other bands are absent
            ' from the saved layout. A Nothing lstBand throws here and ends up in the Catch.
            For Each bnd As Infragistics.Win.UltraWinGrid.UltraGridBand In ug.DisplayLayout.Bands

                If lstBand.Contains(bnd.Key) Then

                    drwb = dtb.NewRow
                    ' Band and Column rows carry the layout name in Key, which ties them to the
                    ' Grid row written above.
                    drwb("Key") = ugKeyTmp
                    drwb("Band") = bnd.Key
                    ' Bands are always saved as visible, whatever their current state.
                    drwb("Hidden") = False
                    drwb("RowLayoutStyle") = bnd.RowLayoutStyle
                    drwb("RowLayoutLabelPosition") = bnd.RowLayoutLabelPosition
                    drwb("RowLayoutLabelStyle") = bnd.RowLayoutLabelStyle
                    dtb.Rows.Add(drwb)
                    dtb.AcceptChanges()

                    ' Every column of an included band is written, hidden ones too, so that
                    ' Hidden, VisiblePosition and Width can be restored for each.
                    For Each col As UltraGridColumn In bnd.Columns
                        drwc = dtc.NewRow
                        drwc("Key") = ugKeyTmp
                        drwc("Band") = bnd.Key
                        drwc("Name") = col.Key
                        drwc("Hidden") = col.Hidden
                        drwc("VisiblePosition") = col.Header.VisiblePosition
                        drwc("Width") = col.Width
                        ' Origin, span and size values only describe placement when the band uses
                        ' ColumnLayout. For other styles these columns keep their defaults, and
                        ' only position and width describe the column.
                        If bnd.RowLayoutStyle = Infragistics.Win.UltraWinGrid.RowLayoutStyle.ColumnLayout Then
                            drwc("LabelPosition") = col.RowLayoutColumnInfo.LabelPosition
                            drwc("LabelSpan") = col.RowLayoutColumnInfo.LabelSpan
                            drwc("OriginX") = col.RowLayoutColumnInfo.OriginX
                            drwc("OriginY") = col.RowLayoutColumnInfo.OriginY
                            drwc("SpanX") = col.RowLayoutColumnInfo.SpanX
                            drwc("SpanY") = col.RowLayoutColumnInfo.SpanY
                            ' The actual cell and label sizes are stored as separate height and
                            ' width numbers because the table holds plain values rather than Size
                            ' structures.
                            drwc("ActualCellSizeHeight") = col.RowLayoutColumnInfo.ActualCellSize.Height
                            drwc("ActualCellSizeWidth") = col.RowLayoutColumnInfo.ActualCellSize.Width
                            drwc("ActualLabelSizeHeight") = col.RowLayoutColumnInfo.ActualLabelSize.Height
                            drwc("ActualLabelSizeWidth") = col.RowLayoutColumnInfo.ActualLabelSize.Width
                        End If

                        ' Column cell and header appearances use the same flag-then-values scheme
                        ' as the grid row, with the same column prefixes.
                        drwc("HasCellAppearance") = col.HasCellAppearance
                        If col.HasCellAppearance Then
                            drwc("CellAppearance_BackColor") = col.CellAppearance.BackColor.ToArgb
                            drwc("CellAppearance_DataFont_Bold") = col.CellAppearance.FontData.Bold
                            drwc("CellAppearance_DataFont_Italic") = col.CellAppearance.FontData.Italic
                            drwc("CellAppearance_DataFont_Name") = col.CellAppearance.FontData.Name
                            drwc("CellAppearance_DataFont_SizeInPoints") = col.CellAppearance.FontData.SizeInPoints
                            drwc("CellAppearance_DataFont_Strikeout") = col.CellAppearance.FontData.Strikeout
                            drwc("CellAppearance_DataFont_Underline") = col.CellAppearance.FontData.Underline
                            drwc("CellAppearance_ForeColor") = col.CellAppearance.ForeColor.ToArgb
                            drwc("CellAppearance_TextHAlign") = col.CellAppearance.TextHAlign
                            drwc("CellAppearance_TextVAlign") = col.CellAppearance.TextVAlign
                        End If

                        drwc("HasHeaderAppearance") = col.Header.HasAppearance
                        If col.Header.HasAppearance Then
                            drwc("HeaderAppearance_BackColor") = col.Header.Appearance.BackColor.ToArgb
                            drwc("HeaderAppearance_DataFont_Bold") = col.Header.Appearance.FontData.Bold
                            drwc("HeaderAppearance_DataFont_Italic") = col.Header.Appearance.FontData.Italic
                            drwc("HeaderAppearance_DataFont_Name") = col.Header.Appearance.FontData.Name
                            drwc("HeaderAppearance_DataFont_SizeInPoints") = col.Header.Appearance.FontData.SizeInPoints
                            drwc("HeaderAppearance_DataFont_Strikeout") = col.Header.Appearance.FontData.Strikeout
                            drwc("HeaderAppearance_DataFont_Underline") = col.Header.Appearance.FontData.Underline
                            drwc("HeaderAppearance_ForeColor") = col.Header.Appearance.ForeColor.ToArgb
                            drwc("HeaderAppearance_TextHAlign") = col.Header.Appearance.TextHAlign
                            drwc("HeaderAppearance_TextVAlign") = col.Header.Appearance.TextVAlign
                        End If

                        ' Each column row is added and committed immediately, so rows written
                        ' before a failure remain in the in-memory table.
                        dtc.Rows.Add(drwc)
                        dtc.AcceptChanges()
                    Next
                End If
            Next

            ' A final commit marks everything added above as unchanged before the data set is
            ' written.
            dsUg.AcceptChanges()

            ' DataSave is the counterpart of the DataLoad call at the start and writes the updated
            ' store. If any earlier step throws, it is never reached.
            dsUg.DataSave()

        Catch ex As Exception
            ' Any failure is shown with its full exception text in a critical message box, and the
            ' method returns normally instead of passing the exception to the caller.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

End Class
