' Edits the "Dirs" table of a JalleLia.DsCtlFileDir dataset in an UltraGrid, loading it from and
' saving it to the file that clsGlobal.GetFileCtlFileDir returns. Load creates the dataset, then
' sets up the dock panes, the toolbars and ribbon, the status strip and the grid (bound to
' "Dirs"), localizes the form and finally loads the data. Toolbar clicks go to load, save, row
' copy, XML or INI-style import merged into the dataset, XML export of visible or selected rows,
' filter and sort reset, and a QuadaVo find/replace pane that is created when its dock pane is
' displayed and disposed when the pane is closed. FormClosing first runs the save question, keeps
' the form open while changes remain, and otherwise stores the dock, toolbar and grid layouts as
' XML in the user directory, removes the docked controls and disposes the dataset. Grid events
' keep the status strip counts, the cell and row error texts and the active row after deletions up
' to date.
Imports QuadaVo.QuadaVo
Imports MelneNor

Public Class frmCtlFileDirSettings
    ''' <summary>
    ''' Dataset bound to the grid. It is Nothing until Load creates it and is disposed at the end of
    ''' FormClosing, so DataSave, DataImport and DataExport check it for Nothing before touching it.
    ''' </summary>
    Private _objDs As JalleLia.DsCtlFileDir
    ''' <summary>
    ''' Hand-over value between the two delete events: BeforeRowsDeleted stores the visible index to
    ''' activate, and AfterRowsDeleted reads it and then resets it to 0.
    ''' </summary>
    Private _RowVisibleIndexAfterRowsDeleted As Integer = 0
    ''' <summary>
    ''' Text taken from the grid selection when the find/replace tool is clicked, later passed to
    ''' the QuadaVo control by CtrlUpdate as its find condition.
    ''' </summary>
    Private _SelText As String = Nothing
    ''' <summary>
    ''' The current find/replace control, set by CtrlCreate when the pane's control is built and set
    ''' back to Nothing by CtrlLayoutSave when that control is removed; WithEvents lets handlers
    ''' bind to it with Handles clauses.
    ''' </summary>
    Private WithEvents _QuadaVo As QuadaVo.QuadaVo = Nothing

#Region "Event Handler"

#Region "Form"

    ''' <summary>
    ''' The order matters here: the save question comes first, and the close is cancelled before any
    ''' layout is written or control removed, so the form stays fully usable. The docked controls
    ''' are removed while their panes still exist, and the dataset is disposed last. An exception
    ''' only shows a message box, and because e.Cancel stays False the form still closes.
    ''' </summary>
    Private Sub frmCtlFileDirSettings_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try

            ' Daten speichern 
            Call DataSave()

            ' Changes still pending after the question (Cancel) keep the form open.
            If Me._objDs Is Nothing = False AndAlso Me._objDs.HasChanges() Then
                e.Cancel = True
                Exit Sub
            End If

            ' With clsGlobal.bolLayoutRemove set, none of the three layout files is written, so
            ' the next Load uses whatever files are already there or, without them, the built-in
            ' defaults.
            If clsGlobal.bolLayoutRemove Then

            Else
                If clsGlobal.LayoutSave = True Then
                    Dim strDir As String
                    ' The file name is the form's Name, an underscore, the control name and
                    ' ".xml", e.g. a form named frmCtlFileDirSettings gives
                    ' "frmCtlFileDirSettings_UltraDockManager1.xml" in the user directory.
                    ' UltraDockManagerInit, UltraTbsMngInit and UltraGridInit build the same names
                    ' to read the files back, so any change here must be made there too.
                    strDir = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, "UltraDockManager1"))
                    Me.UltraDockManager1.SaveAsXML(strDir)
                    strDir = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, "UltraToolbarsManager1"))
                    Me.UltraToolbarsManager1.SaveAsXml(strDir, True)
                    strDir = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, Me.UltraGrid1.Name))
                    Me.UltraGrid1.DisplayLayout.SaveAsXml(strDir)
                    'Filter-Row Zeilenhöhe merken, da FilterRow nicht im Layout gespeichert wird
                    clsGlobal.StU.Item(Me.Name & ".UltraGrid1.RowHeight") = Me.UltraGrid1.DisplayLayout.Rows.FilterRow.Height
                End If
            End If

            'bevor clsGlobal verlassen wird, noch die sich noch im Designer befindlichen Ctrls entfernen
            Call CtrlsRemove()

            'Dataset disposen
            _objDs.Dispose()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' The dataset is created before UltraGridInit because the grid binds to its "Dirs" table, and
    ''' before FormLocalize because that calls _objDs.Localize. The data is loaded last, into a grid
    ''' that is already bound. An exception in any step shows a message and skips all the steps
    ''' after it.
    ''' </summary>
    Private Sub frmCtlFileDirSettings_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            'Icon -> abhängig vom Tool/Formname
            Me.Icon = clsGlobal.Rm.GetIcon("ToolCtlFileDir")

            _objDs = New JalleLia.DsCtlFileDir

            Call Me.UltraDockManagerInit()
            Call Me.UltraTbsMngInit()
            Call Me.StatusStripInit()
            Call Me.UltraGridInit()

            Call Me.FormLocalize()

            'Daten laden
            Call DataLoad()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "ToolbarsManager and Menu"

    ''' <summary>
    ''' Tool keys here must match the keys registered in UltraTbsMngInit. An empty key and any
    ''' unlisted key do nothing, and the early Exit Sub calls only leave the handler before its end.
    ''' </summary>
    Private Sub UltraToolbarsManager1_ToolClick(sender As Object, e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            ' Programm für Toolclick (= Toolbar-Taste oder Menüpunkt)
            If e.Tool.Key = "" Then

            ElseIf e.Tool.Key = "ToolCustomize" Then
                UltraToolbarsManager1.Customize()
            ElseIf e.Tool.Key = "ToolTableView" Then


                ' ToolTableView is registered as enumToolType.StandardBoolean, so the cast to
                ' StateButtonTool holds: checked switches the grid to the table layout, unchecked
                ' to the detail layout. The value 5 is passed through to ToggleLayout as it
                ' stands.
                If CType(e.Tool, Infragistics.Win.UltraWinToolbars.StateButtonTool).Checked = True Then
                    MelneNor.UGrid.ToggleLayout(Me.UltraGrid1, 5, MelneNor.UGrid.enumGridLayoutMode.Table)
                Else
                    MelneNor.UGrid.ToggleLayout(Me.UltraGrid1, 5, MelneNor.UGrid.enumGridLayoutMode.Detail)
                End If

            ElseIf e.Tool.Key = "ToolOpen" Then
                Call DataLoad()

            ElseIf e.Tool.Key = "ToolSave" Then
                Call DataSave()

            ElseIf e.Tool.Key = "ToolRowCopy" Then
                Call RowCopy()

            ElseIf e.Tool.Key = "ToolImport" Then
                Call DataImport()

            ElseIf e.Tool.Key = "ToolExport" Then
                Call DataExport()

            ElseIf e.Tool.Key = "ToolFilterOff" Then
                ' After the filters are cleared, the status strip is refreshed so the Filter panel
                ' shows False and the record count covers all rows again.
                MelneNor.UGrid.ClearAllFilters(Me.UltraGrid1)
                MelneNor.UGrid.AfterClearAllFilters(Me.UltraGrid1)
                Call StatusStripText()

            ElseIf e.Tool.Key = "ToolSortOff" Then
                MelneNor.UGrid.ClearAllSortedColumns(Me.UltraGrid1)
                Call StatusStripText()

            ElseIf e.Tool.Key = "ToolFindReplace" Then

                ' The selection text has to be captured before the pane is shown, because
                ' CtrlUpdateByName passes _SelText to the control.
                Me._SelText = MelneNor.UGrid.SelText(Me.UltraGrid1)

                ' CtrlShow shows the existing "QuadaVo" pane or creates and docks a new one.
                ' CtrlUpdateByName then hands over the text only if a control named "QuadaVo"
                ' already sits in that pane's panel; if not, it returns without effect.
                Call Me.CtrlShow("QuadaVo")
                Call Me.CtrlUpdateByName("QuadaVo")

                Exit Sub
            ElseIf e.Tool.Key = "ToolClose" Then
                Me.Close()
            ElseIf e.Tool.Key = "ToolPropertyColumns" Then

                MelneNor.UGrid.ShowPropertyColumns(Me.UltraGrid1, MelneNor.UGrid.enumGridLayoutMode.Detail, 0)

                Exit Sub
            ElseIf e.Tool.Key = "ToolPropertyGrid" Then

                ' The property grid receives the user settings store and the layout-save flag, so
                ' it can store its own settings the same way the form does.
                MelneNor.UGrid.ShowPropertyGrid(Me.UltraGrid1, MelneNor.UGrid.enumGridLayoutMode.Detail, False, -1, clsGlobal.StU, clsGlobal.LayoutSave)

                Exit Sub
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "UltraGrid"

    ''' <summary>
    ''' Updates the active row's appearance from the clsGlobal.StA settings and refreshes the
    ''' "Datensatz: x von y" panel.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowActivate(sender As Object, e As EventArgs) Handles UltraGrid1.AfterRowActivate
        'Zeilenmarkierung: Bei Zellen- und Zeileselektion Markierung ändern, um QuickCellStyle nicht mehr anzuzeigen
        Try
            MelneNor.UGrid.ChangeActiveRowAppearance(sender, clsGlobal.StA)
            Call StatusStripText()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Activates the row whose visible index BeforeRowsDeleted stored. For example, deleting the
    ''' rows at visible indices 3 and 4 stores 2, so the row just above the deleted block becomes
    ''' active. The index is reset to 0 so that a later delete starts from a known value.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowsDeleted(sender As Object, e As EventArgs) Handles UltraGrid1.AfterRowsDeleted
        'ActiveRow setzen
        Try
            Me.UltraGrid1.ActiveRow = Me.UltraGrid1.Rows.GetRowAtVisibleIndex(Me._RowVisibleIndexAfterRowsDeleted)
            Me._RowVisibleIndexAfterRowsDeleted = 0
            Call Me.StatusStripText()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_AfterSelectChange(sender As Object, e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles UltraGrid1.AfterSelectChange
        'Zeilenmarkierung: Bei Zellen- und Zeileselektion Markierung ändern, um QuickCellStyle nicht mehr anzuzeigen
        Try
            MelneNor.UGrid.ChangeActiveRowAppearance(sender, clsGlobal.StA)
            Call StatusStripText()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' The smallest visible index among the selected rows is found by starting at Rows.Count, which
    ''' is above any index, and lowering it. One is subtracted and the result is kept at 0 or more.
    ''' A selection at 0 gives -1 and then 0. With no selected rows the result is Rows.Count - 1.
    ''' </summary>
    Private Sub UltraGrid1_BeforeRowsDeleted(sender As Object, e As Infragistics.Win.UltraWinGrid.BeforeRowsDeletedEventArgs) Handles UltraGrid1.BeforeRowsDeleted
        'Visible Index der letzten Markierten Zeile merken -> um nach dem Löschen die Markierung wieder auf die letzte Zeile zu setzten (oder einen darüber)
        Dim si As Integer

        Try
            si = Me.UltraGrid1.Rows.Count
            For Each ugr As Infragistics.Win.UltraWinGrid.UltraGridRow In Me.UltraGrid1.Selected.Rows
                If ugr.VisibleIndex < si Then si = ugr.VisibleIndex
            Next
            si = si - 1
            If si < 0 Then si = 0
            Me._RowVisibleIndexAfterRowsDeleted = si
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Only the "Exes" column is handled; UltraGridInit gives it the EditButton style when it
    ''' builds a fresh layout. The dialog receives the column caption, the current text and ";" as
    ''' separator, and the cell value changes only when the dialog closes with OK.
    ''' </summary>
    Private Sub UltraGrid1_ClickCellButton(sender As Object, e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.ClickCellButton
        'Zelle mit ... mit String-Dialog
        Try
            If e.Cell.Column.Key = "Exes" Then
                Dim s As New GalbeVex.dlgStrArray(e.Cell.Column.Header.Caption, e.Cell.Text, ";")
                If s.ShowDialog = Windows.Forms.DialogResult.OK Then
                    e.Cell.Value = s.EditText
                End If
                s.Dispose()
                s = Nothing
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the element the mouse last entered in the grid's UI element tree to decide what was
    ''' clicked: the top-left corner, a row selector or a column header. Only right clicks open
    ''' popup menus; a left click on a row selector commits the row.
    ''' </summary>
    Private Sub UltraGrid1_MouseUp(sender As Object, e As MouseEventArgs) Handles UltraGrid1.MouseUp
        'Alle MouseUp-Ereignisse für Column und Zeilenmarkierung
        Dim g As Infragistics.Win.UltraWinGrid.UltraGrid
        Dim uie As Infragistics.Win.UIElement
        Dim c As Infragistics.Win.UltraWinGrid.ColumnHeader
        Dim r As Infragistics.Win.UltraWinGrid.UltraGridRow

        Try
            g = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            uie = CType(g.DisplayLayout.UIElement, Infragistics.Win.ControlUIElementBase).LastElementEntered
            If uie Is Nothing Then Exit Sub

            'Column ermitteln
            c = CType(uie.GetContext(GetType(Infragistics.Win.UltraWinGrid.ColumnHeader)), Infragistics.Win.UltraWinGrid.ColumnHeader)

            'Cell ermitteln
            If uie.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridCell)) Is Nothing = True Then
                g.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
            End If

            ' The row-selector header and the region intersection element are the grid's top-left
            ' area, where a right click opens the property menu.
            If TypeOf uie Is Infragistics.Win.UltraWinGrid.RowSelectorHeaderUIElement Or _
                TypeOf uie Is Infragistics.Win.UltraWinGrid.RowColRegionIntersectionUIElement Then
                'Zeilenselektor-Header oder RowColRegionIntersectionUIElement (Gridelement Links/Oben)
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    Call UltraToolbarsManager1.ShowPopup("MenuPopupProperty")
                End If

            ElseIf TypeOf uie Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement Then
                'Zeilenselektor
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    r = g.ActiveRow
                    If r Is Nothing Then Exit Sub

                    ' Only rows of band 0 get the row menu; MenuPopupRows is registered without
                    ' tools in UltraTbsMngInit.
                    If r.Band.Index = 0 Then
                        Call UltraToolbarsManager1.ShowPopup("MenuPopupRows")
                    End If
                Else
                    ' A left click on a row selector writes the row's pending edits into the
                    ' dataset. DataSave relies on calling UpdateData too.
                    Me.UltraGrid1.UpdateData()

                End If

            ElseIf TypeOf uie Is Infragistics.Win.TextUIElement And c Is Nothing = False Then
                'Column
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    Call UltraToolbarsManager1.ShowPopup("MenuPopupColumn")
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the error text that UltraGrid1_Error attached to the cell, once the edit is
    ''' cancelled.
    ''' </summary>
    Private Sub UltraGrid1_AfterCellCancelUpdate(sender As Object, e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellCancelUpdate
        'Fehlertext löschen
        Try
            MelneNor.UGrid.SetUgError(e.Cell, Nothing)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' After a successful cell update, the error text from an earlier failed attempt is removed.
    ''' </summary>
    Private Sub UltraGrid1_AfterCellUpdate(sender As Object, e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellUpdate
        'Fehlertext löschen
        Try
            MelneNor.UGrid.SetUgError(e.Cell, Nothing)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' A cancelled row edit reverts the row, so the row-level error text no longer applies.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowCancelUpdate(sender As Object, e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles UltraGrid1.AfterRowCancelUpdate
        'Fehlertext löschen
        Try
            MelneNor.UGrid.SetUgError(e.Row, Nothing)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_BeforeRowUpdate(sender As Object, e As Infragistics.Win.UltraWinGrid.CancelableRowEventArgs) Handles UltraGrid1.BeforeRowUpdate
    End Sub

    ''' <summary>
    ''' Clears the error text as soon as the typed value equals the cell's original value again,
    ''' e.g. after typing a wrong value and then the old one. Cells that are not data cells are
    ''' skipped. If Equals throws, for example on a Nothing value, the empty catch ignores it and
    ''' the error text stays.
    ''' </summary>
    Private Sub UltraGrid1_CellChange(sender As Object, e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.CellChange
        'Fehlertext löschen, sobald der Originalwert wieder hergestellt wurde
        Try

            If e.Cell.IsDataCell = False Then Exit Sub

            If e.Cell.DataChanged = True Then
                ' Fall 1: Der Wert hat sich geändert (DataChanged ist True)
                If e.Cell.Value.Equals(e.Cell.OriginalValue) = True Then
                    MelneNor.UGrid.SetUgError(e.Cell, "")
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The error text goes to the cell when the error names one, otherwise to the row. Setting
    ''' e.Cancel turns off the grid's own error handling, so the user sees the text in the grid
    ''' rather than a dialog.
    ''' </summary>
    Private Sub UltraGrid1_Error(sender As Object, e As Infragistics.Win.UltraWinGrid.ErrorEventArgs) Handles UltraGrid1.Error
        'Fehlertext anzeigen
        Try
            If e.DataErrorInfo.Cell Is Nothing = False Then
                MelneNor.UGrid.SetUgError(e.DataErrorInfo.Cell, e.DataErrorInfo.ErrorText)
            ElseIf e.DataErrorInfo.Row Is Nothing = False Then
                MelneNor.UGrid.SetUgError(e.DataErrorInfo.Row, e.DataErrorInfo.ErrorText)
            End If
            e.Cancel = True
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Ctrl+A selects every grid row. For Enter, KeyDownReturn decides what to do, and only when it
    ''' returns ReturnSave is the save question asked.
    ''' </summary>
    Private Sub UltraGrid1_KeyDown(sender As Object, e As KeyEventArgs) Handles UltraGrid1.KeyDown
        'RowChanged merken für AfterRowUpdate
        'Enter-Event
        Dim iRet As Integer
        Try
            ' The comparison is evaluated before And, so this is e.Control And (KeyCode = A), both
            ' Boolean.
            If e.Control And e.KeyCode = Keys.A Then
                MelneNor.UGrid.SelectAll(Me.UltraGrid1)
            ElseIf e.KeyCode = Keys.Enter Then
                'Enter -> 0=Row.Update -> 1=GridActivate -> 2=Selected.Rows.Add
                'Zum Verlassen des Gridsfokus ein SelectAll und Clear ausführen
                iRet = MelneNor.UGrid.KeyDownReturn(sender, e)
                If iRet = clsPGAllUsersSettings.enumKeyDownReturnMode.ReturnSave Then Call DataSave()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#End Region

#Region "Methods"

    ''' <summary>
    ''' Restores the dock layout from the user directory when the file exists. Panes restored that
    ''' way go through UltraDockManager1_InitializePane, which gives them their container panels.
    ''' Without a file, only the drag window style is set.
    ''' </summary>
    Private Sub UltraDockManagerInit()
        'Alle Dock-Einstellungen laden
        Dim strDir As String
        Try
            Call MelneNor.UDockMng.SuspendSTAThreadWarning(Me.UltraDockManager1)

            strDir = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, "UltraDockManager1"))
            If IO.File.Exists(strDir) Then
                Me.UltraDockManager1.LoadFromXML(strDir)
            Else
                Me.UltraDockManager1.DragWindowStyle = Infragistics.Win.UltraWinDock.DragWindowStyle.LayeredWindowWithIndicators
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the tool, toolbar and ribbon definitions keyed by tool key and passes them to
    ''' MelneNor.UTbsMng.Init. The keys must match both the ToolClick branches and the ShowPopup
    ''' names used in MouseUp. A duplicate key makes Dictionary.Add throw, which shows a message and
    ''' leaves the toolbar manager uninitialized.
    ''' </summary>
    Private Sub UltraTbsMngInit()
        Dim htCUT As Dictionary(Of String, cUT)
        Dim htCUB As Dictionary(Of String, cUB)

        Try
            htCUT = New Dictionary(Of String, cUT)
            ' ToolCustomize is the only tool given a shortcut, F4; all others use Shortcut.None.
            htCUT.Add("ToolCustomize", New cUT(enumToolType.Standard, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, System.Windows.Forms.Shortcut.F4, False, Nothing))
            htCUT.Add("ToolTableView", New cUT(enumToolType.StandardBoolean, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, System.Windows.Forms.Shortcut.None, False, Nothing))
            htCUT.Add("ToolOpen", New cUT(enumToolType.Standard, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, System.Windows.Forms.Shortcut.None, False, Nothing))
            htCUT.Add("ToolSave", New cUT(enumToolType.Standard, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, System.Windows.Forms.Shortcut.None, False, Nothing))
            htCUT.Add("ToolRowCopy", New cUT(enumToolType.Standard, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, System.Windows.Forms.Shortcut.None, False, Nothing))
            htCUT.Add("ToolImport", New cUT(enumToolType.Standard, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, System.Windows.Forms.Shortcut.None, False, Nothing))
            htCUT.Add("ToolExport", New cUT(enumToolType.Standard, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, System.Windows.Forms.Shortcut.None, False, Nothing))
            htCUT.Add("ToolFilterOff", New cUT(enumToolType.Standard, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, System.Windows.Forms.Shortcut.None, False, Nothing))
            htCUT.Add("ToolSortOff", New cUT(enumToolType.Standard, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, System.Windows.Forms.Shortcut.None, False, Nothing))
            htCUT.Add("ToolFindReplace", New cUT(enumToolType.Standard, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, System.Windows.Forms.Shortcut.None, False, Nothing))
            htCUT.Add("ToolClose", New cUT(enumToolType.Standard, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, System.Windows.Forms.Shortcut.None, False, Nothing))
            htCUT.Add("ToolPropertyColumns", New cUT(enumToolType.Standard, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, System.Windows.Forms.Shortcut.None, False, Nothing))
            htCUT.Add("ToolPropertyGrid", New cUT(enumToolType.Standard, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, System.Windows.Forms.Shortcut.None, False, Nothing))
            'Menu Items (have to be added to the hashTable)
            htCUT.Add("MenuPopupColumn", _
                                New cUT(enumToolType.Menu, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, _
                                        New List(Of cUTP) From {New cUTP("ToolSortOff", Infragistics.Win.DefaultableBoolean.Default)}))

            htCUT.Add("MenuPopupProperty", _
                                New cUT(enumToolType.Menu, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, _
                                        New List(Of cUTP) From {New cUTP("ToolSortOff", Infragistics.Win.DefaultableBoolean.Default), _
                                                                New cUTP("ToolPropertyColumns", Infragistics.Win.DefaultableBoolean.True), _
                                                                New cUTP("ToolPropertyGrid", Infragistics.Win.DefaultableBoolean.Default)}))

            htCUT.Add("MenuPopupRows", _
                                New cUT(enumToolType.Menu, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))

            htCUB = New Dictionary(Of String, cUB)
            ' The single toolbar "TbBar" is docked on the right and lists its tools in this order.
            ' The DefaultableBoolean given with each tool is passed through to cUTP as it stands.
            htCUB.Add("TbBar", New cUB(Infragistics.Win.UltraWinToolbars.DockedPosition.Right, -1, -1, False, False, _
                                       New List(Of cUTP) From _
                                           {
                                            New cUTP("ToolTableView", Infragistics.Win.DefaultableBoolean.True), _
                                            New cUTP("ToolOpen", Infragistics.Win.DefaultableBoolean.True), _
                                            New cUTP("ToolSave", Infragistics.Win.DefaultableBoolean.Default), _
                                            New cUTP("ToolRowCopy", Infragistics.Win.DefaultableBoolean.True), _
                                            New cUTP("ToolImport", Infragistics.Win.DefaultableBoolean.True), _
                                            New cUTP("ToolExport", Infragistics.Win.DefaultableBoolean.Default), _
                                            New cUTP("ToolFilterOff", Infragistics.Win.DefaultableBoolean.True), _
                                            New cUTP("ToolFindReplace", Infragistics.Win.DefaultableBoolean.True), _
                                            New cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.True), _
                                            New cUTP("ToolClose", Infragistics.Win.DefaultableBoolean.True)}))

            'Ribbon Tabs, Groups and Items
            Dim htCURT As Dictionary(Of String, cURT) = Me.UltraTbsMngInitRibbon()
            ' Only ToolSave is listed for a big image.
            Dim lisCUTWithBigImage As List(Of String) = New List(Of String) From {"ToolSave"}

            'Toolbar-Manager initialisieren      
            MelneNor.UTbsMng.Init(Me.UltraToolbarsManager1, htCUT, htCUB, _
                                htCURT, EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, "UltraToolbarsManager1")), _
                                lisCUTWithBigImage)

            'Localize UltraToolbarsManager
            MelneNor.UTbsMng.Localize(Me.UltraToolbarsManager1, clsGlobal.Rm, "Camman")

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Returns three ribbon tabs, RibbonTabFile, RibbonTabTool and RibbonTabLayout. Each tab holds
    ''' a dictionary of groups whose keys start with the tab key, and each group holds a list of
    ''' tool keys. htG and lisCUTP get a new instance before each tab and each group, so no two
    ''' groups share a list and no two tabs share a group dictionary.
    ''' </summary>
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)
        Dim htG As Dictionary(Of String, cURTG)
        Dim htCURT As Dictionary(Of String, cURT)
        Dim lisCUTP As List(Of cUTP)

        htCURT = New Dictionary(Of String, cURT)
        'Ribbon Datei
        htG = New Dictionary(Of String, cURTG)
        ' The File tab's groups are Common with Open and Close, Export and Import.
        lisCUTP = New List(Of cUTP)
        lisCUTP.Add(New cUTP("ToolOpen", Infragistics.Win.DefaultableBoolean.False))
        lisCUTP.Add(New cUTP("ToolClose", Infragistics.Win.DefaultableBoolean.False))
        htG.Add("RibbonTabFile_Common", New cURTG(False, lisCUTP))
        lisCUTP = New List(Of cUTP)
        lisCUTP.Add(New cUTP("ToolExport", Infragistics.Win.DefaultableBoolean.False))
        htG.Add("RibbonTabFile_Export", New cURTG(False, lisCUTP))
        lisCUTP = New List(Of cUTP)
        lisCUTP.Add(New cUTP("ToolImport", Infragistics.Win.DefaultableBoolean.False))
        htG.Add("RibbonTabFile_Import", New cURTG(False, lisCUTP))
        htCURT.Add("RibbonTabFile", New cURT(False, htG))

        'Ribbon Tool
        htG = New Dictionary(Of String, cURTG)
        ' The Tool tab's groups are Edit, Filter and Find.
        lisCUTP = New List(Of cUTP)
        lisCUTP.Add(New cUTP("ToolRowCopy", Infragistics.Win.DefaultableBoolean.False))
        lisCUTP.Add(New cUTP("ToolSave", Infragistics.Win.DefaultableBoolean.False))
        htG.Add("RibbonTabTool_Edit", New cURTG(False, lisCUTP))
        lisCUTP = New List(Of cUTP)
        lisCUTP.Add(New cUTP("ToolSortOff", Infragistics.Win.DefaultableBoolean.False))
        lisCUTP.Add(New cUTP("ToolFilterOff", Infragistics.Win.DefaultableBoolean.False))
        htG.Add("RibbonTabTool_Filter", New cURTG(False, lisCUTP))
        lisCUTP = New List(Of cUTP)
        lisCUTP.Add(New cUTP("ToolFindReplace", Infragistics.Win.DefaultableBoolean.False))
        htG.Add("RibbonTabTool_Find", New cURTG(False, lisCUTP))
        htCURT.Add("RibbonTabTool", New cURT(False, htG))

        'Ribbon Layout
        htG = New Dictionary(Of String, cURTG)
        ' The Layout tab's groups are the property tools, the table view toggle and the customize
        ' tool.
        lisCUTP = New List(Of cUTP)
        lisCUTP.Add(New cUTP("ToolPropertyColumns", Infragistics.Win.DefaultableBoolean.False))
        lisCUTP.Add(New cUTP("ToolPropertyGrid", Infragistics.Win.DefaultableBoolean.False))
        htG.Add("RibbonTabLayout_Common", New cURTG(False, lisCUTP))
        lisCUTP = New List(Of cUTP)
        lisCUTP.Add(New cUTP("ToolTableView", Infragistics.Win.DefaultableBoolean.False))
        htG.Add("RibbonTabLayout_Table", New cURTG(False, lisCUTP))
        lisCUTP = New List(Of cUTP)
        lisCUTP.Add(New cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.False))
        htG.Add("RibbonTabLayout_Menu", New cURTG(False, lisCUTP))
        htCURT.Add("RibbonTabLayout", New cURT(False, htG))

        Return htCURT
    End Function

    ''' <summary>
    ''' Adds four status labels named "Status", "Select", "Filter" and "Sort". StatusStripText finds
    ''' them by these names, so renaming one breaks the text update. Only "Status" springs, taking
    ''' the width the others leave; the others get a left border as separator.
    ''' </summary>
    Private Sub StatusStripInit()
        'StatusStripInit nur der Vollständigkeit halber, um hier die weiteren Panels hinzu zu fügen
        Dim myPanel As System.Windows.Forms.ToolStripStatusLabel = Nothing

        Try

            myPanel = New System.Windows.Forms.ToolStripStatusLabel
            myPanel.Name = "Status"
            myPanel.Spring = True
            myPanel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            myPanel.Text = ""
            Me.StatusStrip1.Items.Add(myPanel)

            myPanel = New System.Windows.Forms.ToolStripStatusLabel
            myPanel.Name = "Select"
            myPanel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            myPanel.Text = ""
            myPanel.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
            Me.StatusStrip1.Items.Add(myPanel)

            myPanel = New System.Windows.Forms.ToolStripStatusLabel
            myPanel.Name = "Filter"
            myPanel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            myPanel.Text = ""
            myPanel.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
            Me.StatusStrip1.Items.Add(myPanel)

            myPanel = New System.Windows.Forms.ToolStripStatusLabel
            myPanel.Name = "Sort"
            myPanel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            myPanel.Text = ""
            myPanel.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
            Me.StatusStrip1.Items.Add(myPanel)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the four status labels with localized texts; each GetString call receives a key, a
    ''' German default text and the format arguments.
    ''' </summary>
    Private Sub StatusStripText()
        Try

            Dim iActRowVisibleIndex As Integer = 0
            Dim stsbar As System.Windows.Forms.StatusStrip

            'Visible Index der aktiven Zeile ermitteln
            If Me.UltraGrid1.ActiveRow Is Nothing = False Then
                iActRowVisibleIndex = Me.UltraGrid1.ActiveRow.VisibleIndex + 1
            End If

            stsbar = Me.StatusStrip1
            ' VisibleIndex is zero-based, so one is added and the first row shows "1 of N"; with no
            ' active row the value is 0. FilteredInRowCount counts only rows that pass the filter.
            stsbar.Items.Item("Status").Text = clsGlobal.Rm.GetString("Status_Status", "Datensatz: {0} von {1}", iActRowVisibleIndex, Me.UltraGrid1.Rows.FilteredInRowCount)
            ' Counts only the selected rows, not selected cells or columns.
            stsbar.Items.Item("Select").Text = clsGlobal.Rm.GetString("Status_Select", "Markiert: {0}", Me.UltraGrid1.Selected.Rows.Count)
            ' The argument is a Boolean: True when some rows are filtered out. With 10 rows of
            ' which 7 pass the filter, 10 - 7 = 3, which is not 0, so the label reads "Gefilter:
            ' True".
            stsbar.Items.Item("Filter").Text = clsGlobal.Rm.GetString("Status_Filter", "Gefilter: {0}", Me.UltraGrid1.Rows.Count - Me.UltraGrid1.Rows.FilteredInRowCount <> 0)
            ' Counts the sorted columns of band 0 only; with SortMulti set in UltraGridInit this
            ' can be more than one.
            stsbar.Items.Item("Sort").Text = clsGlobal.Rm.GetString("Status_Sort", "Sortiert: {0}", Me.UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Count)

            stsbar = Nothing

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' With a saved layout, the grid is bound first and the layout loaded afterwards, so the layout
    ''' is applied to the bound columns, and the saved filter-row height is restored on top. Without
    ''' one, the defaults are set, then the grid is bound, and only after binding is the "Exes"
    ''' column styled, because the column exists only once the grid is bound.
    ''' </summary>
    Private Sub UltraGridInit()
        'UltraGrid
        Dim strFile As String
        Try

            strFile = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, Me.UltraGrid1.Name))

            If IO.File.Exists(strFile) Then
                With Me.UltraGrid1
                    .Dock = System.Windows.Forms.DockStyle.Fill
                    .Text = ""

                    'Datasource
                    .SetDataBinding(Me._objDs, "Dirs")

                    'Layout abhängig vom Benutzernamen laden
                    .DisplayLayout.LoadFromXml(strFile)

                    'Filter-Row Zeilenhöhe zurücksetzen (nach Layout laden)
                    Dim iH As Integer = CInt(clsGlobal.StU.Item(Me.Name & ".UltraGrid1.RowHeight", 0))
                    If iH > 0 Then
                        .DisplayLayout.Rows.FilterRow.Height = iH
                    End If

                    'DefaultRowAppearance für Even/Odd-Zeilen
                    MelneNor.UGrid.DefaultRowAppearanceGeneral(Me.UltraGrid1, clsGlobal.StA)

                    MelneNor.UGrid.UseFixedHeaders(Me.UltraGrid1)

                    ' Multi-line cells are switched on again after loading, so they stay on
                    ' whatever the layout file holds.
                    .DisplayLayout.Override.CellMultiLine = Infragistics.Win.DefaultableBoolean.True
                End With
            Else
                With Me.UltraGrid1
                    .Dock = System.Windows.Forms.DockStyle.Fill
                    .Text = ""

                    'Initial-Layout für Benutzernamen
                    .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
                    .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical

                    ' New rows are entered in a template row at the bottom; this add row is what
                    ' RowCopy and DataExport leave out.
                    .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.TemplateOnBottom
                    .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True

                    .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Copy Or _
                                                                       Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Paste Or _
                                                                       Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Undo

                    .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.None

                    .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.ExtendedAutoDrag

                    .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.NotAllowed
                    .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Free
                    .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.WithinBand
                    .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
                    .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.AllowAll
                    .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
                    ' Clicking headers sorts by several columns, which ToolSortOff clears and the
                    ' "Sort" panel counts.
                    .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti

                    .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard

                    ' A filter row with a combo operand, "Contains" as default and only operator,
                    ' evaluated on each cell value change, so the grid filters while the user
                    ' types.
                    .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
                    .DisplayLayout.Override.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.Combo
                    .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains
                    .DisplayLayout.Override.FilterOperatorDropDownItems = Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.Contains
                    .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange

                    .DisplayLayout.Override.CellMultiLine = Infragistics.Win.DefaultableBoolean.True

                    'DefaultRowAppearance für Even/Odd-Zeilen
                    MelneNor.UGrid.DefaultRowAppearance(Me.UltraGrid1, clsGlobal.StA)

                    .DisplayLayout.MaxColScrollRegions = 1
                    .DisplayLayout.MaxRowScrollRegions = 1

                    'Datasource
                    .SetDataBinding(Me._objDs, "Dirs")

                    ' The EditButton style makes the cell show a button whose click reaches
                    ' UltraGrid1_ClickCellButton. In the saved-layout branch this line does not
                    ' run, and the style comes from whatever the layout file holds.
                    .DisplayLayout.Bands(0).Columns("Exes").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.EditButton

                    MelneNor.UGrid.UseFixedHeaders(Me.UltraGrid1)
                End With
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' The window title shows the path from clsGlobal.GetFileCtlFileDir in place of {0}. The
    ''' dataset's own texts are localized through _objDs.Localize, so this must run after the
    ''' dataset is created.
    ''' </summary>
    Private Sub FormLocalize()
        Try
            'Hier wird die GUI in der aktuellen Sprache geladen
            Me.Text = clsGlobal.Rm.GetString("frmCtlFileDirSettings_Text", "Einstellung Dateiablage - [{0}]", clsGlobal.GetFileCtlFileDir)

            'Toolbars Manager 1
            MelneNor.UTbsMng.Localize(Me.UltraToolbarsManager1, clsGlobal.Rm, "Camman")

            'Datenset
            Me._objDs.Localize()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' The wait cursor is reset in Finally, so a failed load still restores it; the error itself is
    ''' shown as a message box.
    ''' </summary>
    Private Sub DataLoad()
        Try
            Me.UseWaitCursor = True
            Me._objDs.DataLoad(clsGlobal.GetFileCtlFileDir())
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
        End Try
    End Sub

    ''' <summary>
    ''' Asks the user whether to save the pending changes and acts on the answer. FormClosing
    ''' depends on the result: after Yes or No, HasChanges is False and the form closes; after
    ''' Cancel, or when writing fails, the changes remain and the close is cancelled.
    ''' </summary>
    Private Sub DataSave()
        Dim strFile As String
        Dim result As MsgBoxResult

        Try

            'ActiveCell muss verlassen werden um Änderungen in DataTabel zu schreiben
            Me.UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
            'UpdateData darf in UltraGrid1_MouseUp() aufgerufen werden
            Me.UltraGrid1.UpdateData()

            'MsgBox "Änderungen speichern?" <yes/no/cancel>
            If Me._objDs Is Nothing = True Then Exit Sub

            ' Without changes, no question is asked, so saving an unchanged grid or closing it is
            ' silent.
            If Me._objDs.HasChanges() = False Then Exit Sub

            Me.UseWaitCursor = True

            'Whitespaces entfernen
            'Leerzeichen aus Textfelder entfernen
            'Null in Text-Spalten mit "" ersetzen
            Call MelneNor.UGrid.RemoveWhitespaceModifiedDs(Me._objDs, True, False)

            'Wenn Änderungen dann Speicherabfrage
            result = MelneNor.MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_Save", "Änderungen speichern?"), MsgBoxStyle.YesNoCancel, clsGlobal.Rm.GetString("Msg_Question", "Frage"))

            ' Yes writes the dataset with its schema to the file and then accepts the changes; if
            ' WriteXml throws, AcceptChanges is skipped and the changes stay pending. No rejects
            ' all changes, restoring the values from the last load or save. Cancel does nothing.
            Select Case result
                Case MsgBoxResult.Yes
                    strFile = clsGlobal.GetFileCtlFileDir
                    Me._objDs.WriteXml(strFile, XmlWriteMode.WriteSchema)
                    Me._objDs.AcceptChanges()
                Case MsgBoxResult.No
                    Me._objDs.RejectChanges()
                Case MsgBoxResult.Cancel
            End Select

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
        End Try
    End Sub

    ''' <summary>
    ''' Reads a chosen file into a new, empty DsCtlFileDir and merges it into _objDs. The merged
    ''' rows become pending changes for the next DataSave. How imported rows combine with existing
    ''' ones is decided by Merge from the dataset's keys. Cancelling the file dialog leaves the data
    ''' untouched.
    ''' </summary>
    Private Sub DataImport()
        Dim objDs As JalleLia.DsCtlFileDir
        Dim strFile As String
        Dim strTitle As String
        Dim strFilter As String

        Try

            If Me._objDs Is Nothing = True Then Exit Sub

            Me.UltraGrid1.UpdateData()

            'directory_name, choose a file name, choose a file type filter
            strTitle = clsGlobal.Rm.GetString(Me.Name & "_OFD_Text", _
                                              "{0} oder {1} - Datei wählen", _
                                              "XML", _
                                              "ImportFilesDir.txt")
            ' With the defaults the filter becomes "Datei
            ' (*.xml)|*.xml|ImportFilesDir.txt|ImportFilesDir.txt", so the second choice shows
            ' only files of exactly that name.
            strFilter = clsGlobal.Rm.GetString(Me.Name & "_OFD_Filter", _
                                               "Datei (*.{0})|*.{0}|{1}|{1}", _
                                               "xml", _
                                               "ImportFilesDir.txt") 'Ext = Extension
            strFile = ""
            Dim ofd As New System.Windows.Forms.OpenFileDialog
            With ofd
                .Title = strTitle
                .Filter = strFilter
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    strFile = .FileName
                Else
                    ofd.Dispose()
                    Exit Sub
                End If
            End With
            ofd.Dispose()

            Me.UseWaitCursor = True
            objDs = New JalleLia.DsCtlFileDir

            ' The check ignores case and requires a backslash before the name, so
            ' "C:\a\importfilesdir.txt" is read as an INI-style file, while any other file goes to
            ' ReadXml.
            If strFile.EndsWith("\ImportFilesDir.txt", StringComparison.CurrentCultureIgnoreCase) = True Then
                Call ImportFilesDirRead(strFile, objDs)
            Else
                objDs.ReadXml(strFile)
            End If

            Me._objDs.Merge(objDs)

            objDs = Nothing

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
        End Try
    End Sub

    ''' <summary>
    ''' Turns each section of an INI-style file into a directory template and adds one "Dirs" row
    ''' per string returned for that section: the template, the string and DBNull. The values in the
    ''' Object array follow the table's column order, so the first three columns must be in that
    ''' order. A section "Abc_SubDirJob" gives "%\Abc\JOB\$(Filename)", a section "Abc_SubDirNc"
    ''' gives "%\Abc\NC\$(Filename)", and any other section gives "$(DirJob)".
    ''' </summary>
    Private Sub ImportFilesDirRead(ByVal strFile As String, ByRef objDs As JalleLia.DsCtlFileDir)
        Dim mySections As System.Collections.Specialized.StringCollection
        Dim mySection As System.Collections.Specialized.StringCollection
        Dim dir As String

        'Read Sections
        mySections = MelneNorIniFile.MelneNorIniFile.GetINISectionNames(strFile)
        For Each s As String In mySections
            dir = "$(DirJob)"
            ' The suffix test is case-sensitive, while Vb6Replace is called with a
            ' case-insensitive comparison; a section ending in "_subdirjob" therefore gets
            ' "$(DirJob)".
            If s.EndsWith("_SubDirJob", StringComparison.CurrentCulture) Then
                dir = "%\" & MelneNor.Text.Vb6Replace(s, "_SubDirJob", "", 1, -1, StringComparison.CurrentCultureIgnoreCase) & "\JOB\$(Filename)"
            ElseIf s.EndsWith("_SubDirNc", StringComparison.CurrentCulture) Then
                dir = "%\" & MelneNor.Text.Vb6Replace(s, "_SubDirNc", "", 1, -1, StringComparison.CurrentCultureIgnoreCase) & "\NC\$(Filename)"
            End If
            'Read ItemKeys and Values
            mySection = MelneNorIniFile.MelneNorIniFile.GetINISection(strFile, s)
            For Each itmkey As String In mySection
                Call objDs.Tables("Dirs").Rows.Add( _
                         New Object() {dir, itmkey, System.DBNull.Value})
            Next
        Next s
    End Sub

    ''' <summary>
    ''' Copies grid rows into a new DsCtlFileDir and writes it as XML. Nothing happens when no row
    ''' passes the filter or the save dialog is cancelled. WriteXml without a mode writes the data
    ''' without the schema, unlike DataSave.
    ''' </summary>
    Private Sub DataExport()
        Dim objDs As JalleLia.DsCtlFileDir
        Dim strFile As String
        Dim strTitle As String
        Dim strFilter As String
        Dim dataRow As DataRow

        Try
            If Me._objDs Is Nothing = True Then Exit Sub
            Me.UltraGrid1.UpdateData()
            If Me.UltraGrid1.Rows.FilteredInRowCount = 0 Then Exit Sub

            'directory_name, choose a file name, choose a file type filter
            strTitle = clsGlobal.Rm.GetString("SFD_Text", _
                                              "{0}- Datei wählen", _
                                              "XML")
            strFilter = clsGlobal.Rm.GetString("SFD_Filter", _
                                               "Datei (*.{0})|*.{0}", _
                                               "xml")   'Ext = Extension
            strFile = ""
            Dim ofd As New System.Windows.Forms.SaveFileDialog
            With ofd
                .Title = strTitle
                .Filter = strFilter
                If .ShowDialog = Windows.Forms.DialogResult.OK Then
                    strFile = .FileName
                Else
                    ofd.Dispose()
                    Exit Sub
                End If
            End With
            ofd.Dispose()

            Me.UseWaitCursor = True
            objDs = New JalleLia.DsCtlFileDir

            With Me.UltraGrid1
                ' Without a selection, every visible data row is exported. With a selection, only
                ' the selected filtered-in data rows are exported, without the add row.
                If .Selected.Rows.Count = 0 Then
                    ' GetFilteredInNonGroupByRows already leaves out group-by rows; the row tests
                    ' below still check each row.
                    For Each ugr As Infragistics.Win.UltraWinGrid.UltraGridRow In .Rows.GetFilteredInNonGroupByRows
                        If ugr.IsDataRow = True And ugr.IsFilteredOut = False Then
                            dataRow = objDs.Tables(0).NewRow()
                            ' The values are taken from the data row bound to the grid row. This
                            ' relies on the grid being bound to Tables(0).
                            dataRow.ItemArray = CType(ugr.ListObject, DataRowView).Row.ItemArray
                            objDs.Tables(0).Rows.Add(dataRow)
                        End If
                    Next
                Else
                    ' Selected rows are exported in selection order, which may differ from the
                    ' displayed order.
                    For Each ugr As Infragistics.Win.UltraWinGrid.UltraGridRow In .Selected.Rows
                        If ugr.IsDataRow = True AndAlso ugr.IsAddRow = False AndAlso ugr.IsFilteredOut = False Then
                            dataRow = objDs.Tables(0).NewRow()
                            dataRow.ItemArray = CType(ugr.ListObject, DataRowView).Row.ItemArray
                            objDs.Tables(0).Rows.Add(dataRow)
                        End If
                    Next
                End If
            End With

            ' The target file is overwritten without another question beyond the save dialog's
            ' own.
            objDs.WriteXml(strFile)

            objDs = Nothing

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
        End Try

    End Sub

    ''' <summary>
    ''' For panes that come from a loaded dock layout rather than from the dock manager itself, a
    ''' panel named "Panel_" plus the pane key becomes the pane's control, the same name CtrlShow
    ''' uses. UltraDockManager1_PaneDisplayed then fills this panel when the pane is shown.
    ''' </summary>
    Private Sub UltraDockManager1_InitializePane(sender As Object, e As Infragistics.Win.UltraWinDock.InitializePaneEventArgs) Handles UltraDockManager1.InitializePane
        'Hier werden die Ctrls Panels angelegt
        Try
            If e.CreatedAutomatically = False Then
                If TypeOf e.Pane Is Infragistics.Win.UltraWinDock.DockableControlPane Then
                    Dim pane As Infragistics.Win.UltraWinDock.DockableControlPane = CType(e.Pane, Infragistics.Win.UltraWinDock.DockableControlPane)
                    If pane.Control Is Nothing Then
                        ' Create a container panel and parent it to the form
                        Dim cpnl As New Panel
                        cpnl.Name = String.Concat("Panel_", pane.Key)
                        cpnl.Parent = Me
                        ' Assign the new panel as the pane's container control
                        pane.Control = cpnl
                    End If
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Creates the pane's control only while its panel is still empty, so showing a pane again does
    ''' not add a second control. A key that CtrlCreate does not know gives Nothing, and the pane is
    ''' then closed instead of staying empty.
    ''' </summary>
    Private Sub UltraDockManager1_PaneDisplayed(sender As Object, e As Infragistics.Win.UltraWinDock.PaneDisplayedEventArgs) Handles UltraDockManager1.PaneDisplayed
        'Hier werden die Ctrls erzeugt
        Try

            If e.Pane.Control Is Nothing = False Then
                ' The cast assumes a Panel; both CtrlShow and InitializePane give panes a Panel as
                ' control.
                If CType(e.Pane.Control, Panel).Controls.Count = 0 Then
                    Dim myCtrl As Control
                    myCtrl = CtrlCreate(e.Pane.Key)
                    If myCtrl Is Nothing = False Then
                        CType(e.Pane.Control, Panel).Controls.Add(myCtrl)
                        Call CtrlLayoutLoad(myCtrl)
                    Else
                        e.Pane.Close()
                    End If

                End If
            End If


        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Only a closed pane loses its control; a pane that is just hidden keeps it. After removal the
    ''' panel is empty, so the next PaneDisplayed builds a fresh control.
    ''' </summary>
    Private Sub UltraDockManager1_PaneHidden(sender As Object, e As Infragistics.Win.UltraWinDock.PaneHiddenEventArgs) Handles UltraDockManager1.PaneHidden
        'Hier werden die Ctrls vollständig entfernt
        Try


            If e.Pane.Closed Then
                Call CtrlRemove(e.Pane)
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Duplicates the active row. Only a band-0 data row that is not the add row is copied;
    ''' otherwise nothing happens. The new row comes from AddNew on band 0 and is filled column by
    ''' column through the grid cells. The text of its "Dir" cell is then selected, so the user can
    ''' type the new directory straight away.
    ''' </summary>
    Private Sub RowCopy()
        Dim ugr As Infragistics.Win.UltraWinGrid.UltraGridRow
        Dim ugr2 As Infragistics.Win.UltraWinGrid.UltraGridRow
        Dim iBandIndex As Integer = 0

        Try
            ugr = Me.UltraGrid1.ActiveRow

            If ugr Is Nothing Then Exit Sub

            If ugr.Band.Index <> 0 Then Exit Sub
            If ugr.IsDataRow = False Then Exit Sub
            If ugr.IsAddRow = True Then Exit Sub

            'neue Zeile einfügen und Daten der ugr kopieren
            ugr2 = Me.UltraGrid1.DisplayLayout.Bands(0).AddNew()

            'Und Daten zuweisen, Spalte für Spalte kopieren
            'mit cell.value funktioniert interaktives Einfügen auch
            For Each uc As Infragistics.Win.UltraWinGrid.UltraGridColumn In Me.UltraGrid1.DisplayLayout.Bands(0).Columns
                ' Each band-0 column is copied by key, so a column without a settable value makes
                ' the assignment throw and stops the copy at that column, with a message shown.
                ugr2.Cells(uc.Key).Value = ugr.Cells(uc.Key).Value
            Next
            ugr2.Cells("Dir").SelectAll()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    '#Region "Context Button CtrlsOpen/CtrlsClose for Close Buttons in Panes"
    Private Sub CtrlShow(ByVal name As String)
        ' Shows the named dock pane, creating it on first use with a panel named "Panel_" plus the
        ' name and docking it on the right. An existing pane is localized again, shown and
        ' activated. BeginUpdate is always paired with EndUpdate in Finally, even when an
        ' exception is shown.
        Try
            With Me.UltraDockManager1
                .BeginUpdate()
                If .ControlPanes.Exists(name) = True Then
                    Dim pane As Infragistics.Win.UltraWinDock.DockableControlPane = .ControlPanes.Item(name)
                    Call CtrlPaneLocalize(pane)
                    With pane
                        .Show()
                        .Activate()
                    End With
                Else
                    Dim pnlCpnl As New Panel
                    pnlCpnl.Name = String.Concat("Panel_", name)
                    pnlCpnl.Parent = Me
                    Dim pane As Infragistics.Win.UltraWinDock.DockableControlPane = .ControlPanes.Add(name, pnlCpnl)
                    Call CtrlPaneLocalize(pane)
                    pane.Dock(Infragistics.Win.UltraWinDock.DockedSide.Right)
                End If
            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            Me.UltraDockManager1.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Only a key equal to "QuadaVo", ignoring case, gets the find/replace icon and text. TextTab
    ''' always copies the pane's Text. Exceptions are rethrown to the caller's handler.
    ''' </summary>
    Private Sub CtrlPaneLocalize(ByVal pane As Infragistics.Win.UltraWinDock.DockableControlPane)
        Try

            With pane
                If .Key.ToLower = "QuadaVo".ToLower Then
                    .MdiChildIcon = clsGlobal.Rm.GetIcon("ToolFindReplace")
                    .Text = clsGlobal.Rm.GetString("QuadaVo_Text", "Suchen und Ersetzen")
                End If
                .TextTab = .Text
            End With

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Builds the control for a pane key and returns Nothing for any key that does not start with
    ''' QuadaVo. The new QuadaVo control gets the full key as its Name, is stored in _QuadaVo and is
    ''' initialized with the form name, the application and user document directories, the grid and
    ''' the layout-save flag. Exceptions are rethrown to UltraDockManager1_PaneDisplayed.
    ''' </summary>
    Private Function CtrlCreate(ByVal name As String) As Control
        Dim ctrl As Control
        Dim sBefore As String
        Try
            sBefore = ""
            ' The part before the first "_" picks the control type, case-insensitively, so
            ' "QuadaVo_2" picks QuadaVo. The full key still becomes the
            ' control name, which CtrlGet matches.
            If name.IndexOf("_") = -1 Then
                sBefore = name
            Else
                sBefore = name.Split(New Char() {"_"c})(0)
            End If

            ctrl = Nothing

            If sBefore.ToLower = "QuadaVo".ToLower Then
                ctrl = New QuadaVo.QuadaVo
                Me._QuadaVo = ctrl
                With Me._QuadaVo
                    .Name = name
                    .Init(Me.Name, EvteVik.EvteVik.ComDocsAppDir(), EvteVik.EvteVik.ComDocsAppUserDir(), Me.UltraGrid1, clsGlobal.LayoutSave)
                End With
            End If

            Return ctrl

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Looks inside the named pane's panel for a child whose Name equals the key, ignoring case.
    ''' Returns Nothing when the pane, its panel or such a child does not exist. CtrlCreate names
    ''' the control after the full pane key, which is what makes this match.
    ''' </summary>
    Private Function CtrlGet(ByVal name As String) As Control
        Try

            With Me.UltraDockManager1.ControlPanes
                If .Exists(name) = True Then
                    If .Item(name).Control Is Nothing = False Then
                        Dim cpnl As Panel = CType(.Item(name).Control, Panel)
                        For Each ctrl As Control In cpnl.Controls
                            If ctrl.Name.ToLower = name.ToLower Then
                                Return ctrl
                            End If
                        Next
                    End If
                End If
            End With

            Return Nothing

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Each control is copied into an ArrayList before the loop, because removing controls while
    ''' enumerating the live Controls collection would change it during the loop. For each control
    ''' the layout is saved first, while it is still intact, then it is removed and disposed. The
    ''' panel itself stays on the pane.
    ''' </summary>
    Private Sub CtrlRemove(ByVal pane As Infragistics.Win.UltraWinDock.DockableControlPane)
        Try
            If pane.Control Is Nothing = False Then
                Dim cpnl As Panel = CType(pane.Control, Panel)
                For Each ctrl As Control In New System.Collections.ArrayList(cpnl.Controls)
                    Call CtrlLayoutSave(ctrl)
                    cpnl.Controls.Remove(ctrl)
                    ctrl.Dispose()
                Next
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Runs on close for every control pane, so each QuadaVo control saves its layout and is
    ''' disposed. An exception stops the loop and shows a message; FormClosing then goes on and
    ''' disposes the dataset.
    ''' </summary>
    Private Sub CtrlsRemove()
        Try
            For Each pane As Infragistics.Win.UltraWinDock.DockableControlPane In Me.UltraDockManager1.ControlPanes
                Call CtrlRemove(pane)
            Next

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' ctrl is typed as Object, so SaveLayout is called late-bound. For a QuadaVo control the
    ''' layout is saved and _QuadaVo is cleared; other types are ignored.
    ''' </summary>
    Private Sub CtrlLayoutSave(ByVal ctrl As Object)
        Try
            If ctrl Is Nothing = False Then
                If TypeOf ctrl Is QuadaVo.QuadaVo Then
                    Call ctrl.SaveLayout()

                    Me._QuadaVo = Nothing
                End If
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Fills the pane's panel with the control and, for a QuadaVo control, restores its saved
    ''' layout; both calls are late-bound because ctrl is an Object.
    ''' </summary>
    Private Sub CtrlLayoutLoad(ByVal ctrl As Object)
        Try
            'Mit load oder create werden die Ctrls vollständig initialisiert und gebunden 
            ctrl.Dock = DockStyle.Fill

            If ctrl Is Nothing = False Then
                If TypeOf ctrl Is QuadaVo.QuadaVo Then
                    Call ctrl.LoadLayout()
                End If
            End If


        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Finds the named control through CtrlGet and updates it; a missing control is ignored, and
    ''' exceptions go to the caller's handler.
    ''' </summary>
    Private Sub CtrlUpdateByName(ByVal name As String)
        Try
            Dim ctrl As Control = Nothing

            ctrl = Me.CtrlGet(name)
            If ctrl Is Nothing Then Exit Sub
            Call Me.CtrlUpdate(ctrl)

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Passes the captured selection text to a QuadaVo control as its find condition; other control
    ''' types are left unchanged.
    ''' </summary>
    Private Sub CtrlUpdate(ByVal ctrl As Control)
        Try
            If TypeOf ctrl Is QuadaVo.QuadaVo Then
                CType(ctrl, QuadaVo.QuadaVo).SetFindConditions(Me._SelText)
            End If

        Catch ex As Exception
            Throw
        End Try
    End Sub
    '#End Region

#End Region

End Class
