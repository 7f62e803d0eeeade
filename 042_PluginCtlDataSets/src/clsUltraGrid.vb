' Static helpers for Infragistics UltraGrid. They clear filters and sorts, switch between a
' stacked detail layout and a plain table layout, select rows, read the active cell's text, and
' apply colors from clsGlobal.StACam settings. Several methods walk grid.DisplayLayout.Bands so
' that child bands get the same treatment as the root band. ToggleLayout keeps two named entries
' in grid.Layouts: before each switch it saves the current display into the layout being left,
' then loads the target or builds it on first use. DefaultRowAppearance sets the initial
' active-row colors, and ChangeActiveRowAppearance later overwrites them with the same setting
' keys depending on the active row's state.
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinGrid.ExcelExport
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinTree
Imports LibLorvotro
Imports SettingsIface.clsSettings

Partial Public Class clsUltraGrid

    ''' <summary>
    ''' Clears the column filters of every band, not just the root band. Any exception is only shown
    ''' in a critical message box and is not passed on, so the caller continues as if clearing
    ''' succeeded.
    ''' </summary>
    Public Shared Sub ClearAllFilters(ByRef grid As UltraGrid)
        Try
            'Wird automatisch beim wechseln einen anderen Reg.Daten. ausgelöst
            '(d.h. beim Wechseln zu anderen Reg.Daten dürfen die Filterbedingungen natürlich nicht mehr da sein)
            For Each band As UltraGridBand In grid.DisplayLayout.Bands
                band.ColumnFilters.ClearAllFilters()
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the sort columns of every band; errors are shown in a message box and swallowed, the
    ''' same way as in ClearAllFilters.
    ''' </summary>
    Public Shared Sub ClearAllSortedColumns(ByRef grid As UltraGrid)
        Try
            'Wird automatisch beim Wechseln einen anderen Reg.Daten. ausgelöst
            For Each band As UltraGridBand In grid.DisplayLayout.Bands
                band.SortedColumns.Clear()
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ' Focus evt. auf ersten Sichtbare Row umsetzen
    Public Shared Sub AfterClearAllFilters(ByRef grid As UltraGrid)
        ' After filters are removed the active row may sit outside the visible area. An active
        ' data row is scrolled back into view. With no active row, or with a filter or group-by
        ' row active, the work is handed to FirstVisibleRowActivate instead.
        If (grid.ActiveRow IsNot Nothing) AndAlso (grid.ActiveRow.IsDataRow) Then
            If (Not IsRowVisible(grid.ActiveRow)) Then
                grid.ActiveRowScrollRegion.ScrollRowIntoView(grid.ActiveRow)
            End If
        Else
            FirstVisibleRowActivate(grid)
        End If
    End Sub

#Region "ToggleLayout"

    ''' <summary>
    ''' YColumnCount is how many visible columns are stacked per vertical strip in detail mode. It
    ''' is doubled because each column takes two layout units vertically. Example: YColumnCount 3
    ''' becomes 6, so the first columns land at OriginY 0, 2 and 4 in strip X 0, and the fourth
    ''' starts a new strip at X 2, Y 0.
    ''' </summary>
    Public Shared Sub ToggleLayout(ByRef grid As UltraGrid, YColumnCount As Integer,
        GridLayoutMode As enumGridLayoutMode)
        Try
            With grid
                ' A grid without bands has nothing to lay out, so the stored layouts are left
                ' untouched.
                If (Not .DisplayLayout.Bands.Count > 0) Then Exit Sub
                YColumnCount = YColumnCount * 2
                Dim strDetail As String = "LayoutDetail"
                Dim strTable As String = "LayoutTable"

                If (GridLayoutMode = enumGridLayoutMode.Detail) Then
                    ' The current display, which is the table view when toggling from it, is saved
                    ' first so that user changes such as column widths survive the round trip.
                    If (.Layouts.Exists(strTable)) Then .Layouts(strTable).CopyFrom(.DisplayLayout)
                    If (.Layouts.Exists(strDetail)) Then
                        ' Once the detail layout exists it is reloaded rather than rebuilt, so the
                        ' generated positions are computed only once per grid.
                        .DisplayLayout.Load(.Layouts(strDetail))
                    Else
                        ' First switch to detail: the extra row spacing separates the records,
                        ' which now look like form cards instead of lines.
                        .DisplayLayout.Override.AllowColSwapping = AllowColSwapping.NotAllowed
                        .DisplayLayout.Override.RowSpacingBefore = 10
                        .DisplayLayout.Override.RowSpacingAfter = 20
                        .DisplayLayout.Override.CellSpacing = 1
                        For Each band As UltraGridBand In .DisplayLayout.Bands
                            ' ColumnLayout with labels on the left next to their cell turns each
                            ' row into a block of label/value pairs.
                            band.RowLayoutStyle = RowLayoutStyle.ColumnLayout
                            band.RowLayoutLabelPosition = Infragistics.Win.UltraWinGrid.LabelPosition.Left
                            band.RowLayoutLabelStyle = Infragistics.Win.UltraWinGrid.RowLayoutLabelStyle.WithCellData
                            Dim xOrigin, yOrigin As Integer
                            xOrigin = 0
                            yOrigin = 0
                            ' Hidden columns are skipped and take no position, so the next visible
                            ' column fills their slot.
                            For i As Integer = 0 To band.Columns.Count - 1
                                If (Not band.Columns(i).Hidden) Then
                                    With band.Columns(i).RowLayoutColumnInfo
                                        .LabelSpan = 1
                                        .OriginX = xOrigin
                                        .OriginY = yOrigin
                                        ' Each visible column gets a 2 by 2 block, with LabelSpan
                                        ' 1 of it reserved for the label.
                                        .SpanX = 2
                                        .SpanY = 2
                                        yOrigin += 2
                                        ' When the strip is full, placement wraps to the next
                                        ' strip two units to the right. With the doubled value 6,
                                        ' the column placed at Y 4 moves yOrigin to 6, which
                                        ' resets it to 0 and sets xOrigin to 2.
                                        If yOrigin >= YColumnCount Then
                                            xOrigin += 2
                                            yOrigin = 0
                                        End If
                                    End With
                                End If
                            Next
                        Next
                        ' The built detail layout is stored under its name so that later toggles
                        ' take the load branch above.
                        .Layouts.Add(strDetail)
                        .Layouts(strDetail).CopyFrom(.DisplayLayout)
                    End If
                ElseIf (GridLayoutMode = enumGridLayoutMode.Table) Then
                    ' This mirrors the detail branch: the detail view being left is saved before
                    ' the table layout is loaded or built.
                    If (.Layouts.Exists(strDetail)) Then .Layouts(strDetail).CopyFrom(.DisplayLayout)
                    If (.Layouts.Exists(strTable)) Then
                        .DisplayLayout.Load(.Layouts(strTable))
                    Else
                        ' Table mode removes all spacing and sets RowLayoutStyle None on every
                        ' band, which returns the bands to ordinary header columns. Column
                        ' swapping stays disabled here as well.
                        .DisplayLayout.Override.AllowColSwapping = AllowColSwapping.NotAllowed
                        .DisplayLayout.Override.RowSpacingBefore = 0
                        .DisplayLayout.Override.RowSpacingAfter = 0
                        .DisplayLayout.Override.CellSpacing = 0
                        For Each band As UltraGridBand In .DisplayLayout.Bands
                            band.RowLayoutStyle = RowLayoutStyle.None
                        Next
                        .Layouts.Add(strTable)
                        .Layouts(strTable).CopyFrom(.DisplayLayout)
                    End If
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region 'ToggleLayout

#Region "selecting rows"

    ''' <summary>
    ''' Row selection is always cleared first. A cell in edit mode gets its text selected instead of
    ''' any rows. A child row selects all rows under the same parent in its own child band.
    ''' Otherwise every top-level row passing the filter is selected. With no active row, the call
    ''' leaves nothing selected.
    ''' </summary>
    Public Shared Sub SelectAll(ByRef grid As UltraGrid)
        Try
            With grid
                .Selected.Rows.Clear()

                If (.ActiveCell IsNot Nothing) AndAlso (.ActiveCell.IsInEditMode) Then
                    .ActiveCell.SelectAll()
                ElseIf (.ActiveRow IsNot Nothing) Then
                    If (.ActiveRow.HasParent) Then
                        For Each row As UltraGridRow In .ActiveRow.ParentRow.ChildBands(.ActiveRow.Band.Key).Rows
                            row.Selected = True
                        Next
                    Else
                        ' Rows hidden by the filter and group-by header rows are left out, so only
                        ' data rows end up selected.
                        .Selected.Rows.AddRange(.Rows.GetFilteredInNonGroupByRows)
                    End If
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Shared Sub SelectActiveRow(ByRef grid As UltraGrid)
        Try
            ' Only data rows are selected; a filter row or group-by row that is active is ignored.
            If (grid.ActiveRow IsNot Nothing) AndAlso (grid.ActiveRow.IsDataRow) Then
                grid.ActiveRow.Selected = True
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Shared Sub SelectRow(ByRef grid As UltraGrid)
        Try
            ' An existing selection, even of several rows, is kept; the active row is only
            ' selected when nothing is selected yet.
            If (grid.Selected.Rows.Count > 0) Then Exit Sub
            SelectActiveRow(grid)
        Catch ex As Exception
            Throw
        End Try
    End Sub

#End Region 'selecting rows

    ''' <summary>
    ''' Liefert den aktuell selektierten Text
    ''' </summary>
    ''' <remarks>Das trifft bei ausgewähltem Text in der UltraCombo zu (ActiveCell.isInEditMode)</remarks>
    Public Shared Function SelText(ByRef grid As UltraGrid) As String
        ' Returns Nothing when there is no active cell, and also after an exception has been
        ' shown. Checkbox and dropdown-list cells, and cells not in edit mode, return the whole
        ' value as a string, with DBNull giving an empty string. While editing, the selected part
        ' of the text is returned, or the full edit text when the selection length is 0.
        Try
            Dim strSelText As String = Nothing
            With grid
                If (.ActiveCell IsNot Nothing) Then
                    With .ActiveCell
                        If (.Column.Style = ColumnStyle.CheckBox) Or
                            (.Column.Style = ColumnStyle.DropDownList) Or
                            (.IsInEditMode = False) Then
                            ' CStr converts the stored value, so a checkbox cell yields the text
                            ' form of its Boolean value.
                            strSelText = If(IsDBNull(.Value), String.Empty, CStr(.Value))
                        Else
                            If (.SelLength = 0) Then
                                strSelText = .Text
                            Else
                                strSelText = .SelText
                            End If
                        End If
                    End With
                End If
            End With
            Return strSelText
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return Nothing
        End Try
    End Function

    Public Shared Sub UseFixedHeaders(ByRef grid As UltraGrid)
        Try
            With grid
                ' Fixed headers are enabled grid-wide, while the indicator for pinning a column is
                ' shown per band and only on mouse over.
                .DisplayLayout.UseFixedHeaders = True
                For Each band As UltraGridBand In .DisplayLayout.Bands
                    band.Override.FixedHeaderIndicator = FixedHeaderIndicator.VisibleOnMouseOver
                Next
            End With
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Refresh den aktuellen Sort, d.h. z.B. bei einer *Sum-Spalte wird 
    ''' bei Änderungen in andere Spalten eine Neuberechnung vorgenommen,
    ''' die dann in die Sortierung mit einfließt
    ''' </summary>
    Public Shared Sub RefreshSort(ByRef grid As UltraGrid)
        Try
            'darf nicht einfach nur aufgerufen werden (RefreshSort)
            'greift: Berichte M16/Gewindef. Stahleinsatz/M16.6H Ausw.Ablehng.mehr als 39 gleich/Ausw. Ablehnungsgründe Anz. Rängigsten Fehler Top 5 Table
            For Each band As Infragistics.Win.UltraWinGrid.UltraGridBand In grid.DisplayLayout.Bands
                ' Hidden bands and bands without sort columns are skipped. The others re-sort, so
                ' rows whose computed values changed move to their new place.
                If Not band.Hidden Then
                    If band.SortedColumns.Count > 0 Then
                        band.SortedColumns.RefreshSort(True)
                    End If
                End If
            Next
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The grid has one ActiveRowAppearance for all rows, so it is overwritten to fit the current
    ''' active row: one color pair for the filter row, one for a selected row and one for an
    ''' unselected row. A missing setting yields Color.Empty.
    ''' </summary>
    Public Shared Sub ChangeActiveRowAppearance(ByVal ug As UltraGrid)
        Dim ugr As Infragistics.Win.UltraWinGrid.UltraGridRow = ug.ActiveRow
        If ugr IsNot Nothing Then
            If ugr.IsFilterRow Then
                With ug.DisplayLayout.Override.ActiveRowAppearance
                    .BackColor = clsGlobal.StACam.Item("UgActiveRowAppearanceFilterBackColor", Color.Empty)
                    .ForeColor = clsGlobal.StACam.Item("UgActiveRowAppearanceFilterForeColor", Color.Empty)
                End With
            Else
                ' A selected active row gets the same keys that DefaultRowAppearance applies
                ' initially.
                If ugr.Selected Then
                    With ug.DisplayLayout.Override.ActiveRowAppearance
                        .BackColor = clsGlobal.StACam.Item("UgActiveRowAppearanceBackColor", Color.Empty)
                        .ForeColor = clsGlobal.StACam.Item("UgActiveRowAppearanceForeColor", Color.Empty)
                    End With
                Else
                    With ug.DisplayLayout.Override.ActiveRowAppearance
                        .BackColor = clsGlobal.StACam.Item("UgActiveRowAppearanceUnselectedBackColor", Color.Empty)
                        .ForeColor = clsGlobal.StACam.Item("UgActiveRowAppearanceUnselectedForeColor", Color.Empty)
                    End With
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' UltraGridLayout.Appearance z.B. für Office 2013 Besonderheit spez. setzen
    ''' </summary>
    ''' <param name="ug"></param>
    Public Shared Sub DefaultRowAppearanceFontDataSizeInPoints(ByVal ug As UltraGrid)
        With ug.DisplayLayout
            ' A setting of 0, which is also the default, turns this off. The size is only applied
            ' while the grid's own font size is 0, so a size already set on the grid is kept.
            Dim fontDataSizeInPoints As Integer = clsGlobal.StACam.Item("UgAppearancFontDataSizeInPoints", 0)
            If fontDataSizeInPoints > 0 Then
                If .Appearance.FontData.SizeInPoints = 0 Then
                    If fontDataSizeInPoints <> .Appearance.FontData.SizeInPoints Then
                        .Appearance.FontData.SizeInPoints = fontDataSizeInPoints
                    End If
                End If
            End If
        End With
    End Sub

    ''' <summary>
    ''' UltraGridOverride.RowAppearance setzen, Beispiel:
    ''' -------------------------------------------------
    ''' Setzt etwa Row Zebras und überschreibt anderen Beiwerk
    ''' 
    ''' 1.) Liefert die 'RowAlternateAppearance' IMMER überschrieben!
    ''' ==============================================================
    ''' Dim g_enmRowAlternateAppearance As enumRowAlternateAppearance = clsGlobal.EnumFromString(GetType(enumRowAlternateAppearance), StACam.Item("RowAlternateAppearanceConfig", enumRowAlternateAppearance.RowAppearanceConfig))
    ''' ug.DisplayLayout.Override.RowAlternateAppearance = g_enmRowAlternateAppearance.ToGridOverrideRowAppearance
    ''' 
    ''' 2.) Lifert ausgehend von der 'Active Custom Windows Design' 'RowAlternateAppearance'
    '''     IMMER wenn nicht in 'enumRowAlternateAppearance' anders (mit OR!)
    ''' ==============================================================
    ''' Mit: ACTIVE Global.CustomWindowsDesign... siehe im: clsGlobal.ts.DefaultRowAppearance()
    ''' Dim _ActiveWindowsDesign = StACam.Item("ActiveWindowsDesign", clsSettingsActCam.enmCustomWindowsDesign._default),...
    '''        g_enmRowAlternateAppearance = clsGlobal.ts.DefaultRowAppearance(_ActiveWindowsDesign) Or g_enmRowAlternateAppearance
    '''        'wenn anders auch anders setzen (mit OR!); RowAlternateAppearanceConfig
    '''        ug.DisplayLayout.Override.RowAlternateAppearance = g_enmRowAlternateAppearance.ToGridOverrideRowAppearance
    ''' </summary>
    ''' <param name="ug"></param>
    ''' <remarks>
    ''' http://help.infragistics.com/Help/Doc/NetAdvantage_for_WinForms/2014.1/CLR4.0/html/Using_UltraGridOverride_Properties_to_Apply_Formatting.html
    ''' </remarks>
    Public Shared Sub DefaultRowAppearance(ByVal ug As UltraGrid)
        ' The font size is handled first; the rest of this method only sets borders, colors and
        ' data error display on the band override.
        Dim _color As Color

        'Spezialbehandler...
        DefaultRowAppearanceFontDataSizeInPoints(ug)

        With ug.DisplayLayout.Override
            ' Solid borders for rows and cells.
            .BorderStyleRow = UIElementBorderStyle.Solid
            .BorderStyleCell = UIElementBorderStyle.Solid

            'Filter Selector
            .FilterRowAppearance.BackColor = clsGlobal.StACam.Item("UgFilterRowAppearanceBackColor", Color.Empty)
            .FilterRowAppearance.ForeColor = clsGlobal.StACam.Item("UgFilterRowAppearanceForeColor", Color.Empty)
            .FilterRowAppearanceActive.BackColor = clsGlobal.StACam.Item("UgFilterRowAppearanceActiveBackColor", Color.Empty)
            .FilterRowAppearanceActive.ForeColor = clsGlobal.StACam.Item("UgFilterRowAppearanceActiveForeColor", Color.Empty)

            'hält RowAlternateAppearance im Grid selber vor (aber nur mit Set setzt auch *Config an...;-))
            _color = .RowAlternateAppearance.BackColor
            ' Alternate row colors are only filled from the settings when empty, so colors already
            ' set on the grid take precedence. For example, a grid that has a back color but no
            ' fore color only receives the fore color from the settings.
            If (_color.IsEmpty) Then .RowAlternateAppearance.BackColor = clsGlobal.StACam.Item("UgRowAlternateAppearanceBackColor", Color.Empty)
            _color = .RowAlternateAppearance.ForeColor
            If (_color.IsEmpty) Then .RowAlternateAppearance.ForeColor = clsGlobal.StACam.Item("UgRowAlternateAppearanceForeColor", Color.Empty)

            'or Original SelectedRowAppearance
            .SelectedRowAppearance.BackColor = clsGlobal.StACam.Item("UgSelectedRowAppearanceBackColor", Color.Empty)
            .SelectedRowAppearance.ForeColor = clsGlobal.StACam.Item("UgSelectedRowAppearanceForeColor", Color.Empty)

            'NUR bei with Selected Rows, siehe auch clsUltraButtonWmi
            .ActiveRowAppearance.BackColor = clsGlobal.StACam.Item("UgActiveRowAppearanceBackColor", Color.Empty)
            .ActiveRowAppearance.ForeColor = clsGlobal.StACam.Item("UgActiveRowAppearanceForeColor", Color.Empty)

            'DataError Behandlung
            .SupportDataErrorInfo = SupportDataErrorInfo.RowsAndCells
            .DataErrorRowSelectorAppearance.BackColor = clsGlobal.StACam.Item("UgDataErrorRowSelectorAppearanceBackColor", Color.Empty)
            .DataErrorCellAppearance.ForeColor = clsGlobal.StACam.Item("UgDataErrorCellAppearanceForeColor", Color.Empty)

        End With
    End Sub

End Class
