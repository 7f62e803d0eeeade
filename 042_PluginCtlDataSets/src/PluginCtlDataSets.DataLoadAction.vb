' Fills a cached DataSet for the control's grids and acts on the rows those grids show.
' DataLoadAction opens a connection from a connection descriptor and loads machines and NC data
' through commands copied from templates. It copies the results into the shared tables Item,
' Machine, MachineLocal, NcData and Files, all tagged with one connection key. The other routines
' take the Path cell values of grid rows and pass them to the clipboard, to drag and drop or to a
' file delete. They also open a filter dialog, export a grid to Excel, and delete selected records
' in a background task while both grids suspend row synchronization.
Imports System.ComponentModel
Imports System.Text
Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.IO
Imports System.IO.Compression
Imports Microsoft.VisualBasic
Imports MelneNor
Imports JalleLia
Imports BrariTro
Imports System.Data.SqlClient
Imports EvteVik
Imports MelneNorResources
Imports Infragistics.Win.UltraWinGrid
Imports System.Windows.Forms

Partial Public Class PluginCtlDataSets
    Inherits System.Windows.Forms.UserControl

#Region "Private, Shared"
#End Region

#Region "Chached Db"
    ''' <summary>
    ''' Appends the data of one connection to objDs: one Item row, one Machine row per new key and
    ''' machine pair, one NcData row per NC record and, when bolLoadFiles is set, one Files row per
    ''' file that is not a zip entry. objDs must already hold these tables, and Machine needs a
    ''' two-column primary key because Rows.Find is called with a two-element key.
    ''' </summary>
    Private Sub DataLoadAction(objMyTask As SolmeFen.MyTask, dbDc As BrariTroCls, dbCmdDTpl As IDbCommand, dbCmdMTpl As IDbCommand, _
                               objDs As DataSet, bolLoadFiles As Boolean)
        Dim e As SolmeFen.LorvotroProgressChangedEventArgs = Nothing
        If objMyTask IsNot Nothing Then
            ' Progress args are looked up by the id of the task running this code; their maximum
            ' is first the selected row count of UltraGrid1 and is set to the NC row count once
            ' the data is read.
            e = objMyTask(Task.CurrentId)
            e.ProgressState = 25
            e.ProgressText = clsGlobal.AppResourceManager.GetString("msg_DataLoad", "Daten laden")
            e.ProgressValue = 0
            e.ProgressMax = UltraGrid1.Selected.Rows.Count
        End If

        Dim dbCnn As IDbConnection = dbDc.Pf.CreateConnection
        dbCnn.ConnectionString = dbDc.CnnStr
        Dim strDataCnnKey As String = dbDc.DataCnnKey
        ' For Oracle the initial catalog replaces DataCnnKey, and this value is written into the
        ' Key column of every table filled here.
        If dbDc.DataProviderType = enumDcPfType.Oracle Then
            strDataCnnKey = dbDc.InitialCatalog
        End If
        Dim Row As DataRow
        Row = objDs.Tables("Item").NewRow
        ' Only the four named columns are set and any other Item column keeps its default; the row
        ' is added before the Try, so it remains even when opening or loading fails.
        For Each col As DataColumn In objDs.Tables("Item").Columns
            If col.ColumnName = "Key" Then
                Row.Item(col.ColumnName) = strDataCnnKey
            ElseIf col.ColumnName = "DataProvider" Then
                Row.Item(col.ColumnName) = dbDc.DataProvider
            ElseIf col.ColumnName = "DataSource" Then
                Row.Item(col.ColumnName) = dbDc.DataSource
            ElseIf col.ColumnName = "ConnectionString" Then
                Row.Item(col.ColumnName) = dbDc.CnnStr
            End If
        Next
        objDs.Tables("Item").Rows.Add(Row)

        Try
            If dbCnn.State = ConnectionState.Closed Then
                dbCnn.Open()
            End If

            'Maschinen
            Dim strFileMachineLocal As String = Nothing
            Dim objDsCam As New DsNcData
            Dim dbCmdM As IDbCommand
            dbCmdM = dbCnn.CreateCommand
            ' The command is created on this connection and then filled from the template;
            ' CommandFix is applied to the copy before it runs.
            CmdClone(dbCmdMTpl, dbCmdM)
            clsDbPf.CommandFix(dbCmdM)
            Dim dtMachine As DataTable = objDsCam.Tables("MACHINE")
            ' Machines go into the MACHINE table of a new DsNcData, which is later searched with
            ' Rows.Find by machine name, so that table needs a primary key on that column.
            SolmeFen.MyTask.DataTableLoad(objMyTask, dbCmdM, dtMachine)
            ' The local machine file is resolved from dbDc.DataCnnKey, not from strDataCnnKey, so
            ' under Oracle the file key and the key written to the rows differ.
            strFileMachineLocal = EvteVik.EvteVik.GetFileMachineLocal(dbDc.DataCnnKey)
            If File.Exists(strFileMachineLocal) Then
                ' Clone copies only the schema, so the XML is read against MachineLocal's columns;
                ' each row is imported on its own so that one failing row drops only itself.
                Dim dtLocal As DataTable = objDs.Tables("MachineLocal").Clone
                dtLocal.ReadXml(strFileMachineLocal)
                For Each dr As DataRow In dtLocal.Rows
                    Try
                        objDs.Tables("MachineLocal").ImportRow(dr)
                    Catch ex As Exception
                        ' The insert failed.
                    End Try
                Next
            End If

            'Data
            Dim dbCmd As IDbCommand
            dbCmd = dbCnn.CreateCommand
            CmdClone(dbCmdDTpl, dbCmd)
            clsDbPf.CommandFix(dbCmd)
            Dim dtNcData As DataTable = objDsCam.Tables("NCDATA")
            SolmeFen.MyTask.DataTableLoad(objMyTask, dbCmd, dtNcData)
            ' The connection is closed once both loads are done, since the loop below works only
            ' on in-memory tables and the file system.
            If dbCnn.State = ConnectionState.Open Then
                dbCnn.Close()
            End If

            If e IsNot Nothing Then
                ' Phase 27 counts NC rows, and the value grows by one per row, so with 40 rows it
                ' ends at 40 of 40.
                e.ProgressState = 27
                e.ProgressValue = 0
                e.ProgressMax = dtNcData.Rows.Count
            End If

            For Each rowDc As DataRow In dtNcData.Rows
                If e IsNot Nothing Then
                    e.ProgressValue += 1
                End If
                Dim strFilename As String = rowDc.Item("Filename").ToString
                Dim strMachine As String = rowDc.Item("Machine").ToString
                Dim camMachine As DataRow = dtMachine.Rows.Find(strMachine)

                Dim camData As New CamData(clsGlobal.Country, rowDc, camMachine)

                Dim camFiles As CamFiles = Nothing
                If bolLoadFiles Then
                    ' CamFiles gets the same progress args, so any progress it reports lands on
                    ' this task; search depth and mode come from global settings.
                    camFiles = New CamFiles(camData, clsGlobal.Depth, clsGlobal.FileSearchMode, objMyTask, e)
                End If

                ' A Machine row is added only once per key and machine: for 50 NC rows on 2
                ' machines the first row of each machine adds it, the other 48 find it, and
                ' Machine gains 2 rows.
                Dim rowM As DataRow = objDs.Tables("Machine").Rows.Find(New Object() {strDataCnnKey, strMachine})
                If rowM Is Nothing Then
                    rowM = objDs.Tables("Machine").NewRow
                    ' Directory columns come from camData; every other column is copied by name
                    ' from the database machine row, so each such column of Machine must also
                    ' exist in MACHINE.
                    For Each col As DataColumn In objDs.Tables("Machine").Columns
                        If col.ColumnName = "Key" Then
                            rowM.Item(col.ColumnName) = strDataCnnKey
                        ElseIf col.ColumnName = "PepsDirectory" Then
                            rowM.Item(col.ColumnName) = camData.DirJob
                        ElseIf col.ColumnName = "NcDirectory" Then
                            rowM.Item(col.ColumnName) = camData.DirNc
                        ElseIf col.ColumnName = "OptNcDirectory" Then
                            rowM.Item(col.ColumnName) = camData.DirOpt
                        ElseIf col.ColumnName = "NcExportDirectory" Then
                            rowM.Item(col.ColumnName) = camData.DirNcExport
                        ElseIf col.ColumnName = "ExportDirectory" Then
                            rowM.Item(col.ColumnName) = camData.DirExport
                        Else
                            rowM.Item(col.ColumnName) = camMachine.Item(col.ColumnName)
                        End If
                    Next
                    objDs.Tables("Machine").Rows.Add(rowM)
                End If

                Dim Row2 As DataRow
                Row2 = objDs.Tables("NcData").NewRow
                ' Apart from Key, every NcData column is copied by name from the NCDATA row, so
                ' NCDATA must contain each of them.
                For Each col As DataColumn In objDs.Tables("NcData").Columns
                    If col.ColumnName = "Key" Then
                        Row2.Item(col.ColumnName) = strDataCnnKey
                    Else
                        Row2.Item(col.ColumnName) = rowDc.Item(col.ColumnName)
                    End If
                Next
                objDs.Tables("NcData").Rows.Add(Row2)

                If camFiles IsNot Nothing Then
                    ' Entries inside a zip archive get no Files row; only the remaining dictionary
                    ' keys are treated as file paths.
                    For Each kvp As KeyValuePair(Of String, CamFile) In camFiles.dicFile
                        If kvp.Value.IsZipEntry Then
                            Continue For
                        End If

                        ' The three time columns are set only when the file exists; otherwise they
                        ' keep the column default.
                        Dim fi As New FileInfo(kvp.Key)
                        Dim Row3 As DataRow
                        Row3 = objDs.Tables("Files").NewRow
                        For Each col As DataColumn In objDs.Tables("Files").Columns
                            If col.ColumnName = "Key" Then
                                Row3.Item(col.ColumnName) = strDataCnnKey
                            ElseIf col.ColumnName = "Filename" Then
                                Row3.Item(col.ColumnName) = strFilename
                            ElseIf col.ColumnName = "Path" Then
                                Row3.Item(col.ColumnName) = kvp.Key
                            ElseIf col.ColumnName = "Name" Then
                                Row3.Item(col.ColumnName) = kvp.Value.Filename
                            ElseIf col.ColumnName = "DirectoryName" Then
                                Row3.Item(col.ColumnName) = kvp.Value.DirectoryName
                            ElseIf col.ColumnName = "Extension" Then
                                ' A leading dot is stripped, so ".nc" is stored as "nc" while "nc"
                                ' is stored unchanged.
                                If kvp.Value.Extension.StartsWith(".") Then
                                    Row3.Item(col.ColumnName) = kvp.Value.Extension.Substring(1)
                                Else
                                    Row3.Item(col.ColumnName) = kvp.Value.Extension
                                End If
                            ElseIf col.ColumnName = "FileType" Then
                                Row3.Item(col.ColumnName) = kvp.Value.FileType.ToString
                            ElseIf col.ColumnName = "Hash" Then
                                ' The hash reads the file's content again for each Files row.
                                Row3.Item(col.ColumnName) = EvteVik.EvteVik.GetMD5HashFromFile(kvp.Key)
                            ElseIf col.ColumnName = "FileInfoCreationTime" Then
                                If fi.Exists Then
                                    Row3.Item(col.ColumnName) = fi.CreationTime
                                End If
                            ElseIf col.ColumnName = "FileInfoLastAccessTime" Then
                                If fi.Exists Then
                                    Row3.Item(col.ColumnName) = fi.LastAccessTime
                                End If
                            ElseIf col.ColumnName = "FileInfoLastWriteTime" Then
                                If fi.Exists Then
                                    Row3.Item(col.ColumnName) = fi.LastWriteTime
                                End If
                            End If
                        Next
                        objDs.Tables("Files").Rows.Add(Row3)
                    Next
                End If
            Next
        Finally
            ' The connection is disposed whether or not the load throws; rows already added to
            ' objDs stay in it.
            dbCnn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Every group-by row is expanded as it is initialized, so grouped data in UltraGrid1 opens
    ''' fully expanded; any error is ignored.
    ''' </summary>
    Private Sub UltraGrid1_InitializeGroupByRow(sender As Object, e As Infragistics.Win.UltraWinGrid.InitializeGroupByRowEventArgs) Handles UltraGrid1.InitializeGroupByRow
        Try
            Dim ugr As UltraGridRow = e.Row
            ugr.Expanded = True
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Same as for UltraGrid1: group-by rows of UltraGrid2 start expanded and errors are ignored.
    ''' </summary>
    Private Sub UltraGrid2_InitializeGroupByRow(sender As Object, e As Infragistics.Win.UltraWinGrid.InitializeGroupByRowEventArgs) Handles UltraGrid2.InitializeGroupByRow
        Try
            Dim ugr As UltraGridRow = e.Row
            ugr.Expanded = True
        Catch ex As Exception
        End Try
    End Sub
#End Region

#Region "Grid Files, Explorer"
    ''' <summary>
    ''' Returns the grid in the active dock pane, or Nothing when no pane is active; DirectCast
    ''' throws if that pane holds another control.
    ''' </summary>
    Private Function GetActiveUg() As UltraGrid
        If UltraDockManager1.ActivePane IsNot Nothing Then
            Return DirectCast(UltraDockManager1.ActivePane.Control, UltraGrid)
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Puts the Path values of the given rows on the clipboard as a file drop, in the order of the
    ''' array, after clearing what was there.
    ''' </summary>
    Private Sub FilesCopyToClipboard(arrRows2() As UltraGridRow)
        Try
            ' Clear current clipboard content
            Clipboard.Clear()

            Dim coll As New StringCollection()
            ' ... and add the paths of your files to be copied
            For Each ugr As UltraGridRow In arrRows2
                coll.Add(ugr.Cells("Path").Value)
            Next
            ' Set the list of files to the clipboard, as a string array: the form the Files pane's paste
            ' reads (Mono's SetFileDropList keeps the StringCollection).
            Clipboard.SetData(DataFormats.FileDrop, coll.Cast(Of String).ToArray)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Starts a copy drag of the rows' Path values as a file drop; DoDragDrop returns once the drag
    ''' operation ends.
    ''' </summary>
    Private Sub SetFileDropList(arrRows2() As UltraGridRow)
        Try
            Dim coll As New StringCollection()
            ' ... and add the paths of your files to be copied
            For Each ugr As UltraGridRow In arrRows2
                coll.Add(ugr.Cells("Path").Value)
            Next

            Dim dataObject As New DataObject()
            ' FileDrop is set as a string array, the form the Files pane's drop reads (Mono's
            ' SetFileDropList keeps the StringCollection).
            dataObject.SetData(DataFormats.FileDrop, coll.Cast(Of String).ToArray)
            Me.DoDragDrop(dataObject, DragDropEffects.Copy Or DragDropEffects.Scroll)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the files behind the rows after a confirmation that shows their count, then removes
    ''' the rows from the grid.
    ''' </summary>
    Private Sub FilesRemoveRun(arrRows2() As UltraGridRow)
        Try
            Dim lst As New List(Of String)
            For Each ugr As UltraGridRow In arrRows2
                lst.Add(ugr.Cells("Path").Value)
            Next
            ' Without any paths no question is asked and nothing happens.
            If lst.Count = 0 Then
                Return
            End If

            If MyMsgBox.Show(clsGlobal.AppResourceManager.GetString("Msg_FilesDelete", "Möchten Sie {0} Datei(en) löschen?", lst.Count), MsgBoxStyle.Question + MsgBoxStyle.YesNo, clsGlobal.AppResourceManager.GetString("Msg_Question", "Frage")) = MsgBoxResult.Yes Then
                ' The grid rows are deleted only when the file delete reports Ready; any other
                ' status leaves the rows and reassigns Filename its backing value, as FilterApply
                ' does after a filter change.
                If EvteVik.EvteVik.FilesDelete(lst, True, False, False, Nothing) = enumCamIoStatus.Ready Then
                    For Each ugr As UltraGridRow In arrRows2
                        ugr.Delete(False)
                    Next
                    ' AcceptChanges commits the row deletions, so the rows leave the tables
                    ' instead of staying there as Deleted.
                    _objDs.AcceptChanges()
                Else
                    Filename = _Filename
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "Filter, Print"
    Private Sub FilterApply()
        Try
            ' The saved filter list and the last chosen index come from the app settings,
            ' defaulting to an empty list and 0.
            Dim lstFilterValues As ObjectModel.ObservableCollection(Of String) = clsGlobal.AppSettings("lstFilterValues", New ObjectModel.ObservableCollection(Of String))
            Dim intFilterValues As Integer = clsGlobal.AppSettings("intFilterValues", 0)

            ' Filter
            Dim drP As DataRow = GetParentFormDr()

            Dim objDlg As New dlgFilter
            objDlg.ListBox1.Items.Clear()
            For Each strFilter As String In lstFilterValues
                objDlg.ListBox1.Items.Add(NcDataFilter.GetFilterToString(drP, strFilter))
            Next
            ' The saved index is preselected only if it is in range: with 3 filters and a saved
            ' index of 3, nothing is selected.
            If objDlg.ListBox1.Items.Count > intFilterValues Then
                objDlg.ListBox1.SelectedIndex = intFilterValues
            End If

            If objDlg.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                If objDlg.ListBox1.SelectedIndex > -1 Then
                    ' The index is stored only after OK with a selected entry; Cancel leaves the
                    ' saved index and the data as they were.
                    clsGlobal.AppSettings("intFilterValues", Nothing) = objDlg.ListBox1.SelectedIndex

                    Filename = _Filename
                End If
            End If
            objDlg.Dispose()
            objDlg = Nothing

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub ExcelReport(ug As UltraGrid)
        Try
            ' A timestamp down to milliseconds gives each report its own file name in the temp
            ' folder; a file of that name is deleted before export.
            Dim strTime As String = Now.ToString("yyyyMMddHHmmssfff")
            Dim strPath As String = Path.Combine(Path.GetTempPath, "Report_" & strTime & ".xlsx")

            If File.Exists(strPath) Then
                File.Delete(strPath)
            End If

            ' The grid is exported as a Strict Open XML workbook and then opened through the
            ' shell.
            UltraGridExcelExporter1.Export(ug, strPath, Infragistics.Documents.Excel.WorkbookFormat.StrictOpenXml)
            clsGlobal.ShellExecute(strPath)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "Delete Files and Directories"
    ''' <summary>
    ''' Deletes the selected top-level records of UltraGrid1 in a background task and refreshes the
    ''' parent when the delete has started.
    ''' </summary>
    Private Sub DeleteFromDb()
        Dim bolReload As Boolean = False
        Try
            Using objM As New MelneNor.WaitCursor
                'DirectoryInfo existenz testen usw.
                Dim strGbRecycleBinPath As String = EvteVik.EvteVik.RecycleBinDirInitialize(clsGlobal.CamSettings("RecycleBinDir", ""))

                With UltraGrid1
                    Dim lst As New List(Of Keys)
                    If .Selected.Rows.Count > 0 Then
                        ' Rows are sorted before their Key and Filename values are collected, so
                        ' the task gets them in grid order.
                        .Selected.Rows.Sort()

                        For Each ugr As UltraGridRow In .Selected.Rows
                            lst.Add(New Keys(ugr.Cells("Key").Value, ugr.Cells("Filename").Value))
                        Next
                    End If

                    If lst.Count = 0 Then Return

                    ' Only band 0 rows are deleted, judged by the first selected row; child rows
                    ' stop here without a question.
                    If .Selected.Rows(0).Band.Index <> 0 Then Return

                    Dim intRows As Integer = lst.Count
                    Dim strMessage As String = Nothing
                    If strGbRecycleBinPath.Length = 0 Then 'Dateien werden  direkt in der Pep gelöscht.
                        ' The singular or plural message text is chosen by the row count.
                        If intRows = 1 Then
                            strMessage = clsGlobal.AppResourceManager.GetString("Msg_DataRowDelete", "Wollen Sie {0} Datensatz mit den dazugehörigen Dateien unwiederruflich löschen?", intRows)
                        Else
                            strMessage = clsGlobal.AppResourceManager.GetString("Msg_DataRowsDelete", "Wollen Sie {0} Datensätze mit den dazugehörigen Dateien unwiederruflich löschen?", intRows)
                        End If
                    Else
                        If intRows = 1 Then
                            strMessage = clsGlobal.AppResourceManager.GetString("Msg_DataRowDeleteZip", "Wollen Sie {0} Datensatz mit den dazugehörigen Dateien in das Papierkorbverzeichnis: '{1}' schieben?", intRows, strGbRecycleBinPath)
                        Else
                            strMessage = clsGlobal.AppResourceManager.GetString("Msg_DataRowsDeleteZip", "Wollen Sie {0} Datensätze mit den dazugehörigen Dateien in das Papierkorbverzeichnis: '{1}' schieben?", intRows, strGbRecycleBinPath)
                        End If
                    End If

                    If MyMsgBox.Show(strMessage, MsgBoxStyle.Question + MsgBoxStyle.YesNo, _
                                 clsGlobal.AppResourceManager.GetString("Msg_Question", "Question")) = MsgBoxResult.No Then Return

                    ' bolReload is set only after the user confirms, so the parent is refreshed
                    ' only when a delete has started.
                    bolReload = True
                    _InActionDelete = True
                    _pluginParent.InAction = True

                    .BeginUpdate()
                    ' The task deletes rows of the tables both grids show: they let go of them until it has ended.
                    .SuspendRowSynchronization()
                    UltraGrid2.SuspendRowSynchronization()
                    Dim strMsg As String = clsGlobal.AssemblyResourceManager.GetString("msg_Delete", "Datensätze löschen")
                    _objTask = New SolmeFen.MyTask(_pluginParent, SolmeFen.MyTask.enumMyTask.mtForm, strMsg)

                    ' The task gets the key list and the shared DataSet; its error text is shown
                    ' after Run if it is not empty.
                    Dim t2 As New Task(Sub() DeleteFromDbAction(_objTask, lst, _objDs))
                    _objTask.TaskAdd(t2)

                    'Task bearbeiten und GUI aktualisieren
                    _objTask.Run(Me, clsGlobal.TaskTimeoutDataLoad)
                    If _objTask.ErrMsg.Length > 0 Then
                        MsgBox(_objTask.ErrMsg)
                    End If
                    _objTask = Nothing
                End With
            End Using

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            ' This block runs on every exit, including the early Returns, so the flag is cleared,
            ' pending changes are accepted and UltraGrid1 reloads its data in each case.
            _InActionDelete = False
            _objDs.AcceptChanges()
            UltraGrid1.ResumeRowSynchronization()
            UltraGrid2.ResumeRowSynchronization()
            UltraGrid1.EndUpdate()
            UltraGrid1.Rows.Refresh(RefreshRow.ReloadData)

            If bolReload Then
                ' The parent reloads its rows only when the delete task was started.
                _pluginParent.DataRowsRefresh()
            End If
        End Try

    End Sub
#End Region

End Class
