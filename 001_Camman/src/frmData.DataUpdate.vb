' Saves edits of the current NC data row back to the database and switches the form between
' read-only and edit state. In the edit cycle, DataReadOnlyOff first checks that the row still
' exists and takes its file lock. DataReadOnlyOn then calls DataUpdate, which uses DataUpdate2 to
' stamp and validate the row through DataUpdateCheck, list errors through DataUpdateErrors, ask
' the user according to the save mode, and write through DataUpdateToDb inside one transaction.
' All of these share the "NCDATA" table in _objDs, the binding manager's current row and the edit,
' save and last-edit settings that SettingUpdate loads. The grid handlers re-apply character
' casing after cell edits, refresh on row activation and turn typed string filters into LIKE or
' OR-combined equality conditions.
Option Compare Text

Imports System.IO
Imports MelneNor
Imports MelneNor.UTbs
Imports JalleLia.CamData
Imports JalleLia.ConCam
Imports JalleLia.NcDataFilter
Imports JalleLia.NcDataSelect
Imports JalleLia.NcProc
Imports System.Text


Partial Public Class frmData
    Inherits System.Windows.Forms.Form
    Implements PluginIface.IFrmData

#Region "DataUpdate"

#Region "Check Data"

    ''' <summary>
    ''' Prepares the current bound row for saving: it stamps defaults and audit fields, raises
    ''' MachineSetMax when needed, and marks empty required columns with a column error so that the
    ''' table's HasErrors flags them in DataUpdate2.
    ''' </summary>
    Private Sub DataUpdateCheck()
        Dim dr As DataRow
        Dim intDataType As Integer

        ' A null DataType is treated as type 0, which selects the "Prt" prefix below and is also
        ' written back into the row.
        dr = CType(_bm.Current, DataRowView).Row
        intDataType = 0
        If Not IsDBNull(dr("DataType")) Then intDataType = CInt(dr("DataType"))
        Dim arrPrx() As String = {"Prt", "Ord", "Asm", "Prg", "Sht", "Elc"}
        ' The audit and MachineSetMax writes are grouped in one edit; the required-field errors
        ' are set only after EndEdit, on the committed values.
        dr.BeginEdit()

        'remove whitespaces
        UGrid.RemoveWhitespaceModifiedDr(dr, True)

        'DataType
        If IsDBNull(dr("DataType")) Then dr("DataType") = intDataType

        'Programmer
        'LastEditDate
        If _dataLastEdit = clsPGAllUsersSettings.enumDataLastEdit.LastEditRowAndPrg Or
           _dataLastEdit = clsPGAllUsersSettings.enumDataLastEdit.LastEditRow Then
            ' Audit fields are stamped only for the two last-edit settings that include the row;
            ' otherwise they are left as they are.
            dr.Item("Programmer") = EvteVik.EvteVik.Username
            dr.Item("LastEditDate") = clsNst.GetDateTime(Now)
        End If

        'MachineSetMax
        If IsNumeric(dr("MachineSet").ToString) Then
            ' Numeric values are compared with Val, so MachineSet "12" against MachineSetMax "9"
            ' gives 12 > 9 and the maximum becomes "12", where a string comparison would not. A
            ' non-numeric MachineSetMax reads as 0 here.
            If Val(dr("MachineSet").ToString) > Val(dr("MachineSetMax").ToString) Then
                dr("MachineSetMax") = dr("MachineSet")
            End If
        Else
            ' Non-numeric values are compared as strings; Option Compare Text makes this
            ' comparison ignore case.
            If dr("MachineSet").ToString > dr("MachineSetMax").ToString Then
                dr("MachineSetMax") = dr("MachineSet")
            End If
        End If
        dr.EndEdit()

        'Pflichtfelder
        For Each drLayCol As DataRow In DsLayCols.Tables("LayCol").Rows
            ' Only layout columns that also exist in the data table are checked, so a layout row
            ' for a column the table lacks is skipped.
            If dr.Table.Columns.Contains(drLayCol("Key")) Then
                ' The required flag is read from a column named by the data type's prefix. For
                ' example, DataType 2 reads "RequiredAsm". DataType must be 0–5 to index arrPrx.
                If CBool(drLayCol("Required" & arrPrx(intDataType))) Then
                    ' Whitespace-only values count as empty, because the value is trimmed before
                    ' the length test.
                    If dr.Item(drLayCol("Key")).ToString.Trim.Length = 0 Then
                        dr.SetColumnError(dr.Table.Columns.Item(drLayCol("Key")), "Error")
                    End If
                End If
            End If
        Next

        'DataUpdate after InputFieldChange
        Dim objElectrode As New clsElectrode(_dbDc)
        ' After the field checks, the electrode-specific checks run against the grid.
        objElectrode.CheckDataElectrode(UltraGrid1)
    End Sub

    ''' <summary>
    ''' Clears every row error and column error in NCDATA so that a new validation pass starts
    ''' clean. When GetErrors returns an empty array its upper bound is -1, so the loop does not
    ''' run.
    ''' </summary>
    Private Sub DataUpdateErrorsClear()
        Dim drs() As DataRow
        Dim intC1 As Integer

        drs = _objDs.Tables("NCDATA").GetErrors
        For intC1 = 0 To drs.GetUpperBound(0)
            drs(intC1).ClearErrors()
        Next
    End Sub

    ''' <summary>
    ''' Builds the text shown in the save-error dialog, with one header line per row in error and
    ''' one indented line per column in error. For example, a row whose first column has caption
    ''' "No" and value 17, with an error on column "Material", gives "No = 17" followed by " -
    ''' Material = Error".
    ''' </summary>
    Private Function DataUpdateErrors() As String
        Dim sB As New StringBuilder
        Dim intC1 As Integer
        Dim intC2 As Integer
        Dim dtau As DataTable
        Dim drs() As DataRow
        Dim dr As DataRow
        Dim drcs() As DataColumn
        Dim strError As String

        dtau = _objDs.Tables("NCDATA")
        drs = dtau.GetErrors
        For intC1 = 0 To drs.GetUpperBound(0)
            dr = drs(intC1)
            ' Each row is identified by the caption and value of the table's first column,
            ' whatever that column is.
            sB.AppendLine(String.Format("{0} = {1}", dtau.Columns(0).Caption, dr(0).ToString))
            drcs = dr.GetColumnsInError
            For intC2 = 0 To drcs.GetUpperBound(0)
                strError = dr.GetColumnError(drcs(intC2))
                sB.AppendLine(String.Format(" - {0} = {1}", drcs(intC2).Caption, strError))
            Next
        Next

        Return sB.ToString
    End Function

#End Region 'Check Data

    ''' <summary>
    ''' Public entry point for saving. It returns DataUpdate2's code: 0 when nothing was saved and
    ''' editing may continue, 1 when the data was written, 2 when there were no changes or they were
    ''' discarded, and -1 on an exception.
    ''' </summary>
    Public Function DataUpdate() As Integer Implements PluginIface.IFrmData.DataUpdate
        Try
            ' _InAction stays set while the save runs; the Finally block clears it again on every
            ' path.
            _InAction = True
            DataUpdate = DataUpdate2()
            If DataUpdate > 0 Then
                If DataUpdate = 1 Then
                    ' Plugin controls are notified only after an actual database write (code 1),
                    ' not after a discard or no-change result (code 2).
                    If Not _pluginCtlServices Is Nothing Then _pluginCtlServices.PluginCtlsAfter_DataUpdate()
                End If
                ' _InAction is cleared before DataRefresh so that the refresh runs as a normal,
                ' non-action refresh.
                _InAction = False
                DataRefresh()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            DataUpdate = -1
        Finally
            _InAction = False
        End Try
    End Function

    ''' <summary>
    ''' Decides whether and how to save, and returns the result code without the plugin notification
    ''' or the refresh that DataUpdate adds. A read-only form, or one with no current position,
    ''' returns 0 straight away.
    ''' </summary>
    Public Function DataUpdate2() As Integer
        Try
            DataUpdate2 = 0

            If _dataReadOnly Then
                'DataReadOnly
                Exit Function
            End If

            If _bm.Position = -1 Then
                ' Position -1 means the binding manager has no current row, so there is nothing to
                ' save.
                Exit Function 'Binding Contex rast falls Tabkey
            End If

            'clear DataErrors
            DataUpdateErrorsClear()

            'Update DataMemo
            If Not _TbMemo Is Nothing Then
                ' The memo control and unbound plugin controls push their values into the data row
                ' first, so GetChanges below also sees their edits.
                _TbMemo.DataUpdate()
            End If

            'Update FormFelder ohne Bindung
            If Not _pluginCtlServices Is Nothing Then
                _pluginCtlServices.PluginCtlsDataUpdate()
            End If

            Dim dtau As DataTable
            Dim dr As DataRow

            dtau = _objDs.Tables("NCDATA")

            dr = CType(_bm.Current, DataRowView).Row

            ' GetChanges returns Nothing when the table holds no pending changes, which is
            ' reported as 2 and leads to neither validation nor dialogs.
            If IsNothing(dtau.GetChanges) Then
                DataUpdate2 = 2   'KEINE Änderung
                Exit Function
            Else
                ' Errors were cleared above, so HasErrors after this call reflects only the checks
                ' just run.
                DataUpdateCheck()

                ' In NoQuestion mode valid data is saved without a prompt; only validation errors
                ' bring up a dialog.
                If _dataSaveMode = clsPGAllUsersSettings.enumDataSaveMode.NoQuestion Then
                    'auto
                    If Not dtau.HasErrors Then
                        'valid Data - alles speichern
                        DataUpdate2 = DataUpdateToDb()

                    Else
                        Select Case MyMsgBox.Show(Rm.GetString("Msg_DataSaveErrors", _
                                                         "Fehler beim Speichern: {0}", _
                                                         DataUpdateErrors()), _
                                            MsgBoxStyle.RetryCancel, _
                                            Rm.GetString("Msg_Question", "Frage"))

                            ' Retry leaves the result at 0, so the changes and the error marks
                            ' stay in place and the user can correct them.
                            Case Microsoft.VisualBasic.MsgBoxResult.Retry
                                'nochmal
                                Exit Function

                            ' Cancel throws away every pending change in the table, not only those
                            ' of the current row, and then removes the error marks.
                            Case Microsoft.VisualBasic.MsgBoxResult.Cancel
                                'alles verwerfen
                                dtau.RejectChanges()
                                DataUpdateErrorsClear()
                                DataUpdate2 = 2 'verworfen
                                Exit Function
                        End Select
                    End If
                Else
                    'manuell
                    If dtau.HasErrors Then
                        ' Manual mode shows the same error dialog and makes the same choices as
                        ' the automatic branch when validation fails.
                        Select Case MyMsgBox.Show(Rm.GetString("Msg_DataSaveErrors", _
                                                         "Fehler beim Speichern: {0}", _
                                                         DataUpdateErrors()), _
                                            MsgBoxStyle.RetryCancel, _
                                            Rm.GetString("Msg_Question", "Frage"))

                            Case Microsoft.VisualBasic.MsgBoxResult.Retry
                                'nochmal
                                Exit Function

                            Case Microsoft.VisualBasic.MsgBoxResult.Cancel
                                'alles verwerfen
                                dtau.RejectChanges()
                                DataUpdateErrorsClear()
                                DataUpdate2 = 2 'verworfen
                                Exit Function
                        End Select

                    Else
                        'valid Data
                        'frag ob speichern
                        Select Case MyMsgBox.Show(Rm.GetString("Msg_DataSave", _
                                                     "Änderungen speichern?"), _
                                        MsgBoxStyle.YesNoCancel, _
                                        Rm.GetString("Msg_Question", "Frage"))

                            ' On Yes the row is validated again before writing; if errors appear
                            ' the result stays 0 and nothing is saved.
                            Case Microsoft.VisualBasic.MsgBoxResult.Yes
                                'alles speichern
                                DataUpdateCheck()
                                If Not dtau.HasErrors Then
                                    'valid Data - alles speichern
                                    DataUpdate2 = DataUpdateToDb()
                                Else
                                    'run CheckData vor refresh
                                    DataUpdate2 = 0
                                End If
                                Exit Function

                            ' No discards all pending changes, the same as Cancel in the error
                            ' dialog.
                            Case Microsoft.VisualBasic.MsgBoxResult.No
                                'alles verwerfen
                                dtau.RejectChanges()
                                DataUpdateErrorsClear()
                                DataUpdate2 = 2 'verworfen
                                Exit Function

                            ' Cancelling the save question keeps the changes pending and returns
                            ' 0.
                            Case Else
                                Exit Function
                        End Select
                    End If
                End If
            End If

            'DataEditMode: Single
            If DataUpdate2 <> 0 AndAlso _
               _dataEditMode = clsPGAllUsersSettings.enumDataEditMode.SingleEdit Or _
               _dataEditMode = clsPGAllUsersSettings.enumDataEditMode.SingleEditVerRel Or _
               _dataEditMode = clsPGAllUsersSettings.enumDataEditMode.SingleEditVerRelStored Then
                DataReadOnly = True
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            DataUpdate2 = -1
        End Try
    End Function

    ''' <summary>
    ''' Writes all pending NCDATA changes in one database transaction and returns 0 when there is no
    ''' table or no change, 1 after a commit and -1 on any failure. The 2 set in the inner Catch is
    ''' replaced by -1, because the rethrown exception reaches the outer Catch.
    ''' </summary>
    Public Function DataUpdateToDb() As Integer Implements PluginIface.IFrmData.DataUpdateToDb
        Try
            Dim Connection As System.Data.Common.DbConnection

            DataUpdateToDb = 0

            If _objDs.Tables("NcData") Is Nothing Then Exit Function
            If _objDs.Tables("NcData").GetChanges Is Nothing Then Exit Function
            ' A new connection is created from the provider factory for each save and is closed in
            ' the inner Finally.
            Connection = _pf.CreateConnection
            Connection.ConnectionString = _cnnStr
            If Connection.State = ConnectionState.Closed Then Connection.Open()

            ' In table mode a single adapter writes the rows. Otherwise four adapters share the
            ' same connection and write the same changed rows to their own targets.
            If _bolIsTable Then
                With _objDa
                    .InsertCommand.Connection = Connection
                    .UpdateCommand.Connection = Connection
                    .DeleteCommand.Connection = Connection
                End With
            Else
                With _objDaData
                    .InsertCommand.Connection = Connection
                    .UpdateCommand.Connection = Connection
                    .DeleteCommand.Connection = Connection
                End With
                With _objDaElec
                    .InsertCommand.Connection = Connection
                    .UpdateCommand.Connection = Connection
                    .DeleteCommand.Connection = Connection
                End With
                With _objDaExtr
                    .InsertCommand.Connection = Connection
                    .UpdateCommand.Connection = Connection
                    .DeleteCommand.Connection = Connection
                End With
                With _objDaNest
                    .InsertCommand.Connection = Connection
                    .UpdateCommand.Connection = Connection
                    .DeleteCommand.Connection = Connection
                End With
            End If

            Dim objTrans As System.Data.Common.DbTransaction

            ' Every command that runs on the connection must carry this transaction, which is why
            ' all Insert, Update and Delete commands are assigned it before any Update call.
            objTrans = Connection.BeginTransaction

            Try
                If _bolIsTable Then
                    _objDa.DeleteCommand.Transaction = objTrans
                    _objDa.InsertCommand.Transaction = objTrans
                    _objDa.UpdateCommand.Transaction = objTrans
                    _objDa.Update(_objDs.Tables("NcData").GetChanges)
                Else
                    _objDaData.DeleteCommand.Transaction = objTrans
                    _objDaData.InsertCommand.Transaction = objTrans
                    _objDaData.UpdateCommand.Transaction = objTrans
                    _objDaElec.DeleteCommand.Transaction = objTrans
                    _objDaElec.InsertCommand.Transaction = objTrans
                    _objDaElec.UpdateCommand.Transaction = objTrans
                    _objDaExtr.DeleteCommand.Transaction = objTrans
                    _objDaExtr.InsertCommand.Transaction = objTrans
                    _objDaExtr.UpdateCommand.Transaction = objTrans
                    _objDaNest.DeleteCommand.Transaction = objTrans
                    _objDaNest.InsertCommand.Transaction = objTrans
                    _objDaNest.UpdateCommand.Transaction = objTrans
                    ' The main data adapter receives all changes, deletions included. The other
                    ' three adapters receive only added and modified rows, so deleted rows are
                    ' sent only through the main data adapter.
                    _objDaData.Update(_objDs.Tables("NcData").GetChanges)
                    If Not _objDs.Tables("NcData").GetChanges(DataRowState.Added Or DataRowState.Modified) Is Nothing Then
                        _objDaElec.Update(_objDs.Tables("NcData").GetChanges(DataRowState.Added Or DataRowState.Modified))
                        _objDaExtr.Update(_objDs.Tables("NcData").GetChanges(DataRowState.Added Or DataRowState.Modified))
                        _objDaNest.Update(_objDs.Tables("NcData").GetChanges(DataRowState.Added Or DataRowState.Modified))
                    End If
                End If
                ' GetChanges hands each adapter a separate copy of the changed rows, so the table
                ' itself is accepted here, after a successful commit.
                objTrans.Commit()
                _objDs.Tables("NcData").AcceptChanges()
                DataUpdateToDb = 1
            Catch ex As Exception
                ' On failure the transaction is rolled back and all pending edits in the table are
                ' discarded, so the grid does not keep changes that were never stored.
                objTrans.Rollback()
                _objDs.Tables("NcData").RejectChanges()
                DataUpdateToDb = 2
                Throw
            Finally
                objTrans.Dispose()
                Connection.Close()
            End Try

            ' The inner Finally has already closed the connection, so this check only closes a
            ' connection that is still open.
            If Connection.State = ConnectionState.Open Then Connection.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            DataUpdateToDb = -1
        End Try
    End Function

#End Region 'DataUpdate

    ''' <summary>
    ''' After the click the button's Checked state is the new state: checked enters edit mode, and
    ''' unchecked saves and returns to read-only.
    ''' </summary>
    Public Sub DataReadOnlyToggle(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs)
        Try
            'DataReadOnly
            If CType(e.Tool, Infragistics.Win.UltraWinToolbars.StateButtonTool).Checked Then
                DataReadOnlyOff()
            Else
                DataReadOnlyOn()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Switches the form to edit mode. In the single-edit modes the active grid row must first pass
    ''' several checks, and each failed check resets the toolbar button to unchecked and returns
    ''' while the data stays read-only. Free edit mode skips all checks.
    ''' </summary>
    Public Sub DataReadOnlyOff() Implements PluginIface.IFrmData.DataReadOnlyOff
        'Edit Data
        Try
            Dim strColFile As String

            Dim intFileLockGet As enumFileLock
            Dim intFileLockProcessIdGet As enumFileLockProcessId

            'DataEditMode: Single
            If _dataEditMode = clsPGAllUsersSettings.enumDataEditMode.SingleEdit Or _
               _dataEditMode = clsPGAllUsersSettings.enumDataEditMode.SingleEditVerRel Or _
               _dataEditMode = clsPGAllUsersSettings.enumDataEditMode.SingleEditVerRelStored Then
                ' Grid rows that are not data rows, such as group-by rows, or having no active row
                ' at all, cancel the switch to edit mode.
                If Not IsNothing(UltraGrid1.ActiveRow) AndAlso UltraGrid1.ActiveRow.IsDataRow Then
                    strColFile = CStr(UltraGrid1.ActiveRow.Cells("Filename").Value)
                    ' The row is looked up by its Filename cell value, so that a row deleted by
                    ' someone else since the last load cannot be edited.
                    If Not DataRowExists(strColFile) Then
                        'DataRow not exists
                        MyMsgBox.Show(Rm.GetString("Msg_DataRowNotExists", _
                                               "Datensatz '{0}' existiert nicht mehr in der Datenbank!" & vbCrLf & _
                                               "Aktualisieren Sie Ihre Daten!", _
                                               strColFile), _
                                  MsgBoxStyle.Information, _
                                  Rm.GetString("Msg_Info", "Information"))

                        With CType(UltraToolbarsManager1.Tools("ToolEdit"), Infragistics.Win.UltraWinToolbars.StateButtonTool)
                            If .Checked Then .InitializeChecked(False)
                        End With
                        Exit Sub
                    End If

                    'set file data
                    DataRowRefresh(strColFile)
                    _objCamData = New JalleLia.CamData(clsGlobal.Country, CType(_bm.Current, DataRowView).Row)

                    'FileLock Ja/Nein ?
                    intFileLockGet = _objDataEdit.FileLockGet(_objCamData.Filename, True, "")
                    ' Editing is allowed only when the file is unlocked or locked by the current
                    ' user; any other lock holder aborts the switch.
                    If intFileLockGet <> enumFileLock.CurrentUser And _
                        intFileLockGet <> enumFileLock.Nobody Then
                        With CType(UltraToolbarsManager1.Tools("ToolEdit"), Infragistics.Win.UltraWinToolbars.StateButtonTool)
                            If .Checked Then .InitializeChecked(False)
                        End With
                        Exit Sub
                    End If

                    intFileLockProcessIdGet = _objDataEdit.FileLockProcessIdGet(_objCamData.Filename, 0, True, "")
                    ' A second check on the lock's process id stops editing when another edit
                    ' process already holds the file.
                    If intFileLockProcessIdGet <> enumFileLockProcessId.CurrentUser And _
                        intFileLockProcessIdGet <> enumFileLockProcessId.Nobody Then
                        'edit process already running!
                        With CType(UltraToolbarsManager1.Tools("ToolEdit"), Infragistics.Win.UltraWinToolbars.StateButtonTool)
                            If .Checked Then .InitializeChecked(False)
                        End With
                        Exit Sub
                    End If

                    ' Archived rows can still be edited only when archiving is enabled globally
                    ' and the user confirms. Cancel is the default button, so pressing Enter
                    ' aborts the edit.
                    If CBool(clsGlobal.StA("DataArchive", False)) Then
                        If CInt(_objCamData.GetVal("DataArchive", 0)) Then
                            If MyMsgBox.Show(Rm.GetString("Msg_DataArchiveStatusEdit", _
                                                      "Der Datensatz ({1}) ist {2}!{0}" & _
                                                      "Trotzdem bearbeiten?", _
                                                      vbCrLf, _
                                                      _objCamData.Filename, _
                                                      clsGlobal.GetLayColCaption("DataArchive")), _
                                         MsgBoxStyle.OkCancel Or MsgBoxStyle.Question Or MsgBoxStyle.DefaultButton2, _
                                         Rm.GetString("Msg_Question", "Frage")) = MsgBoxResult.Cancel Then
                                With CType(UltraToolbarsManager1.Tools("ToolEdit"), Infragistics.Win.UltraWinToolbars.StateButtonTool)
                                    If .Checked Then .InitializeChecked(False)
                                End With
                                Exit Sub
                            End If
                        End If
                    End If

                    ' The file lock is taken only after every check has passed, just before the
                    ' form becomes editable.
                    _objDataEdit.FileLockSet(_objCamData.Filename, True)
                Else
                    'cancel Edit()
                    With CType(UltraToolbarsManager1.Tools("ToolEdit"), Infragistics.Win.UltraWinToolbars.StateButtonTool)
                        If .Checked Then .InitializeChecked(False)
                    End With
                    Exit Sub
                End If
            End If

            DataReadOnly = False

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Saves and leaves edit mode. Any positive result from DataUpdate (saved, unchanged or
    ''' discarded) makes the data read-only, while 0 or -1 keeps editing active.
    ''' </summary>
    Public Sub DataReadOnlyOn() Implements PluginIface.IFrmData.DataReadOnlyOn                   'Datenänderungen speichern
        Try
            'Datensatz speichern und FilesUnlock alle
            If DataUpdate() > 0 Then
                'aktion ist beendet und kein Error
                DataReadOnly = True
            Else
                'mit Datenänderungen weiterarbeiten Button down
                With CType(UltraToolbarsManager1.Tools("ToolEdit"), Infragistics.Win.UltraWinToolbars.StateButtonTool)
                    ' The button is pressed again so that it keeps showing edit mode while the
                    ' unsaved changes remain.
                    If Not .Checked Then .InitializeChecked(True)
                End With
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Loads the edit, save, last-edit and mouse-click settings into the fields that the save and
    ''' edit logic reads. Free edit mode hides the edit button and leaves the data editable; every
    ''' other mode shows the button and starts read-only.
    ''' </summary>
    Public Sub SettingUpdate()
        Try
            _dataEditMode = CType(clsGlobal.StA("DataEditMode", Nothing), clsPGAllUsersSettings.enumDataEditMode)
            _dataSaveMode = CType(clsGlobal.StA("DataSaveMode", Nothing), clsPGAllUsersSettings.enumDataSaveMode)
            _dataLastEdit = CType(clsGlobal.StA("DataLastEdit", clsPGAllUsersSettings.enumDataLastEdit.LastEditRowAndPrg), clsPGAllUsersSettings.enumDataLastEdit)
            _dataLeftMouseClickEdit = CBool(clsGlobal.StA("DataLeftMouseClickEdit", False))

            'DataEditMode
            If _dataEditMode = clsPGAllUsersSettings.enumDataEditMode.FreeEdit Then
                UltraToolbarsManager1.Tools("ToolEdit").SharedProps.Visible = False
                DataReadOnly = False
            Else
                UltraToolbarsManager1.Tools("ToolEdit").SharedProps.Visible = True
                DataReadOnly = True
            End If

            FormLocalize()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub FormLocalize()
        Try
            ' The form title comes from a resource keyed by the form name, and the name itself is
            ' the fallback text.
            Text = Rm.GetString(Me.Name & "_Text", Me.Name)

            MelneNor.UTbsMng.Localize(UltraToolbarsManager1, Rm, "Camman")
            _CtlFilterOverColumns.Init(UltraGrid1, Rm)
            HelpProvider1.HelpNamespace = GetChmFile()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#Region "UltraGrid"

    ''' <summary>
    ''' Re-applies the column's configured character casing after each cell edit.
    ''' </summary>
    Private Sub UltraGrid1_AfterCellUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellUpdate
        'CheckCharCasingNCDATA
        Dim grid As Infragistics.Win.UltraWinGrid.UltraGrid
        Dim drl As DataRow

        grid = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)

        Try
            ' When no column has a casing rule, the handler exits before changing any grid events.
            If CharacterCasingCount = 0 Then Exit Sub

            ' Both cell-update events are disabled while the value is rewritten, so that the
            ' casing change does not trigger this handler again; the Finally block turns them back
            ' on.
            grid.EventManager.SetEnabled(Infragistics.Win.UltraWinGrid.GridEventIds.AfterCellUpdate, False)
            grid.EventManager.SetEnabled(Infragistics.Win.UltraWinGrid.GridEventIds.BeforeCellUpdate, False)

            'If CharacterCasing OK?
            drl = DsLayCols.Tables("LayCol").Rows.Find(e.Cell.Column.Key)
            If Not IsNothing(drl) Then
                UGrid.CellValueCharacterCasing(e.Cell, CType(drl("CharacterCasing"), CharacterCasing))
            End If

        Catch ex As Exception
            'nicht melden es nervt
        Finally
            grid.EventManager.SetEnabled(Infragistics.Win.UltraWinGrid.GridEventIds.AfterCellUpdate, True)
            grid.EventManager.SetEnabled(Infragistics.Win.UltraWinGrid.GridEventIds.BeforeCellUpdate, True)
        End Try
    End Sub

    ''' <summary>
    ''' Each row activation updates the active-row colors and refreshes the form from the newly
    ''' current row.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowActivate(ByVal sender As Object, _
                                            ByVal e As System.EventArgs) Handles UltraGrid1.AfterRowActivate
        Dim grid As Infragistics.Win.UltraWinGrid.UltraGrid

        Try
            'color setting for row[modified]
            grid = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            UGrid.ChangeActiveRowAppearance(grid, StA)
            sender = grid

            DataRefresh()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the condition the user typed for a string column before the grid applies it. While
    ''' _intFilterClear is 1, filters pass through unchanged.
    ''' </summary>
    Private Sub UltraGrid1_BeforeRowFilterChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeRowFilterChangedEventArgs) Handles UltraGrid1.BeforeRowFilterChanged
        Dim strFilter As String
        Dim grid As Infragistics.Win.UltraWinGrid.UltraGrid
        Dim clCf As Infragistics.Win.UltraWinGrid.ColumnFilter
        Dim co As Infragistics.Win.UltraWinGrid.FilterCondition
        Dim cols As Infragistics.Win.UltraWinGrid.UltraGridColumn

        Try
            If _intFilterClear <> 1 Then
                grid = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)

                'endsWithStart
                'starts and endswith *% oder set %
                If e.NewColumnFilter.Column.DataType Is GetType(String) Then

                    ' Only the first condition's value is used; the conditions are then replaced
                    ' with new ones built from it.
                    If e.NewColumnFilter.FilterConditions.Count > 0 Then
                        strFilter = e.NewColumnFilter.FilterConditions(0).CompareValue.ToString

                        ' Wildcards depend on the mode. With frwBoth, "abc" becomes "%abc%". With
                        ' frwEnd, "abc" becomes "abc%". Any other mode leaves the text as typed.
                        Select Case _FrmNcDataFilterRowWildcardMode
                            Case clsPGAllUsersSettings.enumFilterRowWildcard.frwBoth
                                'ändern
                                If Not strFilter.StartsWith("%") Then
                                    strFilter = "%" & strFilter
                                End If

                                If Not strFilter.EndsWith("%") Then
                                    strFilter = strFilter & "%"
                                End If

                            Case clsPGAllUsersSettings.enumFilterRowWildcard.frwEnd
                                'vorne und wenn fehlt wird hinten + dazu
                                If Not strFilter.EndsWith("%") Then
                                    strFilter = strFilter & "%"
                                End If

                        End Select

                        'search special field content (,)
                        'und Filter mit (or) ändern nur wenn mehr als 1 rec existiert sonst 1 rec setzen
                        cols = e.NewColumnFilter.Column
                        clCf = e.NewColumnFilter
                        Dim lst As List(Of String) = Nothing

                        'check fields with special character
                        If MelneNor.Text.StrContainsVal(cols.Key, _FrmNcDataFilterSpecialCharFields) Then
                            lst = FilterSpecialCharFields(_dbDc, cols.Key, strFilter, _FrmNcDataFilterSpecialCharMaxResultCount)
                            strFilter = MelneNor.Text.InsertPercents(strFilter)
                        End If

                        If Not IsNothing(clCf) Then
                            ' With a value list, each value becomes an Equals condition and the
                            ' conditions are combined with Or, so a row matches any of the values.
                            If Not lst Is Nothing Then
                                'multifilter

                                clCf.FilterConditions.Clear()

                                For Each strF As String In lst
                                    co = New Infragistics.Win.UltraWinGrid.FilterCondition(cols, Infragistics.Win.UltraWinGrid.FilterComparisionOperator.Equals, strF)
                                    clCf.FilterConditions.Add(co)
                                Next

                                'with operator or
                                clCf.LogicalOperator = Infragistics.Win.UltraWinGrid.FilterLogicalOperator.Or
                            Else
                                'like filter set

                                clCf.FilterConditions.Clear()
                                ' Without a value list, the rewritten text becomes the column's
                                ' single Like condition.
                                co = New Infragistics.Win.UltraWinGrid.FilterCondition(cols, Infragistics.Win.UltraWinGrid.FilterComparisionOperator.Like, strFilter)
                                clCf.FilterConditions.Add(co)
                            End If
                        End If
                    End If
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region 'UltraGrid

End Class
