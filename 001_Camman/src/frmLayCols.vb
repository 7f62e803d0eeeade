' Edits the LayCol table of a JalleLia.DsLayCols dataset and its child cell-appearance rows in
' UltraGrid1. Around the grid sit a toolbar and ribbon, a status strip and a dockable
' find-and-replace pane. Load creates the dataset first, then sets up the dock, toolbars, status
' strip and grid, and fills the dataset last, so rows arrive in a grid that is already bound. Tool
' clicks route to DataLoad, DataSave, DataImport and DataExport, which all work on the shared
' _objDs, while grid events keep the status counts and error marks current. Closing first resolves
' pending changes, then writes the layout files, removes the pane controls and disposes the
' dataset.
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinListView
Imports Infragistics.Win.UltraWinEditors
Imports Infragistics.Win.UltraWinDock
Imports MelneNor
Imports EvteVik
Imports QuadaVo

''' <summary>
''' Several calls pass Object values to typed members or call methods on Object variables, as in
''' CtrlLayoutSave and CtrlLayoutLoad, so this class only compiles with Option Strict off and those
''' calls bind at run time.
''' </summary>
Public Class frmLayCols

    ''' <summary>
    ''' Dataset whose LayCol table is band 0 of UltraGrid1 and whose related cell-appearance table
    ''' is band 1. It is created once in Load, before the grid is bound, and after that only
    ''' cleared, refilled, merged or written, so the binding stays valid for the life of the form.
    ''' </summary>
    Private _objDs As JalleLia.DsLayCols
    ''' <summary>
    ''' Carries one visible index from BeforeRowsDeleted to AfterRowsDeleted and holds a value only
    ''' between those two events.
    ''' </summary>
    Private _RowVisibleIndexAfterRowsDeleted As Integer = 0
    ''' <summary>
    ''' Grid selection text captured when Find/Replace is clicked; CtrlUpdate passes it to the find
    ''' control's SetFindConditions.
    ''' </summary>
    Private _SelText As String = Nothing
    ''' <summary>
    ''' Find control instance, set by CtrlCreate when its pane is first displayed and set back to
    ''' Nothing by CtrlLayoutSave when the pane's control is removed.
    ''' </summary>
    Private WithEvents _QuadaVo As QuadaVo.QuadaVo = Nothing

    '=== Close ==========================================================================

    Private Sub frmLayCols_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        ' DataSave runs first, so the save prompt appears while the grid and dataset are still
        ' intact. Exceptions only show a message; closing is cancelled only when changes are
        ' still pending after the save prompt.
        Try

            'Save data ------------------------------------------------------------------
            DataSave()
            ' Yes accepts and No rejects the changes in DataSave. HasChanges therefore stays True
            ' only after a Cancel answer, or when the save failed before AcceptChanges, for
            ' example because WriteXml threw.
            If _objDs IsNot Nothing AndAlso _objDs.HasChanges Then
                ' Cancelling keeps the form, the grid and the dataset alive so editing can
                ' continue; on this path no layout is written and no pane control is removed.
                e.Cancel = True
                Exit Sub
            End If

            '--- Save layout ------
            If Not (bolLayoutRemove) AndAlso LayoutSave Then
                ' Layouts are written only when bolLayoutRemove is False and LayoutSave is True.
                ' Each file goes into ComDocsAppUserDir and is named from the form name and a
                ' control name, for example frmLayCols_UltraDockManager1.xml for a form named
                ' frmLayCols. The three init methods build the same names at load and read these
                ' files back.
                Dim strFile As String = ""
                strFile = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, NameOf(UltraDockManager1)))
                UltraDockManager1.SaveAsXML(strFile)
                strFile = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, NameOf(UltraToolbarsManager1)))
                UltraToolbarsManager1.SaveAsXml(strFile, True)
                ' The grid file name uses UltraGrid1.Name at run time, the same expression
                ' UltraGridInit uses, so save and load always point at the same file.
                strFile = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, UltraGrid1.Name))
                UltraGrid1.DisplayLayout.SaveAsXml(strFile)
                ' The filter row height is stored separately through StU under the key
                ' formName.UltraGrid1.RowHeight. UltraGridInit restores it only when the stored
                ' value is above 0.
                StU(Me.Name & ".UltraGrid1.RowHeight", Nothing) = UltraGrid1.DisplayLayout.Rows.FilterRow.Height
            End If
            '--- Unload ctrls -----
            CtrlsRemove()

            '--- Dispose datasets -
            _objDs.Dispose()

        Catch ex As Exception
            ' A failure while writing layouts, removing controls or disposing only shows the
            ' exception text. The close still goes ahead, because Cancel is set only on the
            ' pending-changes path.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    '=== Load ==========================================================================

    Private Sub frmLayCols_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Order matters: the dataset must exist before UltraGridInit binds to it and before
        ' FormLocalize calls its Localize, and DataLoad runs last so rows fill an already
        ' configured grid. An exception in any step shows a message and skips the steps after it.
        Try

            '--- Icon -------------
            Me.Icon = Rm.GetIcon("ToolLayCols")

            '--- Init new dataset -
            _objDs = New JalleLia.DsLayCols

            '--- Init docking manager -
            UltraDockManagerInit()

            '--- Init toolbar manager -
            UltraTbsMngInit()

            '--- Init status strip --
            StatusStripInit()

            '--- Init ultra grid ---
            UltraGridInit()

            '--- Set form text ----
            FormLocalize()

            '--- Load data --------
            DataLoad()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' One dispatcher for every toolbar, ribbon and popup tool. The keys compared here must match
    ''' those registered in UltraTbsMngInit, and a key with no branch does nothing.
    ''' </summary>
    Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick

        Try

            '--- Is no ribbon tab? -
            If e.Tool.Key <> "" Then
                If e.Tool.Key = "ToolCustomize" Then
                    '--- Call Customize dialog -
                    UltraToolbarsManager1.Customize()
                ElseIf e.Tool.Key = "ToolTableView" Then
                    ' ToolTableView is registered as a state button, so this cast holds. Its
                    ' Checked state after the click selects the table layout when checked and the
                    ' detail layout when unchecked.
                    If CType(e.Tool, StateButtonTool).Checked Then
                        MelneNor.UGrid.ToggleLayout(UltraGrid1, 5, MelneNor.UGrid.enumGridLayoutMode.Table)
                    Else
                        MelneNor.UGrid.ToggleLayout(UltraGrid1, 5, MelneNor.UGrid.enumGridLayoutMode.Detail)
                    End If
                ElseIf e.Tool.Key = "ToolOpen" Then
                    ' DataLoad clears the dataset without asking, so reopening drops any unsaved
                    ' edits in _objDs.
                    DataLoad()
                ElseIf e.Tool.Key = "ToolSave" Then
                    DataSave()
                ElseIf e.Tool.Key = "ToolImport" Then
                    DataImport()
                ElseIf e.Tool.Key = "ToolExport" Then
                    DataExport()
                ElseIf e.Tool.Key = "ToolFilterOff" Then
                    ' Filters are cleared first, then the follow-up call runs on the unfiltered
                    ' grid, and the status strip is refreshed last so its record and filter counts
                    ' describe all rows again.
                    MelneNor.UGrid.ClearAllFilters(UltraGrid1)
                    MelneNor.UGrid.AfterClearAllFilters(UltraGrid1)
                    StatusStripText()
                ElseIf e.Tool.Key = "ToolSortOff" Then
                    ' The status strip is refreshed explicitly so the Sort label shows the new
                    ' number of sorted columns in band 0.
                    MelneNor.UGrid.ClearAllSortedColumns(UltraGrid1)
                    StatusStripText()
                ElseIf e.Tool.Key = "ToolFindReplace" Then
                    ' The selection text is captured before CtrlShow activates the pane, because
                    ' CtrlUpdate reads _SelText afterwards. If the pane's control has not been
                    ' created yet, CtrlGet finds nothing and the text is not passed on.
                    Me._SelText = MelneNor.UGrid.SelText(UltraGrid1)
                    CtrlShow("QuadaVo")
                    CtrlUpdateByName("QuadaVo")
                ElseIf e.Tool.Key = "ToolClose" Then
                    ' Close raises FormClosing, where the save prompt can still keep the form
                    ' open.
                    Me.Close()
                ElseIf e.Tool.Key = "ToolPropertyColumns" Then
                    ' The property popup offers these same two tool keys, so these tools behave
                    ' the same from the ribbon and from the right-click menu.
                    MelneNor.UGrid.ShowPropertyColumns(UltraGrid1, MelneNor.UGrid.enumGridLayoutMode.Detail, 0)
                ElseIf e.Tool.Key = "ToolPropertyGrid" Then
                    MelneNor.UGrid.ShowPropertyGrid(UltraGrid1, MelneNor.UGrid.enumGridLayoutMode.Detail, False, -1, StU, LayoutSave)
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Activation and selection changes both refresh the active-row appearance and the status
    ''' counts, so the status text follows mouse and keyboard navigation.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.AfterRowActivate

        Try

            MelneNor.UGrid.ChangeActiveRowAppearance(sender, StA)

            StatusStripText()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Runs after the grid has removed the rows. The index prepared in BeforeRowsDeleted now
    ''' addresses the row just above the first deleted one, or the top row.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowsDeleted(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.AfterRowsDeleted

        Try

            '--- Activate grid row ---
            With UltraGrid1
                .ActiveRow = .Rows.GetRowAtVisibleIndex(_RowVisibleIndexAfterRowsDeleted)
                ' Reset so that a value left over from one deletion never carries into the next.
                _RowVisibleIndexAfterRowsDeleted = 0
            End With
            StatusStripText()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    Private Sub UltraGrid1_AfterSelectChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles UltraGrid1.AfterSelectChange

        Try

            MelneNor.UGrid.ChangeActiveRowAppearance(sender, StA)

            StatusStripText()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Picks the row to activate after the deletion: the smallest visible index among the selected
    ''' rows, minus one, clamped to 0. Example: with 10 rows and rows 3 and 5 selected the minimum
    ''' is 3, giving 2, so the row just above the deleted block becomes active. Selecting row 0
    ''' gives -1, which is clamped to 0.
    ''' </summary>
    Private Sub UltraGrid1_BeforeRowsDeleted(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeRowsDeletedEventArgs) Handles UltraGrid1.BeforeRowsDeleted

        Try
            ' Rows.Count is a start value no visible index can reach, so the first selected row
            ' always replaces it; with no selected rows the result is Rows.Count - 1.
            Dim intCount As Integer = UltraGrid1.Rows.Count
            For Each dgRowCurrent As UltraGridRow In UltraGrid1.Selected.Rows
                If dgRowCurrent.VisibleIndex < intCount Then intCount = dgRowCurrent.VisibleIndex
            Next
            intCount -= 1
            If intCount < 0 Then intCount = 0
            _RowVisibleIndexAfterRowsDeleted = intCount
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Handles the edit button of DataSource, the only column that UltraGridInit styles as
    ''' EditButton. The branch depends on the cell text after placeholder replacement: empty opens a
    ''' file picker, an .xml extension in any letter case opens the XML view dialog, and any other
    ''' text opens the SQL view dialog.
    ''' </summary>
    Private Sub UltraGrid1_ClickCellButton(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.ClickCellButton

        Try

            If e.Cell.Column.Key = "xxx" Then Exit Sub

            If e.Cell.Column.Key = "DataSource" Then

                Dim strDataSource As String = e.Cell.Text
                ' Placeholders are resolved only to choose the branch, and for XML to hand the
                ' dialog a usable path; the cell itself keeps its unresolved text.
                strDataSource = EvteVik.EvteVik.PathReplacePlaceholder(strDataSource)

                If strDataSource.Length = 0 Then '+++ Open file dialog +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
                    Dim fileOpenDialog As OpenFileDialog = New OpenFileDialog
                    ' CheckFileExists is off so that a file name which does not exist yet can
                    ' still be entered.
                    fileOpenDialog.CheckFileExists = False
                    fileOpenDialog.Filter = Rm.GetString("OFD_Filter_frmLayCols_DataSource", "XML-Dateien|*.xml")
                    If fileOpenDialog.ShowDialog() = DialogResult.OK Then
                        ' The full chosen path goes into the cell. On the next click the text is
                        ' no longer empty, so the XML or SQL dialog opens instead of the picker.
                        e.Cell.Value = fileOpenDialog.FileName.ToString
                    End If
                    fileOpenDialog.Dispose()
                    fileOpenDialog = Nothing
                ElseIf System.IO.Path.GetExtension(strDataSource).ToLower = ".xml" Then
                    Dim dlg As dlgXmlView = New dlgXmlView
                    ' The dialog receives the row's Key, Caption, resolved DataSource, ValueMember
                    ' and DisplayMember; an empty Caption falls back to the Key.
                    dlg.strColumnName = e.Cell.Row.Cells("Key").Value
                    dlg.strColumnCaption = e.Cell.Row.Cells("Caption").Text
                    If dlg.strColumnCaption.Length = 0 Then dlg.strColumnCaption = dlg.strColumnName
                    dlg.strDataSource = EvteVik.EvteVik.PathReplacePlaceholder(e.Cell.Row.Cells("DataSource").Text)
                    dlg.strValueMember = e.Cell.Row.Cells("ValueMember").Text
                    dlg.strDisplayMember = e.Cell.Row.Cells("DisplayMember").Text
                    ' Only OK writes the two member names back to the row; any other result leaves
                    ' them untouched.
                    If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                        e.Cell.Row.Cells("ValueMember").Value = dlg.strValueMember
                        e.Cell.Row.Cells("DisplayMember").Value = dlg.strDisplayMember
                    End If
                    dlg.Dispose()
                    dlg = Nothing
                Else
                    ' Any non-empty source whose extension is not .xml, including text with no
                    ' extension, goes to the SQL dialog. That dialog gets the DataSource text
                    ' without placeholder replacement.
                    Dim dlg As dlgSqlView = New dlgSqlView
                    dlg.strColumnName = e.Cell.Row.Cells("Key").Value
                    dlg.strColumnCaption = e.Cell.Row.Cells("Caption").Text
                    If dlg.strColumnCaption.Length = 0 Then dlg.strColumnCaption = dlg.strColumnName
                    dlg.strDataSource = e.Cell.Row.Cells("DataSource").Text
                    dlg.strValueMember = e.Cell.Row.Cells("ValueMember").Text
                    dlg.strDisplayMember = e.Cell.Row.Cells("DisplayMember").Text
                    If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                        e.Cell.Row.Cells("ValueMember").Value = dlg.strValueMember
                        e.Cell.Row.Cells("DisplayMember").Value = dlg.strDisplayMember
                    End If
                    dlg.Dispose()
                    dlg = Nothing
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Decides by the type of UI element the mouse last entered, not by the click position: the row
    ''' selector header or region corner, a row selector, or header caption text that belongs to a
    ''' column header.
    ''' </summary>
    Private Sub UltraGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseUp

        Try

            Dim myUltraGrid As UltraGrid = CType(sender, UltraGrid)

            Dim myUIElement As UIElement = myUltraGrid.DisplayLayout.UIElement.LastElementEntered

            ' With no element entered there is nothing to decide, so the click is ignored.
            If myUIElement Is Nothing Then Exit Sub

            Dim myColumnHeader As Infragistics.Win.UltraWinGrid.ColumnHeader = myUIElement.GetContext(GetType(Infragistics.Win.UltraWinGrid.ColumnHeader))
            ' A click anywhere outside a cell ends an open edit, so the cell value reaches its row
            ' before a menu or row selector action runs.
            If myUIElement.GetContext(GetType(UltraGridCell)) Is Nothing Then
                myUltraGrid.PerformAction(UltraGridAction.ExitEditMode)
            End If

            If (TypeOf myUIElement Is RowSelectorHeaderUIElement) Or (TypeOf myUIElement Is RowColRegionIntersectionUIElement) Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    ' Right click on the row selector header or the corner region opens
                    ' MenuPopupProperty, which UltraTbsMngInit fills with the sort-off and the two
                    ' property tools.
                    UltraToolbarsManager1.ShowPopup("MenuPopupProperty")
                End If
            ElseIf TypeOf myUIElement Is RowSelectorUIElement Then
                If e.Button <> Windows.Forms.MouseButtons.Right Then
                    ' Any click except a right click on a row selector pushes pending row edits
                    ' into the dataset through UpdateData.
                    UltraGrid1.UpdateData()
                End If
            ElseIf (TypeOf myUIElement Is TextUIElement) And Not (myColumnHeader Is Nothing) Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    ' Right click on a column caption opens MenuPopupColumn, whose only tool is
                    ' ToolSortOff.
                    UltraToolbarsManager1.ShowPopup("MenuPopupColumn")
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' After a cell edit is cancelled or committed, and after a row edit is cancelled, passing
    ''' Nothing removes any error mark that UltraGrid1_Error put on that cell or row.
    ''' </summary>
    Private Sub UltraGrid1_AfterCellCancelUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellCancelUpdate

        Try

            MelneNor.UGrid.SetUgError(e.Cell, Nothing)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    Private Sub UltraGrid1_AfterCellUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellUpdate

        Try

            MelneNor.UGrid.SetUgError(e.Cell, Nothing)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    Private Sub UltraGrid1_AfterRowCancelUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles UltraGrid1.AfterRowCancelUpdate

        Try

            MelneNor.UGrid.SetUgError(e.Row, Nothing)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Declared with an empty body, so a BeforeRowUpdate is never cancelled from here.
    ''' </summary>
    Private Sub UltraGrid1_BeforeRowUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableRowEventArgs) Handles UltraGrid1.BeforeRowUpdate

    End Sub

    ''' <summary>
    ''' Runs on each change while a cell is edited. Cells that are not data cells, such as
    ''' filter-row cells, are ignored.
    ''' </summary>
    Private Sub UltraGrid1_CellChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.CellChange

        Try

            If Not (e.Cell.IsDataCell) Then Exit Sub

            ' When an edit brings a changed cell back to its original value, SetUgError is called
            ' with an empty text. The empty Catch below swallows any exception here, unlike the
            ' other handlers, so typing is never interrupted by a message box.
            If e.Cell.DataChanged AndAlso e.Cell.Value.Equals(e.Cell.OriginalValue) Then
                MelneNor.UGrid.SetUgError(e.Cell, "")
            End If

        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Turns grid data errors into error marks, on the cell when it is known and otherwise on the
    ''' row, using the grid's error text.
    ''' </summary>
    Private Sub UltraGrid1_Error(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.ErrorEventArgs) Handles UltraGrid1.Error

        Try

            If e.DataErrorInfo.Cell IsNot Nothing Then
                MelneNor.UGrid.SetUgError(e.DataErrorInfo.Cell, e.DataErrorInfo.ErrorText)
            ElseIf e.DataErrorInfo.Row IsNot Nothing Then
                MelneNor.UGrid.SetUgError(e.DataErrorInfo.Row, e.DataErrorInfo.ErrorText)
            End If
            ' Cancel stops the grid from showing its own error message, so the mark set above is
            ' the only feedback.
            e.Cancel = True

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    '=== Local subs =====================================================================

    Private Sub UltraDockManagerInit()

        ' A saved dock layout, when it exists, is loaded and the method returns at once, so the
        ' default DragWindowStyle below applies only when there is no layout file. Panes restored
        ' this way carry their key, from which PaneDisplayed later creates the control.
        Try
            '--- suspend STAThreadExceptionException ---
            MelneNor.UDockMng.SuspendSTAThreadWarning(UltraDockManager1)

            Dim strXmlFilePath As String
            strXmlFilePath = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, NameOf(UltraDockManager1)))
            If System.IO.File.Exists(strXmlFilePath) Then
                UltraDockManager1.LoadFromXML(strXmlFilePath)
                Exit Sub
            End If
            UltraDockManager1.DragWindowStyle = DragWindowStyle.LayeredWindowWithoutTransparency
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Describes every tool, the right-docked bar and the ribbon as keyed tables, then hands them
    ''' to MelneNor.UTbsMng.Init together with the same toolbar layout path that FormClosing writes.
    ''' Every key named in a bar, popup or ribbon group must exist in the tool table, and each tool
    ''' key needs a branch in UltraToolbarsManager1_ToolClick to do anything. Dictionary.Add throws
    ''' on a duplicate key, which aborts the whole setup and shows a message.
    ''' </summary>
    Private Sub UltraTbsMngInit()

        Try

            '--- Prepare tool table -
            Dim myToolTable As Dictionary(Of String, MelneNor.cUT) = New Dictionary(Of String, MelneNor.cUT)
            ' ToolCustomize is the only tool with a shortcut (F4), and ToolTableView is the only
            ' StateButtonTool, which the cast in ToolClick relies on.
            myToolTable.Add("ToolCustomize", New MelneNor.cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.F4, False, Nothing))
            myToolTable.Add("ToolTableView", New MelneNor.cUT(enumToolType.StateButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            myToolTable.Add("ToolOpen", New MelneNor.cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            myToolTable.Add("ToolSave", New MelneNor.cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            myToolTable.Add("ToolImport", New MelneNor.cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            myToolTable.Add("ToolExport", New MelneNor.cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            myToolTable.Add("ToolFilterOff", New MelneNor.cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            myToolTable.Add("ToolSortOff", New MelneNor.cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            myToolTable.Add("ToolFindReplace", New MelneNor.cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            myToolTable.Add("ToolClose", New MelneNor.cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            myToolTable.Add("ToolPropertyColumns", New MelneNor.cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            myToolTable.Add("ToolPropertyGrid", New MelneNor.cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            ' Popup menus are entries in the same tool table; MouseUp opens them by these keys.
            myToolTable.Add("MenuPopupColumn", New MelneNor.cUT(enumToolType.PopupMenuTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, _
                                                              New List(Of MelneNor.cUTP)(New MelneNor.cUTP() { _
                                                                                       New MelneNor.cUTP("ToolSortOff", DefaultableBoolean.Default) _
                                                                                       })))
            myToolTable.Add("MenuPopupProperty", New MelneNor.cUT(enumToolType.PopupMenuTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, _
                                                              New List(Of MelneNor.cUTP)(New MelneNor.cUTP() { _
                                                                                       New MelneNor.cUTP("ToolSortOff", DefaultableBoolean.Default), _
                                                                                       New MelneNor.cUTP("ToolPropertyColumns", DefaultableBoolean.True), _
                                                                                       New MelneNor.cUTP("ToolPropertyGrid", DefaultableBoolean.Default) _
                                                                                       })))
            '--- Prepare bar table ---
            Dim myBarTable As Dictionary(Of String, MelneNor.cUB) = New Dictionary(Of String, MelneNor.cUB)
            ' The bar shows its tools in this order. ToolSortOff, ToolPropertyColumns and
            ' ToolPropertyGrid are not on it and are reached only through the popups and the
            ' ribbon.
            myBarTable.Add("TbBar", New MelneNor.cUB(Infragistics.Win.UltraWinToolbars.DockedPosition.Right, -1, -1, False, False, _
                                                    New List(Of MelneNor.cUTP)(New MelneNor.cUTP() { _
                                                                             New MelneNor.cUTP("ToolTableView", DefaultableBoolean.True), _
                                                                             New MelneNor.cUTP("ToolOpen", DefaultableBoolean.True), _
                                                                             New MelneNor.cUTP("ToolSave", DefaultableBoolean.Default), _
                                                                             New MelneNor.cUTP("ToolImport", DefaultableBoolean.True), _
                                                                             New MelneNor.cUTP("ToolExport", DefaultableBoolean.Default), _
                                                                             New MelneNor.cUTP("ToolFilterOff", DefaultableBoolean.True), _
                                                                             New MelneNor.cUTP("ToolFindReplace", DefaultableBoolean.True), _
                                                                             New MelneNor.cUTP("ToolCustomize", DefaultableBoolean.True), _
                                                                             New MelneNor.cUTP("ToolClose", DefaultableBoolean.True) _
                                                                             })))

            '--- Prepare ribbon tabs table
            Dim myRibbonTabTable As Dictionary(Of String, MelneNor.cURT) = UltraTbsMngInitRibbon()

            '--- Prepare always checked-out tools ---
            Dim myToolChecked As List(Of String) = New List(Of String)(New String() {"ToolSave"})

            '--- Change toolbar manager ---
            MelneNor.UTbsMng.Init(UltraToolbarsManager1, myToolTable, myBarTable, myRibbonTabTable, EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, NameOf(UltraToolbarsManager1))), myToolChecked)
            ' Tool texts are localized here and again in FormLocalize, which runs later in Load.
            MelneNor.UTbsMng.Localize(UltraToolbarsManager1, Rm, "Camman")

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Builds three ribbon tabs: file, tool and layout. Each tab gets its own dictionary of groups,
    ''' keyed by the tab name plus a group suffix. myTabGroup and myTabGroupTable are replaced by
    ''' new instances before every group and tab, so the lists already handed to a constructor are
    ''' not changed by the later Add calls.
    ''' </summary>
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, MelneNor.cURT)

        Dim myRibbonTabTable As Dictionary(Of String, MelneNor.cURT) = New Dictionary(Of String, MelneNor.cURT)

        Dim myTabGroupTable As Dictionary(Of String, MelneNor.cURTG)
        Dim myTabGroup As List(Of MelneNor.cUTP)

        myTabGroupTable = New Dictionary(Of String, MelneNor.cURTG)
        myTabGroup = New List(Of MelneNor.cUTP)(New MelneNor.cUTP() {})
        myTabGroup.Add(New MelneNor.cUTP("ToolOpen", 2))
        myTabGroup.Add(New MelneNor.cUTP("ToolClose", 2))
        myTabGroupTable.Add("RibbonTabFile_Common", New MelneNor.cURTG(False, myTabGroup))
        myTabGroup = New List(Of MelneNor.cUTP)(New MelneNor.cUTP() {})
        myTabGroup.Add(New MelneNor.cUTP("ToolExport", 2))
        myTabGroupTable.Add("RibbonTabFile_Export", New MelneNor.cURTG(False, myTabGroup))
        myTabGroup = New List(Of MelneNor.cUTP)(New MelneNor.cUTP() {})
        myTabGroup.Add(New MelneNor.cUTP("ToolImport", 2))
        myTabGroupTable.Add("RibbonTabFile_Import", New MelneNor.cURTG(False, myTabGroup))
        myRibbonTabTable.Add("RibbonTabFile", New MelneNor.cURT(False, myTabGroupTable))

        myTabGroupTable = New Dictionary(Of String, MelneNor.cURTG)
        myTabGroup = New List(Of MelneNor.cUTP)(New MelneNor.cUTP() {})
        myTabGroup.Add(New MelneNor.cUTP("ToolSave", 2))
        myTabGroupTable.Add("RibbonTabTool_Edit", New MelneNor.cURTG(False, myTabGroup))
        myTabGroup = New List(Of MelneNor.cUTP)(New MelneNor.cUTP() {})
        myTabGroup.Add(New MelneNor.cUTP("ToolSortOff", 2))
        myTabGroup.Add(New MelneNor.cUTP("ToolFilterOff", 2))
        myTabGroupTable.Add("RibbonTabTool_Filter", New MelneNor.cURTG(False, myTabGroup))
        myTabGroup = New List(Of MelneNor.cUTP)(New MelneNor.cUTP() {})
        myTabGroup.Add(New MelneNor.cUTP("ToolFindReplace", 2))
        myTabGroupTable.Add("RibbonTabTool_Find", New MelneNor.cURTG(False, myTabGroup))
        myRibbonTabTable.Add("RibbonTabTool", New MelneNor.cURT(False, myTabGroupTable))

        myTabGroupTable = New Dictionary(Of String, MelneNor.cURTG)
        myTabGroup = New List(Of MelneNor.cUTP)(New MelneNor.cUTP() {})
        myTabGroup.Add(New MelneNor.cUTP("ToolPropertyColumns", 2))
        myTabGroup.Add(New MelneNor.cUTP("ToolPropertyGrid", 2))
        myTabGroupTable.Add("RibbonTabLayout_Common", New MelneNor.cURTG(False, myTabGroup))
        myTabGroup = New List(Of MelneNor.cUTP)(New MelneNor.cUTP() {})
        myTabGroup.Add(New MelneNor.cUTP("ToolTableView", 2))
        myTabGroupTable.Add("RibbonTabLayout_Table", New MelneNor.cURTG(False, myTabGroup))
        myTabGroup = New List(Of MelneNor.cUTP)(New MelneNor.cUTP() {})
        myTabGroup.Add(New MelneNor.cUTP("ToolCustomize", 2))
        myTabGroupTable.Add("RibbonTabLayout_Menu", New MelneNor.cURTG(False, myTabGroup))
        myRibbonTabTable.Add("RibbonTabLayout", New MelneNor.cURT(False, myTabGroupTable))

        UltraTbsMngInitRibbon = myRibbonTabTable

    End Function

    ''' <summary>
    ''' Adds four labels whose Names, Status, Select, Filter and Sort, are the keys StatusStripText
    ''' uses to find them, so renaming one breaks that lookup. Spring lets Status take the leftover
    ''' width, and the other three are separated by a left border.
    ''' </summary>
    Private Sub StatusStripInit()

        Try

            Dim myLabel As ToolStripStatusLabel = Nothing

            '--- ToolStripStatusLabel add Status space ---
            myLabel = New ToolStripStatusLabel
            myLabel.Name = "Status"
            myLabel.Spring = True
            myLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            myLabel.Text = ""
            StatusStrip1.Items.Add(myLabel)

            myLabel = New ToolStripStatusLabel
            myLabel.Name = "Select"
            myLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            myLabel.Text = ""
            myLabel.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(myLabel)

            myLabel = New ToolStripStatusLabel
            myLabel.Name = "Filter"
            myLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            myLabel.Text = ""
            myLabel.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(myLabel)

            myLabel = New ToolStripStatusLabel
            myLabel.Name = "Sort"
            myLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            myLabel.Text = ""
            myLabel.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(myLabel)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Refreshes all four labels from the grid's current state; it is called after activation,
    ''' selection, deletion, filter and sort changes.
    ''' </summary>
    Private Sub StatusStripText()

        Try

            Dim intActiveRowVisibleIndex As Integer = 0
            If Not (UltraGrid1.ActiveRow Is Nothing) Then
                ' VisibleIndex starts at 0, so 1 is added for display; the third visible row shows
                ' as 3.
                intActiveRowVisibleIndex = UltraGrid1.ActiveRow.VisibleIndex + 1
            End If
            With StatusStrip1
                ' {0} is the one-based position of the active row, or 0 when no row is active.
                ' {1} counts only filtered-in rows.
                .Items("Status").Text = Rm.GetString("Status_Status", "Datensatz: {0} von {1}", intActiveRowVisibleIndex, UltraGrid1.Rows.FilteredInRowCount)
                ' Selected.Rows also contains selected rows of the child band, and those count
                ' here too.
                .Items("Select").Text = Rm.GetString("Status_Select", "Markiert: {0}", UltraGrid1.Selected.Rows.Count)
                ' The difference is the number of filtered-out rows, shown as a Boolean. Example:
                ' 10 rows with 7 filtered in gives 3, which becomes True; when nothing is filtered
                ' out the difference is 0 and becomes False.
                .Items("Filter").Text = Rm.GetString("Status_Filter", "Gefilter: {0}", CType((UltraGrid1.Rows.Count - UltraGrid1.Rows.FilteredInRowCount), Boolean))
                ' Only band 0's sorted columns are counted, so sorting inside the cell-appearance
                ' band does not change this label.
                .Items("Sort").Text = Rm.GetString("Status_Sort", "Sortiert: {0}", UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Count)
            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' There are two paths. With a saved layout file the grid is bound first and the layout is
    ''' loaded on top of the bound bands. Without one, the default overrides are set first and the
    ''' grid is bound afterwards. Both paths then rebuild the value lists and per-column settings,
    ''' so those settings always replace whatever the saved layout held.
    ''' </summary>
    Private Sub UltraGridInit()
        Try
            Dim strXmlFilePath As String
            strXmlFilePath = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, UltraGrid1.Name))
            If System.IO.File.Exists(strXmlFilePath) Then
                With UltraGrid1
                    .Dock = DockStyle.Fill
                    .Text = ""
                    .SetDataBinding(_objDs, "LayCol")
                    .DisplayLayout.LoadFromXml(strXmlFilePath)
                    ' StU returns the row height stored by FormClosing; a value of 0 or less
                    ' leaves the filter row height from the layout file.
                    Dim intHeight As Integer = StU(Me.Name & ".UltraGrid1.RowHeight", 0)
                    If intHeight > 0 Then .DisplayLayout.Rows.FilterRow.Height = intHeight
                    MelneNor.UGrid.DefaultRowAppearanceGeneral(UltraGrid1, StA)
                    MelneNor.UGrid.UseFixedHeaders(UltraGrid1)
                End With
            Else
                With UltraGrid1
                    .Dock = DockStyle.Fill
                    .Text = ""
                    ' MultiBand view shows the cell-appearance rows as a child band under each
                    ' LayCol row.
                    .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.MultiBand
                    .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical
                    .DisplayLayout.Override.AllowAddNew = AllowAddNew.Yes
                    .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.True
                    .DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.All
                    .DisplayLayout.Override.RowSelectors = DefaultableBoolean.True
                    .DisplayLayout.Override.RowSelectorHeaderStyle = RowSelectorHeaderStyle.ColumnChooserButton
                    .DisplayLayout.Override.SelectTypeCol = SelectType.SingleAutoDrag
                    .DisplayLayout.Override.AllowColMoving = AllowColMoving.WithinGroup
                    .DisplayLayout.Override.AllowColSizing = AllowColSizing.Free
                    .DisplayLayout.Override.AllowColSwapping = AllowColSwapping.NotAllowed
                    .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Horizontal
                    .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.WithinGroup
                    .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Horizontal
                    .DisplayLayout.Override.HeaderClickAction = HeaderClickAction.SortSingle
                    .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard
                    ' Filtering uses an editable filter row with Contains as both the default and
                    ' the only operator, re-evaluated on every cell value change; StatusStripText
                    ' reports the resulting filtered-in count.
                    .DisplayLayout.Override.FilterUIType = FilterUIType.FilterRow
                    .DisplayLayout.Override.FilterOperandStyle = FilterOperandStyle.Edit
                    .DisplayLayout.Override.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Contains
                    .DisplayLayout.Override.FilterOperatorDropDownItems = FilterOperatorDropDownItems.Contains
                    .DisplayLayout.Override.FilterEvaluationTrigger = FilterEvaluationTrigger.OnCellValueChange
                    MelneNor.UGrid.DefaultRowAppearance(UltraGrid1, StA)
                    .SetDataBinding(_objDs, "LayCol")
                    MelneNor.UGrid.UseFixedHeaders(UltraGrid1)
                End With
            End If

            With UltraGrid1

                '--- Column: Value List -
                .DisplayLayout.ValueLists.Clear()
                ' The lists are cleared and rebuilt on every load, so they always come from the
                ' current resource texts and never from the saved layout.
                .DisplayLayout.ValueLists.Add("LayColSystem")
                ' Each item pairs the number stored in the LayCol row with a display text; the
                ' grid shows the text and writes the number back.
                .DisplayLayout.ValueLists("LayColSystem").ValueListItems.Add(0, Rm.GetString("LayColSystem_0", "0 - Frei"))
                .DisplayLayout.ValueLists("LayColSystem").ValueListItems.Add(1, Rm.GetString("LayColSystem_1", "1 - System"))
                .DisplayLayout.ValueLists("LayColSystem").ValueListItems.Add(2, Rm.GetString("LayColSystem_2", "2 - Nesten"))
                .DisplayLayout.ValueLists("LayColSystem").ValueListItems.Add(3, Rm.GetString("LayColSystem_3", "3 - Elektrode"))
                .DisplayLayout.ValueLists("LayColSystem").ValueListItems.Add(4, Rm.GetString("LayColSystem_4", "4 - NC-Programm"))
                .DisplayLayout.ValueLists.Add("LayColActivation")
                .DisplayLayout.ValueLists("LayColActivation").ValueListItems.Add(0, Rm.GetString("LayColActivation_0", "0 - Editierbar"))
                .DisplayLayout.ValueLists("LayColActivation").ValueListItems.Add(1, Rm.GetString("LayColActivation_1", "1 - Nur aktivieren"))
                .DisplayLayout.ValueLists("LayColActivation").ValueListItems.Add(2, Rm.GetString("LayColActivation_2", "2 - Deaktiviert"))
                .DisplayLayout.ValueLists("LayColActivation").ValueListItems.Add(3, Rm.GetString("LayColActivation_3", "3 - Editieren gesperrt"))
                .DisplayLayout.ValueLists.Add("LayColMultiLine")
                .DisplayLayout.ValueLists("LayColMultiLine").ValueListItems.Add(0, Rm.GetString("LayColMultiLine_0", "0 - Vorgabe"))
                .DisplayLayout.ValueLists("LayColMultiLine").ValueListItems.Add(1, Rm.GetString("LayColMultiLine_1", "1 - Ja"))
                .DisplayLayout.ValueLists("LayColMultiLine").ValueListItems.Add(2, Rm.GetString("LayColMultiLine_2", "2 - Nein"))
                .DisplayLayout.ValueLists.Add("LayColStyle")
                .DisplayLayout.ValueLists("LayColStyle").ValueListItems.Add(0, Rm.GetString("LayColStyle_0", "0 - Vorgabe"))
                ' LayColStyle has no items 1 or 4, so only 0, 2, 3, 5, 6 and 7 can be picked in
                ' the style columns. DataImport writes only 0, 3, 5 and 7, all from this set.
                .DisplayLayout.ValueLists("LayColStyle").ValueListItems.Add(2, Rm.GetString("LayColStyle_2", "2 - EditButton"))
                .DisplayLayout.ValueLists("LayColStyle").ValueListItems.Add(3, Rm.GetString("LayColStyle_3", "3 - CheckBox"))
                .DisplayLayout.ValueLists("LayColStyle").ValueListItems.Add(5, Rm.GetString("LayColStyle_5", "5 - DropDown"))
                .DisplayLayout.ValueLists("LayColStyle").ValueListItems.Add(6, Rm.GetString("LayColStyle_6", "6 - DropDownList"))
                .DisplayLayout.ValueLists("LayColStyle").ValueListItems.Add(7, Rm.GetString("LayColStyle_7", "7 - DropDownValidate"))
                .DisplayLayout.ValueLists.Add("LayColCharacterCasing")
                .DisplayLayout.ValueLists("LayColCharacterCasing").ValueListItems.Add(0, Rm.GetString("LayColCharacterCasing_0", "0 - Normal"))
                .DisplayLayout.ValueLists("LayColCharacterCasing").ValueListItems.Add(1, Rm.GetString("LayColCharacterCasing_1", "1 - Großgeschrieben"))
                .DisplayLayout.ValueLists("LayColCharacterCasing").ValueListItems.Add(2, Rm.GetString("LayColCharacterCasing_2", "2 - Kleingeschrieben"))
                ' The MaskInput, ModeAdd and ModeCopy columns use these lists with DropDown style,
                ' which also accepts typed values not in the list. The DropDownList columns accept
                ' only listed values.
                Dim myValueList As Infragistics.Win.ValueList = .DisplayLayout.ValueLists.Add("LayColMaskInput")
                myValueList.ValueListItems.Add("{date}", Rm.GetString("LayColMaskInput_date", "{date}"))
                myValueList.ValueListItems.Add("{date} {longtime}", Rm.GetString("LayColMaskInput_date_longtime", "{date} {longtime}"))
                .DisplayLayout.ValueLists.Add("LayColModeAdd")
                .DisplayLayout.ValueLists("LayColModeAdd").ValueListItems.Add(0, Rm.GetString("LayColModeAdd_0", "0 - Standard"))
                .DisplayLayout.ValueLists("LayColModeAdd").ValueListItems.Add(1, Rm.GetString("LayColModeAdd_1", "1 - Vorgabewert"))
                .DisplayLayout.ValueLists.Add("LayColModeCopy")
                .DisplayLayout.ValueLists("LayColModeCopy").ValueListItems.Add(0, Rm.GetString("LayColModeCopy_0", "0 - Standard"))
                .DisplayLayout.ValueLists("LayColModeCopy").ValueListItems.Add(1, Rm.GetString("LayColModeCopy_1", "1 - Vorgabewert"))

                ' Compare operators are stored as text keys such as like or notisnull; only their
                ' display texts vary.
                Dim myCompare As Infragistics.Win.ValueList = .DisplayLayout.ValueLists.Add("LayColCellAppearenceCompare")
                myCompare.ValueListItems.Add("=", Rm.GetString("LayColCellAppearenceCompare_=", "="))
                myCompare.ValueListItems.Add("<", Rm.GetString("LayColCellAppearenceCompare_<", "<"))
                myCompare.ValueListItems.Add("<=", Rm.GetString("LayColCellAppearenceCompare_<=", "<="))
                myCompare.ValueListItems.Add(">", Rm.GetString("LayColCellAppearenceCompare_>", ">"))
                myCompare.ValueListItems.Add(">=", Rm.GetString("LayColCellAppearenceCompare_>=", ">="))
                myCompare.ValueListItems.Add("<>", Rm.GetString("LayColCellAppearenceCompare_<>", "<>"))
                myCompare.ValueListItems.Add("like", Rm.GetString("LayColCellAppearenceCompare_like", "Wie"))
                myCompare.ValueListItems.Add("isnull", Rm.GetString("LayColCellAppearenceCompare_isnull", "Ist Null"))
                myCompare.ValueListItems.Add("notlike", Rm.GetString("LayColCellAppearenceCompare_notlike", "Nicht Wie"))
                myCompare.ValueListItems.Add("notisnull", Rm.GetString("LayColCellAppearenceCompare_notisnull", "Nicht Null"))

                '--- Band(0) ---
                .DisplayLayout.Bands(0).Columns("Key").CellActivation = Activation.ActivateOnly
                ' Key, Name and DataType can be activated but not edited, and System shows its
                ' value-list text but cannot be edited either.
                .DisplayLayout.Bands(0).Columns("Name").CellActivation = Activation.ActivateOnly
                .DisplayLayout.Bands(0).Columns("DataType").CellActivation = Activation.ActivateOnly
                .DisplayLayout.Bands(0).Columns("System").CellActivation = Activation.NoEdit
                .DisplayLayout.Bands(0).Columns("System").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList
                .DisplayLayout.Bands(0).Columns("System").ValueList = .DisplayLayout.ValueLists("LayColSystem")
                .DisplayLayout.Bands(0).Columns("MultiLine").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList
                .DisplayLayout.Bands(0).Columns("MultiLine").ValueList = .DisplayLayout.ValueLists("LayColMultiLine")
                .DisplayLayout.Bands(0).Columns("CharacterCasing").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList
                .DisplayLayout.Bands(0).Columns("CharacterCasing").ValueList = .DisplayLayout.ValueLists("LayColCharacterCasing")
                .DisplayLayout.Bands(0).Columns("SortAlphaNumeric").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox
                .DisplayLayout.Bands(0).Columns("ActivationAdd").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList
                .DisplayLayout.Bands(0).Columns("ActivationAdd").ValueList = .DisplayLayout.ValueLists("LayColActivation")
                .DisplayLayout.Bands(0).Columns("StyleAdd").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList
                .DisplayLayout.Bands(0).Columns("StyleAdd").ValueList = .DisplayLayout.ValueLists("LayColStyle")
                .DisplayLayout.Bands(0).Columns("ActivationEdit").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList
                .DisplayLayout.Bands(0).Columns("ActivationEdit").ValueList = .DisplayLayout.ValueLists("LayColActivation")
                .DisplayLayout.Bands(0).Columns("StyleEdit").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList
                .DisplayLayout.Bands(0).Columns("StyleEdit").ValueList = .DisplayLayout.ValueLists("LayColStyle")
                .DisplayLayout.Bands(0).Columns("ActivationImp").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList
                .DisplayLayout.Bands(0).Columns("ActivationImp").ValueList = .DisplayLayout.ValueLists("LayColActivation")
                .DisplayLayout.Bands(0).Columns("StyleImp").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList
                .DisplayLayout.Bands(0).Columns("StyleImp").ValueList = .DisplayLayout.ValueLists("LayColStyle")
                .DisplayLayout.Bands(0).Columns("RequiredPrt").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox
                .DisplayLayout.Bands(0).Columns("RequiredElc").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox
                .DisplayLayout.Bands(0).Columns("RequiredAsm").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox
                .DisplayLayout.Bands(0).Columns("RequiredOrd").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox
                .DisplayLayout.Bands(0).Columns("RequiredPrg").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox
                .DisplayLayout.Bands(0).Columns("RequiredSht").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.CheckBox
                .DisplayLayout.Bands(0).Columns("DataSource").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.EditButton
                .DisplayLayout.Bands(0).Columns("MaskInput").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDown
                .DisplayLayout.Bands(0).Columns("MaskInput").ValueList = .DisplayLayout.ValueLists("LayColMaskInput")
                .DisplayLayout.Bands(0).Columns("ModeAdd").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDown
                .DisplayLayout.Bands(0).Columns("ModeAdd").ValueList = .DisplayLayout.ValueLists("LayColModeAdd")
                .DisplayLayout.Bands(0).Columns("ModeCopy").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDown
                .DisplayLayout.Bands(0).Columns("ModeCopy").ValueList = .DisplayLayout.ValueLists("LayColModeCopy")

                '--- Band(1) LayColCellAppearance ---
                .DisplayLayout.Bands(1).HeaderVisible = True
                ' The child band adds rows through a template row at its bottom and allows updates
                ' and deletes, but it has no row filtering.
                .DisplayLayout.Bands(1).Override.AllowAddNew = AllowAddNew.TemplateOnBottom
                .DisplayLayout.Bands(1).Override.AllowDelete = DefaultableBoolean.True
                .DisplayLayout.Bands(1).Override.AllowUpdate = DefaultableBoolean.True
                .DisplayLayout.Bands(1).Override.AllowRowFiltering = DefaultableBoolean.False
                .DisplayLayout.Bands(1).Columns("Key").CellActivation = Activation.ActivateOnly
                .DisplayLayout.Bands(1).Columns("Compare").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList
                .DisplayLayout.Bands(1).Columns("Compare").ValueList = .DisplayLayout.ValueLists("LayColCellAppearenceCompare")
                ' One ColorPickerEditor instance serves both color columns. Its DataFilter, a
                ' ColorDataFilter, sits between the stored cell value and the editor's color.
                Dim myColorPickerEditor As ColorPickerEditor = New ColorPickerEditor
                myColorPickerEditor.DataFilter = New ColorDataFilter
                .DisplayLayout.Bands(1).Columns("BackColor").Editor = myColorPickerEditor
                .DisplayLayout.Bands(1).Columns("ForeColor").Editor = myColorPickerEditor

                '--- All bands ---
                For Each myBand As UltraGridBand In .DisplayLayout.Bands
                    ' Only child bands whose header is visible get a caption, taken from the
                    ' dataset's localized name for the band key; band 0 keeps its header
                    ' unchanged.
                    If myBand.Index > 0 AndAlso myBand.HeaderVisible Then
                        myBand.Header.Caption = _objDs.LocalizeRelationName(myBand.Key)
                        myBand.Header.Appearance.TextHAlign = HAlign.Left
                    End If
                Next

            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    '=== Form header manipulations ====================================================================

    Private Sub FormLocalize()

        ' Sets the form caption, localizes the toolbar again and lets the dataset localize itself.
        ' It runs after UltraGridInit, so _objDs.Localize acts on a dataset that is already bound.
        Try
            Me.Text = Rm.GetString("frmLayCols_Text", "Spalten Layout")
            MelneNor.UTbsMng.Localize(UltraToolbarsManager1, Rm, "Camman")
            _objDs.Localize()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    '=== Local subs =====================================================================

    Private Sub DataLoad()

        ' Clear removes every row, unsaved changes included, before the dataset reloads itself.
        ' The wait cursor is reset in Finally even when loading fails.
        Try

            Me.UseWaitCursor = True

            _objDs.Clear()

            _objDs.DataLoad()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
        End Try

    End Sub

    ''' <summary>
    ''' Ends any open cell edit and pushes pending row edits into the dataset before HasChanges is
    ''' checked; otherwise an edit still in the editor would not count. The answer then decides the
    ''' outcome: Yes writes and reloads, No discards every change, and Cancel keeps the changes
    ''' pending, which FormClosing treats as a reason to stay open.
    ''' </summary>
    Private Sub DataSave()

        Try

            UltraGrid1.PerformAction(UltraGridAction.ExitEditMode)
            UltraGrid1.UpdateData()

            '--- Dataset nothing? ---
            If _objDs Is Nothing Then Exit Sub

            '--- Dataset NOT modified? ---
            If _objDs.HasChanges = False Then Exit Sub

            Me.UseWaitCursor = True

            ' This call runs before the question, so it applies to the modified rows whatever the
            ' answer is.
            MelneNor.UGrid.RemoveWhitespaceModifiedDs(_objDs, True, False)

            Select Case MyMsgBox.Show(Rm.GetString("Msg_Save", "Änderungen speichern?"), MsgBoxStyle.YesNoCancel, Rm.GetString("Msg_Question", "Frage"))
                Case MsgBoxResult.Yes
                    ' The whole dataset, not just the changed rows, is written to the file path
                    ' from GetFileLayCols.
                    Dim strXmlFileFields As String = EvteVik.EvteVik.GetFileLayCols()
                    _objDs.WriteXml(strXmlFileFields)
                    ' After the written state is accepted, the shared clsGlobal.DsLayCols is set
                    ' to Nothing and read again. That result is merged into _objDs with
                    ' preserveChanges False, so its values replace those of rows with the same
                    ' primary key. The final AcceptChanges leaves the merged rows unchanged.
                    _objDs.AcceptChanges()
                    clsGlobal.DsLayCols = Nothing
                    Dim dsTmp As JalleLia.DsLayCols = clsGlobal.DsLayCols
                    _objDs.Merge(dsTmp, False)
                    _objDs.AcceptChanges()
                Case MsgBoxResult.No
                    ' RejectChanges restores original values, drops added rows and brings back
                    ' deleted ones, so HasChanges is False afterwards.
                    _objDs.RejectChanges()
                ' Cancel does nothing, so HasChanges stays True.
                Case MsgBoxResult.Cancel
            End Select

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
        End Try

    End Sub

    ''' <summary>
    ''' Reads an XML file into _objDs without saving; the changes stay pending until DataSave. A
    ''' file whose name without extension starts with Fields., in any letter case, is read as a
    ''' plain DataSet whose Row table is mapped column by column onto existing LayCol rows. Any
    ''' other file is read as a DsLayCols and merged.
    ''' </summary>
    Private Sub DataImport()

        Try

            '--- Dataset nothing? ---
            If _objDs Is Nothing Then Exit Sub

            ' Pending grid edits are pushed into the dataset first, so the import works on, and
            ' may overwrite, the latest values.
            UltraGrid1.UpdateData()

            '--- Open file dialog ---
            Dim strTitle As String = Rm.GetString("OFD_Text", "{0}- Datei wählen", "XML")
            Dim strFilter As String = Rm.GetString("OFD_Filter", "Datei (*.{0})|*.{0}", "xml")
            Dim strXmlFile As String = ""
            Dim ofd As OpenFileDialog = New OpenFileDialog
            With ofd
                .Title = strTitle
                .Filter = strFilter
                ' Cancelling the dialog disposes it and returns without touching the data.
                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                    strXmlFile = .FileName
                Else
                    .Dispose()
                    Exit Sub
                End If
            End With
            ofd.Dispose()

            Me.UseWaitCursor = True

            ' Example: Fields.Prt.xml gives the name Fields.Prt, which matches, while MyFields.xml
            ' gives MyFields, which does not.
            If System.IO.Path.GetFileNameWithoutExtension(strXmlFile).StartsWith("Fields.", StringComparison.CurrentCultureIgnoreCase) Then
                Dim objDsData As DataSet = New DataSet
                objDsData.ReadXml(strXmlFile)

                '--- For each row ---
                Dim dgLayCol As DataTable = _objDs.Tables("LayCol")
                ' ReadXml without a schema names tables after the repeated element, so this path
                ' expects the file's records to be Row elements.
                Dim dgLayColImp As DataTable = objDsData.Tables("Row")
                For Each drFieldImp As DataRow In dgLayColImp.Rows
                    ' Rows.Find matches the imported Key against LayCol's primary key. Import rows
                    ' with no match are skipped, so this path never adds LayCol rows.
                    Dim drLayCol As DataRow = dgLayCol.Rows.Find(drFieldImp.Item("Key"))
                    If Not IsNothing(drLayCol) Then

                        '--- Caption defined? ---
                        If dgLayColImp.Columns.Contains("Caption") AndAlso Not IsDBNull(drFieldImp.Item("Caption")) AndAlso drFieldImp.Item("Caption").ToString.Length <> 0 Then
                            ' Caption is copied only when the column exists and holds non-empty
                            ' text, so a blank imported caption keeps the current one.
                            drLayCol.Item("Caption") = drFieldImp.Item("Caption")
                        End If

                        '--- Case defined? ---
                        If dgLayColImp.Columns.Contains("TextCase") AndAlso Not IsDBNull(drFieldImp.Item("TextCase")) Then
                            ' TextCase 1 stores CharacterCasing.Lower, 2 stores Upper, and any
                            ' other number stores Normal.
                            Dim intCase As Integer = clsGlobal.NZ(drFieldImp.Item("TextCase"), 0)
                            If intCase = 1 Then
                                drLayCol.Item("CharacterCasing") = CharacterCasing.Lower
                            ElseIf intCase = 2 Then
                                drLayCol.Item("CharacterCasing") = CharacterCasing.Upper
                            Else
                                drLayCol.Item("CharacterCasing") = CharacterCasing.Normal
                            End If
                        End If

                        '--- Locked defined? ---
                        If dgLayColImp.Columns.Contains("Locked") AndAlso Not IsDBNull(drFieldImp.Item("Locked")) Then
                            ' Locked 0 sets all three activation columns to 0, and any other
                            ' number sets them to 3, both keys of the LayColActivation list.
                            If CInt(clsGlobal.NZ(drFieldImp.Item("Locked"), 0)) = 0 Then
                                drLayCol.Item("ActivationAdd") = 0
                                drLayCol.Item("ActivationEdit") = 0
                                drLayCol.Item("ActivationImp") = 0
                            Else
                                drLayCol.Item("ActivationAdd") = 3
                                drLayCol.Item("ActivationEdit") = 3
                                drLayCol.Item("ActivationImp") = 3
                            End If
                        End If

                        '--- Style defined? ---
                        If dgLayColImp.Columns.Contains("Style") AndAlso Not IsDBNull(drFieldImp.Item("Style")) Then
                            ' Style sets both StyleEdit and StyleImp: 1 gives 5, 2 gives 7, 3
                            ' gives 3 and anything else gives 0, all keys of LayColStyle.
                            Dim intStyle As Integer = clsGlobal.NZ(drFieldImp.Item("Style"), 0)
                            If intStyle = 1 Then
                                drLayCol.Item("StyleEdit") = 5
                                drLayCol.Item("StyleImp") = 5
                            ElseIf intStyle = 2 Then
                                drLayCol.Item("StyleEdit") = 7
                                drLayCol.Item("StyleImp") = 7
                            ElseIf intStyle = 3 Then
                                drLayCol.Item("StyleEdit") = 3
                                drLayCol.Item("StyleImp") = 3
                            Else
                                drLayCol.Item("StyleEdit") = 0
                                drLayCol.Item("StyleImp") = 0
                            End If
                        End If
                        '--- StyleAdd defined? ---
                        If dgLayColImp.Columns.Contains("StyleAdd") AndAlso Not IsDBNull(drFieldImp.Item("StyleAdd")) Then
                            ' StyleAdd also depends on Style from the same import row. With Style
                            ' 1 the result is always 5; with Style 2 it is 5 when StyleAdd is 2
                            ' and 7 otherwise; Style 3 gives 3; anything else gives 0. Example:
                            ' Style 2 with StyleAdd 1 gives 7, and Style 2 with StyleAdd 2 gives
                            ' 5.
                            Dim intStyleAdd As Integer = clsGlobal.NZ(drFieldImp.Item("StyleAdd"), 0)
                            Dim intStyle As Integer = clsGlobal.NZ(drFieldImp.Item("Style"), 0)
                            If intStyle = 1 Then
                                If intStyleAdd = 2 Then
                                    drLayCol.Item("StyleAdd") = 5
                                Else
                                    drLayCol.Item("StyleAdd") = 5
                                End If
                            ElseIf intStyle = 2 Then
                                If intStyleAdd = 2 Then
                                    drLayCol.Item("StyleAdd") = 5
                                Else
                                    drLayCol.Item("StyleAdd") = 7
                                End If
                            ElseIf intStyle = 3 Then
                                drLayCol.Item("StyleAdd") = 3
                            Else
                                drLayCol.Item("StyleAdd") = 0
                            End If
                        End If

                        '--- NotNull defined? ---
                        If dgLayColImp.Columns.Contains("NotNull") AndAlso Not IsDBNull(drFieldImp.Item("NotNull")) Then
                            ' NotNull sets all six Required flags at once. The NotNull_0 to
                            ' NotNull_5 checks below run after it, so each one overrides its
                            ' single flag. Example: NotNull 1 with NotNull_1 0 leaves every flag
                            ' True except RequiredOrd.
                            If CInt(clsGlobal.NZ(drFieldImp.Item("NotNull"), 0)) = 0 Then
                                drLayCol.Item("RequiredPrt") = False
                                drLayCol.Item("RequiredElc") = False
                                drLayCol.Item("RequiredAsm") = False
                                drLayCol.Item("RequiredOrd") = False
                                drLayCol.Item("RequiredPrg") = False
                                drLayCol.Item("RequiredSht") = False
                            Else
                                drLayCol.Item("RequiredPrt") = True
                                drLayCol.Item("RequiredElc") = True
                                drLayCol.Item("RequiredAsm") = True
                                drLayCol.Item("RequiredOrd") = True
                                drLayCol.Item("RequiredPrg") = True
                                drLayCol.Item("RequiredSht") = True
                            End If
                        End If
                        ' The suffixes map as 0 Prt, 1 Ord, 2 Asm, 3 Prg, 4 Sht and 5 Elc, which
                        ' is not the order of the Required columns in the grid.
                        If dgLayColImp.Columns.Contains("NotNull_0") AndAlso Not IsDBNull(drFieldImp.Item("NotNull_0")) Then
                            If CInt(clsGlobal.NZ(drFieldImp.Item("NotNull_0"), 0)) = 0 Then
                                drLayCol.Item("RequiredPrt") = False
                            Else
                                drLayCol.Item("RequiredPrt") = True
                            End If
                        End If
                        If dgLayColImp.Columns.Contains("NotNull_1") AndAlso Not IsDBNull(drFieldImp.Item("NotNull_1")) Then
                            If CInt(clsGlobal.NZ(drFieldImp.Item("NotNull_1"), 0)) = 0 Then
                                drLayCol.Item("RequiredOrd") = False
                            Else
                                drLayCol.Item("RequiredOrd") = True
                            End If
                        End If
                        If dgLayColImp.Columns.Contains("NotNull_2") AndAlso Not IsDBNull(drFieldImp.Item("NotNull_2")) Then
                            If CInt(clsGlobal.NZ(drFieldImp.Item("NotNull_2"), 0)) = 0 Then
                                drLayCol.Item("RequiredAsm") = False
                            Else
                                drLayCol.Item("RequiredAsm") = True
                            End If
                        End If
                        If dgLayColImp.Columns.Contains("NotNull_3") AndAlso Not IsDBNull(drFieldImp.Item("NotNull_3")) Then
                            If CInt(clsGlobal.NZ(drFieldImp.Item("NotNull_3"), 0)) = 0 Then
                                drLayCol.Item("RequiredPrg") = False
                            Else
                                drLayCol.Item("RequiredPrg") = True
                            End If
                        End If
                        If dgLayColImp.Columns.Contains("NotNull_4") AndAlso Not IsDBNull(drFieldImp.Item("NotNull_4")) Then
                            If CInt(clsGlobal.NZ(drFieldImp.Item("NotNull_4"), 0)) = 0 Then
                                drLayCol.Item("RequiredSht") = False
                            Else
                                drLayCol.Item("RequiredSht") = True
                            End If
                        End If
                        If dgLayColImp.Columns.Contains("NotNull_5") AndAlso Not IsDBNull(drFieldImp.Item("NotNull_5")) Then
                            If CInt(clsGlobal.NZ(drFieldImp.Item("NotNull_5"), 0)) = 0 Then
                                drLayCol.Item("RequiredElc") = False
                            Else
                                drLayCol.Item("RequiredElc") = True
                            End If
                        End If
                    End If
                Next
            Else
                Dim dsImp As JalleLia.DsLayCols = New JalleLia.DsLayCols
                dsImp.ReadXml(strXmlFile)
                ' Merge matches rows by primary key: an imported row whose key exists replaces
                ' that row's values, and any other row is added. The cell-appearance table is
                ' merged in the same pass.
                _objDs.Merge(dsImp)
                dsImp = Nothing
            End If


            '--- Foreach table row: if ModeAdd or ModeCopy null, set 0 ---
            For Each dr As DataRow In _objDs.Tables("LayCol").Rows
                ' Deleted rows are skipped because reading their values throws. Every other LayCol
                ' row, not only the imported ones, gets 0 in place of a missing ModeAdd or
                ' ModeCopy.
                If dr.RowState = DataRowState.Deleted Then Continue For
                If dr("ModeAdd") Is DBNull.Value Then
                    dr("ModeAdd") = 0
                End If
                If dr("ModeCopy") Is DBNull.Value Then
                    dr("ModeCopy") = 0
                End If
            Next

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
        End Try

    End Sub

    ''' <summary>
    ''' Writes a new DsLayCols holding copies of LayCol rows and their cell-appearance children to a
    ''' chosen XML file. With no selection it exports the rows that pass the current filter; with a
    ''' selection it exports the selected band-0 rows.
    ''' </summary>
    Private Sub DataExport()

        Try

            '--- Dataset nothing? ---
            If _objDs Is Nothing Then Exit Sub

            UltraGrid1.UpdateData()

            ' When the filter leaves no rows, the method returns before any dialog appears.
            If UltraGrid1.Rows.FilteredInRowCount = 0 Then Exit Sub

            '--- Open file dialog ---
            Dim strTitle As String = Rm.GetString("SFD_Text", "{0}- Datei speichern", "XML")
            Dim strFilter As String = Rm.GetString("SFD_Filter", "Datei (*.{0})|*.{0}", "xml")
            Dim strXmlFile As String = ""
            Dim sfd As SaveFileDialog = New SaveFileDialog
            With sfd
                .Title = strTitle
                .Filter = strFilter
                If .ShowDialog() = Windows.Forms.DialogResult.OK Then
                    strXmlFile = .FileName
                Else
                    .Dispose()
                    Exit Sub
                End If
            End With
            sfd.Dispose()

            Me.UseWaitCursor = True

            ' The export dataset has the typed schema; Tables(0) receives the LayCol copies and
            ' Tables(1) the child copies, chosen by position.
            Dim ds As JalleLia.DsLayCols = New JalleLia.DsLayCols

            With UltraGrid1
                If .Selected.Rows.Count = 0 Then
                    ' Group-by rows are already excluded here, and the IsDataRow and IsFilteredOut
                    ' checks keep only data rows that pass the filter.
                    For Each rowCurrent As UltraGridRow In .Rows.GetFilteredInNonGroupByRows
                        If rowCurrent.IsDataRow And Not rowCurrent.IsFilteredOut Then
                            ' ListObject is the DataRowView behind the grid row. Copying its
                            ' ItemArray into a new row of the export table copies the values, so
                            ' the exported rows are not tied to _objDs.
                            Dim drParent As DataRow = CType(rowCurrent.ListObject, DataRowView).Row
                            Dim dr As DataRow = ds.Tables(0).NewRow
                            dr.ItemArray = drParent.ItemArray
                            ds.Tables(0).Rows.Add(dr)
                            ' Children come from the data relation, not from the grid, so child
                            ' rows that the grid hides are exported as well.
                            For Each drChild As DataRow In drParent.GetChildRows("FK_LayColCellAppearance_LayCol")
                                Dim drC As DataRow = ds.Tables(1).NewRow
                                drC.ItemArray = drChild.ItemArray
                                ds.Tables(1).Rows.Add(drC)
                            Next
                        End If
                    Next
                Else
                    For Each rowCurrent As UltraGridRow In .Selected.Rows
                        ' Selected child-band rows are skipped; a child is exported only as part
                        ' of its selected parent's full child set.
                        If rowCurrent.Band.Index <> 0 Then Continue For
                        Dim drParent As DataRow = CType(rowCurrent.ListObject, DataRowView).Row
                        Dim dr As DataRow = ds.Tables(0).NewRow
                        dr.ItemArray = drParent.ItemArray
                        ds.Tables(0).Rows.Add(dr)
                        For Each drChild As DataRow In drParent.GetChildRows("FK_LayColCellAppearance_LayCol")
                            Dim drC As DataRow = ds.Tables(1).NewRow
                            drC.ItemArray = drChild.ItemArray
                            ds.Tables(1).Rows.Add(drC)
                        Next
                    Next
                End If
            End With

            ' WriteXml without a mode writes data only, no schema. DataImport reads such a file
            ' back through the DsLayCols branch unless its name starts with Fields.
            ds.WriteXml(strXmlFile)

            ds = Nothing

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
        End Try

    End Sub

    '=== Docking =========================================================================

    Private Sub UltraDockManager1_InitializePane(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinDock.InitializePaneEventArgs) Handles UltraDockManager1.InitializePane

        ' Panes that were not created automatically and arrive without a control get an empty
        ' Panel named Panel_ plus the pane key, the same shape CtrlShow builds. PaneDisplayed and
        ' CtrlRemove cast the pane control to Panel.
        Try

            '--- New pane? ---
            If Not e.CreatedAutomatically AndAlso TypeOf e.Pane Is DockableControlPane Then
                Dim myPaneControl As DockableControlPane = DirectCast(e.Pane, DockableControlPane)
                If myPaneControl.Control Is Nothing Then
                    '--- Add new controls to pane Start ---
                    Dim myPanel As System.Windows.Forms.Panel = New Panel
                    myPanel.Name = "Panel_" & myPaneControl.Key
                    myPanel.Parent = Me
                    myPaneControl.Control = myPanel
                    '--- Add new controls to pane End ---
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Puts the control into a pane's panel the first time the pane is displayed; later displays
    ''' find the panel non-empty and change nothing. When CtrlCreate knows no control for the key,
    ''' the pane is closed.
    ''' </summary>
    Private Sub UltraDockManager1_PaneDisplayed(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinDock.PaneDisplayedEventArgs) Handles UltraDockManager1.PaneDisplayed
        Dim ctrl As System.Windows.Forms.Control

        Try

            '--- Add control Start ---
            If Not (e.Pane.Control Is Nothing) AndAlso CType(e.Pane.Control, Panel).Controls.Count = 0 Then

                '--- Create ctrl ---
                ctrl = CtrlCreate(e.Pane.Key)
                If Not ctrl Is Nothing Then
                    CType(e.Pane.Control, Panel).Controls.Add(ctrl)
                    ' The control is added to its panel before its layout is loaded, and
                    ' CtrlLayoutLoad docks it to fill that panel.
                    CtrlLayoutLoad(ctrl)
                Else
                    e.Pane.Close()
                End If

            End If
            '--- Add control End ---
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Only a closed pane loses its control; a pane that is hidden but not closed keeps its control
    ''' and state.
    ''' </summary>
    Private Sub UltraDockManager1_PaneHidden(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinDock.PaneHiddenEventArgs) Handles UltraDockManager1.PaneHidden

        Try

            If e.Pane.Closed Then
                '--- Remove and dispose control ---
                CtrlRemove(e.Pane)
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Ctrl+A selects all rows through MelneNor.UGrid.SelectAll. Enter goes to KeyDownReturn, and
    ''' DataSave runs only when that returns the ReturnSave mode.
    ''' </summary>
    Private Sub UltraGrid1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UltraGrid1.KeyDown

        Try

            If e.Control And e.KeyCode = Keys.A Then
                MelneNor.UGrid.SelectAll(UltraGrid1)
            ElseIf e.KeyCode = Keys.Enter Then
                If MelneNor.UGrid.KeyDownReturn(sender, e) = clsPGAllUsersSettings.enumKeyDownReturnMode.ReturnSave Then
                    DataSave()
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Shows the pane with the given key. If it does not exist yet, CtrlShow creates it with an
    ''' empty Panel and docks it on the right; the control itself comes later from PaneDisplayed.
    ''' EndUpdate in Finally pairs with BeginUpdate, so the dock manager resumes updating even after
    ''' a failure.
    ''' </summary>
    Private Sub CtrlShow(ByVal name As String)

        Dim myControlPanes As DockableControlPane

        Try

            With UltraDockManager1
                .BeginUpdate()
                ' An existing pane is localized again, then shown and activated.
                If .ControlPanes.Exists(name) Then
                    myControlPanes = .ControlPanes.Item(name)
                    CtrlPaneLocalize(myControlPanes)
                    With myControlPanes
                        .Show()
                        .Activate()
                    End With
                Else
                    '--- Add new controls to pane Start ---
                    Dim myPanel As System.Windows.Forms.Panel = New Panel
                    myPanel.Name = "Panel_" & name
                    myPanel.Parent = Me
                    myControlPanes = .ControlPanes.Add(name, myPanel)
                    CtrlPaneLocalize(myControlPanes)
                    myControlPanes.Dock(DockedSide.Right)
                    '--- Add new controls to pane End ---
                End If

            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            UltraDockManager1.EndUpdate()
        End Try

    End Sub

    ''' <summary>
    ''' Only the QuadaVo key, compared without regard to case, gets an icon and a caption; every
    ''' pane then copies its caption into the tab text. Errors are rethrown to the caller's handler.
    ''' </summary>
    Private Sub CtrlPaneLocalize(ByVal pane As DockableControlPane)
        Dim myControlPanes As DockableControlPane

        Try

            myControlPanes = pane
            With myControlPanes
                If .Key.ToLower = "QuadaVo".ToLower Then
                    .MdiChildIcon = Rm.GetIcon("ToolFindReplace")
                    .Text = Rm.GetString("QuadaVo_Text", "Suchen und Ersetzen")
                End If
                .TextTab = .Text
            End With

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Any base name other than QuadaVo returns Nothing, which makes PaneDisplayed close the pane.
    ''' </summary>
    Private Function CtrlCreate(ByVal name As String) As System.Windows.Forms.Control
        Dim ctrl As System.Windows.Forms.Control
        Dim strName As String

        Try

            strName = ""
            ' Only the part before the first underscore selects the control type, e.g.
            ' "QuadaVo_2" yields "QuadaVo". The control keeps the full key as
            ' its Name, which CtrlGet matches against.
            If name.IndexOf("_", StringComparison.CurrentCultureIgnoreCase) = -1 Then
                strName = name
            Else
                strName = name.Split(New Char() {"_"c})(0)
            End If
            ctrl = Nothing
            If strName.ToLower = "QuadaVo".ToLower Then
                ctrl = New QuadaVo.QuadaVo
                ' The new control is also kept in _QuadaVo. Init receives the form name, the
                ' application and user document folders, the grid to work on and the LayoutSave
                ' setting.
                _QuadaVo = ctrl
                With _QuadaVo
                    .Name = name
                    .Init(Me.Name, EvteVik.EvteVik.ComDocsAppDir(), EvteVik.EvteVik.ComDocsAppUserDir(), UltraGrid1, LayoutSave)
                End With
            End If

            CtrlCreate = ctrl

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Finds the control inside the pane's panel by Name, ignoring case. It returns Nothing when
    ''' the pane, its panel or the control is missing, for example before PaneDisplayed has created
    ''' the control.
    ''' </summary>
    Private Function CtrlGet(ByVal name As String) As System.Windows.Forms.Control
        Dim myControlPanes As DockableControlPanesCollection
        Dim myCtrlPanel As System.Windows.Forms.Panel

        Try

            myControlPanes = UltraDockManager1.ControlPanes
            If myControlPanes.Exists(name) AndAlso Not myControlPanes(name).Control Is Nothing Then
                myCtrlPanel = CType(myControlPanes(name).Control, Panel)
                For Each ctrl As System.Windows.Forms.Control In myCtrlPanel.Controls
                    If ctrl.Name.ToLower = name.ToLower Then
                        CtrlGet = ctrl
                        Exit Function
                    End If
                Next
            End If
            myControlPanes = Nothing
            CtrlGet = Nothing

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Saves each control's layout, removes it from the panel and disposes it. The empty panel
    ''' stays in the pane, so PaneDisplayed can create a new control the next time the pane is
    ''' shown.
    ''' </summary>
    Private Sub CtrlRemove(ByVal pane As DockableControlPane)
        Dim myCtrlPanel As System.Windows.Forms.Panel

        Try

            '--- Layout ---
            If Not (pane.Control Is Nothing) Then
                myCtrlPanel = CType(pane.Control, Panel)
                ' The controls are copied into an ArrayList first, because removing items from the
                ' control collection while enumerating it would break the loop.
                For Each ctrl As System.Windows.Forms.Control In New System.Collections.ArrayList(myCtrlPanel.Controls)
                    CtrlLayoutSave(ctrl)
                    myCtrlPanel.Controls.Remove(ctrl)
                    ctrl.Dispose()
                Next
            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Used on close to save and dispose the controls of every pane. A failure shows a message
    ''' here, and FormClosing still goes on to dispose the dataset.
    ''' </summary>
    Private Sub CtrlsRemove()

        Try

            '--- Remove and dispose control ---
            For Each pane As DockableControlPane In UltraDockManager1.ControlPanes
                CtrlRemove(pane)
            Next

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Only the find control saves a layout, and clearing _QuadaVo afterwards keeps the field
    ''' Nothing once its control is gone.
    ''' </summary>
    Private Sub CtrlLayoutSave(ByVal ctrl As Object)
        Try
            If Not (ctrl Is Nothing) AndAlso TypeOf (ctrl) Is QuadaVo.QuadaVo Then
                ctrl.SaveLayout()
                _QuadaVo = Nothing
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Every created control is docked to fill its panel; only the find control then loads a saved
    ''' layout.
    ''' </summary>
    Private Sub CtrlLayoutLoad(ByVal ctrl As Object)

        Try
            ctrl.Dock = DockStyle.Fill
            If Not (ctrl Is Nothing) AndAlso TypeOf (ctrl) Is QuadaVo.QuadaVo Then
                ctrl.LoadLayout()
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    Private Sub CtrlUpdateByName(ByVal name As String)
        Dim ctrl As System.Windows.Forms.Control

        Try

            ' Returns quietly when the pane or its control has not been created yet.
            ctrl = CtrlGet(name)
            If ctrl Is Nothing Then Exit Sub
            CtrlUpdate(ctrl)

        Catch ex As Exception
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Passes the text captured in ToolClick to the find control; controls of any other type are
    ''' ignored.
    ''' </summary>
    Private Sub CtrlUpdate(ByVal ctrl As System.Windows.Forms.Control)

        Try
            If TypeOf ctrl Is QuadaVo.QuadaVo Then
                CType(ctrl, QuadaVo.QuadaVo).SetFindConditions(_SelText)
            End If

        Catch ex As Exception
            Throw
        End Try

    End Sub

End Class
