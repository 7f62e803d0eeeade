' Keeps a per-file column of the NCDATA table in step with the files found for each grid row, for
' one row or for every selected row. The file names are reduced to sorted, distinct names without
' extension, then written with a parameterized UPDATE. The same value is copied into the bound
' DataRow and accepted, so the row keeps its Unchanged state. A second routine merges a set of
' lines into another column of the active row. A timer periodically refreshes the visible rows
' unless work or a popup is in progress, and a tool-click handler dispatches program calls,
' imports and plugin controls.
Option Compare Text

Imports System.Data.Common
Imports System.IO

Imports MelneNor.Extensions
Imports MelneNor.InvariantStrings
Imports JalleLia
Imports BrariTro
Imports MelneNorIniFile
Imports MelneNor
Imports MelneNorResources
Imports WibuCmNET
Imports SolmeFen
Imports Infragistics.Win.UltraWinGrid
Imports PluginIface

Partial Public Class frmData
    Inherits Form
    Implements IFrmData


#Region "ImportFileDirValuesFieldUpdate"
    ''' <summary>
    ''' Runs only when the MultiProgramCallValuesFieldOnTreeView setting is true. It uses the
    ''' form-level objCamFiles rather than building one from the row. It returns True only when the
    ''' UPDATE touched at least one row, and any exception is shown in a message box and gives
    ''' False.
    ''' </summary>
    Private Function MultiProgramCallFilenamesUpdateRowFromCtlFiles(ByRef ugRow As UltraGridRow, e As ctlFilesEventArgs) As Boolean
        Try
            If CBool(StA("MultiProgramCallValuesFieldOnTreeView", False)) = False Then Return False
            If ugRow Is Nothing Then Return False
            If ugRow.IsDataRow = False Then Return False

            Dim strDrvv1 As String = CStr(ugRow.Cells("Filename").Value)

            Dim strMultiProgramCallValuesField As String = CStr(StA("MultiProgramCallValuesField", ""))
            Dim strMultiProgramCallValuesFieldExts As String = CStr(StA("MultiProgramCallValuesFieldExts", ""))
            If strMultiProgramCallValuesField.Length = 0 Then Return False
            If strMultiProgramCallValuesFieldExts.Length = 0 Then Return False

            ' Option Compare Text makes this test case-insensitive, so a row whose Filename
            ' differs from e.Key only in case still counts as the matching row.
            If strDrvv1 <> e.Key Then Return False

            Dim drRow As DataRow = CType(ugRow.ListObject, DataRowView).Row

            Dim strNewVal As String
            Dim strOldValue As String

            ' Example: if the files returned are P2.nc, P1.nc and P1.mpf, the names become P2, P1,
            ' P1. After Distinct and Sort they are joined as "P1;P2". Distinct is case-sensitive,
            ' so P1 and p1 would both remain.
            Dim lsImportFilename As New List(Of String)
            For Each kvp As KeyValuePair(Of String, CamFile) In objCamFiles.GetdicFileLikeNotZip(strMultiProgramCallValuesFieldExts)
                lsImportFilename.Add(Path.GetFileNameWithoutExtension(kvp.Value.Filename))
            Next
            ' Path.GetFileNameWithoutExtension yields an empty string for a name like ".nc", and
            ' such entries are dropped here so they never produce an empty slot between
            ' semicolons.
            lsImportFilename.RemoveAll(Function(str) String.IsNullOrEmpty(str))
            lsImportFilename = lsImportFilename.Distinct.ToList
            lsImportFilename.Sort()
            strNewVal = CStr(NZ(Join(lsImportFilename.ToArray, ";"), "").Trim)
            strOldValue = NZ(drRow(strMultiProgramCallValuesField), "")

            ' Under Option Compare Text, "P1;P2" equals "p1;p2", so a change that differs only in
            ' case is not written.
            If strNewVal = strOldValue Then Return False

            Dim dbCmd As DbCommand = Nothing
            Dim n As Long
            Try
                ' The connection is opened only if it is closed, but the Finally block closes it
                ' whenever it is open, including when it was already open before this call.
                If DbCnn.State = ConnectionState.Closed Then DbCnn.Open()
                dbCmd = DbCnn.CreateCommand
                ' The column name is placed into the SQL text and also names the parameter. With
                ' column COL this gives "UPDATE NCDATA SET COL=@COL WHERE FILENAME=@FILENAME", so
                ' the setting must hold a valid column name.
                dbCmd.CommandText = String.Format("UPDATE NCDATA SET {0}=@{0} WHERE FILENAME=@FILENAME", strMultiProgramCallValuesField)
                ' An empty name list is stored as NULL rather than as an empty string.
                If strNewVal.Trim.Length = 0 Then
                    dbCmd.Parameters.Add(clsDbPf.CreateParameter(_dbDc.Pf, "@" & strMultiProgramCallValuesField, DBNull.Value))
                Else
                    dbCmd.Parameters.Add(clsDbPf.CreateParameter(_dbDc.Pf, "@" & strMultiProgramCallValuesField, strNewVal))
                End If
                dbCmd.Parameters.Add(clsDbPf.CreateParameter(_dbDc.Pf, "@FILENAME", DbType.String, 225, strDrvv1))
                clsDbPf.CommandFix(dbCmd)
                n = CType(dbCmd.ExecuteNonQuery(), Long)
            Finally
                If dbCmd IsNot Nothing Then dbCmd.Dispose()
                If (DbCnn.State = ConnectionState.Open) Then DbCnn.Close()
            End Try

            ' Writing the same value into the DataRow and then calling AcceptChanges keeps its
            ' RowState Unchanged. Only Unchanged rows are refreshed by DvrrBgw_DoWork2.
            If strNewVal.Length = 0 Then
                drRow(strMultiProgramCallValuesField) = DBNull.Value
            Else
                drRow(strMultiProgramCallValuesField) = strNewVal
            End If
            drRow.AcceptChanges()

            ' n is the number of affected database rows. Zero means no NCDATA row has this
            ' filename, even though the in-memory row was already changed above.
            If n = 0 Then Return False

            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Does the same work as the event-driven variant, but builds its own CamData and CamFiles from
    ''' the row and does not check the tree-view flag. Exceptions are rethrown, so the caller
    ''' decides how to report them.
    ''' </summary>
    Private Function MultiProgramCallFilenamesUpdateRow(ByRef ugRow As UltraGridRow) As Boolean
        Try
            If ugRow Is Nothing Then Return False
            If ugRow.IsDataRow = False Then Return False

            Dim filename As String = CStr(ugRow.Cells("Filename").Value)

            Dim strMultiProgramCallImportFileDirValues As String = CStr(StA("MultiProgramCallValuesField", ""))
            Dim strImportFileDirValuesFieldExts As String = CStr(StA("MultiProgramCallValuesFieldExts", ""))
            If strMultiProgramCallImportFileDirValues.Length = 0 Then Return False
            If strImportFileDirValuesFieldExts.Length = 0 Then Return False

            Dim drRow As DataRow = CType(ugRow.ListObject, DataRowView).Row

            Dim objCamData As New CamData(Country, drRow)
            Dim objCamFiles As New CamFiles(objCamData, Depth, FileSearchMode)

            Dim strNewVal As String
            Dim strOldValue As String

            Dim lsMemoKeys As New List(Of String)
            For Each kvp As KeyValuePair(Of String, CamFile) In objCamFiles.GetdicFileLikeNotZip(strImportFileDirValuesFieldExts)
                lsMemoKeys.Add(Path.GetFileNameWithoutExtension(kvp.Value.Filename))
            Next
            lsMemoKeys.RemoveAll(Function(str) String.IsNullOrEmpty(str))
            lsMemoKeys = lsMemoKeys.Distinct.ToList
            lsMemoKeys.Sort()
            strNewVal = NZ(Join(lsMemoKeys.ToArray, ";"), "")
            strOldValue = NZ(drRow(strMultiProgramCallImportFileDirValues), "")

            If strNewVal = strOldValue Then Return False

            Dim dbCmd As DbCommand = Nothing
            Dim n As Long
            Try
                If DbCnn.State = ConnectionState.Closed Then DbCnn.Open()
                dbCmd = DbCnn.CreateCommand
                dbCmd.CommandText = String.Format("UPDATE NCDATA SET {0}=@{0} WHERE FILENAME=@FILENAME", strMultiProgramCallImportFileDirValues)
                If strNewVal.Trim.Length = 0 Then
                    dbCmd.Parameters.Add(clsDbPf.CreateParameter(_dbDc.Pf, "@" & strMultiProgramCallImportFileDirValues, DBNull.Value))
                Else
                    dbCmd.Parameters.Add(clsDbPf.CreateParameter(_dbDc.Pf, "@" & strMultiProgramCallImportFileDirValues, strNewVal))
                End If
                dbCmd.Parameters.Add(clsDbPf.CreateParameter(_dbDc.Pf, "@FILENAME", DbType.String, 225, filename))
                clsDbPf.CommandFix(dbCmd)
                n = CType(dbCmd.ExecuteNonQuery(), Long)
            Finally
                If dbCmd IsNot Nothing Then dbCmd.Dispose()
                If (DbCnn.State = ConnectionState.Open) Then DbCnn.Close()
            End Try

            ' Here the empty test uses Trim, so a value of only spaces is also stored as NULL.
            If strNewVal.Trim.Length = 0 Then
                drRow(strMultiProgramCallImportFileDirValues) = DBNull.Value
            Else
                drRow(strMultiProgramCallImportFileDirValues) = strNewVal
            End If
            drRow.AcceptChanges()

            If n = 0 Then Return False
            Return True
        Catch ex As Exception
            ' Rethrowing ends the loop in MultiProgramCallFilenamesUpdateRows, and the rows after
            ' the failing one are left unprocessed.
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Updates the configured column for every selected row after the user confirms, with a
    ''' progress bar and Escape cancellation.
    ''' </summary>
    Public Sub MultiProgramCallFilenamesUpdateRows()
        Dim countSelectedRows As Integer = 0
        Try
            Dim strMultiProgramCallImportFileDirValues As String = CStr(StA("MultiProgramCallValuesField", ""))
            Dim strMultiProgramCallValuesFieldExts As String = CStr(StA("MultiProgramCallValuesFieldExts", ""))
            If strMultiProgramCallImportFileDirValues.Length = 0 Then Exit Sub
            If strMultiProgramCallValuesFieldExts.Length = 0 Then Exit Sub

            ' No bulk update is allowed while a data row is being edited.
            If _dataEditToggle Then
                MyMsgBox.Show(Rm.GetString("Msg_DataRowIsInEdit", "Datensatz ist in Bearbeitung!" & vbNewLine & "Aktion Abbrechen!"), MsgBoxStyle.Information, Rm.GetString("Msg_Info", "Information"))
                Exit Sub
            End If
            If UltraGrid1.Rows.FilteredInRowCount = 0 Then Exit Sub
            ' When nothing is selected, the active row is selected instead, and the method gives
            ' up only if that still leaves no selection.
            If UltraGrid1.Selected.Rows.Count = 0 Then UGrid.SelectActiveRow(UltraGrid1)
            If UltraGrid1.Selected.Rows.Count = 0 Then Exit Sub

            ' The count is taken before the main work so that the Finally block clears the same
            ' busy flag that was set.
            countSelectedRows = UltraGrid1.Selected.Rows.Count

            ' UserAbfrage
            If MyMsgBox.Show(Rm.GetString("Msg_MultiProgramCallFilenamesUpdateRows",
                        "Wollen Sie die Spalte {1} von {0} Datensätze aktualisieren?", UltraGrid1.Selected.Rows.Count, CStr(UltraGrid1.DisplayLayout.Bands(0).Columns(strMultiProgramCallImportFileDirValues).Header.Caption)),
                           MsgBoxStyle.Question + MsgBoxStyle.YesNo,
                           Rm.GetString("Msg_Question", "Question")) = MsgBoxResult.No Then Exit Sub

            UseWaitCursor = True
            ' For a single row the _InAction field is set directly, which makes _dvrrTimer_Tick
            ' postpone its refresh. For several rows the InAction property is set.
            If countSelectedRows = 1 Then _InAction = True Else If countSelectedRows > 1 Then InAction = True
            _bolIsEscape = False

            Dim tspProgress As ToolStripProgressBar = CType(StatusStrip1.Items("Progress"), ToolStripProgressBar)

            ' Grid events stay off during the loop, and the Finally block turns them back on even
            ' after an exception.
            UltraGrid1.EventManager.AllEventsEnabled = False
            tspProgress.Value = 0
            tspProgress.Minimum = 0
            ' There is one step per row plus one final step. For 3 rows the maximum is 4, the loop
            ' reaches 3 and the step after the loop reaches 4.
            tspProgress.Maximum = UltraGrid1.Selected.Rows.Count + 1
            tspProgress.Visible = True
            StatusStrip1.Refresh()

            UltraGrid1.Selected.Rows.Sort()
            For Each ugRow As UltraGridRow In UltraGrid1.Selected.Rows
                If ugRow.Selected Then
                    ugRow.Activate()
                    tspProgress.Value += 1
                    ' The Boolean result is ignored. An exception from the row update leaves the
                    ' loop through the outer Catch.
                    MultiProgramCallFilenamesUpdateRow(ugRow)

                    ' DoEvents lets pending input run, which is how _bolIsEscape can become True
                    ' during the loop. The flag is cleared at the start and again whenever the
                    ' user declines to cancel.
                    Application.DoEvents()
                    If _bolIsEscape Then
                        ' DefaultButton2 makes No the default answer, so a stray Enter keeps the
                        ' loop running.
                        If MyMsgBox.Show(Rm.GetString("Msg_Cancel", "Abbrechen?"),
                                           MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2,
                                           Rm.GetString("Msg_Question", "Frage")) = MsgBoxResult.Yes Then Exit For
                        _bolIsEscape = False
                    End If
                End If
            Next
            tspProgress.Value += 1
            tspProgress.Visible = False

            UltraGrid1.EventManager.AllEventsEnabled = True
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            UltraGrid1.EventManager.AllEventsEnabled = True
            UseWaitCursor = False
            If countSelectedRows = 1 Then _InAction = False Else If countSelectedRows > 1 Then InAction = False
        End Try
    End Sub

    ''' <summary>
    ''' Merges hsMemoNew into the configured column of the active row and always writes the result,
    ''' even when it matches the stored value. It returns False if the database is read-only, the
    ''' column setting is empty, the set is empty, or there is no active data row.
    ''' </summary>
    Public Function ImportFileDirValuesFieldUpdate(hsMemoNew As SortedSet(Of String)) As Boolean
        Try
            If clsGlobal.IsDbReadOnly Then Return False
            Dim strMultiProgramCallImportFileDirValues As String = CStr(StA("ImportFileDirValuesField", ""))
            If strMultiProgramCallImportFileDirValues.Length = 0 Then Return False
            If hsMemoNew Is Nothing OrElse hsMemoNew.Count = 0 Then Return False

            Dim ugRow As UltraGridRow = UltraGrid1.ActiveRow
            If ugRow Is Nothing Then Return False
            If ugRow.IsDataRow = False Then Return False

            Dim drRow As DataRow = CType(ugRow.ListObject, DataRowView).Row
            Dim strDrvv1 As String = CStr(drRow("Filename"))
            Dim strMemoOld As String = NZ(drRow(strMultiProgramCallImportFileDirValues), "")
            Dim hsMemo As New SortedSet(Of String)
            ' Example: an old value "B" & vbNewLine & "A" merged with {"C","A"} gives the sorted
            ' set {A,B,C}, which is saved as "A" & vbNewLine & "B" & vbNewLine & "C". Removing ""
            ' drops blank lines from the old value.
            hsMemo.UnionWith(Vb6Split(strMemoOld, vbNewLine, -1, StringComparison.CurrentCulture))
            hsMemo.UnionWith(hsMemoNew)
            hsMemo.Remove("")
            Dim strMemoNewVal As String = NZ(Join(hsMemo.ToArray(), vbNewLine), "")

            Dim dbCmd As DbCommand = Nothing
            Dim n As Long
            Try
                If DbCnn.State = ConnectionState.Closed Then DbCnn.Open()
                dbCmd = DbCnn.CreateCommand
                dbCmd.CommandText = String.Format("UPDATE NCDATA SET {0}=@{0} WHERE FILENAME=@FILENAME", strMultiProgramCallImportFileDirValues)
                dbCmd.Parameters.Add(clsDbPf.CreateParameter(_dbDc.Pf, "@" & strMultiProgramCallImportFileDirValues, strMemoNewVal))
                dbCmd.Parameters.Add(clsDbPf.CreateParameter(_dbDc.Pf, "@FILENAME", DbType.String, 225, strDrvv1))
                clsDbPf.CommandFix(dbCmd)
                n = CType(dbCmd.ExecuteNonQuery(), Long)
            Finally
                If dbCmd IsNot Nothing Then dbCmd.Dispose()
                If (DbCnn.State = ConnectionState.Open) Then DbCnn.Close()
            End Try
            drRow(strMultiProgramCallImportFileDirValues) = strMemoNewVal
            drRow.AcceptChanges()

            If n = 0 Then Return False

            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

#End Region

#Region "DvrrTimer"

    ''' <summary>
    ''' A non-positive DataVisibleRowsRefreshTimerInterval disables the refresh. The timer is
    ''' created once, so its interval is fixed at creation and later calls only restart it.
    ''' </summary>
    Public Sub DvrrStart()
        Try
            Dim intDrrvTimerInterval As Integer = CInt(clsGlobal.StA("DataVisibleRowsRefreshTimerInterval", 0))
            If intDrrvTimerInterval <= 0 Then Exit Sub
            If _dvrrTimer Is Nothing Then
                _dvrrTimer = New Timer
                _dvrrTimer.Tag = 1
                _dvrrTimer.Stop()
                _dvrrTimer.Interval = intDrrvTimerInterval
            End If
            _dvrrTimer.Start()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Stops the timer and asks any running refresh task to cancel through its token source.
    ''' </summary>
    Public Sub DvrrStop()
        Try
            If _dvrrTimer Is Nothing Then Exit Sub
            _dvrrTimer.Tag = 0
            _dvrrTimer.Stop()
            If _objTaskDvrr IsNot Nothing Then _objTaskDvrr.Cts.Cancel()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub _dvrrTimer_Tick(sender As Object, e As EventArgs) Handles _dvrrTimer.Tick
        Try
            ' The timer is stopped first so that no tick overlaps a running refresh. While
            ' _InAction is set or WinApi.PopupOpen reports a popup, it is simply restarted to try
            ' again after another interval.
            _dvrrTimer.Stop()
            ' If ParentForm is Nothing, the exception is swallowed by the empty Catch and the
            ' timer stays stopped.
            Dim hwnd As IntPtr = Me.ParentForm.Handle
            If _InAction Or WinApi.PopupOpen(hwnd) Then
                _dvrrTimer.Start()
            Else
                DvrrBgw_DoWork(hwnd)
            End If
        Catch
        End Try

    End Sub

    ''' <summary>
    ''' Walks the rows visible in the active scroll region and calls DataRowRefresh by Filename for
    ''' each data row whose RowState is Unchanged, so rows with pending edits are skipped. Progress
    ''' is reported through the task entry keyed by the current task id.
    ''' </summary>
    Private Function DvrrBgw_DoWork2(objMyTask As MyTask) As Boolean
        Dim pti As Integer = Task.CurrentId.Value
        Try
            Dim gridRows As Object() = UltraGrid1.ActiveRowScrollRegion.VisibleRows.All
            Dim objTask As LorvotroProgressChangedEventArgs = Nothing
            If objMyTask IsNot Nothing Then
                objTask = objMyTask(pti)
                objTask.ProgressState = LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText Or LorvotroProgressChangedEventArgs.ProgressStateType.ProgressValue Or LorvotroProgressChangedEventArgs.ProgressStateType.ProgressMax
                objTask.ProgressText = "DataVisibleRowsRefresh"
                ' With 5 visible rows, ProgressMax is 5 and ProgressValue goes from 0 to 4.
                objTask.ProgressMax = gridRows.Count
            End If

            Dim strDrvv1 As String = ""
            For rmin As Integer = 0 To gridRows.Count - 1
                ' The elements of the visible-rows array are typed Object, so .Row is a late-bound
                ' call.
                Dim gridRow As UltraGridRow = gridRows(rmin).Row

                If gridRow.IsDataRow Then
                    Dim drRow As DataRow = CType(gridRow.ListObject, DataRowView).Row
                    If drRow.RowState = DataRowState.Unchanged Then
                        strDrvv1 = CStr(drRow("Filename"))
                        DataRowRefresh(strDrvv1)
                    End If
                End If

                If objMyTask IsNot Nothing Then
                    objTask.ProgressValue = rmin
                    If objMyTask IsNot Nothing Then
                        ' ThrowIfCancellationRequested raises an OperationCanceledException. The
                        ' empty Catch absorbs it, so the remaining visible rows are not refreshed.
                        If objMyTask.Po.CancellationToken.IsCancellationRequested Then
                            objMyTask.Po.CancellationToken.ThrowIfCancellationRequested()
                        End If
                    End If
                End If
            Next
            If objMyTask IsNot Nothing Then objTask.ProgressMax = gridRows.Count
        Catch
        End Try

    End Function

#End Region

    ''' <summary>
    ''' Acts as a one-shot delay: the timer stops itself and then applies the row filter. While
    ''' _intFilterClear is 1, nothing is applied and the flag stays 1.
    ''' </summary>
    Private Sub RowFilterTimer_Tick(sender As Object, e As EventArgs) Handles RowFilterTimer.Tick
        Try
            CType(sender, Timer).Stop()
            If _intFilterClear = 1 Then Exit Sub
            FilterRowApply(True)
            _intFilterClear = 0
        Catch
        End Try
    End Sub

    Private Sub _DlgCamCadLog_ToolClick(sender As Object, e As ctlFilesEventArgs) Handles _DlgCamCadLog.ToolClick
        Try
            ' Under Option Compare Text the = tests ignore case, but StartsWith is a .NET call and
            ' is case-sensitive by default.
            If e.Key = "ToolProgramCall" Or e.Key = "ToolFileImport" Or e.Key.StartsWith("Plugin") Then
                If DemoLocked() Then Exit Sub
            End If

            ' Removes "Tool" regardless of case, so "ToolPluginCtlX" becomes "PluginCtlX". A key
            ' without "Tool" stays unchanged.
            Dim ctlName As String = Replace(e.Key, "Tool", "", , , CompareMethod.Text)

            ' _IsToolClick stays True for the whole dispatch and is reset in Finally, even after
            ' an error.
            _IsToolClick = True
            If e.Key = "ToolProgramCall" Then
                PrgCall(e.File, e.Machine, e.IsMultiProgramCallFilename, e.CadFiles)
            ElseIf e.Key = "ToolFileImport" Then
                clsPeps.FileImport(_objCamData, e.File)
            ElseIf e.Key.StartsWith("PluginCtl") Then
                CtrlShow(e.Key)
                Dim ctl As Control = CtrlGet(ctlName)
                If ctl Is Nothing Then Exit Sub
                Dim ctlCtl As PluginIface.IPluginCtl = _pluginCtlServices.PluginCtlGet(ctl.Name)
                CtrlCaption(ctl.Name, ctl.Text + "/" + ctlCtl.Instance.Caption + String.Format(" - [{0}]", e.File))
                ' Builds a parameter string of the form "/firmcodetype <type> /country <country>
                ' /open" from clsGlobal values before handing over the file name.
                ctlCtl.Instance.Parameter = "/firmcodetype " & clsGlobal.LicenseFirmCodeType & " /country " & clsGlobal.Country & " /open"
                ctlCtl.Instance.Filename = e.File
                ctlCtl = Nothing
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            _IsToolClick = False
        End Try
    End Sub

#Region "DRRV Info"
    ''' <summary>
    ''' Reads and writes the text of status strip item "dvrr". If the item is missing, the getter
    ''' returns an empty string and the setter does nothing.
    ''' </summary>
    Private Property DrrvInfo As String
        Get
            Try
                Return StatusStrip1.Items("dvrr").Text
            Catch
                Return ""
            End Try
        End Get
        Set(ByVal value As String)
            Try
                StatusStrip1.Items("dvrr").Text = value
            Catch
            End Try
        End Set
    End Property
#End Region


End Class
