' Handles the form's shutdown and first display. On closing, the form calls DvrrStop, requests
' cancellation of the pending task and stops the SAP timer. It then clears its file lock entries
' and stores the filter state and selected ribbon tab as user settings. It writes the row filter
' dataset and, when allowed, the dock, toolbar and grid layouts to XML, then removes controls and
' releases data objects. On showing, it refreshes the status text and region size before calling
' DvrrStart, the counterpart of the DvrrStop call at closing. Errors in either handler are shown
' in a critical message box.
Partial Public Class frmData
    Inherits System.Windows.Forms.Form
    Implements PluginIface.IFrmData

#Region "SaveLoad"
    Private Sub frmData_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            DvrrStop()

            'sap api
            If _objTask IsNot Nothing Then
                ' Cancellation is requested before anything is saved, so the task is signalled at
                ' the start of shutdown.
                _objTask.Cts.Cancel()
            End If
            If _SapTimerInterval > 0 Then TimerSap.[Stop]()

            'file lock
            If _objDataEdit IsNot Nothing Then
                ' Both lock entries are cleared only when an edit object exists; without one there
                ' is nothing to release.
                _objDataEdit.FileLockClearUser()
                _objDataEdit.FileLockProcessIdClearUser()
            End If

            ' save settings
            clsGlobal.StU(Me.Name & ".ActiveFilename") = FilenameGet()

            ' Each setting key is the form name plus the field name, e.g. "frmData._strFilterRowR"
            ' for a form named frmData. The R, F and C groups are stored side by side. The C group
            ' also keeps visibility, wildcard mode, text and column list, followed by the
            ' pre-filter values.
            clsGlobal.StU(Me.Name & "._strFilterRowR") = _strFilterRowR
            clsGlobal.StU(Me.Name & "._strFilterSqlR") = _strFilterSqlR
            clsGlobal.StU(Me.Name & "._dicFilterParR") = _dicFilterParR
            clsGlobal.StU(Me.Name & "._bolFilterOnR") = _bolFilterOnR

            clsGlobal.StU(Me.Name & "._strFilterRowF") = _strFilterRowF
            clsGlobal.StU(Me.Name & "._strFilterSqlF") = _strFilterSqlF
            clsGlobal.StU(Me.Name & "._dicFilterParF") = _dicFilterParF
            clsGlobal.StU(Me.Name & "._bolFilterOnF") = _bolFilterOnF
            clsGlobal.StU(Me.Name & "._strFilterKeyF") = _strFilterKeyF

            clsGlobal.StU(Me.Name & "._bolFilterVisibleC") = _bolFilterVisibleC
            clsGlobal.StU(Me.Name & "._intFilterWildcardModeC") = _intFilterWildcardModeC
            clsGlobal.StU(Me.Name & "._intFilterModeC") = _intFilterModeC
            clsGlobal.StU(Me.Name & "._strFilterTextC") = _strFilterTextC
            clsGlobal.StU(Me.Name & "._lstFilterColumnsC") = _lstFilterColumnsC
            clsGlobal.StU(Me.Name & "._strFilterRowC") = _strFilterRowC
            clsGlobal.StU(Me.Name & "._strFilterSqlC") = _strFilterSqlC
            clsGlobal.StU(Me.Name & "._dicFilterParC") = _dicFilterParC
            clsGlobal.StU(Me.Name & "._bolFilterOnC") = _bolFilterOnC
            clsGlobal.StU(Me.Name & "._PreFilterMode") = _PreFilterMode
            clsGlobal.StU(Me.Name & "._PreFilterXDaysAgo") = _PreFilterXDaysAgo
            clsGlobal.StU(Me.Name & "._PreFilterLastX") = _PreFilterLastX
            clsGlobal.StU(Me.Name & "._PreFilterFirtsX") = _PreFilterFirtsX

            'tab
            clsGlobal.StU(Me.Name & ".UltraDockManager1.Ribbon.SelectedTab") = MelneNor.UTbsMng.GetRibbonSelectedTab(UltraToolbarsManager1)

            'save filter
            Dim myFileEntry As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), Me.Name & "_RowFilter.xml")
            ' The row filter is written on every close, independent of the layout flags below.
            _DsRowFilter.WriteXml(myFileEntry)

            ' Layouts are saved only when no removal is pending and saving is enabled; otherwise
            ' existing layout files are left as they are.
            If Not clsGlobal.bolLayoutRemove AndAlso clsGlobal.LayoutSave Then
                'save dock, toolbar and grid layout
                Dim myFilenameDockLayout As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, "UltraDockManager1"))
                UltraDockManager1.SaveAsXML(myFilenameDockLayout)

                Dim myFileToolbar As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, "UltraToolbarsManager1"))
                UltraToolbarsManager1.SaveAsXml(myFileToolbar, True)

                Dim myFileGrid As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, UltraGrid1.Name))
                UltraGrid1.DisplayLayout.SaveAsXml(myFileGrid)

                ' The filter row height is stored as a separate setting next to the grid layout
                ' file.
                clsGlobal.StU(Me.Name & ".UltraGrid1.RowHeight") = UltraGrid1.DisplayLayout.Rows.FilterRow.Height
            End If

            CtrlsRemove()

            ' Each data object is disposed only if it was created. _objCamData is only set to
            ' Nothing.
            If _objDs IsNot Nothing Then _objDs.Dispose()
            If _objDa IsNot Nothing Then _objDa.Dispose()
            If _objDaData IsNot Nothing Then _objDaData.Dispose()
            If _objDaElec IsNot Nothing Then _objDaElec.Dispose()
            If _objDaExtr IsNot Nothing Then _objDaExtr.Dispose()
            If _objDaNest IsNot Nothing Then _objDaNest.Dispose()
            _objCamData = Nothing

        Catch ex As Exception
            ' An exception skips every remaining step. The form still closes, because e.Cancel is
            ' never set.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "Load Files, Polylines,..."

    Private Sub frmData_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            StatusStripText()
            If _CtlData IsNot Nothing Then _CtlData.UgRegionSize()
            DvrrStart()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

End Class
