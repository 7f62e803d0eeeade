' Handles every click on the form's toolbar and runs the matching command, chosen by the tool's
' key. Before dispatch, the two filter-cell tools get a preparatory call and the current grid row
' is pushed with UpdateDataRow. Keys in the first list must pass a DataUpdate, and keys in the
' second list are refused when DemoLocked returns True. While the command runs, _IsToolClick is
' True and the wait cursor is shown. Both are reset in Finally, so they are also reset after an
' early Return or an exception. Under Option Compare Text the key comparisons made with = ignore
' case.
Option Compare Text

Imports Infragistics.Win.UltraWinGrid
Imports MelneNor

Partial Public Class frmData
    Inherits System.Windows.Forms.Form
    Implements PluginIface.IFrmData


    Private Sub UltraToolbarsManager1_ToolClick(sender As Object, e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) _
      Handles UltraToolbarsManager1.ToolClick
        Try
            ' Set before any work and cleared only in Finally, so the cursor is restored on every
            ' exit path.
            UseWaitCursor = True

            ' Both filter-cell keys run FastFilterDoubleClickCell_Before ahead of UpdateDataRow,
            ' so it sees the grid as it was at the click. Their real action comes later in the
            ' dispatch.
            If e.Tool.Key = "ToolFilterCell" Then
                FastFilterDoubleClickCell_Before()
            ElseIf e.Tool.Key = "ToolFilterCellDlg" Then
                FastFilterDoubleClickCell_Before()
            End If
            ' Runs for every key, including an empty one, and before either guard list is checked.
            UpdateDataRow()

            ' The same variable holds two semicolon-separated key lists in turn: keys that require
            ' a successful save, then keys blocked in demo mode.
            Dim s As String = ""

            s = "ToolDnc;ToolProgramCall;ToolFigInsert;ToolFileImport;ToolRowAdd;ToolRowCopy;" &
                "ToolRowsSelAll;ToolRowRefresh;ToolRowsRefresh;ToolRecyclebin;" &
                "ToolReport;ToolRowFilter;ToolFilterOverColumns;ToolFilter;ToolPreFilter;" &
                "ToolSortOff;ToolFindReplace;ToolClose;ToolProperty;ToolReset;ToolSaveLayout;" &
                "ToolfrmDataElc;ToolfrmDataElcPrt;ToolfrmDataElcPrtFam;ToolfrmDataElcExp;" &
                "ToolNstAsm;ToolNstAsmSel;ToolNstOrd;ToolNstOrdSel;ToolNstPrt;ToolNstPrtSel;ToolNstRel;ToolNstStatus;" &
                "ToolNstOrdUpt;ToolNstAsmUpt;ToolNstPrgUpt;" &
                "ToolExport;ToolImport;" &
                "PluginDll;PluginExe;" &
                "ToolMultiProgramCallFilenamesUpdateRows;ToolImportFilesToDirs"
            ' AndAlso makes DataUpdate run only for keys in the list. A result of -1 cancels the
            ' command. The Return still passes through Finally, which restores the cursor.
            If MelneNor.Text.StrContainsVal(e.Tool.Key, s) AndAlso DataUpdate() = -1 Then Return

            ' Several keys, for example ToolProgramCall, appear in both lists, so they are saved
            ' first and then checked against DemoLocked.
            s = "ToolProgramCall;ToolFigInsert;ToolFileImport;ToolRowAdd;ToolRowCopy;" &
                "ToolExport;ToolImport;" &
                "PluginDll;PluginExe;" &
                "ToolImportFilesToDirs"
            If MelneNor.Text.StrContainsVal(e.Tool.Key, s) AndAlso DemoLocked() Then Return

            ' Set only after both guards have passed, and stays True for the whole dispatch.
            _IsToolClick = True

            ' An empty key matches here and does nothing.
            If e.Tool.Key = "" Then
            ElseIf e.Tool.Key = "ToolCustomize" Then
                UltraToolbarsManager1.Customize()

            ElseIf e.Tool.Key = "ToolEdit" Then
                DataReadOnlyToggle(sender, e)

            ElseIf e.Tool.Key = "ToolSave" Then
                DataUpdate()

            ElseIf e.Tool.Key = "ToolFilterCell" Then
                FastFilterDoubleClickCellTool(False)

            ElseIf e.Tool.Key = "ToolFilterCellDlg" Then
                FastFilterDoubleClickCellTool(True)

            ElseIf e.Tool.Key = "ToolRowFilterClear" Then
                ' The fast filter is cleared first and the data is reloaded afterwards, so the
                ' grid shows the unfiltered rows.
                FastFilterClear()
                DataLoad()

            ElseIf e.Tool.Key = "ToolRowFilter" Then
                CtrlShow("CtlRowFilter")

            ElseIf e.Tool.Key = "ToolFilterOverColumns" Then
                CtlFilterOverColumnsShow()

            ElseIf e.Tool.Key = "ToolFilter" Then
                CtrlShow("PrilaTix")

            ElseIf e.Tool.Key = "ToolPreFilter" Then
                PreFilterDlgShow()

            ElseIf e.Tool.Key = "ToolSortOff" Then
                ' Removes sorting from band 0 only. No reload happens, so the rows keep their
                ' current order until the next load.
                UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Clear()

            ElseIf e.Tool.Key = "ToolFindReplace" Then
                ' The grid's selected text is captured before the find/replace control is shown
                ' and updated.
                _SelText = UGrid.SelText(UltraGrid1)
                CtrlShow("QuadaVo")
                CtrlUpdateByName("QuadaVo")

            ElseIf e.Tool.Key = "ToolPropertyColumns" Then
                UGrid.ShowPropertyColumns(UltraGrid1, UGrid.enumGridLayoutMode.Table, 0)

            ElseIf e.Tool.Key = "ToolPropertyGrid" Then

                UGrid.ShowPropertyGrid(UltraGrid1, UGrid.enumGridLayoutMode.Table, False, -1, clsGlobal.StU, clsGlobal.LayoutSave)

            ElseIf e.Tool.Key = "ToolResetLayout" Then
                ResetLayout(True)

            ElseIf e.Tool.Key = "ToolResetLayoutUg" Then
                ResetLayoutUg()

            ElseIf e.Tool.Key = "ToolSaveLayoutUg" Then
                SaveLayoutUg()

            ElseIf e.Tool.Key = "ToolPropertyColumnsDetail" Then
                ' The detail-grid commands act on _CtlData.UltraGrid1. When _CtlData is Nothing,
                ' each of them does nothing.
                If _CtlData IsNot Nothing Then
                    UGrid.ShowPropertyColumns(_CtlData.UltraGrid1, UGrid.enumGridLayoutMode.Detail, 0)
                End If

            ElseIf e.Tool.Key = "ToolPropertyGridDetail" Then
                If _CtlData IsNot Nothing Then
                    UGrid.ShowPropertyGrid(_CtlData.UltraGrid1, UGrid.enumGridLayoutMode.Detail, False, -1, clsGlobal.StU, clsGlobal.LayoutSave)
                End If

            ElseIf e.Tool.Key = "ToolResetLayoutUgDetail" Then
                If _CtlData IsNot Nothing Then
                    ResetLayoutUgDetail()
                End If

            ElseIf e.Tool.Key = "ToolSaveLayoutUgDetail" Then
                If _CtlData IsNot Nothing Then
                    SaveLayoutUgDetail()
                End If

            ElseIf e.Tool.Key = "ToolRowAdd" Then

                ' When SqlSelectVisibleColumns returns True, the current row is reloaded before
                ' the dialog opens. Using disposes the dialog on every path. Only an OK result
                ' refreshes the rows with InitializeRow fired.
                If SqlSelectVisibleColumns() Then DataRowRefresh2()
                Using frmDataRowAdd As New dlgDataAdd(Me, dlgDataAdd.enumDataMode.Add)
                    If frmDataRowAdd.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                        UltraGrid1.Rows.Refresh(RefreshRow.FireInitializeRow)
                    End If
                End Using

            ElseIf e.Tool.Key = "ToolRowCopy" Then

                ' Same sequence as ToolRowAdd, with the dialog opened in Copy mode instead of Add.
                If SqlSelectVisibleColumns() Then DataRowRefresh2()
                Using frmDataRowCopy As New dlgDataAdd(Me, dlgDataAdd.enumDataMode.Copy)
                    If frmDataRowCopy.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                        UltraGrid1.Rows.Refresh(RefreshRow.FireInitializeRow)
                    End If
                End Using

            ElseIf e.Tool.Key = "ToolRowRefresh" Then
                DataRowRefresh2()

            ElseIf e.Tool.Key = "ToolRowsRefresh" Then
                DataRowsRefresh()

            ElseIf e.Tool.Key = "ToolProgramCall" Then
                PrgCall("", "", False, Nothing)

            ElseIf e.Tool.Key = "ToolFigInsert" Then
                clsPeps.FigInsert(_objCamData, "")

            ElseIf e.Tool.Key = "ToolFileImport" Then
                clsPeps.FileImport(_objCamData, "")

            ElseIf e.Tool.Key = "ToolRowsSelAll" Then
                UGrid.SelectAll(UltraGrid1)

            ElseIf e.Tool.Key = "ToolExportFilesToDirNc" Then
                ExportFilesToDirNc()

            ElseIf e.Tool.Key = "ToolExportFilesToDir" Then
                ExportFilesToDir()
            ElseIf e.Tool.Key = "ToolExportToZip" Then
                ExportToZip()

            ElseIf e.Tool.Key = "ToolImportFromZip" Then
                ImportFromZip(False)

            ElseIf e.Tool.Key = "ToolExportToDb" Then
                ExportToDb()

            ElseIf e.Tool.Key = "ToolImportFromDb" Then
                ImportFromDb()

            ElseIf e.Tool.Key = "ToolDeleteFromDb" Then
                ' The delete is bracketed by LoadDataRowsClear before and LoadDataRows(Me) after.
                ' The Nst update commands below use the same pattern.
                clsGlobal.LoadDataRowsClear()
                DeleteFromDb()
                clsGlobal.LoadDataRows(Me)

            ElseIf e.Tool.Key = "ToolRecyclebin" Then
                ' The recycle bin reuses the zip import with True, where ToolImportFromZip passes
                ' False.
                ImportFromZip(True)

            ElseIf e.Tool.Key = "ToolImportFiles" Then
                ImportFiles()

            ElseIf e.Tool.Key = "ToolImportSelFilesToRow" Then
                ImportSelFilesToRow()

            ElseIf e.Tool.Key = "ToolMultiProgramCallFilenamesUpdateRows" Then
                MultiProgramCallFilenamesUpdateRows()

            ElseIf e.Tool.Key = "ToolImportFilesToDirs" Then
                ImportFilesToDirs()

            ElseIf e.Tool.Key = "ToolReport" Then
                Report()

            ElseIf e.Tool.Key = "ToolFiles" Then
                CtrlShow("CtlFiles")
                CtrlUpdateByName("CtlFiles")

            ElseIf e.Tool.Key = "ToolCamCadLog" Then
                CamCadLogShow()
                CamCadLogUpdate("", "", False)

            ElseIf e.Tool.Key = "ToolWebBrowser" Then
                CtrlShow("WebBrowser")
                CtrlUpdateByName("WebBrowser")

            ElseIf e.Tool.Key = "ToolDetailView" Then
                CtrlShow("CtlData")
                CtrlUpdateByName("CtlData")

            ElseIf e.Tool.Key = "ToolMemoView" Then
                CtrlShow("TbMemo")
                CtrlUpdateByName("TbMemo")

            ElseIf e.Tool.Key = "ToolDnc" Then
                CtrlShow("CtlDnc")
                CtrlUpdateByName("CtlDnc")

            ElseIf e.Tool.Key = "ToolClose" Then
                ' Closes the form returned by ParentForm rather than calling Close on this form.
                ParentForm.Close()

            ElseIf e.Tool.Key = "ToolfrmDataElcAll" Then
                ' Both electrode filter strings are reset to empty in every mode. For example,
                ' choosing Prt while _objCamData is Nothing leaves no part number from an earlier
                ' selection in effect.
                _dataElcMode = EnumDataElcMode.All
                _strElcPartnumber = ""
                _strElcElecFamily = ""
                DataLoad()

            ElseIf e.Tool.Key = "ToolfrmDataElcPrt" Then
                _dataElcMode = EnumDataElcMode.Prt
                _strElcPartnumber = ""
                _strElcElecFamily = ""
                ' The part number is taken from the current record only when one exists, and
                ' DataLoad then reloads with the new mode.
                If _objCamData IsNot Nothing Then _strElcPartnumber = _objCamData.GetValStr("Partnumber")
                DataLoad()

            ElseIf e.Tool.Key = "ToolfrmDataElcPrtFam" Then
                _dataElcMode = EnumDataElcMode.Fam
                _strElcPartnumber = ""
                _strElcElecFamily = ""
                If _objCamData IsNot Nothing Then
                    _strElcPartnumber = _objCamData.GetValStr("Partnumber")
                    ' Family mode takes both the part number and the family from the current
                    ' record.
                    _strElcElecFamily = _objCamData.GetValStr("ElecFamily")
                End If
                DataLoad()

            ElseIf e.Tool.Key = "ToolfrmDataElcExp" Then
                ' A new clsElectrode is built on each click from _dbDc and run over the whole main
                ' grid.
                Dim objElectrode As New clsElectrode(_dbDc)
                objElectrode.ElectrodeRun(UltraGrid1)

            ElseIf e.Tool.Key = "ToolNstAsm" Then
                CtrlShow("CtlNstAsm")
                CtrlUpdateByName("CtlNstAsm")

            ElseIf e.Tool.Key = "ToolNstAsmSel" Then
                NstAsmSelShow()

            ElseIf e.Tool.Key = "ToolNstAsmUpt" Then
                If _objCamData IsNot Nothing Then
                    clsGlobal.LoadDataRowsClear()
                    ' Updates using the current record's Filename and NcDataType with the
                    ' connection string of _dbDc. Without a current record nothing happens.
                    clsNst.NstAsmUpdate(_pf, _dbDc.CnnStr, _objCamData.Filename, _objCamData.NcDataType)
                    clsGlobal.LoadDataRows(Me)
                End If

            ElseIf e.Tool.Key = "ToolNstOrd" Then
                CtrlShow("CtlNstOrd")
                CtrlUpdateByName("CtlNstOrd")

            ElseIf e.Tool.Key = "ToolNstOrdSel" Then
                NstOrdSelShow()

            ElseIf e.Tool.Key = "ToolNstOrdUpt" Then
                If _objCamData IsNot Nothing Then
                    clsGlobal.LoadDataRowsClear()
                    clsNst.NstOrdUpdate(_pf, _dbDc.CnnStr, _objCamData.Filename, _objCamData.NcDataType)
                    clsGlobal.LoadDataRows(Me)
                End If

            ElseIf e.Tool.Key = "ToolNstPrgUpt" Then
                If _objCamData IsNot Nothing Then
                    clsGlobal.LoadDataRowsClear()
                    clsNst.NstPrgUpdate(_pf, _dbDc.CnnStr, _objCamData.Filename, _objCamData.NcDataType)
                    clsGlobal.LoadDataRows(Me)
                End If

            ElseIf e.Tool.Key = "ToolNstPrt" Then
                CtrlShow("CtlNstPrt")
                CtrlUpdateByName("CtlNstPrt")

            ElseIf e.Tool.Key = "ToolNstPrtSel" Then
                NstPrtSelShow()

            ElseIf e.Tool.Key = "ToolNstRel" Then
                CtrlShow("CtlNstRel")
                CtrlUpdateByName("CtlNstRel")

            ElseIf e.Tool.Key = "ToolNstStatus" Then
                ' The status command also needs a current record. Inside the
                ' LoadDataRowsClear/LoadDataRows bracket, the row is first refreshed when
                ' SqlSelectVisibleColumns returns True, and the whole record is then passed with
                ' this form.
                If _objCamData IsNot Nothing Then
                    clsGlobal.LoadDataRowsClear()
                    If SqlSelectVisibleColumns() Then
                        DataRowRefresh2()
                    End If
                    clsNst.NstStatus(Me, _pf, _dbDc.CnnStr, _objCamData)
                    clsGlobal.LoadDataRows(Me)
                End If

            ElseIf e.Tool.Key.StartsWith("ToolRowColResize") Then
                Dim res As Integer = UTbsMng.GetRowColResize(CType(sender, Infragistics.Win.UltraWinToolbars.UltraToolbarsManager), clsGlobal.Rm)
                UGrid.RowColResize(UltraGrid1, res)
                UTbsMng.StateButtonPopupMenuDropDown(e.Tool)

            ElseIf e.Tool.Key = "MenuRowColResize" Then
                ' Same resize as the prefixed tools but without the popup-menu call.
                Dim res As Integer = UTbsMng.GetRowColResize(CType(sender, Infragistics.Win.UltraWinToolbars.UltraToolbarsManager), clsGlobal.Rm)
                UGrid.RowColResize(UltraGrid1, res)

            ElseIf e.Tool.Key.StartsWith("PluginCtl") Then
                ' For plugin controls the tool key itself is used as the control name.
                CtrlShow(e.Tool.Key)
                CtrlUpdateByName(e.Tool.Key)

            ElseIf e.Tool.Key.StartsWith("PluginDll") Then
                ' Plugin keys are matched by prefix, and the full key and this form's Name are
                ' passed on.
                PluginDllRun(e.Tool.Key, Name)

            ElseIf e.Tool.Key.StartsWith("PluginExe") Then
                PluginExeRun(e.Tool.Key, Name, "")

            Else
                ' Any key not handled above is shown in a message box.
                MsgBox(e.Tool.Key)
            End If

        Catch ex As Exception
            ' Exceptions from any command are shown and not rethrown, and Finally still resets the
            ' state.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)

        Finally
            _IsToolClick = False
            UseWaitCursor = False
        End Try
    End Sub

End Class
