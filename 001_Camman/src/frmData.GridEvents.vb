' Routes the events of the form's main grid, the memo box, the nested data control, the row
' binding and the toolbar shortcuts into form-level helpers such as FilterRowApply,
' StatusStripText and DataUpdate. Filter clearing uses shared state: MouseDown sets
' _intFilterClear, AfterRowFilterChanged reads it, and MouseUp resets it to 0. The clear-all path
' turns off AfterRowFilterChanged in its Before handler and turns it back on in its After handler.
' _dataReadOnly decides whether Enter, row changes and row-selector clicks save or only move.
' Option Compare Text makes the = and <> string comparisons below ignore case, but
' String.StartsWith still compares with case.
Option Compare Text

#Region " Imports "

Imports JalleLia
Imports MelneNor
Imports Infragistics
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinListView

#End Region

Partial Public Class frmData
    Inherits System.Windows.Forms.Form
    Implements PluginIface.IFrmData

#Region " Dichiarazioni"


#End Region

#Region " Properties"

#Region " _CtlNstAsm"

#End Region

#Region " _CtlNstOrd"

#End Region

#Region " _CtlNstPrt"

#End Region


#End Region

#Region " Gestori Eventi"

    ''' <summary>
    ''' Turns off AfterRowFilterChanged while the grid clears all column filters, so the clearing
    ''' does not apply the filter through that handler. The matching After handler turns it back on.
    ''' </summary>
    Private Sub UltraGrid1_BeforeClearAllFilterButtonClicked(sender As Object, e As ClearAllFilterButtonClickedEventArgs) Handles UltraGrid1.BeforeClearAllFilterButtonClicked
        Try
            UltraGrid1.EventManager.SetEnabled(GridEventIds.AfterRowFilterChanged, False)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Turns the event back on first, then applies the filter once for the cleared state, so the
    ''' clear-all button causes one FilterRowApply call.
    ''' </summary>
    Private Sub UltraGrid1_AfterClearAllFilterButtonClicked(sender As Object, e As ClearAllFilterButtonClickedEventArgs) Handles UltraGrid1.AfterClearAllFilterButtonClicked
        Try
            UltraGrid1.EventManager.SetEnabled(GridEventIds.AfterRowFilterChanged, True)
            Me.FilterRowApply(True)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' _intFilterClear is 1 only from MouseDown to MouseUp when the pressed clear button has no
    ''' column. In that case this event is ignored. Values 0 and 2 (a column's own clear button)
    ''' still apply the filter.
    ''' </summary>
    Public Sub UltraGrid1_AfterRowFilterChanged(sender As Object, e As AfterRowFilterChangedEventArgs) Handles UltraGrid1.AfterRowFilterChanged
        Try
            If _intFilterClear <> 1 Then
                FilterRowApply(True)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the status strip after rows are deleted, using the same helper as the selection
    ''' and sort handlers.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowsDeleted(sender As Object, e As EventArgs) Handles UltraGrid1.AfterRowsDeleted
        Try
            StatusStripText()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_AfterRowUpdate(sender As Object, e As RowEventArgs) Handles UltraGrid1.AfterRowUpdate
    End Sub

    Private Sub UltraGrid1_AfterSelectChange(sender As Object, e As AfterSelectChangeEventArgs) Handles UltraGrid1.AfterSelectChange
        Try
            ' Treats sender as an UltraGrid through an implicit conversion from Object. This
            ' handler is only attached to UltraGrid1.
            Dim grid As UltraGrid = sender
            UGrid.ChangeActiveRowAppearance(grid, StA)
            sender = grid
            StatusStripText()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_AfterSortChange(sender As Object, e As BandEventArgs) Handles UltraGrid1.AfterSortChange
        Try
            StatusStripText()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Attaches a custom filter editor to a filter-row cell whose operand style is Edit. DateTime
    ''' columns get ctlUgFilterDatetime, and Short, Integer or Double columns get
    ''' ctlUgFilterNumeric. In both cases the control is wrapped in an UltraControlContainerEditor.
    ''' The EditorComponent Nothing check means the editor is built on the first activation and
    ''' reused after that. Columns of any other type keep the grid's default filter editor.
    ''' </summary>
    Private Sub UltraGrid1_BeforeCellActivate(sender As Object, e As CancelableCellEventArgs) Handles UltraGrid1.BeforeCellActivate
        Try
            If e.Cell.Row.IsFilterRow AndAlso e.Cell.Column.FilterOperandStyle = FilterOperandStyle.Edit Then
                If e.Cell.Column.DataType Is GetType(DateTime) Then
                    If IsNothing(e.Cell.EditorComponent) Then
                        Dim ctlMyUgFilter As New ctlUgFilterDatetime
                        ' Copies the cell's back colour so the hosted control matches the filter
                        ' row.
                        ctlMyUgFilter.BackColor = e.Cell.Appearance.BackColor
                        ' The filter object comes from band 0's ColumnFilters for this column, so
                        ' the control works on the same filter the grid applies.
                        ctlMyUgFilter.ColumnFilter = sender.DisplayLayout.Bands(0).ColumnFilters(e.Cell.Column)
                        Dim ugCellEditor As New Infragistics.Win.UltraWinEditors.UltraControlContainerEditor
                        ugCellEditor.EditingControl = ctlMyUgFilter
                        e.Cell.EditorComponent = ugCellEditor
                    Else
                    End If
                ElseIf e.Cell.Column.DataType Is GetType(Short) Or
                    e.Cell.Column.DataType Is GetType(Integer) Or
                    e.Cell.Column.DataType Is GetType(Double) Then
                    If IsNothing(e.Cell.EditorComponent) Then
                        Dim ctlMyUgFilter As New ctlUgFilterNumeric
                        ctlMyUgFilter.BackColor = e.Cell.Appearance.BackColor
                        ctlMyUgFilter.ColumnFilter = sender.DisplayLayout.Bands(0).ColumnFilters(e.Cell.Column)
                        Dim ugCellEditor As New Infragistics.Win.UltraWinEditors.UltraControlContainerEditor
                        ugCellEditor.EditingControl = ctlMyUgFilter
                        e.Cell.EditorComponent = ugCellEditor
                    Else
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_BeforeCellListDropDown(sender As Object, e As CancelableCellEventArgs) Handles UltraGrid1.BeforeCellListDropDown
        UltraGrid_BeforeCellListDropDown(sender, e)
    End Sub

    ''' <summary>
    ''' Keeps the user on a row whose edits were not committed. DataUpdate runs first, and if the
    ''' current DataRowView's row is still Modified afterwards, leaving the row is cancelled. Both
    ''' exits come before the cast: read-only data needs no save, and a Position of -1 means there
    ''' is no current item to check.
    ''' </summary>
    Private Sub UltraGrid1_BeforeRowDeactivate(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles UltraGrid1.BeforeRowDeactivate
        Try
            If _dataReadOnly Then Exit Sub
            If _bm.Position = -1 Then Exit Sub
            DataUpdate()
            If CType(_bm.Current, DataRowView).Row.RowState = DataRowState.Modified Then
                e.Cancel = True
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Replaces the grid's own filter drop-down list. Handled = True keeps the grid from filling
    ''' the list itself. The existing items are removed from the last index down to 0, so each
    ''' removal leaves the remaining indexes valid. DataLoadUgFilterComboValueList then fills the
    ''' list. The WaitCursor object is disposed when the Using block ends, including when loading
    ''' throws.
    ''' </summary>
    Private Sub UltraGrid1_BeforeRowFilterDropDownPopulate(sender As Object, e As BeforeRowFilterDropDownPopulateEventArgs) Handles UltraGrid1.BeforeRowFilterDropDownPopulate
        Try
            Using New WaitCursor
                e.Handled = True
                For i As Integer = e.ValueList.ValueListItems.Count - 1 To 0 Step -1
                    e.ValueList.ValueListItems.RemoveAt(i)
                Next i
                DataLoadUgFilterComboValueList(e.Column, e.ValueList)
                ' Sets the drop-down to the column's width and aligns it left with the column.
                e.ValueList.DropDownListWidth = e.Column.Width
                e.ValueList.DropDownListAlignment = DropDownListAlignment.Left
            End Using
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_ClickCellButton(sender As Object, e As CellEventArgs) Handles UltraGrid1.ClickCellButton
        UltraGrid_ClickCellButton(sender, e)
    End Sub

    Private Sub UltraGrid1_DoubleClickCell(sender As Object, e As DoubleClickCellEventArgs) Handles UltraGrid1.DoubleClickCell
        Try
            Dim grid As UltraGrid = sender
            ' Hands the double-clicked grid to FastFilterDoubleClickCell with the flags True and
            ' False.
            FastFilterDoubleClickCell(grid, True, False)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_InitializeRow(sender As Object, e As InitializeRowEventArgs) Handles UltraGrid1.InitializeRow
        UltraGrid_InitializeRow(sender, e)
    End Sub

    ''' <summary>
    ''' Handles only Enter without Shift, so Shift+Enter always reaches the memo box. Standard mode
    ''' leaves Enter to the memo box, and Ignor swallows it. Tab mode leaves memo editing and moves
    ''' to a grid. Save mode commits with DataUpdate, but when the data is read-only it takes the
    ''' same route as Tab.
    ''' </summary>
    Private Sub _TbMemo_TextBoxKeyDown(sender As Object, e As KeyEventArgs) Handles _TbMemo.TextBoxKeyDown
        Try
            If e.KeyCode = Keys.Enter AndAlso Not e.Shift Then
                Dim grid As UltraGrid = UltraGrid1
                Select Case UGrid.KeyDownReturnMode
                    Case clsPGAllUsersSettings.enumKeyDownReturnMode.ReturnStandard
                    Case clsPGAllUsersSettings.enumKeyDownReturnMode.ReturnIgnor
                        e.SuppressKeyPress = True
                    Case clsPGAllUsersSettings.enumKeyDownReturnMode.ReturnTab
                        e.SuppressKeyPress = True
                        ' Memo edit mode ends before focus moves, so the grid receives focus with
                        ' the memo no longer editing.
                        _TbMemo.DataExitEditMode()
                        If _CtlData IsNot Nothing Then
                            CtrlShow(_CtlData.Name)
                            _CtlData.Select()
                            _CtlData.Focus()
                            ' Uses the nested control's grid when it exists. Otherwise focus
                            ' returns to this form's UltraGrid1.
                            grid = _CtlData.UltraGrid1
                        End If
                        grid.Select()
                        grid.Focus()
                        ' Leaves any cell edit first, then performs PrevCellByTab from the active
                        ' cell.
                        grid.PerformAction(UltraGridAction.ExitEditMode)
                        grid.PerformAction(UltraGridAction.PrevCellByTab)
                    Case clsPGAllUsersSettings.enumKeyDownReturnMode.ReturnSave
                        e.SuppressKeyPress = True
                        _TbMemo.DataExitEditMode()
                        ' Lets the messages queued by leaving memo edit mode run before DataUpdate
                        ' is called.
                        Application.DoEvents()
                        If Not _dataReadOnly Then
                            DataUpdate()
                        Else
                            If _CtlData IsNot Nothing Then
                                CtrlShow(_CtlData.Name)
                                _CtlData.Select()
                                _CtlData.Focus()
                                grid = _CtlData.UltraGrid1
                            End If
                            grid.Select()
                            grid.Focus()
                            grid.PerformAction(UltraGridAction.ExitEditMode)
                            grid.PerformAction(UltraGridAction.PrevCellByTab)
                        End If
                End Select
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Asks UGrid.KeyDownReturn what the key means for the nested grid and reacts only to
    ''' ReturnSave. Editable data is saved. When the data is read-only, the grid moves to the next
    ''' row instead.
    ''' </summary>
    Private Sub _CtlData_UgKeyDown(sender As Object, e As KeyEventArgs) Handles _CtlData.UgKeyDown
        Try
            Dim intRet As Integer = UGrid.KeyDownReturn(sender, e)
            If intRet = clsPGAllUsersSettings.enumKeyDownReturnMode.ReturnSave Then
                Dim grid As UltraGrid = sender
                If Not _dataReadOnly Then
                    DataUpdate()
                Else
                    grid.PerformAction(UltraGridAction.NextRowByTab)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_KeyDown(sender As Object, e As KeyEventArgs) Handles UltraGrid1.KeyDown
        Try
            ' Ctrl+A selects every row through UGrid.SelectAll.
            If e.Control And e.KeyCode = Keys.A Then
                UGrid.SelectAll(UltraGrid1)
            ElseIf e.KeyCode = Keys.Escape Then
                ' Escape only sets _bolIsEscape, and no handler here resets it.
                _bolIsEscape = True
            ElseIf e.KeyCode = Keys.Enter Then
                ' Enter follows the same rule as the nested grid's handler: on ReturnSave, save
                ' when editable, otherwise move to the next row.
                Dim intRet As Integer = UGrid.KeyDownReturn(sender, e)
                If intRet = clsPGAllUsersSettings.enumKeyDownReturnMode.ReturnSave Then
                    Dim grid As UltraGrid = sender
                    If Not _dataReadOnly Then
                        DataUpdate()
                    Else
                        grid.PerformAction(UltraGridAction.NextRowByTab)
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles UltraGrid1.KeyPress
        UltraGrid_KeyPress(sender, e, True)
    End Sub

    Private Sub UltraGrid1_KeyUp(sender As Object, e As KeyEventArgs) Handles UltraGrid1.KeyUp
        UltraGrid_KeyUp(sender, e)
    End Sub

    ''' <summary>
    ''' Records which filter clear button the press started on. A button whose Column is Nothing
    ''' sets 1, and a column's button sets 2. Because MouseUp resets the value to 0, it lasts only
    ''' for the filter change raised by that click.
    ''' </summary>
    Private Sub UltraGrid1_MouseDown(sender As Object, e As MouseEventArgs) Handles UltraGrid1.MouseDown
        Try
            Dim uiele As UIElement = CType(sender, UltraGrid).DisplayLayout.UIElement.LastElementEntered
            If uiele Is Nothing Then Exit Sub
            ' GetAncestor also finds the button when the pointer is over an element drawn inside
            ' it.
            Dim uieleFilter As FilterClearButtonUIElement = TryCast(uiele.GetAncestor(GetType(FilterClearButtonUIElement)), FilterClearButtonUIElement)
            If uieleFilter IsNot Nothing Then
                If IsNothing(uieleFilter.Column) Then
                    _intFilterClear = 1
                Else
                    _intFilterClear = 2
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_MouseUp(sender As Object, e As MouseEventArgs) Handles UltraGrid1.MouseUp
        Try
            ' The flag is reset before any early exit, so a stale 1 cannot suppress later filter
            ' changes.
            _intFilterClear = 0
            Dim grid As UltraGrid = sender
            Dim uiele As UIElement = grid.DisplayLayout.UIElement.LastElementEntered
            If uiele Is Nothing Then Exit Sub
            Dim uieleColumnHeader As ColumnHeader = CType(uiele.GetContext(GetType(ColumnHeader)), ColumnHeader)
            Dim uieleCell As UltraGridCell = CType(uiele.GetContext(GetType(UltraGridCell)), UltraGridCell)
            ' Clicking anywhere outside a cell deactivates the active cell.
            If uieleCell Is Nothing Then
                grid.PerformAction(UltraGridAction.DeactivateCell)
            End If
            ' A click that ends while a data cell is in edit mode opens no menu and triggers no
            ' save.
            If Not IsNothing(grid.ActiveCell) AndAlso grid.ActiveCell.IsDataCell AndAlso grid.ActiveCell.IsInEditMode Then Exit Sub
            If TypeOf uiele Is RowSelectorHeaderUIElement Or TypeOf uiele Is RowColRegionIntersectionUIElement Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    ' The tool's Tag carries the click point in screen coordinates, so the popup's
                    ' handler can read where it was opened.
                    UltraToolbarsManager1.Tools.Item("MenuPopupProperty").Tag = sender.PointToScreen(e.Location)
                    UltraToolbarsManager1.ShowPopup("MenuPopupProperty")
                End If
            ElseIf TypeOf uiele Is RowSelectorUIElement Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    Dim ugRow As UltraGridRow = grid.ActiveRow
                    If ugRow Is Nothing Then Exit Sub
                    ' The row menu opens only for a row in the root band (band index 0).
                    If ugRow.Band.Index = 0 Then UltraToolbarsManager1.ShowPopup("MenuPopupRows")
                ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
                    ' A left click on a row selector commits the current row.
                    DataUpdate()
                End If
            ElseIf TypeOf uiele Is TextUIElement And uieleColumnHeader IsNot Nothing Then
                ' The column menu needs both a text element and a column header context, so text
                ' in ordinary cells does not open it.
                If e.Button = Windows.Forms.MouseButtons.Right Then UltraToolbarsManager1.ShowPopup("MenuPopupColumn")
            ElseIf TypeOf uiele Is ImageAndTextUIElement.ImageAndTextDependentTextUIElement Then
                ' Applies to a left click on filter-row text. With no active cell, RowFilterTimer
                ' is stopped and started again so its interval restarts from zero. With an active
                ' DateTime or numeric cell, the hosted custom filter control is cleared, and only
                ' when it is the type BeforeCellActivate attached.
                If e.Button = Windows.Forms.MouseButtons.Left AndAlso Not IsNothing(grid.ActiveRow) AndAlso grid.ActiveRow.IsFilterRow Then
                    If IsNothing(grid.ActiveCell) Then
                        RowFilterTimer.Stop()
                        RowFilterTimer.Start()
                    ElseIf grid.ActiveCell.Column.DataType Is GetType(DateTime) Then
                        If TypeOf (grid.ActiveCell.EditorComponent) Is UltraWinEditors.UltraControlContainerEditor Then
                            Dim uiContainer As UltraWinEditors.UltraControlContainerEditor = grid.ActiveCell.EditorComponent
                            If TypeOf (uiContainer.EditingControl) Is ctlUgFilterDatetime Then
                                Dim ctrl As ctlUgFilterDatetime = uiContainer.EditingControl
                                ctrl.Clear()
                            End If
                        End If
                    ElseIf grid.ActiveCell.Column.DataType Is GetType(Short) Or
                        grid.ActiveCell.Column.DataType Is GetType(Integer) Or
                        grid.ActiveCell.Column.DataType Is GetType(Double) Then
                        If TypeOf (grid.ActiveCell.EditorComponent) Is UltraWinEditors.UltraControlContainerEditor Then
                            Dim uiContainer As UltraWinEditors.UltraControlContainerEditor = grid.ActiveCell.EditorComponent
                            If TypeOf (uiContainer.EditingControl) Is ctlUgFilterNumeric Then
                                Dim ctrl As ctlUgFilterNumeric = uiContainer.EditingControl
                                ctrl.Clear()
                            End If
                        End If
                    End If
                Else
                End If
            Else
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#Region " BindingManager"

    ''' <summary>
    ''' Shows whether the NCDATA table has pending changes after each change of the current item.
    ''' GetChanges returns Nothing when no row in the table is added, modified or deleted. An edit
    ''' on any row, not only the current one, switches every grid and the memo button to the
    ''' RowEditOn image. Each optional control is updated only when it exists. The whole step is
    ''' skipped for read-only data.
    ''' </summary>
    Private Sub _bm_CurrentItemChanged(sender As Object, e As EventArgs) Handles _bm.CurrentItemChanged
        Try
            If _dataReadOnly Then Exit Sub
            Dim objDs As DataSet = _objDs
            Dim objCh As DataTable = objDs.Tables("NCDATA").GetChanges
            If IsNothing(objCh) Then
                UltraGrid1.DisplayLayout.RowSelectorImages.ActiveRowImage = Rm.GetImage("RowEditOff", Size12)
                If _CtlData IsNot Nothing Then
                    _CtlData.UltraGrid1.DisplayLayout.RowSelectorImages.ActiveRowImage = Rm.GetImage("RowEditOff", Size12)
                End If
                If _TbMemo IsNot Nothing Then
                    _TbMemo.Button1.Image = Rm.GetImage("RowEditOff", Size12)
                End If
                If _CtlNstAsm IsNot Nothing Then
                    _CtlNstAsm.UltraGrid1.DisplayLayout.RowSelectorImages.ActiveRowImage = Rm.GetImage("RowEditOff", Size12)
                End If
                If _CtlNstOrd IsNot Nothing Then
                    _CtlNstOrd.UltraGrid1.DisplayLayout.RowSelectorImages.ActiveRowImage = Rm.GetImage("RowEditOff", Size12)
                End If
                If _CtlNstPrt IsNot Nothing Then
                    _CtlNstPrt.UltraGrid1.DisplayLayout.RowSelectorImages.ActiveRowImage = Rm.GetImage("RowEditOff", Size12)
                End If
            Else
                UltraGrid1.DisplayLayout.RowSelectorImages.ActiveRowImage = Rm.GetImage("RowEditOn", Size12)
                If _CtlData IsNot Nothing Then
                    _CtlData.UltraGrid1.DisplayLayout.RowSelectorImages.ActiveRowImage = Rm.GetImage("RowEditOn", Size12)
                End If
                If _TbMemo IsNot Nothing Then
                    _TbMemo.Button1.Image = Rm.GetImage("RowEditOn", Size12)
                End If
                If _CtlNstAsm IsNot Nothing Then
                    _CtlNstAsm.UltraGrid1.DisplayLayout.RowSelectorImages.ActiveRowImage = Rm.GetImage("RowEditOn", Size12)
                End If
                If _CtlNstOrd IsNot Nothing Then
                    _CtlNstOrd.UltraGrid1.DisplayLayout.RowSelectorImages.ActiveRowImage = Rm.GetImage("RowEditOn", Size12)
                End If
                If _CtlNstPrt IsNot Nothing Then
                    _CtlNstPrt.UltraGrid1.DisplayLayout.RowSelectorImages.ActiveRowImage = Rm.GetImage("RowEditOn", Size12)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' When focus is in a grid named UltraGrid1 on the form itself (empty user-control name) or
    ''' inside CtlData, Del and Ctrl+C, V and X are cancelled if the focused name starts with
    ''' "UltraGrid1" but is not exactly that name. The key then stays with the focused control
    ''' rather than the toolbar tool. Anywhere else, every shortcut that UTbsMng.ShortcutExists does
    ''' not report is cancelled.
    ''' </summary>
    Private Sub UltraToolbarsManager1_BeforeShortcutKeyProcessed(sender As Object, e As BeforeShortcutKeyProcessedEventArgs) Handles UltraToolbarsManager1.BeforeShortcutKeyProcessed
        Try
            Dim strFocusUserCtrlName As String = MyForm.FindFocusedUserControlName(Me.ActiveControl)
            Dim strFocusCtrlName As String = MyForm.FindFocusedControlName(Me.ActiveControl)
            ' And and Or evaluate all their operands, and StartsWith is case-sensitive even though
            ' the = comparisons on this line ignore case.
            If (strFocusUserCtrlName = "" Or strFocusUserCtrlName = "CtlData") And strFocusCtrlName.StartsWith("UltraGrid1") Then
                If e.Tool.ShortcutResolved = Shortcut.Del Or e.Tool.ShortcutResolved = Shortcut.CtrlC Or e.Tool.ShortcutResolved = Shortcut.CtrlV Or e.Tool.ShortcutResolved = Shortcut.CtrlX Then
                    If strFocusCtrlName <> "UltraGrid1" Then
                        e.Cancel = True
                    End If
                End If
            ElseIf Not UTbsMng.ShortcutExists(sender, e.Tool.ShortcutResolved) Then
                e.Cancel = True
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

End Class
