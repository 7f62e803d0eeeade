' Drives the detail side of the data form. Dock panes get placeholder panels whose controls are
' built when first shown and removed when closed. DataRefresh reloads the current record through
' DataLoadDetail and restarts TimerUpdate, whose tick then fetches file data and refreshes each
' pane control by key. The _CtlData grid events go to shared UltraGrid_ handlers that filter key
' presses, reject changes on Escape, load drop-down lists through a timed task, and choose menus
' or edit mode from row selector clicks. Option Compare Text makes every = and <> string
' comparison here case-insensitive.
Option Compare Text

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports PluginIface
Imports System.Runtime.InteropServices
Imports System.Text

Partial Public Class frmData
    Inherits System.Windows.Forms.Form

#Region "Declarations"


#End Region ' Declarations

#Region "Form"


#Region "EventHandler UltraDockManager1"

    Private Sub UltraDockManager1_InitializePane(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinDock.InitializePaneEventArgs) Handles UltraDockManager1.InitializePane
        Try
            ' Panes the dock manager creates on its own are left as they are; any other pane
            ' without a control, such as one restored from the layout, gets a placeholder Panel.
            ' The real control is built lazily when the pane is first shown.
            If e.CreatedAutomatically = True Then Exit Sub
            If TypeOf e.Pane Is Infragistics.Win.UltraWinDock.DockableControlPane Then
                Dim pane As Infragistics.Win.UltraWinDock.DockableControlPane = CType(e.Pane, Infragistics.Win.UltraWinDock.DockableControlPane)
                If pane.Control Is Nothing Then
                    Dim panel As Panel = New Panel
                    ' The panel name comes from the pane key, e.g. key CtlFiles gives
                    ' Panel_CtlFiles.
                    panel.Name = "Panel_" + pane.Key
                    panel.Parent = Me
                    pane.Control = panel
                End If
            End If
        Catch ex As Exception
            ' Errors are shown in a critical message box instead of being raised into the dock
            ' manager.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a pane's real control the first time its panel is shown. CtrlCreate makes the control
    ''' for the pane key and CtrlLayoutLoad applies its saved layout. The pane is activated and
    ''' filled from the current record only when a record is loaded and _IsToolClick is not set.
    ''' </summary>
    Private Sub UltraDockManager1_PaneDisplayed(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinDock.PaneDisplayedEventArgs) Handles UltraDockManager1.PaneDisplayed
        Try
            If e.Pane.Control IsNot Nothing Then
                ' The cast expects the Panel that InitializePane installs; a control of any other
                ' type throws and ends in the Catch.
                Dim panel As Panel = CType(e.Pane.Control, Panel)
                ' A panel that already holds a control is left alone, so showing the pane again
                ' does not create a second copy.
                If panel.Controls.Count = 0 Then
                    Dim ctl As Control = CtrlCreate(e.Pane.Key)
                    If ctl IsNot Nothing Then
                        panel.Controls.Add(ctl)
                        CtrlLayoutLoad(ctl)
                        If _objCamData IsNot Nothing AndAlso _IsToolClick = False Then
                            e.Pane.Activate()
                            CtrlUpdate(ctl)
                        End If
                    Else
                        ' A pane key that CtrlCreate returns Nothing for closes the pane rather
                        ' than leaving an empty panel.
                        e.Pane.Close()
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Only a real close removes the control. A pane that is hidden but not closed keeps its
    ''' content, so PaneDisplayed later finds a non-empty panel and does not rebuild it.
    ''' </summary>
    Private Sub UltraDockManager1_PaneHidden(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinDock.PaneHiddenEventArgs) Handles UltraDockManager1.PaneHidden
        Try
            If e.Pane.Closed Then
                CtrlRemove(e.Pane)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region ' EventHandler UltraDockManager1

    ''' <summary>
    ''' Reloads the record right away and leaves the pane updates to TimerUpdate_Tick. Stopping
    ''' before starting resets the interval, so several refreshes in quick succession lead to a
    ''' single tick. While _InAction is set the timer stays stopped.
    ''' </summary>
    Public Sub DataRefresh() Implements IFrmData.DataRefresh
        Try
            StatusStripText()
            DataLoadDetail()
            With Me.TimerUpdate
                .Stop()
                If Not _InAction Then .Start()
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Points the data source at the current filename and rebuilds _objCamData from the first
    ''' matching row. With no filename, _objCamData stays Nothing and the detail grid is switched to
    ''' its empty-row state.
    ''' </summary>
    Private Sub DataLoadDetail()

        Try
            Dim strFilename As String = FilenameGet()
            If _bl Is Nothing Then
                ' Without _bl the DataView is filtered instead. An empty filename selects the rows
                ' whose Filename is null.
                If strFilename.Length = 0 Then
                    _dv.RowFilter = "Filename Is Null"
                Else
                    ' Single quotes are doubled for RowFilter syntax, e.g. ab'c becomes the
                    ' literal 'ab''c'.
                    _dv.RowFilter = "Filename = '" & strFilename.Replace("'", "''") & "'"
                End If
            Else
                ' With _bl set, no filter is applied; its index comes from IndexGet.
                _bl.Index = IndexGet()
            End If

            ' Events of the detail grid, memo and plugin controls are off while the record
            ' changes, so their handlers don't react to the reload. The Finally block turns them
            ' back on even if loading fails.
            If _CtlData IsNot Nothing Then _CtlData.UltraGrid1.EventManager.AllEventsEnabled = False
            If _TbMemo IsNot Nothing Then _TbMemo.EventsEnabled = False
            If _pluginCtlServices IsNot Nothing Then _pluginCtlServices.PluginCtlsEventsEnabled = False

            ' Clearing _objCamFiles is what makes the next TimerUpdate_Tick call GetCamFiles again
            ' for the new record.
            _objCamData = Nothing
            _objCamFiles = Nothing

            If strFilename.Length > 0 Then
                If _bl Is Nothing Then
                    ' The first row left by the filter becomes the record, built together with
                    ' clsGlobal.Country.
                    _objCamData = New JalleLia.CamData(clsGlobal.Country, _dv.Item(0).Row)
                Else
                    _objCamData = New JalleLia.CamData(clsGlobal.Country, _bl(0))
                End If
                If _CtlData IsNot Nothing Then _CtlData.UgEmptyRow(False)
            Else
                If _CtlData IsNot Nothing Then _CtlData.UgEmptyRow(True)
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            If _CtlData IsNot Nothing Then _CtlData.UltraGrid1.EventManager.AllEventsEnabled = True
            If _TbMemo IsNot Nothing Then _TbMemo.EventsEnabled = True
            If _pluginCtlServices IsNot Nothing Then _pluginCtlServices.PluginCtlsEventsEnabled = True
        End Try
    End Sub

#Region "CtlFiles"

    ''' <summary>
    ''' Acts as a one-shot: the timer stops at once, so each DataRefresh gives at most one run. If
    ''' an action is in progress, the tick is dropped and nothing is refreshed until DataRefresh
    ''' restarts the timer.
    ''' </summary>
    Private Sub TimerUpdate_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimerUpdate.Tick
        Try
            Me.TimerUpdate.Stop()
            If _InAction Then Exit Sub

            ' File data is fetched once per record, and only when at least one pane that can use
            ' it exists or a plugin control is registered.
            If _objCamData IsNot Nothing AndAlso _objCamFiles Is Nothing Then
                If _CtlFiles IsNot Nothing OrElse
                    _WebBrowser IsNot Nothing OrElse
                    _CtlDnc IsNot Nothing OrElse
                    (_pluginCtlServices IsNot Nothing AndAlso _pluginCtlServices.PluginCtls.Count > 0) Then
                    GetCamFiles()
                End If
            End If

            clsOptiCam.OptiCamRead(_objCamData, DbCnn)

            ' Pane controls are refreshed by key name, and plugin controls by the key of their
            ' entry in PluginCtls.
            CtrlUpdateByName("CtlFiles")
            CtrlUpdateByName("WebBrowser")
            CtrlUpdateByName("CtlDnc")

            CtrlUpdateByName("CtlNstAsm")
            CtrlUpdateByName("CtlNstOrd")
            CtrlUpdateByName("CtlNstPrt")
            CtrlUpdateByName("CtlNstRel")
            If _pluginCtlServices IsNot Nothing Then
                For Each kvp As KeyValuePair(Of String, PluginCtl) In _pluginCtlServices.PluginCtls
                    CtrlUpdateByName(kvp.Key)
                Next
            End If
            CamCadLogUpdate("", "", False)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region ' CtlFiles


#Region "CtlData"


    ''' <summary>
    ''' Applies the column's configured character casing to the value just entered. The casing comes
    ''' from the LayCol row whose primary key equals the column key, and columns without such a row
    ''' keep the text as typed. The whole step is skipped while clsGlobal.CharacterCasingCount is
    ''' zero.
    ''' </summary>
    Private Sub _CtlData_UgAfterCellUpdate(
      ByVal sender As Object,
      ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles _CtlData.UgAfterCellUpdate
        Dim ug As UltraGrid = CType(sender, UltraGrid)
        Try
            If clsGlobal.CharacterCasingCount = 0 Then
                Exit Sub
            End If
            ' Changing the cell value inside this handler would raise AfterCellUpdate again, so it
            ' is switched off. Any error is ignored, and Finally re-enables both events.
            ug.EventManager.SetEnabled(GridEventIds.AfterCellUpdate, False)
            ug.EventManager.SetEnabled(GridEventIds.AfterCellActivate, False)
            ' Rows.Find requires a primary key on the LayCol table.
            Dim drLt As DataRow = clsGlobal.DsLayCols.Tables("LayCol").Rows.Find(e.Cell.Column.Key)
            If Not IsNothing(drLt) Then
                Dim CharacterCasing As System.Windows.Forms.CharacterCasing = CType(CInt(drLt.Item("CharacterCasing")), System.Windows.Forms.CharacterCasing)
                MelneNor.UGrid.CellValueCharacterCasing(e.Cell, CharacterCasing)
            End If
        Catch
        Finally
            ug.EventManager.SetEnabled(GridEventIds.AfterCellUpdate, True)
            ug.EventManager.SetEnabled(GridEventIds.AfterCellActivate, True)
        End Try
    End Sub

    Private Sub _CtlData_UgBeforeCellListDropDown(
        ByVal sender As Object,
        ByVal e As Infragistics.Win.UltraWinGrid.CancelableCellEventArgs) Handles _CtlData.UgBeforeCellListDropDown
        UltraGrid_BeforeCellListDropDown(sender, e)
    End Sub

    Private Sub _CtlData_UgClickCellButton(
        ByVal sender As Object,
        ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles _CtlData.UgClickCellButton
        UltraGrid_ClickCellButton(sender, e)
    End Sub

    ''' <summary>
    ''' A double-click starts the fast filter on this grid. The F3 path in UltraGrid_KeyUp calls the
    ''' same method with False as the second argument.
    ''' </summary>
    Private Sub _CtlData_UgDoubleClickCell(
        ByVal sender As Object,
        ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickCellEventArgs) Handles _CtlData.UgDoubleClickCell
        Try
            Dim ug As UltraGrid = CType(sender, UltraGrid)
            FastFilterDoubleClickCell(ug, True, False)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub _CtlData_UgInitializeRow(
        ByVal sender As Object, e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs
        ) Handles _CtlData.UgInitializeRow
        UltraGrid_InitializeRow(sender, e)
    End Sub

    Private Sub _CtlData_UgKeyPress(
        ByVal sender As Object, e As KeyPressEventArgs
        ) Handles _CtlData.UgKeyPress
        ' With True, key checking is skipped entirely while _dataReadOnly is set.
        UltraGrid_KeyPress(sender, e, True)
    End Sub

    Private Sub _CtlData_UgKeyUp(
        ByVal sender As Object, e As KeyEventArgs
        ) Handles _CtlData.UgKeyUp
        UltraGrid_KeyUp(sender, e)
    End Sub

    ''' <summary>
    ''' Chooses what a mouse release means from the element last entered. A right-click on the row
    ''' selector header area shows the property menu, and a right-click on a band-0 row selector
    ''' shows the row menu. A left-click on a band-0 row selector saves, toggles edit mode or shows
    ''' the row menu, depending on the edit settings.
    ''' </summary>
    Private Sub _CtlData_UgMouseUp(
        ByVal sender As Object, e As MouseEventArgs
        ) Handles _CtlData.UgMouseUp
        Try
            ' _intFilterClear is reset on every release, before any early exit.
            _intFilterClear = 0
            Dim ug As UltraGrid = CType(sender, UltraGrid)
            Dim element As UIElement = ug.DisplayLayout.UIElement.LastElementEntered
            If element Is Nothing Then
                Exit Sub
            End If
            Dim activeCell As UltraGridCell = CType(element.GetContext(GetType(UltraGridCell)), UltraGridCell)
            If activeCell Is Nothing Then
                ' A release outside any cell ends cell editing first.
                ug.PerformAction(UltraGridAction.ExitEditMode)
            End If
            ' A data cell still in edit mode keeps the click for its editor, so no menu or edit
            ' toggle follows.
            If Not IsNothing(ug.ActiveCell) Then
                If ug.ActiveCell.IsDataCell AndAlso ug.ActiveCell.IsInEditMode Then
                    Exit Sub
                End If
            End If
            If TypeOf element Is RowSelectorHeaderUIElement Or TypeOf element Is RowColRegionIntersectionUIElement Then
                If e.Button = MouseButtons.Right Then
                    UltraToolbarsManager1.ShowPopup("MenuPopupPropertyDetail")
                End If
            ElseIf TypeOf element Is RowSelectorUIElement Then
                If e.Button = MouseButtons.Right Then
                    Dim row As UltraGridRow = ug.ActiveRow
                    If row Is Nothing Then
                    Else
                        If row.Band.Index = 0 Then
                            UltraToolbarsManager1.ShowPopup("MenuPopupRows")
                        End If
                    End If
                ElseIf e.Button = MouseButtons.Left Then
                    Dim row As UltraGridRow = ug.ActiveRow
                    If row Is Nothing Then
                    Else
                        If row.Band.Index = 0 Then
                            ' In FreeEdit mode a row selector click commits through DataUpdate.
                            ' Otherwise, with left-click editing enabled, it flips the state shown
                            ' by ToolEdit: checked turns read-only on, unchecked turns it off.
                            If _dataEditMode = clsPGAllUsersSettings.enumDataEditMode.FreeEdit Then
                                DataUpdate()
                            Else
                                If _dataLeftMouseClickEdit Then
                                    If CType(UltraToolbarsManager1.Tools("ToolEdit"), Infragistics.Win.UltraWinToolbars.StateButtonTool).Checked Then
                                        DataReadOnlyOn()
                                    Else
                                        DataReadOnlyOff()
                                    End If
                                Else
                                    UltraToolbarsManager1.ShowPopup("MenuPopupRows")
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region


#Region "CtlData private UgSubs"

    ''' <summary>
    ''' Loads the list of an UltraDropDown column just before it opens and sizes it to the column
    ''' width. Opening the same column again reuses the loaded table when it has rows and no ERROR
    ''' extended property; otherwise the list is loaded again. Drop-downs outside data rows are not
    ''' handled.
    ''' </summary>
    Public Sub UltraGrid_BeforeCellListDropDown(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableCellEventArgs)
        Try

            If e.Cell.Row.IsDataRow Then
                If TypeOf e.Cell.Column.ValueList Is UltraDropDown Then
                    Dim dropdown As UltraDropDown = CType(e.Cell.ValueListResolved, UltraDropDown)
                    If Not dropdown Is Nothing Then
                        dropdown.DropDownWidth = e.Cell.Column.CellSizeResolved.Width
                    End If
                    Dim ugColumn As UltraGridColumn = e.Cell.Column
                    ' Option Compare Text makes this key comparison case-insensitive.
                    If _strLastCellListDropDown = ugColumn.Key Then
                        Dim strError As String
                        strError = SolmeFen.MyData.DtExtendedPropertiesItem(_objDsDropDown.Tables(ugColumn.Key), "ERROR")
                        If _objDsDropDown.Tables(ugColumn.Key).Rows.Count > 0 And strError.Length = 0 Then
                            ' new BeforeCellListDropDown for same Col
                            Exit Sub
                        End If
                    End If
                    ' The key is recorded before loading, so a failed or empty load still counts
                    ' as the last column, and the row-count and ERROR checks make the next opening
                    ' try again.
                    _strLastCellListDropDown = e.Cell.Column.Key

                    ' Every drop-down style loads its list through DataLoadActionUgDropDownCell, bounded by
                    ' TaskTimeoutDropDown.
                    If e.Cell.Column.Style = ColumnStyle.DropDown Then
                        ' A task still left from an earlier call is reported in a system-modal
                        ' message and then replaced.
                        If _objTask IsNot Nothing Then MsgBox("UltraGrid_BeforeCellListDropDown", MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, "TASK")
                        ' The task runs against the form that hosts the grid, which can differ
                        ' from Me; Me is used when no form is found.
                        Dim frm As Form = CType(sender, Control).FindForm
                        If frm Is Nothing Then frm = Me
                        _objTask = New SolmeFen.MyTask(Me, SolmeFen.MyTask.enumMyTask.mtForm, clsGlobal.Rm.GetString("msg_DropDownLoad", "Liste laden"))
                        _objTask.TaskAdd(New Task(Sub() DataLoadActionUgDropDownCell(_objTask, ugColumn)))
                        _objTask.Run(frm, clsGlobal.TaskTimeoutDropDown)
                        ' Clearing the field after Run lets the next opening start a fresh task.
                        _objTask = Nothing

                    ElseIf e.Cell.Column.Style = ColumnStyle.DropDownList _
                            Or e.Cell.Column.Style = ColumnStyle.DropDownValidate _
                            Then
                        If _objTask IsNot Nothing Then MsgBox("UltraGrid_BeforeCellListDropDown", MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, "TASK")
                        Dim frm As Form = CType(sender, Control).FindForm
                        If frm Is Nothing Then frm = Me
                        _objTask = New SolmeFen.MyTask(Me, SolmeFen.MyTask.enumMyTask.mtForm, clsGlobal.Rm.GetString("msg_DropDownLoad", "Liste laden"))
                        _objTask.TaskAdd(New Task(Sub() DataLoadActionUgDropDownCell(_objTask, ugColumn)))
                        _objTask.Run(frm, clsGlobal.TaskTimeoutDropDown)
                        _objTask = Nothing
                    End If
                End If
            Else
                'DropDown Anzeige im Headerbereich
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Rejects a typed character by setting e.Handled when the text it would produce is not
    ''' acceptable. Only cells in edit mode are checked, in DropDownValidate columns and in
    ''' Default-style Short, Integer and Double columns. Control characters such as Backspace always
    ''' pass.
    ''' </summary>
    Public Sub UltraGrid_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs, ByVal bCheckReadOnly As Boolean)
        Dim _UgEditText As String
        Try
            Dim ug As UltraGrid = CType(sender, UltraGrid)
            Dim activeCell As UltraGridCell = ug.ActiveCell
            If activeCell Is Nothing Then Exit Sub
            If activeCell.Row.IsDataRow = False Then Exit Sub
            If bCheckReadOnly And _dataReadOnly Then Exit Sub
            If activeCell.IsInEditMode = False Then Exit Sub
            If Char.IsControl(e.KeyChar) Then
                Exit Sub
            End If
            If activeCell.Column.Style = ColumnStyle.DropDownValidate Or
                        (activeCell.Column.Style = ColumnStyle.Default And
                        (activeCell.Column.DataType Is GetType(Short) Or
                        activeCell.Column.DataType Is GetType(Integer) Or
                        activeCell.Column.DataType Is GetType(System.Double))) Then

            Else
                Exit Sub
            End If

            _UgEditText = ug.ActiveCell.EditorResolved.CurrentEditText.ToString
            ' The text being built is the edit text with the selection replaced by the key. E.g.
            ' text 12, selection start 1, length 1 and key 5 give 15.
            _UgEditText = _UgEditText.Remove(ug.ActiveCell.EditorResolved.SelectionStart, ug.ActiveCell.EditorResolved.SelectionLength)
            _UgEditText = _UgEditText.Insert(ug.ActiveCell.EditorResolved.SelectionStart, e.KeyChar)
            If activeCell.Column.Style = ColumnStyle.DropDownValidate Then

                Dim dropdown As UltraDropDown = CType(activeCell.ValueListResolved, UltraDropDown)
                ' The comparison is case-insensitive. The key is dropped unless some row's second
                ' column starts with the resulting text, so partial entries can be typed on the way
                ' to a complete one.
                Dim drs = From row As DataRow In CType(dropdown.DataSource, DataTable)
                           Where CType(row.Item(1), String).StartsWith(_UgEditText, StringComparison.CurrentCultureIgnoreCase)
                           Where row.RowState <> DataRowState.Deleted
                           Select row
                e.Handled = (drs.Count <= 0)
            ElseIf activeCell.Column.Style = ColumnStyle.Default Then
                ' Columns with a Format are not checked here, and an empty result is always
                ' allowed. A lone minus sign is let through so that a negative number can be
                ' started.
                If IsNothing(activeCell.Column.Format) And _UgEditText.Length > 0 And _UgEditText <> System.Globalization.NumberFormatInfo.CurrentInfo.NegativeSign Then
                    If activeCell.Column.DataType Is GetType(Short) Then
                        Dim valueShort As Short
                        ' TryParse rejects values out of range: with Short, text 3276 plus key 8
                        ' gives 32768, which overflows, so the key is dropped.
                        e.Handled = Not Short.TryParse(_UgEditText, valueShort)
                    ElseIf activeCell.Column.DataType Is GetType(Integer) Then
                        Dim valueInteger As Integer
                        e.Handled = Not Integer.TryParse(_UgEditText, valueInteger)
                    ElseIf activeCell.Column.DataType Is GetType(System.Double) Then
                        Dim valueDouble As System.Double
                        e.Handled = Not System.Double.TryParse(_UgEditText, valueDouble)
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Escape rejects all pending changes of the NCDATA table, but only when it has changes and no
    ''' cell is in edit mode, so an Escape that just cancels a cell edit keeps the other changes. F3
    ''' runs the fast filter unless _QuadaVo processes the key or the toolbar already has an F3
    ''' shortcut.
    ''' </summary>
    Public Sub UltraGrid_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            If e.KeyCode = Keys.Escape Then
                Dim dt As DataTable = _objDs.Tables("NCDATA")
                If IsNothing(dt.GetChanges) Then Exit Sub
                Dim ug As UltraGrid = CType(sender, UltraGrid)
                If Not IsNothing(ug.ActiveCell) Then
                    If ug.ActiveCell.IsInEditMode Then
                        Exit Sub
                    End If
                End If
                If dt.GetChanges.Rows.Count > 0 Then
                    dt.RejectChanges()
                End If
            ElseIf e.KeyCode = Keys.F3 Then ' FastFilter
                If _QuadaVo Is Nothing OrElse Not _QuadaVo.ShortcutKeyProcessed(e) Then
                    Dim blnExists As Boolean = MelneNor.UTbsMng.ShortcutExists(UltraToolbarsManager1, Shortcut.F3)
                    If blnExists = False Then
                        FastFilterDoubleClickCell_Before()
                        FastFilterDoubleClickCell(CType(sender, UltraGrid), False, False)
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Fills a priority cell when its button is clicked. For ElecPriorityPart or ElecPriority
    ''' columns, clsElectrode computes a new value from the row's Filename, Partnumber and
    ''' ElecFamily cells. Column keys are compared case-insensitively, and other columns are
    ''' ignored.
    ''' </summary>
    Public Sub UltraGrid_ClickCellButton(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs)

        Try
            If Not e.Cell.Column.Key.ToLower = "".ToLower Then
                If e.Cell.Column.Key.ToLower = "ElecPriorityPart".ToLower Then
                    Dim objElec As New clsElectrode(_dbDc)
                    e.Cell.Value = objElec.GetNewElecPriorityPart(e.Cell.Row.Cells("Filename").Value.ToString, e.Cell.Row.Cells("Partnumber").Value.ToString, e.Cell.Row.Cells("ElecFamily").Value.ToString)
                ElseIf e.Cell.Column.Key.ToLower = "ElecPriority".ToLower Then
                    Dim objElec As New clsElectrode(_dbDc)
                    e.Cell.Value = objElec.GetNewElecPriority(e.Cell.Row.Cells("Filename").Value.ToString, e.Cell.Row.Cells("Partnumber").Value.ToString, e.Cell.Row.Cells("ElecFamily").Value.ToString)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#End Region ' Form


End Class
