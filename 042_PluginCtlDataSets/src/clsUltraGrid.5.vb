Imports GalsaRen
Imports System.Collections.Generic
Imports System.Drawing.Printing
Imports System.Text
Imports GalsaRen.dlgPropertyGrid
Imports JalleLia.clsCamMan
Imports BrariTro
Imports EvteVik
Imports GalbeVex.LocalizedText
Imports MelneNorResources.R
Imports MelneNorResources.R.enumLanguage
Imports MelneNorSettings
Imports Infragistics.Documents.Excel
Imports Infragistics.Win
Imports Infragistics.Win.Layout
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinInsbar

Partial Public Class clsUltraGrid

    Private Shared Sub TraverseAllRowsHelperHtml(ByVal rows As Infragistics.Win.UltraWinGrid.RowsCollection, ByRef rowsCount As Integer, ByRef groupByRowsCount As Integer, ByVal sb As StringBuilder)

        ' rows(0) would throw on an empty collection, so an empty collection gets a table without
        ' a background colour.
        If (rows.Count = 0) Then
            sb.AppendLine("<table border=""1"" style=""border-collapse:collapse;"" width=""100%"">")
        Else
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

            ' The header comes from the first row's band and is written once per collection.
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
            strCol = String.Format("<td>{0}</td>", "&gt;")

            For Each iCol As Integer In listUgColIndex
                If (strCol.Length = 0) Then
                    strCol = String.Format("<td>{0}</td>", System.Net.WebUtility.HtmlEncode(row.Cells(iCol).Text))
                Else
                    strCol = strCol & String.Format("<td>{0}</td>", System.Net.WebUtility.HtmlEncode(row.Cells(iCol).Text))
                End If
            Next

            sb.AppendLine(strCol)
            sb.AppendLine("</tr>")

            i = i + 1

            ' The counters are ByRef, so they add up group-by rows and data rows separately across
            ' all recursion levels.
            If TypeOf row Is UltraGridGroupByRow Then
                ' if the current row is a group-by row, then increment the groupByRowsCount variable.
                Dim groupbyrow As UltraGridGroupByRow = DirectCast(row, UltraGridGroupByRow)
                groupByRowsCount = groupByRowsCount + 1
            Else
                rowsCount = rowsCount + 1
            End If

            ' check if current row have childrows
            If (Not row.ChildBands Is Nothing) Then
                sb.AppendLine("<tr>")
                ' The blank cell plus a colspan of the column count keeps the nested table inside
                ' the parent's column grid.
                sb.AppendLine("<td>&nbsp;</td><td colspan=""" & listUgColIndex.Count & """>")

                ' Get the rows from the child band, keeping in mind that there could be more than one child band.

                ' Loop through the rows of the child bands
                Dim childBand As Infragistics.Win.UltraWinGrid.UltraGridChildBand = Nothing
                For Each childBand In row.ChildBands
                    ' Hidden child bands are skipped, but the surrounding row and cell are still
                    ' written.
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

            output = createHtmlExportTable(grid, title)

            output &= "</body>" & ControlChars.Lf
            output &= "</html>" & ControlChars.Lf
            sb.Append(output)


            output = sb.ToString

            ' The existing file is removed first. WriteAllText with Encoding.UTF8 then writes the
            ' file with a byte order mark.
            If System.IO.File.Exists(filePath) Then
                Call EvteVik.EvteVik.FileDelete(filePath, True)
            End If

            System.IO.File.WriteAllText(filePath, output, System.Text.Encoding.UTF8)


        Catch ex As Exception
            ' Errors are only shown and not rethrown, so the caller cannot tell that the export
            ' failed.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    Private Shared Function createHtmlExportTable(ByVal grid As Infragistics.Win.UltraWinGrid.UltraGrid, ByVal title As String) As String
        Dim output As String
        Dim sb As New StringBuilder(String.Format("<h1>{0} - [{1} {2}]</h1>", title, Now.ToShortDateString, Now.ToShortTimeString) & ControlChars.Lf)
        sb.Append(ControlChars.Lf)

        Try
            Dim listUgColIndex As New Generic.List(Of Integer)
            Dim ugBand As UltraWinGrid.UltraGridBand
            ugBand = grid.DisplayLayout.Bands(0)
            ' Builds the export column order from VisiblePosition and skips hidden columns. For
            ' example, columns with index 0 at position 2, index 1 at position 0 (hidden) and
            ' index 2 at position 1 give [2, 0]. Only band 0 is read, and the same list is used at
            ' every nesting level.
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

            createHtmlExportTableRows(grid, grid.Rows, sb, ugBand, listUgColIndex)

            output = sb.ToString
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            ' On error the HTML built so far is returned, so the caller still writes a partial
            ' table.
            output = sb.ToString
        End Try

        Return output
    End Function

    Private Shared Sub createHtmlExportTableRows(ByVal grid As Infragistics.Win.UltraWinGrid.UltraGrid, ByVal rows As Infragistics.Win.UltraWinGrid.RowsCollection, ByVal strHtml As StringBuilder, ByVal band As Infragistics.Win.UltraWinGrid.UltraGridBand, ByVal columnIndex As Generic.List(Of Integer))
        'create html table for exporting data to excel format

        Dim bAlternataedColor As Boolean = True
        strHtml.Append("<table border=""1"" " & GetTableStyle(grid) & " > " & ControlChars.Lf)

        For rowCnt As Integer = 0 To rows.Count - 1
            Dim row As Infragistics.Win.UltraWinGrid.UltraGridRow = rows(rowCnt)

            If (row.IsGroupByRow = True) Then
                ' Collapsed groups export only their "+" line. Only expanded groups export their
                ' rows, in a nested table.
                If (row.IsExpanded = True) Then
                    strHtml.Append("<tr style=""background-color:White; font-size:small; font-family:Verdana""> " & ControlChars.Lf & " <td width=""4""> - </td> " & ControlChars.Lf & " <td>" & System.Net.WebUtility.HtmlEncode(row.Description.ToString()) & "</td> " & ControlChars.Lf & " </tr> " & ControlChars.Lf)
                Else
                    strHtml.Append("<tr style=""background-color:White; font-size:small; font-family:Verdana""> " & ControlChars.Lf & " <td width=""4""> + </td> " & ControlChars.Lf & " <td>" & System.Net.WebUtility.HtmlEncode(row.Description.ToString()) & "</td> " & ControlChars.Lf & " </tr> " & ControlChars.Lf)
                End If
                If (row.IsExpanded) Then
                    strHtml.Append("<tr>" & ControlChars.Lf & "<td> </td>" & ControlChars.Lf & "<td>")
                    createHtmlExportTableRows(grid, row.ChildBands(0).Rows, strHtml, row.ChildBands(0).Band, columnIndex)
                    strHtml.Append("</td>" & ControlChars.Lf & "</tr> " & ControlChars.Lf)
                End If
            Else

                Dim strHeaderCaption As String

                ' Write the column headers
                If rowCnt = 0 Then
                    strHtml.Append("<tr> " & ControlChars.Lf)

                    For iCol As Integer = 0 To columnIndex.Count - 1
                        Dim col As Infragistics.Win.UltraWinGrid.UltraGridColumn = row.Cells(columnIndex(iCol)).Column

                        strHeaderCaption = col.Header.Caption.ToString()

                        Dim strHeaderStyle As String = GetHeaderStyle(grid, col)
                        strHtml.Append("<td " & strHeaderStyle.Replace("$(height)", col.Header.Height).Replace("$(width)", col.Width) & ">" & strHeaderCaption & "</td>" & ControlChars.Lf)

                    Next

                    strHtml.Append("</tr> " & ControlChars.Lf)
                End If

                ' determine cell style (alternate row color)
                If (bAlternataedColor = True) Then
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

                    ' The flag was already flipped for this row, so False means row style 1 was
                    ' just written and cell style 1 matches it.
                    If bAlternataedColor = False Then
                        strCellStyle = GetCellStyle1(grid, col)
                    Else
                        strCellStyle = GetCellStyle2(grid, col)
                    End If

                    ' Fills the $(height) and $(width) placeholders of the style with the row
                    ' height and the column width.
                    strCellStyle = strCellStyle.Replace("$(height)", row.Height).Replace("$(width)", col.Width)

                    ' The column is recognised by its caption, ignoring case. Its Value must be a
                    ' Byte array: DBNull fails the cast and Nothing makes ToBase64String throw.
                    If strHeaderCaption.ToLower = "Image".ToLower Then
                        'html export image

                        Dim imageBytes As Byte() = CType(row.Cells(columnIndex(iCol)).Value, Byte())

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

    Public Shared Sub GetFilterSimpleAddValue(ByVal grid As Infragistics.Win.UltraWinGrid.UltraGrid, ByRef strDataColumnKey As String, ByRef strDataColumnValue As String)
        ' display as additional filter condition

        Try
            ' Both outputs are reset first, so with no active cell, or after a caught exception,
            ' the caller gets Nothing instead of a value from an earlier call.
            strDataColumnKey = Nothing
            strDataColumnValue = Nothing

            With grid

                ' get the acive cell
                If (Not .ActiveCell Is Nothing) Then

                    strDataColumnKey = .ActiveCell.Column.Key
                    ' For drop-down lists the stored Value is used, not the displayed text.
                    If (.ActiveCell.Column.Style = ColumnStyle.DropDownList) Then
                        strDataColumnValue = CStr(.ActiveCell.Value)
                    Else
                        With .ActiveCell
                            ' Only a String column in edit mode reads the selection. For the text
                            ' "Berlin", no selection gives "Berlin", selecting "Ber" from SelStart
                            ' 0 gives "Ber%", and selecting "rli" from SelStart 2 gives "%rli%".
                            If (.Column.DataType.FullName = "System.String" And .IsInEditMode) Then ' if in edit mode-> always use current cell-text
                                If (.SelLength = 0) Then
                                    strDataColumnValue = .Text
                                ElseIf (.SelStart = 0) Then
                                    strDataColumnValue = .SelText & "%" ' begins with
                                Else
                                    strDataColumnValue = "%" & .SelText & "%" ' contains
                                End If
                            Else
                                ' A DBNull value makes CStr throw. The catch then shows it, and
                                ' strDataColumnKey stays set while the value stays Nothing.
                                strDataColumnValue = CStr(.Value)
                            End If
                        End With
                    End If
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    Public Shared Sub GetExpandToggle(ByVal grid As Infragistics.Win.UltraWinGrid.UltraGrid, ByVal rowCurrent As Infragistics.Win.UltraWinGrid.UltraGridRow, ByRef intMode As Integer)
        'intMode = 0 expand toggle
        'intMode = 1 expand branch toggle
        Try
            With grid

                If rowCurrent Is Nothing Then
                    Exit Sub
                End If

                ' Only a row of band 0 triggers the toggle.
                If rowCurrent.Band.Index <> 0 Then
                    Exit Sub
                End If

                Dim blnRowSelected As Boolean = False
                ' Only filtered-in, non-group-by rows are changed. Filtered-out rows keep their
                ' state.
                Dim rows() As Infragistics.Win.UltraWinGrid.UltraGridRow = .Rows.GetFilteredInNonGroupByRows

                ' When the selection starts in band 0, only selected rows are changed. Otherwise
                ' every filtered-in row is changed.
                If .Selected.Rows.Count > 0 Then
                    If .Selected.Rows(0).Band.Index = 0 Then
                        blnRowSelected = True
                    End If
                End If

                ' The direction depends only on rowCurrent. If it is expanded, all affected rows
                ' collapse, whatever their own state.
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
                            ' In branch mode rows with children expand and rows without children
                            ' collapse.
                            If blnRowSelected = True Then
                                If r.Selected = True Then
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

    Public Shared Sub ShowPropertyColumns(ByRef ug As Infragistics.Win.UltraWinGrid.UltraGrid, ByVal gridEditMode As clsUltraGrid.enumGridLayoutMode, ByVal bandIndex As Integer)
        Try


            Dim TA As BandEnumerator
            TA = ug.DisplayLayout.Bands.GetEnumerator
            While TA.MoveNext
                If TA.Current.RowLayoutStyle = RowLayoutStyle.None Then
                    Exit While
                End If
                Exit While
            End While

            Dim layGrid As clsPGUltraGridLayout.LayGrid
            layGrid = New clsPGUltraGridLayout.LayGrid(ug, bandIndex)
            Dim strBandKey As String = ug.DisplayLayout.Bands(bandIndex).Key
            Dim bandIdx As Integer = layGrid.Bands.GetIndex(strBandKey)

            ' Get a UITypeEditor for the band instance.
            Dim uiype As System.Drawing.Design.UITypeEditor = CType(System.ComponentModel.TypeDescriptor.GetProperties(layGrid.Bands)("#" & bandIdx.ToString).GetEditor(GetType(System.Drawing.Design.UITypeEditor)), System.Drawing.Design.UITypeEditor)
            Dim rsp As New clsRuntimeServiceProvider
            ' The same service provider serves as both the context and the provider for the
            ' editor.
            uiype.EditValue(rsp, rsp, layGrid.Bands(bandIdx))

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    Public Shared Sub ShowPropertyGrid(ByRef ug As Infragistics.Win.UltraWinGrid.UltraGrid, ByVal gridEditMode As clsUltraGrid.enumGridLayoutMode, ByVal showAll As Boolean, ByVal bandIndex As Integer)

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

            ' showAll edits the grid itself. Otherwise a LayGrid wrapper is edited, and the
            ' browsable filter "T" or "D" is chosen by the layout mode.
            If showAll = True Then
                propGrid.GalsaRen1.SelectedObject = ug
            Else
                Dim layGrid As clsPGUltraGridLayout.LayGrid

                layGrid = New clsPGUltraGridLayout.LayGrid(ug, bandIndex)
                propGrid.GalsaRen1.SelectedObject = layGrid

                If gridEditMode = enumGridLayoutMode.DEFAULT_LAYOUT Then
                    propGrid.GalsaRen1.BrowsableAttributesString = "T"
                Else
                    propGrid.GalsaRen1.BrowsableAttributesString = "D"
                End If
            End If


            ' Modal. The dialog is disposed only after it closes normally.
            propGrid.ShowDialog()

            propGrid.Dispose()
            propGrid = Nothing
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    Public Shared Sub CellValueCharacterCasing(ByRef ugCell As Infragistics.Win.UltraWinGrid.UltraGridCell, ByRef intCharacterCasing As CharacterCasing)


        Try

            If (Not IsDBNull(ugCell.Value)) Then
                If ugCell.Column.DataType Is GetType(String) Then
                    If (intCharacterCasing = CharacterCasing.Lower) Then
                        ' The value is assigned only when the casing changes it, so unchanged
                        ' cells are not written. DBNull and non-string columns are left as they
                        ' are, and CharacterCasing.Normal changes nothing.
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

    Public Shared Sub SetUgError(ByRef e As Object, ByVal ErrorText As String)
        Try
            ' Nothing is treated as empty text, which clears the error.
            If ErrorText Is Nothing Then
                ErrorText = ""
            End If

            If TypeOf e Is UltraWinGrid.UltraGridCell Then
                Dim ugCell As UltraGridCell = CType(e, UltraGridCell)
                Dim row As UltraGridRow = ugCell.Row

                ' Rows without a list object are left unchanged. Otherwise the list object must be
                ' a DataRowView, or the cast throws.
                If (Not row.ListObject() Is Nothing) Then
                    Dim dr As DataRow = CType(row.ListObject(), DataRowView).Row
                    Dim dc As DataColumn = dr.Table.Columns.Item(ugCell.Column.Key)

                    ' Clearing a column error clears the row error only when no other column is
                    ' still in error, so the row stays marked while any column is.
                    If ErrorText.Length = 0 Then
                        dr.SetColumnError(dc, ErrorText)
                        If (dr.GetColumnsInError().Length = 0) Then
                            dr.RowError = ErrorText
                        End If
                    Else
                        dr.SetColumnError(dc, ErrorText)
                        dr.RowError = ErrorText
                        Beep()
                    End If
                End If
            Else
                ' Anything that is not a cell must be a row. Any other type fails this cast and is
                ' rethrown.
                Dim row As UltraGridRow = CType(e, UltraGridRow)
                If (Not row.ListObject() Is Nothing) Then
                    Dim dr As DataRow = CType(row.ListObject(), DataRowView).Row
                    If ErrorText.Length = 0 Then
                        ' ClearErrors also removes all column errors of the row.
                        dr.ClearErrors()
                    Else
                        dr.RowError = ErrorText
                        ' Refresh makes the grid redraw the row with the new row error.
                        row.Refresh()
                        Beep()
                    End If
                End If
            End If


        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Shared Function GetColumnFilterLogicalOperatorStr(ByRef ugCf As UltraWinGrid.ColumnFilter) As String
        Dim strLogicalOperator As String
        ' Every operator other than And gives "OR".
        If ugCf.LogicalOperator = FilterLogicalOperator.And Then
            strLogicalOperator = "AND"
        Else
            strLogicalOperator = "OR"
        End If

        Return strLogicalOperator
    End Function

    Public Shared Function GetFilterConditionStr(ByRef ugFc As FilterCondition) As String
        Dim strFilterCondition As String

        ' {0} and {1} are String.Format placeholders. Unlisted operators fall back to the LIKE
        ' pattern.
        If ugFc.ComparisionOperator = FilterComparisionOperator.DoesNotStartWith Then
            strFilterCondition = "{0} LIKE {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.DoesNotEndWith Then
            strFilterCondition = "{0} LIKE {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.DoesNotContain Then
            strFilterCondition = "NOT({0} LIKE {1})"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.EndsWith Then
            strFilterCondition = "NOT({0} LIKE {1})"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.DoesNotMatch Then
            strFilterCondition = "NOT({0} LIKE {1})"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.StartsWith Then
            strFilterCondition = "NOT({0} LIKE {1})"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.Contains Then
            strFilterCondition = "{0} LIKE {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.Equals Then
            strFilterCondition = "{0} = {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.GreaterThan Then
            strFilterCondition = "{0} > {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.GreaterThanOrEqualTo Then
            strFilterCondition = "{0} >= {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.LessThan Then
            strFilterCondition = "{0} < {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.LessThanOrEqualTo Then
            strFilterCondition = "{0} <= {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.Like Then
            strFilterCondition = "{0} LIKE {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.Match Then
            strFilterCondition = "{0} LIKE {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.NotEquals Then
            strFilterCondition = "{0} <> {1}"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.NotLike Then
            strFilterCondition = "NOT({0} LIKE {1})"
        ElseIf ugFc.ComparisionOperator = FilterComparisionOperator.Custom Then
            strFilterCondition = "{0} LIKE {1}"
        Else
            strFilterCondition = "{0} LIKE {1}"
        End If

        Return strFilterCondition
    End Function

    Private Shared Function PointsToPixel(ByRef grid As UltraWinGrid.UltraGrid, ByVal points As Single) As Integer

        Dim g As Graphics
        ' A Graphics object is created for each call only to read DpiX, and it is disposed before
        ' returning.
        g = grid.CreateGraphics()

        Dim pixel As Integer
        ' Points are 1/72 inch. For example, 12 points at 96 DPI gives 12 * 96 / 72 = 16 pixels.
        ' CInt rounds halves to even.
        pixel = CInt(points * g.DpiX / 72)

        g.Dispose()
        g = Nothing

        Return pixel
    End Function

    Private Shared Function Odd(ByVal x As Long) As Boolean
        If ((x Mod 2) = 0) Then
            Return True
        Else
            Return False
        End If
    End Function

End Class
