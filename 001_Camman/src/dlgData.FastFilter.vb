' Validates keystrokes in the data grid, filters the grid quickly from the active cell, and
' handles filter reset, layout load and save, the pre-filter dialog, plugin feedback and the
' filter-over-columns control. On F3 or a tool command, FastFilterDoubleClickCell_Before stores
' the edit-mode selection of the active cell. FastFilterDoubleClickCell then turns the cell value,
' an optional range dialog and the wildcard settings into column filter conditions, and calls
' FilterRowApply. Its Finally block calls FastFilterDoubleClickCell_After, so a stored selection
' is used by at most one filter run. The filter-over-columns handlers copy their event arguments
' into the fields ending in C and reload the data, and CtlFilterOverColumnsInit pushes those
' fields back into the control.
Imports System.ComponentModel
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinDock
Imports PluginIface.PluginCtlIface
Imports PrilaTix
Imports PluginMIface

Partial Public Class dlgData
    Inherits System.Windows.Forms.Form
    Implements PluginIface.IFrmData

#Region "Declaration"

#End Region

#Region "Kopie bei neuen Formular oder Variablen anpassen"


    ''' <summary>Ug OnKeyPress Init</summary>
    Public Sub UltraGrid_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByVal bCheckReadOnly As Boolean)
        ' Builds the text the cell would hold after this keystroke and sets Handled to swallow the
        ' key when that text does not fit the column. Any exception is shown in a message box and
        ' the key passes.
        Try
            'Override ohne Print ein weiteres Element
            Dim ug As Infragistics.Win.UltraWinGrid.UltraGrid = sender
            ' The sender must be an UltraGrid; any other sender makes the cast throw, and the
            ' catch below reports it.
            Dim _UltraGridCell As Infragistics.Win.UltraWinGrid.UltraGridCell = ug.ActiveCell
            If IsNothing(_UltraGridCell) Then Exit Sub

            'Is DataRow?
            If _UltraGridCell.Row.IsDataRow = False Then Exit Sub

            'Private Chars
            If Char.IsControl(e.KeyChar) Then Exit Sub

            'Die Style und Value Types werden immer über den aktuellen Cell festgelegt
            If Not ((_UltraGridCell.Column.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate) Or ((_UltraGridCell.Column.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Default) And ((_UltraGridCell.Column.DataType = GetType(Short)) Or (_UltraGridCell.Column.DataType = GetType(Integer)) Or (_UltraGridCell.Column.DataType = GetType(Double))))) Then Exit Sub

            ' The typed character replaces the current selection. For example, text "123" with
            ' SelectionStart 1 and SelectionLength 1, typed "9", gives "193".
            Dim strText As String = ug.ActiveCell.EditorResolved.CurrentEditText.ToString
            strText = strText.Remove(ug.ActiveCell.EditorResolved.SelectionStart, ug.ActiveCell.EditorResolved.SelectionLength)
            strText = strText.Insert(ug.ActiveCell.EditorResolved.SelectionStart, e.KeyChar)

            'ValueList (Dropdown)
            If (_UltraGridCell.Column.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate) AndAlso (TypeOf (_UltraGridCell.ValueListResolved) Is UltraDropDown) Then
                Dim _UltraDropDown As UltraDropDown = _UltraGridCell.ValueListResolved
                Dim TaDataTable As DataTable = _UltraDropDown.DataSource
                ' The match is ordinal, so it is case-sensitive. Null column values are read as
                ' empty strings, and an empty string only starts with an empty strText, which
                ' cannot occur here because a character was just inserted.
                Dim rows = (From row In TaDataTable Where (If(row.Field(Of String)("part"), "").StartsWith(strText, StringComparison.Ordinal) Or If(row.Field(Of String)("short"), "").StartsWith(strText, StringComparison.Ordinal)) Select row)

                ' Setting Handled to True swallows the key. Only a keystroke whose resulting text
                ' begins a "part" or "short" value of the dropdown table gets through. The
                ' dropdown's DataSource must be a DataTable with those string columns.
                e.Handled = rows.Count <= 0
            Else
                'Not a ValueList
                ' A lone minus sign is let through so that a negative number can be started.
                If ((_UltraGridCell.Column.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Default) AndAlso ((IsNothing(_UltraGridCell.Column.Format))) And (strText.Length > 0) And (strText <> System.Globalization.NumberFormatInfo.CurrentInfo.NegativeSign)) Then
                    ' Only columns with Style Default and no Format reach this check, so formatted
                    ' columns accept any character. For example, "40000" in a Short column fails
                    ' TryParse and the key is swallowed. TryParse uses the current culture.
                    If _UltraGridCell.Column.DataType = GetType(Short) Then
                        e.Handled = Not Short.TryParse(strText, Nothing)
                    ElseIf _UltraGridCell.Column.DataType = GetType(Integer) Then
                        e.Handled = Not Integer.TryParse(strText, Nothing)
                    ElseIf _UltraGridCell.Column.DataType = GetType(Double) Then
                        e.Handled = Not Double.TryParse(strText, Nothing)
                    End If
                End If
            End If

        Catch ex As Exception
            ' Errors are shown but not rethrown, so a failing check never blocks typing.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>Ug Escape Key Up</summary>
    Public Sub UltraGrid_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            ' Escape undoes all pending edits of the table, but only when no cell is being edited.
            If e.KeyCode = Keys.Escape Then
                ' GetChanges returns Nothing when no row is added, changed or deleted, so nothing
                ' is rejected then.
                Dim td As DataTable = _objDs.Tables("NCDATA")
                If IsNothing(td.GetChanges) Then Exit Sub

                Dim ug As Infragistics.Win.UltraWinGrid.UltraGrid = sender
                If Not IsNothing(ug.ActiveCell) Then
                    If ug.ActiveCell.IsInEditMode Then
                        Exit Sub 'Nicht RejectChanges bei InEditMode; dann wird nur ESC Leave ausgelöst, im Data-Edit-ESC Leave das RejectChanges ausführen
                    End If
                End If

                If td.GetChanges.Rows.Count > 0 Then
                    ' RejectChanges reverts every changed row of the table, not only the active
                    ' row.
                    td.RejectChanges()
                End If

            ElseIf e.KeyCode = Keys.F3 Then
                ' F3 first stores the edit selection so that the filter can use it as a wildcard
                ' pattern, then filters without the range dialog.
                FastFilterDoubleClickCell_Before()
                FastFilterDoubleClickCell(sender, False, False)
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


#End Region

    ''' <summary>Ung ist in Edit Mode</summary>
    Public Sub FastFilterDoubleClickCell_Before()
        ' The stored state is cleared first so that a stale selection never carries over. A
        ' selection is then stored only when the cell is in edit mode with text selected and is
        ' not a DropDownList. On error the state is cleared again.
        Try
            FastFilterDoubleClickCell_After() 'Init With Nothing

            Dim ugCell As UltraGridCell = UltraGrid1.ActiveCell
            If IsNothing(ugCell) Then Exit Sub

            If ugCell.StyleResolved <> ColumnStyle.DropDownList Then
                If ugCell.IsInEditMode AndAlso (ugCell.SelText.Length > 0) Then
                    _UgCellIsInEditMode = True
                    _UgCellSelStart = ugCell.SelStart
                    _UgCellSelText = ugCell.SelText
                End If
            End If

        Catch ex As Exception
            FastFilterDoubleClickCell_After() 'Init With Nothing
        End Try
    End Sub


    ''' <summary>FastFilter</summary>
    Public Sub FastFilterDoubleClickCell_After()
        ' Called at the start of _Before and in the Finally of FastFilterDoubleClickCell, so the
        ' three fields are always reset after a filter run.
        _UgCellIsInEditMode = False
        _UgCellSelStart = Nothing
        _UgCellSelText = String.Empty
    End Sub


    ''' <summary>
    ''' Filters on the active cell of UltraGrid1. True opens the from/to dialog. Unlike the F3 path,
    ''' this does not store the selection first.
    ''' </summary>
    Public Sub FastFilterDoubleClickCellTool(ByVal bFilterRowDlg As Boolean)
        Dim gridFilter As UltraGrid = UltraGrid1
        If bFilterRowDlg Then
            FastFilterDoubleClickCell(gridFilter, False, True)
        Else
            FastFilterDoubleClickCell(gridFilter, False, False)
        End If
    End Sub

    ''' <summary>FastFilter</summary>
    Public Sub FastFilterDoubleClickCell(ByVal ugSender As Infragistics.Win.UltraWinGrid.UltraGrid, ByVal bIsDoubleClick As Boolean, ByVal bFilterRowDlg As Boolean)
        ' The active cell is read from ugSender, but the filter is always built and applied on
        ' UltraGrid1.
        Try
            Dim ug As UltraGrid = UltraGrid1
            Dim ugCell As UltraGridCell = ugSender.ActiveCell
            If IsNothing(ugCell) Then Exit Sub

            Dim ugColumn As UltraGridColumn = ugCell.Column
            ' Text is the displayed text and Value is the stored value. Like conditions use the
            ' text; Equals conditions for CheckBox and DropDownList use the value.
            Dim strFilterValue As String = ugCell.Text
            Dim objFilterValue1 As Object = ugCell.Value
            Dim objFilterValue2 As Object = Nothing
            Dim bFilterRowCheck As Boolean = False

            ' The from/to dialog opens on a double-click when the setting _FrmNcDataFilterRowDlg
            ' is on, or whenever the caller asks for it. Edit mode is ended first so that the cell
            ' value is committed.
            If (bIsDoubleClick AndAlso _FrmNcDataFilterRowDlg) Or bFilterRowDlg Then
                'Von/Bis filtern
                ug.PerformAction(UltraGridAction.ExitEditMode)
                ' The dialog is filled with the column's caption, key, type and maximum length,
                ' and with the cell text as the first value.
                Dim dlgFr As New dlgFilterRow With {
                    .dbDc = _dbDc,
                    .Caption = ugCell.Column.Header.Caption,
                    .DataField = ugCell.Column.Key,
                    .DataType = ugCell.Column.DataType,
                    .MaxLength = ugCell.Column.MaxLength,
                    .Value1 = strFilterValue
                    }

                ' The results are read before Dispose, because the dialog's controls are not used
                ' after it is disposed.
                Dim dr As DialogResult = dlgFr.ShowDialog(Me)
                If dr = DialogResult.OK Then
                    objFilterValue1 = dlgFr.Value1
                    objFilterValue2 = dlgFr.Value2
                    ' When checked, all grid filters are cleared before this column's filter is
                    ' set.
                    bFilterRowCheck = dlgFr.CheckBox1.Checked
                End If
                dlgFr.Dispose()
                dlgFr = Nothing

                ' Cancel leaves the existing filters unchanged; the Finally block still resets the
                ' stored selection.
                If dr <> DialogResult.OK Then
                    Exit Sub
                End If
                ' The text used for Like conditions comes from Value1, or from Value2 when Value1
                ' is Nothing.
                If objFilterValue1 IsNot Nothing Then
                    strFilterValue = objFilterValue1.ToString
                ElseIf objFilterValue2 IsNot Nothing Then
                    strFilterValue = objFilterValue2.ToString
                End If
            Else
                ' Without the dialog, only data cells with a non-null value can be filtered;
                ' filter-row cells and empty cells do nothing.
                If ugCell.IsFilterRowCell Then Exit Sub
                If Not ugCell.IsDataCell Then Exit Sub
                If IsDBNull(ugCell.Value) Then Exit Sub

                If ugColumn.DataType Is GetType(DateTime) Then
                    ' The cell value is parsed as text in the current culture, and its time part
                    ' is dropped.
                    objFilterValue1 = DateTime.Parse(CStr(objFilterValue1)).Date
                    ' Value2 is parsed from the value already cut to midnight, so the range runs
                    ' from the cell's day at 00:00 up to the last tick before 00:00 of the next day.
                    ' For example, a cell at 14:30 gives the whole day of that cell.
                    objFilterValue2 = DateTime.Parse(CStr(objFilterValue1)).AddDays(1).AddTicks(-1)
                ElseIf ugColumn.DataType Is GetType(Short) Then
                    ' Both bounds are the same, so the >= and <= pair becomes an exact match. For
                    ' example, a cell holding 42 gives 42 <= x <= 42.
                    objFilterValue1 = Short.Parse(CStr(objFilterValue1))
                    objFilterValue2 = objFilterValue1
                ElseIf ugColumn.DataType Is GetType(Integer) Then
                    objFilterValue1 = Integer.Parse(CStr(objFilterValue1))
                    objFilterValue2 = objFilterValue1
                ElseIf ugColumn.DataType Is GetType(Double) Then
                    objFilterValue1 = Double.Parse(CStr(objFilterValue1))
                    objFilterValue2 = objFilterValue1
                End If
            End If

            'Wildcards without and With DropDown
            If ugCell.StyleResolved <> ColumnStyle.CheckBox Then 'Hack Checkbox
                ' CheckBox cells get no wildcards. A stored selection is used only outside a
                ' double-click. For example, in cell "08154711", selecting "0815" from position 0
                ' gives "0815%", and selecting "15" at position 2 gives "%15%".
                If Not bIsDoubleClick AndAlso ugCell.StyleResolved <> ColumnStyle.DropDownList AndAlso _UgCellIsInEditMode AndAlso (_UgCellSelText.Length > 0) Then
                    '#################################################################
                    'SelText At Start
                    'Ctypes Incomplete:0815%
                    'MainGroup First:08%
                    'TypeClass First:0815%
                    If _UgCellSelStart = 0 Then
                        strFilterValue = _UgCellSelText & "%"
                    Else
                        strFilterValue = "%" & _UgCellSelText & "%"
                    End If

                ElseIf (_FrmNcDataFilterRowWildcardMode = clsPGAllUsersSettings.enumFilterRowWildcard.frwBoth) Then
                    'Both
                    If Not strFilterValue.StartsWith("%") Then
                        ' The Both mode wraps the text, so "abc" becomes "%abc%", and a % that is
                        ' already there is not doubled. Other modes leave the text unchanged.
                        strFilterValue = "%" & strFilterValue
                    End If
                    If Not strFilterValue.EndsWith("%") Then
                        strFilterValue = strFilterValue & "%"
                    End If

                ElseIf (_FrmNcDataFilterRowWildcardMode = clsPGAllUsersSettings.enumFilterRowWildcard.frwEnd) Then
                    'End
                    If Not strFilterValue.EndsWith("%") Then
                        strFilterValue = strFilterValue & "%"
                    End If
                End If
            End If

            'Von/Bis filtern
            If bFilterRowCheck Then
                ' Removes the filters of all columns, so only the new condition stays active.
                MelneNor.UGrid.ClearAllFilters(ug)
            End If

            ' The filter is taken from band 0 by column key. If it is Nothing, no conditions
            ' change, but the filter row is still refreshed and applied.
            Dim filter As ColumnFilter = ug.DisplayLayout.Bands(0).ColumnFilters.Item(ugColumn.Key)
            Dim _UltraGridFilterCellSmart As UltraGridFilterCell = CType(ug.Rows.FilterRow.Cells(ugColumn.Key), UltraGridFilterCell)

            'Filter Within each Foreign Key
            Dim _lstFilter As List(Of String) = Nothing
            ' For columns listed as special-character fields, the matching values are looked up
            ' through _dbDc, up to the set maximum count, and the filter text gets its % signs
            ' inserted.
            If MelneNor.Text.StrContainsVal(ugColumn.Key, _FrmNcDataFilterSpecialCharFields) Then
                _lstFilter = JalleLia.NcDataFilter.FilterSpecialCharFields(_dbDc, ugColumn.Key, strFilterValue, _FrmNcDataFilterSpecialCharMaxResultCount)
                strFilterValue = MelneNor.Text.InsertPercents(strFilterValue)
            End If

            'DateTime, Text or Wildcard
            If filter IsNot Nothing Then
                ' Only this column's conditions are replaced; other columns keep their filters
                ' unless they were cleared above.
                filter.FilterConditions.Clear()

                ' A lookup list takes precedence over column style and type. Each value becomes
                ' one Equals condition, and an empty list adds no condition.
                If _lstFilter IsNot Nothing Then
                    'Filter Within each Foreign Key
                    For Each strFilter As String In _lstFilter
                        Dim _FilterCondition As New FilterCondition(ugColumn, FilterComparisionOperator.Equals, strFilter)
                        filter.FilterConditions.Add(_FilterCondition)
                    Next
                    ' Or makes a row match when it equals any listed value.
                    filter.LogicalOperator = FilterLogicalOperator.Or

                ElseIf ugColumn.Style = ColumnStyle.CheckBox Then
                    ' A CheckBox column is compared with the raw cell or dialog value, never with
                    ' wildcard text.
                    Dim _FilterCondition As New FilterCondition(ugColumn, FilterComparisionOperator.Equals, objFilterValue1)
                    filter.FilterConditions.Add(_FilterCondition)

                ElseIf ugColumn.Style = ColumnStyle.DropDown Then
                    'Wildcard (%)
                    Dim _FilterCondition As New FilterCondition(ugColumn, FilterComparisionOperator.Like, strFilterValue)
                    filter.FilterConditions.Add(_FilterCondition)

                ElseIf ugColumn.Style = ColumnStyle.DropDownList Then
                    ' A DropDownList column compares the stored value, because its displayed text
                    ' can differ from the value.
                    Dim _FilterCondition As New FilterCondition(ugColumn, FilterComparisionOperator.Equals, objFilterValue1)
                    filter.FilterConditions.Add(_FilterCondition)

                ElseIf ugColumn.Style = ColumnStyle.DropDownValidate Then
                    'Wildcard (%)
                    Dim _FilterCondition As New FilterCondition(ugColumn, FilterComparisionOperator.Like, strFilterValue)
                    filter.FilterConditions.Add(_FilterCondition)

                ElseIf (ugColumn.DataType Is GetType(DateTime)) Then
                    ' Each bound is added only if set, so a dialog result with one value left
                    ' empty gives an open-ended range.
                    If (objFilterValue1 IsNot Nothing) Then
                        Dim _FilterCondition As New FilterCondition(ugColumn, FilterComparisionOperator.GreaterThanOrEqualTo, objFilterValue1)
                        filter.FilterConditions.Add(_FilterCondition)
                    End If
                    If (objFilterValue2 IsNot Nothing) Then
                        Dim _FilterCondition As New FilterCondition(ugColumn, FilterComparisionOperator.LessThanOrEqualTo, objFilterValue2)
                        filter.FilterConditions.Add(_FilterCondition)
                    End If

                ElseIf (ugColumn.DataType Is GetType(Short)) Then
                    ' Same bounds logic as for DateTime. Without the dialog both bounds are equal,
                    ' so the match is exact.
                    If (objFilterValue1 IsNot Nothing) Then
                        Dim _FilterCondition As New FilterCondition(ugColumn, FilterComparisionOperator.GreaterThanOrEqualTo, objFilterValue1)
                        filter.FilterConditions.Add(_FilterCondition)
                    End If
                    If (objFilterValue2 IsNot Nothing) Then
                        Dim _FilterCondition As New FilterCondition(ugColumn, FilterComparisionOperator.LessThanOrEqualTo, objFilterValue2)
                        filter.FilterConditions.Add(_FilterCondition)
                    End If
                ElseIf (ugColumn.DataType Is GetType(Integer)) Then
                    If (objFilterValue1 IsNot Nothing) Then
                        Dim _FilterCondition As New FilterCondition(ugColumn, FilterComparisionOperator.GreaterThanOrEqualTo, objFilterValue1)
                        filter.FilterConditions.Add(_FilterCondition)
                    End If
                    If (objFilterValue2 IsNot Nothing) Then
                        Dim _FilterCondition As New FilterCondition(ugColumn, FilterComparisionOperator.LessThanOrEqualTo, objFilterValue2)
                        filter.FilterConditions.Add(_FilterCondition)
                    End If

                ElseIf (ugColumn.DataType Is GetType(Double)) Then
                    If (objFilterValue1 IsNot Nothing) Then
                        Dim _FilterCondition As New FilterCondition(ugColumn, FilterComparisionOperator.GreaterThanOrEqualTo, objFilterValue1)
                        filter.FilterConditions.Add(_FilterCondition)
                    End If
                    If (objFilterValue2 IsNot Nothing) Then
                        Dim _FilterCondition As New FilterCondition(ugColumn, FilterComparisionOperator.LessThanOrEqualTo, objFilterValue2)
                        filter.FilterConditions.Add(_FilterCondition)
                    End If

                Else
                    'Wildcard (%)
                    Dim _FilterCondition As New FilterCondition(ugColumn, FilterComparisionOperator.Like, strFilterValue)
                    ' The fallback for all other columns: a Like match against the text, with any
                    ' wildcards added above.
                    filter.FilterConditions.Add(_FilterCondition)
                End If
            End If

            ' Repaints the filter row so that it shows the new conditions before they are applied.
            ug.Rows.FilterRow.Refresh()

            'Apply Filter
            FilterRowApply(True)

        Catch ex As Exception
            ' Errors are reported, and the Finally block still clears the stored selection.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)

        Finally
            'Init With Nothing
            FastFilterDoubleClickCell_After()
        End Try
    End Sub


    ''' <summary>
    ''' MDLG_M290: "Daten-Filter\&Entfernen"
    ''' MDLG_M311: "FilterZeile der Daten entfernen"
    ''' </summary>
    Private Sub FastFilterClear()
        ' Clears all grid filters and resets the filter state ending in R. The parameter
        ' dictionary is created if it is missing, so it is an empty dictionary and never Nothing
        ' afterwards.
        MelneNor.UGrid.ClearAllFilters(UltraGrid1)
        _bolFilterOnR = False
        _strFilterRowR = Nothing
        _strFilterSqlR = Nothing
        If _dicFilterParR Is Nothing Then
            _dicFilterParR = New MelneNorSerializable.SerializableDictionary(Of String, Object)
        End If
        _dicFilterParR.Clear()
        _strFilterDesR = Nothing
    End Sub


    ''' <summary>
    ''' MDLG_M313: "Ug Layout zurücksetzen"
    ''' </summary>
    Private Sub ResetLayoutUg()
        ' The grid is set up again only when ResetLayoutUg2 reports that the default layout was
        ' loaded.
        Try
            If ResetLayoutUg2(True) Then
                UltraGridInit2()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>MDLG_M313: "Ug Layout zurücksetzen"</summary>
    Private Function ResetLayoutUg2(ByVal showDlg As Boolean) As Boolean
        ' The layout is loaded against the NcData table, and showDlg is passed on to the loader.
        Dim strTable As New List(Of String)({_objDs.Tables("NcData").TableName})
        Return MelneNor.UGrid.DefaultLayoutLoad(_UgFilenameT, clsGlobal.StU, clsGlobal.LayoutSave, clsGlobal.StL, UltraGrid1, _UgKeyT, strTable, showDlg)
    End Function


    ''' <summary>
    ''' Saves the current grid layout under the same file, key and table as ResetLayoutUg2 loads it.
    ''' </summary>
    Private Sub SaveLayoutUg()
        Try
            Dim strTable As New List(Of String)({_objDs.Tables("NcData").TableName})
            MelneNor.UGrid.DefaultLayoutSave(_UgFilenameT, clsGlobal.StU, clsGlobal.LayoutSave, clsGlobal.StL, UltraGrid1, _UgKeyT, strTable)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>MDLG_M315: "Vorfilter Dialog"</summary>
    Public Sub PreFilterDlgShow()
        ' The current pre-filter settings are copied into the dialog and copied back only on OK,
        ' followed by a data reload. Cancel keeps the old settings and does not reload.
        Try
            Dim dlg As New dlgPreFilter
            dlg.PreFilterMode = _PreFilterMode
            dlg.PreFilterXDaysAgo = _PreFilterXDaysAgo
            dlg.PreFilterLastX = _PreFilterLastX
            dlg.PreFilterFirtsX = _PreFilterFirtsX

            If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                _PreFilterMode = dlg.PreFilterMode
                _PreFilterXDaysAgo = dlg.PreFilterXDaysAgo
                _PreFilterLastX = dlg.PreFilterLastX
                _PreFilterFirtsX = dlg.PreFilterFirtsX
                'kein DoActivateTa da mit DoPreFilterClick abgefangen
                DataLoad()
            End If
            ' The dialog is disposed on both OK and Cancel, but not when DataLoad throws.
            dlg.Dispose()
            dlg = Nothing

            'Connection &/or Data Error 
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' The timer stops on each tick, so it fires once per start. When _intFilterClear is 1, the
    ''' filter is not applied and the flag stays 1; otherwise the filter is applied and the flag is
    ''' reset to 0. Errors are ignored.
    ''' </summary>
    Private Sub RowFilterTimer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles RowFilterTimer.Tick
        Try
            CType(sender, Timer).Stop()
            If _intFilterClear = 1 Then
            Else
                FilterRowApply(True)
                _intFilterClear = 0
            End If
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Feedback starting with PluginCtl has the form name;filename and opens that file in the named
    ''' plugin control. Any other feedback, except web-focus and browser messages, is shown as text.
    ''' </summary>
    Private Sub _pluginCtlServices_OnFeedback(ByVal sender As Object, ByVal e As PluginIface.PluginCtlIface.IPluginEventArgs) Handles _pluginCtlServices.OnFeedback
        Try
            If e.Feedback = "WebFocus" Then Exit Sub
            If e.Feedback.StartsWith("ToolWebBrowser") Then Exit Sub

            If e.Feedback.StartsWith("PluginCtl") Then
                'PluginCtl und ContainerPanel
                Dim strParts() As String = e.Feedback.Split(New Char() {";"c}, 2)
                ' "Tool" is removed anywhere in the name, ignoring case, so "ToolPluginCtlA"
                ' becomes "PluginCtlA".
                Dim strDocWdw As String = Replace(strParts(0), "Tool", "", , , CompareMethod.Text)

                CtrlShow(strDocWdw)
                Dim ctlObject As Control = CtrlGet(strDocWdw)
                If ctlObject Is Nothing Then Exit Sub
                ' When the plugin that sent the feedback is the target control itself, it is only
                ' shown, and no file is loaded.
                If e.Plugin.Name = strParts(0) Then Exit Sub

                Dim _PluginCtl As PluginIface.IPluginCtl = _pluginCtlServices.PluginCtlGet(ctlObject.Name)
                CtrlCaption(ctlObject.Name, e.Plugin.Caption & "/" & _PluginCtl.Instance.Caption & String.Format(" - [{0}]", strParts(1)))
                ' Parameter is set before Filename, so the options are in place when the file name
                ' is handed over.
                _PluginCtl.Instance.Parameter = "/firmcodetype " & CInt(clsGlobal.LicenseFirmCodeType) & " " & "/country " & clsGlobal.Country & " " & "/open"
                _PluginCtl.Instance.Filename = strParts(1)
                _PluginCtl = Nothing
            Else
                'nicht PluginCtl (e.Feedback <> "PluginCtl") und nicht ControlContainer
                MsgBox(e.Feedback, MsgBoxStyle.Information, e.Plugin.Name)
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


#Region "Ug Display Column"
    ''' <summary>Ug Columns visible</summary>
    Public ReadOnly Property UgHeaderVisibleList() As List(Of String)
        Get
            ' Returns the keys of the non-hidden columns of band 0, in column collection order.
            Dim strShort As New List(Of String)
            Dim ncchEnum As ColumnEnumerator = UltraGrid1.DisplayLayout.Bands(0).Columns.GetEnumerator
            While ncchEnum.MoveNext()
                Dim Column As UltraGridColumn = ncchEnum.Current
                If Column.Hidden = False Then strShort.Add(Column.Key)
            End While
            Return strShort
        End Get
    End Property
#End Region


#Region "CtlFilterOverColumns"

    ''' <summary>
    ''' Filter
    ''' </summary>
    Private Sub CtlFilterOverColumnsInit()
        Try
            ' Pushes the stored state ending in C into the control, in the order the handlers
            ' below received it.
            With _CtlFilterOverColumns
                .Visible = _bolFilterVisibleC
                .FilterWildcardMode = _intFilterWildcardModeC
                .FilterMode = _intFilterModeC
                .FilterText = _strFilterTextC
                .FilterColumns = _lstFilterColumnsC
                .FilterRow = _strFilterRowC
                .FilterSql = _strFilterSqlC
                .FilterDicPar = _dicFilterParC
                .FilterOn = _bolFilterOnC
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' Filters over the columns with the given text, as if it was typed into the filter box.
    ''' </summary>
    Private Sub DataFilter(ByVal strFilter As String)
        ' Sets the text and applies it at once, in the same way as typed input.
        _CtlFilterOverColumns.FilterText = strFilter
        _CtlFilterOverColumns.FilterApplyToGrid()
    End Sub

    ''' <summary>
    ''' Only shows the control; hiding it again is left to the control.
    ''' </summary>
    Private Sub CtlFilterOverColumnsShow()
        Try
            If Not _CtlFilterOverColumns.Visible Then
                _bolFilterVisibleC = True
                _CtlFilterOverColumns.Visible = _bolFilterVisibleC
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' Stores the whole state from the event, so that CtlFilterOverColumnsInit can restore it, then
    ''' reloads the data. The wait cursor is reset in Finally even when loading fails.
    ''' </summary>
    Private Sub _CtlFilterOverColumns_FilterApply(ByVal sender As Object, ByVal e As clsFilterOverColumnsEventArgs) Handles _CtlFilterOverColumns.FilterApply
        Try
            Me.UseWaitCursor = True
            _bolFilterVisibleC = e.FilterVisible
            _intFilterWildcardModeC = e.FilterWildcardMode
            _intFilterModeC = e.FilterMode
            _strFilterTextC = e.FilterText
            _strFilterRowC = e.FilterRow
            _strFilterSqlC = e.FilterSql
            _dicFilterParC = e.dicFilterPar
            _bolFilterOnC = e.FilterOn

            DataLoad()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
        End Try
    End Sub


    ''' <summary>
    ''' Removing a filter is handled the same way as applying one: the event carries the new state,
    ''' and the data is reloaded with it.
    ''' </summary>
    Private Sub _CtlFilterOverColumns_FilterRemove(ByVal sender As Object, ByVal e As clsFilterOverColumnsEventArgs) Handles _CtlFilterOverColumns.FilterRemove
        Try
            Me.UseWaitCursor = True
            _bolFilterVisibleC = e.FilterVisible
            _intFilterWildcardModeC = e.FilterWildcardMode
            _intFilterModeC = e.FilterMode
            _strFilterTextC = e.FilterText
            _strFilterRowC = e.FilterRow
            _strFilterSqlC = e.FilterSql
            _dicFilterParC = e.dicFilterPar
            _bolFilterOnC = e.FilterOn

            DataLoad()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
        End Try
    End Sub
#End Region

End Class
