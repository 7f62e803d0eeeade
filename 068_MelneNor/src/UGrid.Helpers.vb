Imports System.Text
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid

Partial Public Class UGrid

    ''' <summary>
    ''' Removes the column filters of every band in the layout. Any exception is shown in a critical
    ''' message box and is not passed on to the caller.
    ''' </summary>
    Public Shared Sub ClearAllFilters(ByRef grid As UltraGrid)
        Try
            'Wird automatisch beim wechseln einen anderen Reg.Daten. ausgelöst
            '(d.h. beim Wechseln zu anderen Reg.Daten dürfen die Filterbedingungen natürlich nicht mehr da sein)
            For Each band As UltraGridBand In grid.DisplayLayout.Bands
                ' Filters are held per band, so each band, including child bands, is cleared in
                ' turn.
                band.ColumnFilters.ClearAllFilters()
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the sort columns of every band, in the same way as ClearAllFilters. Errors go to a
    ''' message box.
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
        ' An active data row is kept and only scrolled into view. When there is no active row, or
        ' it is a group-by or filter row, FirstVisibleRowActivate picks a new row instead.
        If (grid.ActiveRow IsNot Nothing) AndAlso (grid.ActiveRow.IsDataRow) Then
            If (Not IsRowVisible(grid.ActiveRow)) Then
                ' The scroll happens only when the row is out of view, so a row that is already
                ' visible does not make the grid jump.
                grid.ActiveRowScrollRegion.ScrollRowIntoView(grid.ActiveRow)
            End If
        Else
            FirstVisibleRowActivate(grid)
        End If
    End Sub

#Region "ToggleLayout"

    ''' <summary>
    ''' YColumnCount is the number of fields stacked in one visual column of the detail view. Detail
    ''' mode places every visible column of each band as a label-plus-cell block in a column layout.
    ''' Table mode switches row layout off. Each mode first stores the current display layout under
    ''' the other mode's name, if that name exists, and then loads its own cached layout or builds
    ''' and caches a new one.
    ''' </summary>
    Public Shared Sub ToggleLayout(ByRef grid As UltraGrid, YColumnCount As Integer,
        Optional GridLayoutMode As enumGridLayoutMode = enumGridLayoutMode.Detail)
        Try
            With grid
                ' With no bands there is nothing to lay out, and no layout gets cached.
                If (Not .DisplayLayout.Bands.Count > 0) Then Exit Sub
                ' Each field takes two vertical units (SpanY = 2), so the field count becomes a
                ' limit in layout units. For example, 3 fields per column gives a limit of 6.
                YColumnCount = YColumnCount * 2
                Dim strDetail As String = "LayoutDetail"
                Dim strTable As String = "LayoutTable"

                If (GridLayoutMode = enumGridLayoutMode.Detail) Then
                    ' Saving the table view here lets a later switch back to Table restore
                    ' whatever the user changed in it. This only happens once "LayoutTable" has
                    ' been created by an earlier Table call.
                    If (.Layouts.Exists(strTable)) Then .Layouts(strTable).CopyFrom(.DisplayLayout)
                    If (.Layouts.Exists(strDetail)) Then
                        ' A cached detail layout is reused as it is, so the YColumnCount of this
                        ' call is ignored after the first build.
                        .DisplayLayout.Load(.Layouts(strDetail))
                    Else
                        .DisplayLayout.Override.AllowColSwapping = AllowColSwapping.NotAllowed
                        ' ScrollBarMax adds RowSpacingBefore and RowSpacingAfter to each row
                        ' height, so in detail mode every row counts 30 more units there.
                        .DisplayLayout.Override.RowSpacingBefore = 10
                        .DisplayLayout.Override.RowSpacingAfter = 20
                        .DisplayLayout.Override.CellSpacing = 1
                        For Each band As UltraGridBand In .DisplayLayout.Bands
                            ' ColumnLayout makes the band use the RowLayoutColumnInfo origins and
                            ' spans set below, instead of one line of columns.
                            band.RowLayoutStyle = RowLayoutStyle.ColumnLayout
                            band.RowLayoutLabelPosition = Infragistics.Win.UltraWinGrid.LabelPosition.Left
                            band.RowLayoutLabelStyle = Infragistics.Win.UltraWinGrid.RowLayoutLabelStyle.WithCellData
                            ' Origins restart for each band, so every band's blocks start in its
                            ' top-left corner.
                            Dim xOrigin, yOrigin As Integer
                            xOrigin = 0
                            yOrigin = 0
                            For i As Integer = 0 To band.Columns.Count - 1
                                ' Hidden columns are skipped and use up no slot.
                                If (Not band.Columns(i).Hidden) Then
                                    With band.Columns(i).RowLayoutColumnInfo
                                        .LabelSpan = 1
                                        .OriginX = xOrigin
                                        .OriginY = yOrigin
                                        .SpanX = 2
                                        .SpanY = 2
                                        ' The block moves down two units. Once the limit is
                                        ' reached it moves to the next pair of units to the right.
                                        ' With a limit of 6, the fields land at (0,0), (0,2),
                                        ' (0,4), (2,0), (2,2) and so on.
                                        yOrigin += 2
                                        If yOrigin >= YColumnCount Then
                                            xOrigin += 2
                                            yOrigin = 0
                                        End If
                                    End With
                                End If
                            Next
                        Next
                        ' Add creates an empty entry, so the display layout that was just built is
                        ' copied into it. The next Detail call then loads it instead of rebuilding
                        ' it.
                        .Layouts.Add(strDetail)
                        .Layouts(strDetail).CopyFrom(.DisplayLayout)
                    End If
                ElseIf (GridLayoutMode = enumGridLayoutMode.Table) Then
                    ' This mirrors the Detail branch: the current detail view is stored before the
                    ' table view replaces it.
                    If (.Layouts.Exists(strDetail)) Then .Layouts(strDetail).CopyFrom(.DisplayLayout)
                    If (.Layouts.Exists(strTable)) Then
                        .DisplayLayout.Load(.Layouts(strTable))
                    Else
                        .DisplayLayout.Override.AllowColSwapping = AllowColSwapping.NotAllowed
                        ' Zero spacing restores compact rows. ScrollBarMax then sums only the row
                        ' heights.
                        .DisplayLayout.Override.RowSpacingBefore = 0
                        .DisplayLayout.Override.RowSpacingAfter = 0
                        .DisplayLayout.Override.CellSpacing = 0
                        For Each band As UltraGridBand In .DisplayLayout.Bands
                            ' RowLayoutStyle.None turns off the column layout, so cells go back to
                            ' one line per row.
                            band.RowLayoutStyle = RowLayoutStyle.None
                        Next
                        ' The fresh table layout is cached so later Table calls reload it.
                        .Layouts.Add(strTable)
                        .Layouts(strTable).CopyFrom(.DisplayLayout)
                    End If
                End If
            End With
        Catch ex As Exception
            ' Errors are shown, not rethrown. The display layout may be left partly changed.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region 'ToggleLayout

#Region "selecting rows"

    ''' <summary>
    ''' The result depends on context. It selects the text of a cell being edited, or all sibling
    ''' rows of an active child row, or all filtered-in top-level data rows.
    ''' </summary>
    Public Shared Sub SelectAll(ByRef grid As UltraGrid)
        Try
            With grid
                ' Selected rows are cleared first, even when only cell text ends up selected, so
                ' rows from an earlier selection in another band do not mix in.
                .Selected.Rows.Clear()

                If (.ActiveCell IsNot Nothing) AndAlso (.ActiveCell.IsInEditMode) Then
                    .ActiveCell.SelectAll()
                ElseIf (.ActiveRow IsNot Nothing) Then
                    If (.ActiveRow.HasParent) Then
                        ' Only the rows of this child band under the same parent row are selected,
                        ' not every row of that band across all parents.
                        For Each row As UltraGridRow In .ActiveRow.ParentRow.ChildBands(.ActiveRow.Band.Key).Rows
                            row.Selected = True
                        Next
                    Else
                        ' GetFilteredInNonGroupByRows leaves out rows hidden by a filter and the
                        ' group-by header rows, while the data rows inside groups are included.
                        .Selected.Rows.AddRange(.Rows.GetFilteredInNonGroupByRows)
                    End If
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Selects the active row only when it is a data row. Filter, group-by and template rows stay
    ''' unselected. Exceptions are rethrown.
    ''' </summary>
    Public Shared Sub SelectActiveRow(ByRef grid As UltraGrid)
        Try
            If (grid.ActiveRow IsNot Nothing) AndAlso (grid.ActiveRow.IsDataRow) Then
                grid.ActiveRow.Selected = True
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' An existing selection takes priority. The active row is selected only when nothing is
    ''' selected yet, so the caller always has at least one row to work with.
    ''' </summary>
    Public Shared Sub SelectRow(ByRef grid As UltraGrid)
        Try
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
        ' Returns Nothing when no cell is active, or when an exception has been shown in a message
        ' box.
        Try
            Dim strSelText As String = Nothing
            With grid
                If (.ActiveCell IsNot Nothing) Then
                    With .ActiveCell
                        ' For checkbox and drop-down-list cells, and for cells not in edit mode,
                        ' there is no text selection to use, so the whole cell value is returned.
                        If (.Column.Style = ColumnStyle.CheckBox) Or
                            (.Column.Style = ColumnStyle.DropDownList) Or
                            (.IsInEditMode = False) Then
                            ' A DBNull value gives an empty string. A checkbox value such as True
                            ' becomes "True" through CStr.
                            strSelText = If(IsDBNull(.Value), String.Empty, CStr(.Value))
                        Else
                            ' In edit mode with nothing highlighted, the editor's whole Text is
                            ' returned. This text can differ from the committed Value until the
                            ' edit ends.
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

    ''' <summary>
    ''' Turns on fixed headers grid-wide and shows the pin indicator on every band, but only while
    ''' the mouse is over a header.
    ''' </summary>
    Public Shared Sub UseFixedHeaders(ByRef grid As UltraGrid)
        Try
            With grid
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
        ' Re-applies the existing sort of each visible band. Calculated columns that changed since
        ' the last sort then move to their new places. Passing True rebuilds the group-by rows as
        ' well.
        Try
            'darf nicht einfach nur aufgerufen werden (RefreshSort)
            'greift: Berichte M16/Gewindef. Stahleinsatz/M16.6H Ausw.Ablehng.mehr als 39 gleich/Ausw. Ablehnungsgründe Anz. Rängigsten Fehler Top 5 Table
            For Each band As Infragistics.Win.UltraWinGrid.UltraGridBand In grid.DisplayLayout.Bands
                ' Hidden bands and bands without sort columns are skipped, so no re-sort work is
                ' done for them.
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
    ''' Writes the grid-wide ActiveRowAppearance override from one of three pairs of settings,
    ''' chosen by the state of the row active at the time of the call. The colours follow activation
    ''' or selection changes only if this is called again after them. With no active row, nothing
    ''' changes.
    ''' </summary>
    Public Shared Sub ChangeActiveRowAppearance(ByVal ug As UltraGrid, ByVal st As MelneNorSettings.MelneNorSettings)
        Dim ugr As Infragistics.Win.UltraWinGrid.UltraGridRow = ug.ActiveRow
        If ugr IsNot Nothing Then
            ' The filter row is tested first, so a filter row gets the filter colours even when it
            ' is selected.
            If ugr.IsFilterRow Then
                With ug.DisplayLayout.Override.ActiveRowAppearance
                    .BackColor = st.Item("UgActiveRowAppearanceFilterBackColor", Color.Empty)
                    .ForeColor = st.Item("UgActiveRowAppearanceFilterForeColor", Color.Empty)
                End With
            Else
                ' A selected active row gets the same pair that DefaultRowAppearance sets. An
                ' active row that is not selected gets the separate "Unselected" pair.
                If ugr.Selected Then
                    With ug.DisplayLayout.Override.ActiveRowAppearance
                        .BackColor = st.Item("UgActiveRowAppearanceBackColor", Color.Empty)
                        .ForeColor = st.Item("UgActiveRowAppearanceForeColor", Color.Empty)
                    End With
                Else
                    With ug.DisplayLayout.Override.ActiveRowAppearance
                        .BackColor = st.Item("UgActiveRowAppearanceUnselectedBackColor", Color.Empty)
                        .ForeColor = st.Item("UgActiveRowAppearanceUnselectedForeColor", Color.Empty)
                    End With
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' UltraGridLayout.Appearance z.B. für Office 2013 Besonderheit spez. setzen
    ''' </summary>
    ''' <param name="ug"></param>
    Public Shared Sub DefaultRowAppearanceFontDataSizeInPoints(ByVal ug As UltraGrid, ByVal st As MelneNorSettings.MelneNorSettings)
        ' Applies the font size from the settings only when that setting is above 0 and the grid
        ' has no size of its own (0). A size already held by a loaded layout or by the designer is
        ' kept. For example, setting 10 with grid 0 gives 10, while setting 10 with grid 9 stays
        ' at 9.
        With ug.DisplayLayout
            ' 0 is the fallback, so a missing entry leaves the grid unchanged.
            Dim fontDataSizeInPoints As Integer = st.Item("UgAppearancFontDataSizeInPoints", 0)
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
    Public Shared Sub DefaultRowAppearance(ByVal ug As UltraGrid, ByVal st As MelneNorSettings.MelneNorSettings)
        ' Applies row-level appearance from MelneNorSettings. Every colour falls back to
        ' Color.Empty, which leaves that appearance property unset, so the grid's own default
        ' shows through. It is also the entry point that enables the data-error display used by
        ' SetUgError.
        Dim _color As Color

        'Spezialbehandler...
        DefaultRowAppearanceFontDataSizeInPoints(ug, st)

        With ug.DisplayLayout.Override
            ' Row and cell borders are set to solid no matter what the settings say.
            .BorderStyleRow = UIElementBorderStyle.Solid
            .BorderStyleCell = UIElementBorderStyle.Solid

            'Filter Selector
            .FilterRowAppearance.BackColor = st.Item("UgFilterRowAppearanceBackColor", Color.Empty)
            ' The filter row has one colour pair for its normal state and another for its active
            ' state.
            .FilterRowAppearance.ForeColor = st.Item("UgFilterRowAppearanceForeColor", Color.Empty)
            .FilterRowAppearanceActive.BackColor = st.Item("UgFilterRowAppearanceActiveBackColor", Color.Empty)
            .FilterRowAppearanceActive.ForeColor = st.Item("UgFilterRowAppearanceActiveForeColor", Color.Empty)

            'hält RowAlternateAppearance im Grid selber vor (aber nur mit Set setzt auch *Config an...;-))
            _color = .RowAlternateAppearance.BackColor
            ' Alternate-row colours come from the settings only when the grid has none yet.
            ' Colours already in a loaded layout win, while every other colour here is overwritten
            ' on each call.
            If (_color.IsEmpty) Then .RowAlternateAppearance.BackColor = st.Item("UgRowAlternateAppearanceBackColor", Color.Empty)
            _color = .RowAlternateAppearance.ForeColor
            If (_color.IsEmpty) Then .RowAlternateAppearance.ForeColor = st.Item("UgRowAlternateAppearanceForeColor", Color.Empty)

            'or Original SelectedRowAppearance
            .SelectedRowAppearance.BackColor = st.Item("UgSelectedRowAppearanceBackColor", Color.Empty)
            ' Selected-row colours are always taken from the settings.
            .SelectedRowAppearance.ForeColor = st.Item("UgSelectedRowAppearanceForeColor", Color.Empty)

            'NUR bei with Selected Rows, siehe auch clsUltraButtonWmi
            .ActiveRowAppearance.BackColor = st.Item("UgActiveRowAppearanceBackColor", Color.Empty)
            ' These are the starting active-row colours. ChangeActiveRowAppearance later swaps
            ' them according to the active row's state.
            .ActiveRowAppearance.ForeColor = st.Item("UgActiveRowAppearanceForeColor", Color.Empty)

            'DataError Behandlung
            .SupportDataErrorInfo = SupportDataErrorInfo.RowsAndCells
            ' With RowsAndCells support, the RowError and column errors that SetUgError writes on
            ' the DataRow show in the row selector and the cells, in these colours.
            .DataErrorRowSelectorAppearance.BackColor = st.Item("UgDataErrorRowSelectorAppearanceBackColor", Color.Empty)
            .DataErrorCellAppearance.ForeColor = st.Item("UgDataErrorCellAppearanceForeColor", Color.Empty)

        End With
    End Sub


    ''' <summary>
    ''' Writes one HTML table per rows collection. The first row writes the band caption and column
    ''' headers. Each row becomes a table row with a leading "&gt;" cell. Child bands are nested
    ''' inside a spanning cell of the parent row. rowsCount and groupByRowsCount are passed ByRef,
    ''' so they total across all levels of the recursion.
    ''' </summary>
    Private Shared Sub TraverseAllRowsHelperHtml(ByVal rows As Infragistics.Win.UltraWinGrid.RowsCollection, ByRef rowsCount As Integer, ByRef groupByRowsCount As Integer, ByVal sb As StringBuilder)

        ' An empty collection has no row to read a band from, so the table gets no background
        ' colour. It is still opened and closed, which keeps the nesting well formed.
        If (rows.Count = 0) Then
            sb.AppendLine("<table border=""1"" style=""border-collapse:collapse;"" width=""100%"">")
        Else
            ' The table background is the band's RowAppearance.BackColor converted to an HTML
            ' colour string.
            sb.AppendLine("<table border=""1"" style=""border-collapse:collapse;background-color: " & ColorTranslator.ToHtml(rows(0).Band.Override.RowAppearance.BackColor) & ";"" width=""100%"">")
        End If

        Dim i As Integer = 0
        Dim strCol As String = ""

        Dim row As Infragistics.Win.UltraWinGrid.UltraGridRow = Nothing

        Dim listUgColIndex As New List(Of Integer)
        Dim rowEnum As Infragistics.Win.UltraWinGrid.RowEnumerator = rows.GetEnumerator

        While rowEnum.MoveNext
            row = rowEnum.Current
            strCol = ""

            ' i counts the rows written in this collection. Only the first row writes the caption
            ' and headers, and the column list taken from its band is then used for every row of
            ' the collection.
            If i = 0 Then
                If row.Band.HeaderVisible Then
                    sb.AppendLine("<caption style=""background-color: " & ColorTranslator.ToHtml(rows(0).Band.Override.RowAppearance.BackColor) & ";"">" & CType(row.Band.Header, Infragistics.Win.UltraWinGrid.HeaderBase).Caption & "</caption>")
                End If

                ' show column header
                sb.AppendLine("<tr>")

                ' get all visible columns and sort it by tag
                listUgColIndex = GetListUgColIndex(row.Band)

                ' Add the group/detail column header
                strCol = String.Format("<th>{0}</th>", "&nbsp;")

                For Each iCol As Integer In listUgColIndex
                    If (strCol.Length = 0) Then
                        strCol = String.Format("<th>{0}</th>", CType(row.Band.Columns(iCol).Header, Infragistics.Win.UltraWinGrid.HeaderBase).Caption)
                    Else
                        strCol = strCol & String.Format("<th>{0}</th>", CType(row.Band.Columns(iCol).Header, Infragistics.Win.UltraWinGrid.HeaderBase).Caption)
                    End If
                Next

                sb.AppendLine(strCol)
                sb.AppendLine("</tr>")
            End If

            strCol = ""
            ' show values
            sb.AppendLine("<tr>")
            ' The ">" cell lines up under the blank header cell written with the headers, so data
            ' columns stay aligned.
            strCol = String.Format("<td>{0}</td>", "&gt;")

            For Each iCol As Integer In listUgColIndex
                If (strCol.Length = 0) Then
                    ' The cell's displayed Text is used, so formatting and value lists look as
                    ' they do in the grid. It is HTML-encoded so markup characters in the data
                    ' cannot break the table.
                    strCol = String.Format("<td>{0}</td>", System.Net.WebUtility.HtmlEncode(row.Cells(iCol).Text))
                Else
                    strCol = strCol & String.Format("<td>{0}</td>", System.Net.WebUtility.HtmlEncode(row.Cells(iCol).Text))
                End If
            Next

            sb.AppendLine(strCol)
            sb.AppendLine("</tr>")

            i = i + 1

            ' Group-by rows and data rows are counted separately in the two ByRef totals.
            If TypeOf row Is UltraGridGroupByRow Then
                ' if the current row is a group-by row, then increment the groupByRowsCount variable.
                Dim groupbyrow As UltraGridGroupByRow = DirectCast(row, UltraGridGroupByRow)
                groupByRowsCount = groupByRowsCount + 1
            Else
                rowsCount = rowsCount + 1
            End If

            ' check if current row have childrows
            If (Not row.ChildBands Is Nothing) Then
                ' Child content goes into a new table row. It has a blank cell under the marker
                ' column and one cell spanning all data columns, so nested tables sit inside the
                ' parent's width.
                sb.AppendLine("<tr>")
                sb.AppendLine("<td>&nbsp;</td><td colspan=""" & listUgColIndex.Count & """>")

                ' Get the rows from the child band, keeping in mind that there could be more than one child band.

                ' Loop through the rows of the child bands
                Dim childBand As Infragistics.Win.UltraWinGrid.UltraGridChildBand = Nothing
                ' A row can have several child bands. Each visible one gets its own nested table,
                ' and hidden bands are skipped.
                For Each childBand In row.ChildBands
                    If childBand.Band.Hidden = False Then
                        ' Recursively call this method to drill down into the next level of child rows.
                        TraverseAllRowsHelperHtml(childBand.Rows, rowsCount, groupByRowsCount, sb)
                    End If
                Next childBand
                sb.AppendLine("</td>")
                sb.AppendLine("</tr>")
            End If
        End While
        sb.AppendLine("</table>")
    End Sub

    ''' <summary>
    ''' Writes a full HTML document to filePath. The head carries the title, the body attributes
    ''' come from GetHtmlStyle, and the content comes from createHtmlExportTable. An existing file
    ''' is first passed to EvteVik.EvteVik.FileDelete. Errors are shown in a message box, and the
    ''' file may then not be written.
    ''' </summary>
    Public Shared Sub exportToHtmlTable(ByVal title As String, ByVal grid As UltraWinGrid.UltraGrid, ByVal filePath As String)

        Try
            Dim sb As New StringBuilder

            Dim output As String = ""

            'Write some document information
            '
            output = "<Html>" & ControlChars.Lf
            output &= "<head>" & ControlChars.Lf
            output &= "<title>" & ControlChars.Lf
            output &= title
            output &= "</title>" & ControlChars.Lf
            output &= "</head>" & ControlChars.Lf
            output &= String.Format("<body {0}>", GetHtmlStyle(grid)) & ControlChars.Lf

            sb.Append(output)

            ' The body content (heading and tables) is returned as a string and is followed by the
            ' closing tags.
            output = createHtmlExportTable(grid, title)

            output &= "</body>" & ControlChars.Lf
            output &= "</html>" & ControlChars.Lf
            sb.Append(output)


            output = sb.ToString

            If System.IO.File.Exists(filePath) Then
                Call EvteVik.EvteVik.FileDelete(filePath, True)
            End If

            ' Encoding.UTF8 writes a byte order mark, so readers can detect the encoding of the
            ' file.
            System.IO.File.WriteAllText(filePath, output, System.Text.Encoding.UTF8)


        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Returns an h1 heading with the title and the current short date and time, followed by the
    ''' row tables. When an error occurs, whatever was already built is still returned after the
    ''' message box.
    ''' </summary>
    Private Shared Function createHtmlExportTable(ByVal grid As Infragistics.Win.UltraWinGrid.UltraGrid, ByVal title As String) As String
        Dim output As String
        Dim sb As New StringBuilder(String.Format("<h1>{0} - [{1} {2}]</h1>", title, Now.ToShortDateString, Now.ToShortTimeString) & ControlChars.Lf)
        sb.Append(ControlChars.Lf)

        Try
            Dim listUgColIndex As New Generic.List(Of Integer)
            Dim ugBand As UltraWinGrid.UltraGridBand
            ugBand = grid.DisplayLayout.Bands(0)
            ' Builds the column order from band 0. For each screen position 0 to Count-1 it looks
            ' for the column with that VisiblePosition and skips hidden ones. For example, A at
            ' position 2, B hidden at 0 and C at 1 give the index list [C, A].
            For itag As Integer = 0 To ugBand.Columns.Count - 1
                Dim col As UltraWinGrid.UltraGridColumn
                For Each col In ugBand.Columns

                    If col.Header.VisiblePosition = itag Then
                        If col.Hidden = False Then
                            listUgColIndex.Add(col.Index)

                            Exit For
                        End If
                    End If

                Next
            Next

            ' One index list serves every level of the recursion. This works because only group-by
            ' rows are descended into, and their children belong to the same band.
            createHtmlExportTableRows(grid, grid.Rows, sb, ugBand, listUgColIndex)

            output = sb.ToString
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            output = sb.ToString
        End Try

        Return output
    End Function

    ''' <summary>
    ''' Writes one table for a rows collection. A group-by row becomes a two-cell row with a "+" or
    ''' "-" marker and its description, and an expanded one nests a table of its rows. A data row
    ''' becomes a styled row of the listed columns. Only the rows that the group-by rows produce are
    ''' recursed into.
    ''' </summary>
    Private Shared Sub createHtmlExportTableRows(ByVal grid As Infragistics.Win.UltraWinGrid.UltraGrid, ByVal rows As Infragistics.Win.UltraWinGrid.RowsCollection, ByVal strHtml As StringBuilder, ByVal band As Infragistics.Win.UltraWinGrid.UltraGridBand, ByVal columnIndex As Generic.List(Of Integer))
        'create html table for exporting data to excel format

        Dim bAlternataedColor As Boolean = True
        ' Table attributes come from GetTableStyle, so the look of the export follows the grid.
        strHtml.Append("<table border=""1"" " & GetTableStyle(grid) & " > " & ControlChars.Lf)

        For rowCnt As Integer = 0 To rows.Count - 1
            Dim row As Infragistics.Win.UltraWinGrid.UltraGridRow = rows(rowCnt)

            If (row.IsGroupByRow = True) Then
                If (row.IsExpanded = True) Then
                    ' The "-" marks an expanded group and the "+" a collapsed one. The description
                    ' is HTML-encoded.
                    strHtml.Append("<tr style=""background-color:White; font-size:small; font-family:Verdana""> " & ControlChars.Lf & " <td width=""4""> - </td> " & ControlChars.Lf & " <td>" & System.Net.WebUtility.HtmlEncode(row.Description.ToString()) & "</td> " & ControlChars.Lf & " </tr> " & ControlChars.Lf)
                Else
                    strHtml.Append("<tr style=""background-color:White; font-size:small; font-family:Verdana""> " & ControlChars.Lf & " <td width=""4""> + </td> " & ControlChars.Lf & " <td>" & System.Net.WebUtility.HtmlEncode(row.Description.ToString()) & "</td> " & ControlChars.Lf & " </tr> " & ControlChars.Lf)
                End If
                If (row.IsExpanded) Then
                    strHtml.Append("<tr>" & ControlChars.Lf & "<td> </td>" & ControlChars.Lf & "<td>")
                    ' A group-by row's children are the rows of its first child band, so
                    ' ChildBands(0) holds the grouped rows.
                    createHtmlExportTableRows(grid, row.ChildBands(0).Rows, strHtml, row.ChildBands(0).Band, columnIndex)
                    strHtml.Append("</td>" & ControlChars.Lf & "</tr> " & ControlChars.Lf)
                End If
            Else

                Dim strHeaderCaption As String

                ' Write the column headers
                If rowCnt = 0 Then
                    ' Headers are written only when the first row of this collection is a data
                    ' row. When a collection starts with a group-by row, each nested group table
                    ' writes its own headers.
                    strHtml.Append("<tr> " & ControlChars.Lf)

                    For iCol As Integer = 0 To columnIndex.Count - 1
                        Dim col As Infragistics.Win.UltraWinGrid.UltraGridColumn = row.Cells(columnIndex(iCol)).Column

                        strHeaderCaption = col.Header.Caption.ToString()

                        Dim strHeaderStyle As String = GetHeaderStyle(grid, col)
                        ' The header style template contains $(height) and $(width) placeholders,
                        ' which are replaced by the header height and column width as plain
                        ' numbers. For example, a width of 120 becomes "120".
                        strHtml.Append("<td " & strHeaderStyle.Replace("$(height)", col.Header.Height).Replace("$(width)", col.Width) & ">" & strHeaderCaption & "</td>" & ControlChars.Lf)

                    Next

                    strHtml.Append("</tr> " & ControlChars.Lf)
                End If

                ' determine cell style (alternate row color)
                If (bAlternataedColor = True) Then
                    ' The flag selects the row style and is then flipped, so the cell style test
                    ' below sees the opposite value. The first row gets row style 1, the flag
                    ' becomes False, and the cells get cell style 1. The second row gets style 2
                    ' for both. Group-by rows do not flip the flag.
                    strHtml.Append("<tr " & GetRowStyle1(grid) & ">" & ControlChars.Lf)
                    bAlternataedColor = False
                Else
                    strHtml.Append("<tr " & GetRowStyle2(grid) & ">" & ControlChars.Lf)
                    bAlternataedColor = True
                End If

                For iCol As Integer = 0 To columnIndex.Count - 1
                    Dim strCellText As String = ""

                    Dim col As Infragistics.Win.UltraWinGrid.UltraGridColumn = row.Cells(columnIndex(iCol)).Column

                    strHeaderCaption = col.Header.Caption.ToString()

                    strCellText = System.Net.WebUtility.HtmlEncode(row.Cells(columnIndex(iCol)).Text.ToString())

                    Dim strCellStyle As String

                    If bAlternataedColor = False Then
                        strCellStyle = GetCellStyle1(grid, col)
                    Else
                        strCellStyle = GetCellStyle2(grid, col)
                    End If

                    ' Cell placeholders use the row height and column width, unlike the header,
                    ' which uses the header height.
                    strCellStyle = strCellStyle.Replace("$(height)", row.Height).Replace("$(width)", col.Width)

                    ' A column whose caption is "Image", in any letter case, is treated as holding
                    ' image bytes instead of text.
                    If strHeaderCaption.ToLower = "Image".ToLower Then
                        'html export image

                        Dim imageBytes As Byte() = CType(row.Cells(columnIndex(iCol)).Value, Byte())

                        ' The bytes are embedded as a base64 data URI, so the HTML file needs no
                        ' separate image files. The MIME type is given as PNG.
                        Dim imreBase64Data As String = Convert.ToBase64String(imageBytes)
                        strHtml.Append("<td " & strCellStyle & "><img style=""height: inherit; "" src=""data:image/png;base64," & imreBase64Data & """></td>")
                    Else
                        strHtml.Append("<td " & strCellStyle & ">" & strCellText & "</td>")
                    End If

                Next

                strHtml.Append("</tr> " & ControlChars.Lf)
            End If

        Next

        strHtml.Append("</table> " & ControlChars.Lf)
    End Sub

    ''' <summary>
    ''' Expands or collapses the filtered-in data rows of the top level, based on a top-level row
    ''' the user acted on. When band-0 rows are selected, only those rows are changed. intMode 0
    ''' expands every affected row. Any other value expands rows that have children and collapses
    ''' those that do not.
    ''' </summary>
    Public Shared Sub GetExpandToggle(ByVal grid As Infragistics.Win.UltraWinGrid.UltraGrid, ByVal rowCurrent As Infragistics.Win.UltraWinGrid.UltraGridRow, ByRef intMode As Integer)
        'intMode = 0 expand toggle
        'intMode = 1 expand branch toggle
        Try
            With grid

                If rowCurrent Is Nothing Then
                    Exit Sub
                End If

                ' Child-band rows are ignored, so the toggle only works from the top level.
                If rowCurrent.Band.Index <> 0 Then
                    Exit Sub
                End If

                Dim blnRowSelected As Boolean = False
                ' Rows removed by a filter, and group-by header rows, are not part of the list and
                ' keep their state.
                Dim rows() As Infragistics.Win.UltraWinGrid.UltraGridRow = .Rows.GetFilteredInNonGroupByRows

                If .Selected.Rows.Count > 0 Then
                    ' Only the band of the first selected row is checked to decide whether the
                    ' action is limited to the selection.
                    If .Selected.Rows(0).Band.Index = 0 Then
                        blnRowSelected = True
                    End If
                End If

                ' The direction comes from the clicked row alone. If it is expanded, every
                ' affected row is collapsed, even rows that were already collapsed.
                If rowCurrent.Expanded = True Then

                    For Each r As Infragistics.Win.UltraWinGrid.UltraGridRow In rows
                        If blnRowSelected = True Then
                            If r.Selected = True Then
                                r.CollapseAll()
                            End If
                        Else
                            r.CollapseAll()
                        End If

                    Next
                Else
                    For Each r As Infragistics.Win.UltraWinGrid.UltraGridRow In rows

                        If intMode = 0 Then
                            If blnRowSelected = True Then
                                If r.Selected = True Then
                                    r.ExpandAll()
                                End If
                            Else
                                r.ExpandAll()
                            End If
                        Else
                            If blnRowSelected = True Then
                                If r.Selected = True Then
                                    ' HasChild decides it in branch mode: rows without child rows
                                    ' are collapsed instead of expanded.
                                    If r.HasChild Then
                                        r.ExpandAll()
                                    Else
                                        r.CollapseAll()
                                    End If
                                End If
                            Else
                                If r.HasChild = True Then
                                    r.ExpandAll()
                                Else
                                    r.CollapseAll()
                                End If
                            End If
                        End If
                    Next
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the type editor of a single band. It wraps the grid in a PGUltraGridLayout.LayGrid for
    ''' bandIndex, looks up the band's index in the wrapper by key, and opens the UITypeEditor that
    ''' TypeDescriptor reports for that band entry. A RuntimeServiceProvider acts as both context
    ''' and service provider.
    ''' </summary>
    Public Shared Sub ShowPropertyColumns(ByRef ug As Infragistics.Win.UltraWinGrid.UltraGrid, Optional ByVal gridEditMode As UGrid.enumGridLayoutMode = enumGridLayoutMode.Table, Optional ByVal bandIndex As Integer = 0)
        Try


            Dim TA As BandEnumerator
            TA = ug.DisplayLayout.Bands.GetEnumerator
            While TA.MoveNext
                If TA.Current.RowLayoutStyle = RowLayoutStyle.None Then
                    Exit While
                End If
                Exit While
            End While

            Dim layGrid As PGUltraGridLayout.LayGrid
            layGrid = New PGUltraGridLayout.LayGrid(ug, bandIndex)
            Dim strBandKey As String = ug.DisplayLayout.Bands(bandIndex).Key
            ' The wrapper's index forms the property name "#" plus the index under which each
            ' entry of layGrid.Bands is exposed. For example, index 0 gives "#0".
            Dim bandIdx As Integer = layGrid.Bands.GetIndex(strBandKey)

            ' Get a UITypeEditor for the band instance.
            Dim uiype As System.Drawing.Design.UITypeEditor = CType(System.ComponentModel.TypeDescriptor.GetProperties(layGrid.Bands)("#" & bandIdx.ToString).GetEditor(GetType(System.Drawing.Design.UITypeEditor)), System.Drawing.Design.UITypeEditor)
            Dim rsp As New RuntimeServiceProvider
            ' The value returned by EditValue is not stored.
            uiype.EditValue(rsp, rsp, layGrid.Bands(bandIdx))

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Shows dlgPropertyGrid modally. With showAll, its GalsaRen1 property grid edits the UltraGrid
    ''' itself. Otherwise it edits a LayGrid wrapper for bandIndex, with a filter string chosen by
    ''' the layout mode. StU and LayoutSave are handed to the dialog before it opens.
    ''' </summary>
    Public Shared Sub ShowPropertyGrid(ByRef ug As Infragistics.Win.UltraWinGrid.UltraGrid, Optional ByVal gridEditMode As UGrid.enumGridLayoutMode = enumGridLayoutMode.Table, Optional ByVal showAll As Boolean = False, Optional ByVal bandIndex As Integer = -1,
                                        Optional ByVal StU As MelneNorSettings.MelneNorSettings = Nothing, Optional ByVal LayoutSave As Boolean = True)

        Try


            ' shows a form containing a intelligent PropertyGrid for the given UltraGrid
            Dim TA As BandEnumerator
            TA = ug.DisplayLayout.Bands.GetEnumerator
            While TA.MoveNext
                If TA.Current.RowLayoutStyle = RowLayoutStyle.None Then
                    Exit While
                End If
                Exit While
            End While

            Dim propGrid As dlgPropertyGrid
            propGrid = New dlgPropertyGrid
            propGrid.StU = StU
            propGrid.LayoutSave = LayoutSave

            If showAll = True Then
                propGrid.GalsaRen1.SelectedObject = ug
            Else
                Dim layGrid As PGUltraGridLayout.LayGrid

                layGrid = New PGUltraGridLayout.LayGrid(ug, bandIndex)
                propGrid.GalsaRen1.SelectedObject = layGrid

                If gridEditMode = enumGridLayoutMode.Table Then
                    ' Table mode sets the filter string "T", and any other mode sets "D". The
                    ' filter string does not apply when showAll is set.
                    propGrid.GalsaRen1.BrowsableAttributesString = "T"
                Else
                    propGrid.GalsaRen1.BrowsableAttributesString = "D"
                End If
            End If


            ' ShowDialog blocks until the dialog closes. A form shown modally is not disposed on
            ' close, so it is disposed explicitly afterwards.
            propGrid.ShowDialog()

            propGrid.Dispose()
            propGrid = Nothing
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Forces the value of a string-typed cell to lower or upper case according to
    ''' intCharacterCasing. Normal casing, DBNull values and columns of other data types are left
    ''' alone. The value is written only when the case actually differs, so a cell that is already
    ''' correct is not assigned again.
    ''' </summary>
    Public Shared Sub CellValueCharacterCasing(ByRef ugCell As Infragistics.Win.UltraWinGrid.UltraGridCell, ByRef intCharacterCasing As CharacterCasing)


        Try

            If (Not IsDBNull(ugCell.Value)) Then
                ' The column's DataType is checked, not the value's type, so non-string columns
                ' are never changed.
                If ugCell.Column.DataType Is GetType(String) Then
                    If (intCharacterCasing = CharacterCasing.Lower) Then
                        If (ugCell.Value.ToString <> ugCell.Value.ToString.ToLower) Then
                            ugCell.Value = ugCell.Value.ToString.ToLower
                        End If
                    ElseIf intCharacterCasing = CharacterCasing.Upper Then
                        If (ugCell.Value.ToString <> ugCell.Value.ToString.ToUpper) Then
                            ugCell.Value = ugCell.Value.ToString.ToUpper
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Writes or clears a validation error on the DataRow behind a grid cell or row. The grid then
    ''' shows it through the SupportDataErrorInfo setting made in DefaultRowAppearance. A Nothing
    ''' text counts as empty, which means clear. Any e that is not a cell is cast to UltraGridRow,
    ''' and a failed cast is rethrown.
    ''' </summary>
    Public Shared Sub SetUgError(ByRef e As Object, ByVal ErrorText As String)
        Try
            If ErrorText Is Nothing Then
                ErrorText = ""
            End If

            If TypeOf e Is UltraWinGrid.UltraGridCell Then
                Dim ugCell As UltraGridCell = CType(e, UltraGridCell)
                Dim row As UltraGridRow = ugCell.Row

                ' Rows with no bound list object are skipped. The cast below expects the binding
                ' to supply a DataRowView.
                If (Not row.ListObject() Is Nothing) Then
                    Dim dr As DataRow = CType(row.ListObject(), DataRowView).Row
                    ' The DataTable column is found by the grid column's Key, so the two must
                    ' match.
                    Dim dc As DataColumn = dr.Table.Columns.Item(ugCell.Column.Key)

                    ' Clearing one cell error keeps the row error while any other column is still
                    ' in error. For example, if A and B are in error and A is cleared, B still
                    ' holds the row marker.
                    If ErrorText.Length = 0 Then
                        dr.SetColumnError(dc, ErrorText)
                        If (dr.GetColumnsInError().Length = 0) Then
                            dr.RowError = ErrorText
                        End If
                    Else
                        ' Setting an error marks both the cell and the row and gives an audible
                        ' beep.
                        dr.SetColumnError(dc, ErrorText)
                        dr.RowError = ErrorText
                        Beep()
                    End If
                End If
            Else
                Dim row As UltraGridRow = CType(e, UltraGridRow)
                If (Not row.ListObject() Is Nothing) Then
                    Dim dr As DataRow = CType(row.ListObject(), DataRowView).Row
                    If ErrorText.Length = 0 Then
                        ' ClearErrors removes the row error together with every column error of
                        ' that row.
                        dr.ClearErrors()
                    Else
                        dr.RowError = ErrorText
                        ' The row is refreshed so the new error marker shows at once.
                        row.Refresh()
                        Beep()
                    End If
                End If
            End If


        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Maps the filter's logical operator to text: And gives "AND", and any other value gives "OR".
    ''' </summary>
    Public Shared Function GetColumnFilterLogicalOperatorStr(ByRef ugCf As UltraWinGrid.ColumnFilter) As String
        Dim strLogicalOperator As String
        If ugCf.LogicalOperator = FilterLogicalOperator.And Then
            strLogicalOperator = "AND"
        Else
            strLogicalOperator = "OR"
        End If

        Return strLogicalOperator
    End Function

End Class
