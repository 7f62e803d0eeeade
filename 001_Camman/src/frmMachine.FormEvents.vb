' Runs the machine form's lifecycle, toolbar commands and grid row events. Loading creates the
' provider factory and dataset, sets up the dock manager, toolbars, status strip and grid, then
' localizes and loads data. Closing saves data, can write the layouts to per-user XML files, then
' removes controls and disposes the dataset. Toolbar clicks are routed by tool key. A delete is
' screened in BeforePerformAction, which deselects machines still referenced in NCDATA;
' BeforeRowsDeleted then stores a visible index that AfterRowsDeleted uses to pick the next active
' row.
Imports System.Data.Common
Imports System.Text
Imports MelneNor
Imports Camman.clsGlobal
Imports MelneNor.UCtl
Imports MelneNor.UDockMng
Imports MelneNor.UGrid
Imports MelneNor.UTbsMng
Imports MelneNor.MyMsgBox
Imports BrariTro.clsDbPf
Imports EvteVik.EvteVik
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars

Partial Public Class frmMachine
    Inherits System.Windows.Forms.Form

#Region "Form"
    ''' <summary>
    ''' Every step shares one Try, so an exception is only shown and the close still goes ahead,
    ''' because e.Cancel is never set.
    ''' </summary>
    Private Sub frmMachine_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            DataSave()
            ' Layout files are written only when bolLayoutRemove is False and LayoutSave is True;
            ' otherwise data is still saved and the cleanup still runs.
            If Not bolLayoutRemove AndAlso LayoutSave Then
                Dim strFilePath As String
                ' Each file goes to ComDocsAppUserDir as "<form Name>_<control>.xml"; with a form
                ' Name of frmMachine the grid layout lands in frmMachine_UltraGrid1.xml.
                strFilePath = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}.xml", Name, "UltraDockManager1"))
                UltraDockManager1.SaveAsXML(strFilePath)
                strFilePath = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}.xml", Name, "UltraToolbarsManager1"))
                UltraToolbarsManager1.SaveAsXml(strFilePath, True)
                strFilePath = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}.xml", Name, UltraGrid1.Name))
                UltraGrid1.DisplayLayout.SaveAsXml(strFilePath)
                ' The filter row height is not part of the grid XML, so it is kept separately in
                ' StU under "<form Name>.UltraGrid1.RowHeight".
                StU(Name & ".UltraGrid1.RowHeight") = UltraGrid1.DisplayLayout.Rows.FilterRow.Height
            End If

            CtrlsRemove()
            ' The dataset is disposed last, after the save and control removal that run before it.
            _objDs.Dispose()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub frmMachine_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            WindowState = FormWindowState.Maximized
            UltraGrid1.Text = ""
            Icon = Rm.GetIcon("ToolMachine")
            ' The provider factory and the dataset are created before the init routines and
            ' DataLoad that run after them; an exception anywhere skips all remaining steps.
            ProviderFactoryInit()
            _objDs = New JalleLia.DsNcData

            UltraDockManagerInit()
            UltraTbsMngInit()
            StatusStripInit()
            UltraGridInit()

            FormLocalize()
            ' Data is loaded only after the grid has been initialized and the form localized.
            DataLoad()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "UltraToolbarsManager"
    Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            ' Tools without a key do nothing. Otherwise exactly one branch runs, matched on the
            ' key.
            If e.Tool.Key = "" Then Exit Sub

            If e.Tool.Key = "ToolCustomize" Then
                'Anpassen-Dialog aufrufen
                UltraToolbarsManager1.Customize()
            ElseIf e.Tool.Key = "ToolTableView" Then                            'Tabellenansicht ==========================
                ' The state button's new Checked state picks the mode: checked switches the grid
                ' to table layout, unchecked to detail layout.
                If CType(e.Tool, StateButtonTool).Checked Then
                    ToggleLayout(UltraGrid1, 4, UGrid.enumGridLayoutMode.Table)
                Else
                    ToggleLayout(UltraGrid1, 4, UGrid.enumGridLayoutMode.Detail)
                End If
            ElseIf e.Tool.Key = "ToolOpen" Then                                 'Neu laden - aktualisieren ===============
                DataLoad()
            ElseIf e.Tool.Key = "ToolSave" Then                                 'Datenbank Update ========================
                DataSave()
            ElseIf e.Tool.Key = "ToolRefresh" Then                              'Aktualisieren ===========================
                DataRefresh()
            ElseIf e.Tool.Key = "ToolRowCopy" Then                              ' Datensatz kopieren ====================
                RowCopy()
            ElseIf e.Tool.Key = "ToolRowsCopy" Then                              ' Datensaetze kopieren =================
                RowsCopy()
            ElseIf e.Tool.Key = "ToolImportReg" Then                            'Registry importieren ====================
                DataImportReg()
            ElseIf e.Tool.Key = "ToolImport" Then                               'Aus Gic-Datei importieren ===============
                DataImport()
            ElseIf e.Tool.Key = "ToolExport" Then                               'Exportieren =============================
                DataExport()
            ElseIf e.Tool.Key = "ToolDataCheck" Then
                DataCheck()
            ElseIf e.Tool.Key = "ToolFilterOff" Then                            'Filter ausschalten ======================
                ClearAllFilters(UltraGrid1)
                AfterClearAllFilters(UltraGrid1)
                StatusStripText()
            ElseIf e.Tool.Key = "ToolSortOff" Then                            'Sortierung ausschalten ==================
                ClearAllSortedColumns(UltraGrid1)
                StatusStripText()
            ElseIf e.Tool.Key = "ToolFindReplace" Then                          'Suchen und Ersetzen =====================
                ' The grid's selected text is captured before the QuadaVo panel is shown and
                ' refreshed, so the panel can start from it.
                _SelText = SelText(UltraGrid1)
                CtrlShow("QuadaVo")
                CtrlUpdateByName("QuadaVo")
            ElseIf e.Tool.Key = "ToolClose" Then                                'X-Form schliessen =======================
                Close()
            ElseIf e.Tool.Key = "ToolPropertyColumns" Then                      'Eingabefelder oberes Grid ===============
                ShowPropertyColumns(UltraGrid1, UGrid.enumGridLayoutMode.Detail, _BandIndex)
            ElseIf e.Tool.Key = "ToolPropertyGrid" Then                         'PropertyGrid ============================
                ShowPropertyGrid(UltraGrid1, UGrid.enumGridLayoutMode.Detail, False, -1, StU, LayoutSave)
            ElseIf e.Tool.Key = "ToolPluginProps" Then                          'Plugin-Eigenschaften ================================
                PluginProps()
            ElseIf e.Tool.Key.StartsWith("ToolRowColResize") Then               'Zeile und Spalte in die Breite anpassen =
                Dim Index As Integer
                Index = GetRowColResize(CType(sender, UltraToolbarsManager), Rm)
                RowColResize(UltraGrid1, Index)
                ' Only this branch calls StateButtonPopupMenuDropDown on the clicked tool; the
                ' menu branch below resizes the same way without it.
                StateButtonPopupMenuDropDown(e.Tool)
            ElseIf e.Tool.Key = "MenuRowColResize" Then                         'Zeile und Spalte in die Breite anpassen =
                Dim Index As Integer
                Index = GetRowColResize(CType(sender, UltraToolbarsManager), Rm)
                RowColResize(UltraGrid1, Index)
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "UltraGrid1"
    ''' <summary>
    ''' Row activation and selection changes share the same body: restyle the active row with StA
    ''' and refresh the status text.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.AfterRowActivate
        Try
            ChangeActiveRowAppearance(CType(sender, UltraGrid), StA)
            StatusStripText()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_AfterRowsDeleted(ByVal sender As Object, ByVal e As EventArgs) Handles UltraGrid1.AfterRowsDeleted
        Try
            With UltraGrid1
                ' The index comes from BeforeRowsDeleted and points at the row just above the
                ' deleted block.
                .ActiveRow = .Rows.GetRowAtVisibleIndex(_RowVisibleIndexAfterRowsDeleted)
            End With
            ' Reset to 0 so a later delete that skips BeforeRowsDeleted does not reuse a stale
            ' index.
            _RowVisibleIndexAfterRowsDeleted = 0
            StatusStripText()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_AfterSelectChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles UltraGrid1.AfterSelectChange
        Try
            ChangeActiveRowAppearance(CType(sender, UltraGrid), StA)
            StatusStripText()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Vor dem Löschen von Maschinen wird geprüft, ob der Maschinenname in NcData bestehen. Besteht der Maschinename in der Tabelle NcData, wird das Löschen von der Maschine abgelehnt.
    ''' </summary>
    Private Sub UltraGrid1_BeforePerformAction(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeUltraGridPerformActionEventArgs) Handles UltraGrid1.BeforePerformAction
        Try
            ' Only delete actions are checked, and only when the first selected row belongs to
            ' band 0.
            If e.UltraGridAction = UltraGridAction.DeleteRows Then
                Dim ugd As UltraWinGrid.UltraGrid
                ugd = CType(sender, UltraWinGrid.UltraGrid)
                Dim sb As New StringBuilder
                If ugd.Selected.Rows.Count > 0 AndAlso ugd.Selected.Rows(0).Band.Index = 0 Then
                    ' Connection erstellen
                    Dim cn As DbConnection
                    ' One connection is opened for all selected rows and is disposed in the
                    ' Finally block even if a query throws.
                    cn = _dbDc.Pf.CreateConnection
                    Try
                        cn.ConnectionString = _dbDc.CnnStr
                        If cn.State = ConnectionState.Closed Then cn.Open()
                        ' For each selected row, the machine's cell text is counted in NCDATA
                        ' through a parameter instead of being concatenated into the SQL.
                        Dim en = ugd.Selected.Rows.GetEnumerator
                        While en.MoveNext
                            Dim r As UltraWinGrid.UltraGridRow
                            Dim cmd As DbCommand
                            Dim value As Integer
                            r = CType(en.Current, UltraWinGrid.UltraGridRow)
                            Dim MachineValue As String = r.Cells("Machine").Text
                            cmd = _dbDc.Pf.CreateCommand
                            Try
                                With cmd
                                    .Connection = cn
                                    .CommandText = "SELECT COUNT(*) FROM NCDATA WHERE Machine = @Machine"
                                    .Parameters.Add(CreateParameter(_dbDc.Pf, "@Machine", DbType.String, 100, MachineValue))
                                    CommandFix(cmd)
                                    value = CInt(cmd.ExecuteScalar)
                                End With
                            Finally
                                cmd.Dispose()
                            End Try
                            If value > 0 Then
                                ' Maschine darf nicht gelöscht werden, weil die Tabelle NCDATA in Beziehung stehende Datensätze enthält
                                r.Selected = False
                                sb.AppendLine(String.Format("{0} ({1})", MachineValue, value))
                            End If
                        End While
                        If cn.State = ConnectionState.Open Then cn.Close()
                    Finally
                        cn.Dispose()
                    End Try
                    ' All blocked machines are listed in a single message after the loop, and the
                    ' delete of the rest goes ahead.
                    If sb.Length > 0 Then
                        MyMsgBox.Show(Rm.GetString("Msg_MachineDeleteRelations", "Folgende Maschinen können nicht gelöscht werden, da die Tabelle NcData in Beziehung stehende Datensätze enthält:" & vbCrLf & vbCrLf & sb.ToString), MsgBoxStyle.Information, Rm.GetString("Msg_Info", "Information"))
                    End If
                End If
            End If

        Catch ex As Exception
            ' Any failure while checking cancels the whole delete, so no row is removed without
            ' having been checked.
            If e.UltraGridAction = UltraGridAction.DeleteRows Then e.Cancel = True
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_BeforeRowsDeleted(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeRowsDeletedEventArgs) Handles UltraGrid1.BeforeRowsDeleted
        Try
            ' DataUpdate runs before the rows are removed.
            DataUpdate()
            Dim RowsCount As Integer
            RowsCount = UltraGrid1.Rows.Count
            ' Finds the smallest visible index among the selected rows, starting from Rows.Count
            ' as the upper bound.
            For Each r As UltraWinGrid.UltraGridRow In UltraGrid1.Selected.Rows
                If r.VisibleIndex < RowsCount Then RowsCount = r.VisibleIndex
            Next
            ' Steps back one row. Deleting visible rows 5 and 7 stores 4; deleting row 0 gives -1,
            ' which is clamped to 0.
            RowsCount -= 1
            If RowsCount < 0 Then RowsCount = 0
            _RowVisibleIndexAfterRowsDeleted = RowsCount

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

End Class
