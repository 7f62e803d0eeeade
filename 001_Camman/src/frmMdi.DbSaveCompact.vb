' Writes newly added DataSet rows to the database, compacts an Access/Jet database file, and makes
' timestamped backup copies of it when the form closes. DsUpdate walks every table named in
' IClsDataExchange.enumTable and inserts only its added rows, each table in its own transaction.
' SqlClient uses SqlBulkCopy; other providers use data adapters with command-builder INSERTs. When
' _dbDc.NcDataIsTable returns False, the rows of NCDATA are spread over DATA, ELECTRODE, NEST and
' EXTRA. DbCompactWithDlg and DbCompactFormClosing gate DbCompact by settings, prompts and
' provider, and DbSaveFormClosing runs DsSave inside a MyTask. All of them share _dbDc for the
' connection, provider type and database file path.
Option Strict Off
Option Explicit On

Imports System.IO
Imports SolmeFen
Imports MelneNor
Imports JalleLia
Imports BrariTro

Imports Microsoft.Office.Interop

Partial Public Class frmMdi
    Inherits System.Windows.Forms.Form

#Region " Deklarationen"
#End Region

#Region " DsUpdate"
    ''' <summary>
    ''' update dbDc <see cref="SolmeFen.MyTask" Overload="True"/>  -  <see cref="DsNcData.GetStrDataColumns" Overload="True"/> definiert die Tabellen Spalten
    ''' </summary>
    ''' <param name="objMyTask">The object my task.</param>
    ''' <param name="objDs">The object ds.</param>
    Private Sub DsUpdate(objMyTask As MyTask, ByRef objDs As DsNcData)
        Dim dbCnn As System.Data.Common.DbConnection = Nothing
        Try
            ' Task.CurrentId is Nothing outside a running Task, so .Value throws there. DsUpdate
            ' must therefore be started as a Task body.
            Dim intTaskID As Integer = Task.CurrentId.Value
            ' A standalone progress object is created first so the later progress writes always
            ' have a target. It is replaced by the task's own entry only when objMyTask is given.
            Dim evArg As New LorvotroProgressChangedEventArgs(intTaskID)
            If Not (objMyTask Is Nothing) Then
                evArg = objMyTask(intTaskID)
                evArg.ProgressState = 19
                evArg.ProgressText = "DsUpdate"
                evArg.ProgressValue = 0
            End If
            ClsDataExchange.DataSetSetDbNullAndDateTimeAndDatatype(objDs)

            ' Read once before the loop, so every table in this run uses the same split or unsplit
            ' layout for NCDATA.
            Dim bolNcDataIsTable As Boolean = _dbDc.NcDataIsTable()
            dbCnn = _dbDc.Pf.CreateConnection
            dbCnn.ConnectionString = _dbDc.CnnStr
            ' One connection serves all tables. Each table begins and ends its own transaction on
            ' it, so a failure on a later table leaves earlier tables committed.
            If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()

            Dim dtData As DataTable
            Dim strDataTable As String = "NCDATA"
            For Each strTable As String In System.Enum.GetNames(GetType(IClsDataExchange.enumTable))
                If Not (objMyTask Is Nothing) Then
                    ' Cancellation is checked only between tables. The OperationCanceledException
                    ' goes to the outer Catch, which closes the connection and rethrows.
                    If objMyTask.Po.CancellationToken.IsCancellationRequested Then
                        objMyTask.Po.CancellationToken.ThrowIfCancellationRequested()
                    End If
                    evArg.ProgressText = "DsUpdate :" + strTable
                End If
                ' Only Added rows are written, so modified or deleted rows in objDs are never sent
                ' by this method. GetChanges returns Nothing when a table has no added rows, and
                ' such tables are skipped.
                dtData = objDs.Tables(strTable).GetChanges(DataRowState.Added)
                If IsNothing(dtData) Then Continue For

                ' Both SqlClient branches end in Continue For or Throw, so the adapter code
                ' further down runs only for other provider types.
                If _dbDc.DataProviderType = enumDcPfType.SqlClient Then
                    If strTable.ToLower = strDataTable.ToLower And bolNcDataIsTable = False Then
                        ' Column schemas of the four destination tables are read before the
                        ' transaction starts. The restriction array is catalog, owner, table.
                        Dim schemaDt1 As DataTable = dbCnn.GetSchema("Columns", New String() {Nothing, Nothing, "DATA"})
                        Dim schemaDt2 As DataTable = dbCnn.GetSchema("Columns", New String() {Nothing, Nothing, "ELECTRODE"})
                        Dim schemaDt3 As DataTable = dbCnn.GetSchema("Columns", New String() {Nothing, Nothing, "NEST"})
                        Dim schemaDt4 As DataTable = dbCnn.GetSchema("Columns", New String() {Nothing, Nothing, "EXTRA"})
                        Dim trans As SqlClient.SqlTransaction
                        trans = dbCnn.BeginTransaction()
                        Try
                            ' KeepIdentity writes the source identity values instead of letting
                            ' the server generate them. An identity column mapped into several of
                            ' the four tables therefore gets the same value in each.
                            Using bulkCopy As New SqlClient.SqlBulkCopy(dbCnn, SqlClient.SqlBulkCopyOptions.KeepIdentity, trans)
                                bulkCopy.BatchSize = 5000
                                bulkCopy.DestinationTableName = "DATA"
                                ' Only columns present in both the destination table and dtData
                                ' are mapped. For example, if dtData has ID, X and Y and ELECTRODE
                                ' has ID and Y, ELECTRODE receives ID and Y only.
                                For Each row As DataRow In schemaDt1.Rows
                                    Dim strColum As String = row("COLUMN_NAME")
                                    If dtData.Columns.Contains(strColum) Then bulkCopy.ColumnMappings.Add(strColum, strColum)
                                Next
                                evArg.ProgressText = "BulkCopy: " + bulkCopy.DestinationTableName
                                evArg.ProgressMax = dtData.Rows.Count
                                MyTask.SqlBulkCopyWriteToServer(objMyTask, bulkCopy, dtData)
                            End Using

                            ' The same dtData rows are copied again, this time with ELECTRODE's
                            ' column subset; NEST and EXTRA below follow the same pattern.
                            Using bulkCopy As New SqlClient.SqlBulkCopy(dbCnn, SqlClient.SqlBulkCopyOptions.KeepIdentity, trans)
                                bulkCopy.BatchSize = 5000
                                bulkCopy.DestinationTableName = "ELECTRODE"
                                For Each row As DataRow In schemaDt2.Rows
                                    Dim strColum As String = row("COLUMN_NAME")
                                    If dtData.Columns.Contains(strColum) Then bulkCopy.ColumnMappings.Add(strColum, strColum)
                                Next
                                evArg.ProgressText = "BulkCopy: " + bulkCopy.DestinationTableName
                                evArg.ProgressMax = dtData.Rows.Count
                                MyTask.SqlBulkCopyWriteToServer(objMyTask, bulkCopy, dtData)
                            End Using

                            Using bulkCopy As New SqlClient.SqlBulkCopy(dbCnn, SqlClient.SqlBulkCopyOptions.KeepIdentity, trans)
                                bulkCopy.BatchSize = 5000
                                bulkCopy.DestinationTableName = "NEST"
                                For Each row As DataRow In schemaDt3.Rows
                                    Dim strColum As String = row("COLUMN_NAME")
                                    If dtData.Columns.Contains(strColum) Then bulkCopy.ColumnMappings.Add(strColum, strColum)
                                Next
                                evArg.ProgressText = "BulkCopy: " + bulkCopy.DestinationTableName
                                evArg.ProgressMax = dtData.Rows.Count
                                MyTask.SqlBulkCopyWriteToServer(objMyTask, bulkCopy, dtData)
                            End Using

                            Using bulkCopy As New SqlClient.SqlBulkCopy(dbCnn, SqlClient.SqlBulkCopyOptions.KeepIdentity, trans)
                                bulkCopy.BatchSize = 5000
                                bulkCopy.DestinationTableName = "EXTRA"
                                For Each row As DataRow In schemaDt4.Rows
                                    Dim strColum As String = row("COLUMN_NAME")
                                    If dtData.Columns.Contains(strColum) Then bulkCopy.ColumnMappings.Add(strColum, strColum)
                                Next
                                evArg.ProgressText = "BulkCopy: " + bulkCopy.DestinationTableName
                                evArg.ProgressMax = dtData.Rows.Count
                                MyTask.SqlBulkCopyWriteToServer(objMyTask, bulkCopy, dtData)
                            End Using
                            ' One commit covers all four bulk copies, so either the four tables
                            ' all receive the rows or none do.
                            trans.Commit()
                            ' AcceptChanges runs on the table inside objDs, not on the dtData
                            ' copy. This marks the inserted rows Unchanged so a later call does
                            ' not insert them again.
                            objDs.Tables(strTable).AcceptChanges()
                            Continue For
                        Catch ex As Exception
                            If Not (trans Is Nothing) Then
                                ' RejectChanges removes Added rows from the DataTable. A failed
                                ' insert therefore discards the new rows from objDs rather than
                                ' leaving them pending.
                                trans.Rollback()
                                objDs.Tables(strTable).RejectChanges()
                            End If
                            Throw
                        End Try

                    Else
                        Dim trans As SqlClient.SqlTransaction
                        trans = dbCnn.BeginTransaction()
                        Try

                            ' No column mappings are added here, so SqlBulkCopy maps source to
                            ' destination columns by ordinal position. The DataSet table's column
                            ' order must match the database table.
                            Using bulkCopy As New SqlClient.SqlBulkCopy(dbCnn, SqlClient.SqlBulkCopyOptions.KeepIdentity, trans)
                                bulkCopy.BatchSize = 5000
                                bulkCopy.DestinationTableName = strTable
                                evArg.ProgressText = "BulkCopy: " + bulkCopy.DestinationTableName
                                evArg.ProgressMax = dtData.Rows.Count
                                MyTask.SqlBulkCopyWriteToServer(objMyTask, bulkCopy, dtData)
                            End Using
                            trans.Commit()
                            objDs.Tables(strTable).AcceptChanges()
                            Continue For
                        Catch ex As Exception
                            If Not (trans Is Nothing) Then
                                trans.Rollback()
                                objDs.Tables(strTable).RejectChanges()
                            End If
                            Throw
                        End Try
                    End If
                End If


                ' Non-SqlClient path. Each of the four tables gets its own SELECT with the column
                ' list from GetStrDataColumns, and a command builder derives the INSERT from that
                ' SELECT.
                If strTable.ToLower = strDataTable.ToLower And bolNcDataIsTable = False Then
                    Dim dbCmdData As System.Data.Common.DbCommand = _dbDc.Pf.CreateCommand
                    Dim strColumn As String = objDs.GetStrDataColumns("DATA", "")
                    dbCmdData.CommandText = "SELECT " + strColumn + " FROM DATA"
                    dbCmdData.Connection = dbCnn

                    Dim dbDaData As System.Data.Common.DbDataAdapter = _dbDc.Pf.CreateDataAdapter
                    ' AddWithKey lets the adapter pick up key information from the SELECT schema,
                    ' which the command builder uses to build its commands.
                    dbDaData.MissingSchemaAction = MissingSchemaAction.AddWithKey
                    dbDaData.SelectCommand = dbCmdData

                    Dim dbCmbData As System.Data.Common.DbCommandBuilder = _dbDc.Pf.CreateCommandBuilder
                    dbCmbData.ConflictOption = clsGlobal.CbConflictOption
                    dbCmbData.DataAdapter = dbDaData
                    dbDaData.InsertCommand = dbCmbData.GetInsertCommand()

                    Dim dbCmdElectrode As System.Data.Common.DbCommand = _dbDc.Pf.CreateCommand
                    Dim strColumnEl As String = objDs.GetStrDataColumns("ELECTRODE", "")
                    dbCmdElectrode.CommandText = "SELECT " + strColumnEl + " FROM ELECTRODE"
                    dbCmdElectrode.Connection = dbCnn

                    Dim dbDaElectrode As System.Data.Common.DbDataAdapter = _dbDc.Pf.CreateDataAdapter
                    dbDaElectrode.MissingSchemaAction = MissingSchemaAction.AddWithKey
                    dbDaElectrode.SelectCommand = dbCmdElectrode

                    Dim dbCmbElectrode As System.Data.Common.DbCommandBuilder = _dbDc.Pf.CreateCommandBuilder
                    dbCmbElectrode.ConflictOption = clsGlobal.CbConflictOption
                    dbCmbElectrode.DataAdapter = dbDaElectrode
                    dbDaElectrode.InsertCommand = dbCmbElectrode.GetInsertCommand()

                    Dim dbCmdNest As System.Data.Common.DbCommand = _dbDc.Pf.CreateCommand
                    Dim strColumnNe As String = objDs.GetStrDataColumns("NEST", "")
                    dbCmdNest.CommandText = "SELECT " + strColumnNe + " FROM NEST"
                    dbCmdNest.Connection = dbCnn

                    Dim dbDaNest As System.Data.Common.DbDataAdapter = _dbDc.Pf.CreateDataAdapter
                    dbDaNest.MissingSchemaAction = MissingSchemaAction.AddWithKey
                    dbDaNest.SelectCommand = dbCmdNest

                    Dim dbCmbNest As System.Data.Common.DbCommandBuilder = _dbDc.Pf.CreateCommandBuilder
                    dbCmbNest.ConflictOption = clsGlobal.CbConflictOption
                    dbCmbNest.DataAdapter = dbDaNest
                    dbDaNest.InsertCommand = dbCmbNest.GetInsertCommand()

                    Dim dbCmdExtra As System.Data.Common.DbCommand = _dbDc.Pf.CreateCommand
                    Dim strColumnEx As String = objDs.GetStrDataColumns("EXTRA", "")
                    dbCmdExtra.CommandText = "SELECT " + strColumnEx + " FROM EXTRA"
                    dbCmdExtra.Connection = dbCnn

                    Dim dbDaExtra As System.Data.Common.DbDataAdapter = _dbDc.Pf.CreateDataAdapter
                    dbDaExtra.MissingSchemaAction = MissingSchemaAction.AddWithKey
                    dbDaExtra.SelectCommand = dbCmdExtra

                    Dim dbCmbExtra As System.Data.Common.DbCommandBuilder = _dbDc.Pf.CreateCommandBuilder
                    dbCmbExtra.ConflictOption = clsGlobal.CbConflictOption
                    dbCmbExtra.DataAdapter = dbDaExtra
                    dbDaExtra.InsertCommand = dbCmbExtra.GetInsertCommand()

                    ' A single transaction spans the four adapters. Each INSERT command must carry
                    ' it, because the provider does not attach commands to a pending local
                    ' transaction on its own.
                    Dim dbTrans As System.Data.Common.DbTransaction = dbCnn.BeginTransaction()
                    Try
                        dbDaData.InsertCommand.Transaction = dbTrans
                        dbDaElectrode.InsertCommand.Transaction = dbTrans
                        dbDaNest.InsertCommand.Transaction = dbTrans
                        dbDaExtra.InsertCommand.Transaction = dbTrans

                        If Not IsNothing(dtData) Then
                            evArg.ProgressText = "DataAdapterUpdate: Data"
                            evArg.ProgressMax = dtData.Rows.Count
                            ' Every adapter gets a fresh GetChanges copy. Whatever one update does
                            ' to the row states of its copy cannot affect the rows handed to the
                            ' next adapter.
                            MyTask.DataAdapterUpdate(objMyTask, dbDaData, dtData.GetChanges(DataRowState.Added))

                            evArg.ProgressText = "DataAdapterUpdate: Electrode"
                            evArg.ProgressMax = dtData.Rows.Count
                            MyTask.DataAdapterUpdate(objMyTask, dbDaElectrode, dtData.GetChanges(DataRowState.Added))

                            evArg.ProgressText = "DataAdapterUpdate: Nest"
                            evArg.ProgressMax = dtData.Rows.Count
                            MyTask.DataAdapterUpdate(objMyTask, dbDaNest, dtData.GetChanges(DataRowState.Added))

                            evArg.ProgressText = "DataAdapterUpdate: Extra"
                            evArg.ProgressMax = dtData.Rows.Count
                            MyTask.DataAdapterUpdate(objMyTask, dbDaExtra, dtData.GetChanges(DataRowState.Added))
                        End If

                        dbTrans.Commit()
                        objDs.Tables(strTable).AcceptChanges()
                    Catch ex As Exception
                        ' Rollback undoes every adapter insert for this table, and RejectChanges
                        ' drops the new rows from objDs. The exception then reaches the outer
                        ' Catch.
                        dbTrans.Rollback()
                        objDs.Tables(strTable).RejectChanges()
                        Throw

                    End Try
                    ' Disposal is reached only after a commit, because the Catch always rethrows.
                    dbTrans.Dispose()
                Else

                    ' Any other table, or NCDATA when NcDataIsTable is True, is written to the
                    ' database table of the same name through one adapter.
                    Dim dbCmdData As System.Data.Common.DbCommand = _dbDc.Pf.CreateCommand
                    Dim strColumn As String = objDs.GetStrDataColumns(strTable, "")
                    dbCmdData.CommandText = "SELECT " + strColumn + " FROM " + strTable
                    dbCmdData.Connection = dbCnn

                    Dim dbDaTable As System.Data.Common.DbDataAdapter = _dbDc.Pf.CreateDataAdapter
                    dbDaTable.MissingSchemaAction = MissingSchemaAction.AddWithKey
                    dbDaTable.SelectCommand = dbCmdData

                    Dim dbCbTable As System.Data.Common.DbCommandBuilder = _dbDc.Pf.CreateCommandBuilder
                    dbCbTable.ConflictOption = clsGlobal.CbConflictOption
                    dbCbTable.DataAdapter = dbDaTable
                    dbDaTable.InsertCommand = dbCbTable.GetInsertCommand()

                    Dim dbTrans As System.Data.Common.DbTransaction = dbCnn.BeginTransaction()
                    Try
                        ' The INSERT command is bound to this table's transaction, as in the
                        ' four-table case above.
                        dbDaTable.InsertCommand.Transaction = dbTrans

                        If Not IsNothing(dtData) Then
                            evArg.ProgressText = "DataAdapterUpdate: " + strTable
                            evArg.ProgressMax = dtData.Rows.Count
                            MyTask.DataAdapterUpdate(objMyTask, dbDaTable, dtData.GetChanges(DataRowState.Added))
                        End If

                        dbTrans.Commit()
                        objDs.Tables(strTable).AcceptChanges()
                    Catch ex As Exception
                        dbTrans.Rollback()
                        objDs.Tables(strTable).RejectChanges()
                        Throw

                    End Try
                    dbTrans.Dispose()
                End If
            Next

            ' Normal end. The connection is closed only after every table has been processed.
            If dbCnn.State = ConnectionState.Open Then dbCnn.Close()
        Catch
            ' Any failure, including cancellation, closes the connection and rethrows. Tables
            ' already committed in this run stay committed.
            If dbCnn IsNot Nothing Then dbCnn.Close()
            Throw
        End Try

    End Sub

#End Region ' DsUpdate

#Region "DbCompact"
    ''' <summary>
    ''' Returns False without touching files if the table check fails, the provider is not OleDbJet,
    ''' or IsDbClose reports False. For data.mdb it leaves data.org as the pre-compact copy,
    ''' compacts into data.bak, and copies data.bak back over data.mdb.
    ''' </summary>
    Private Function DbCompact() As Boolean
        Try
            If _dbDc.CheckCnnTables(True) = False Then Return False
            If _dbDc.DataProviderType <> enumDcPfType.OleDbJet Then Return False
            If clsAccdb.IsDbClose(_dbDc.DataSourceFile, True) = False Then Return False

            StatusStripText(clsGlobal.Rm.GetString("Msg_DsSave_Begin", "Datenbank sichern '{0}' ...", _dbDc.DataSourceFile))

            Dim strAcc As String = _dbDc.DataSourceFile
            Dim strCopy As String = Path.ChangeExtension(strAcc, ".org")
            Dim strBackupFile As String = Path.ChangeExtension(strAcc, ".bak")

            ' The previous .org copy is deleted first, because File.Copy below is called with
            ' overwrite False.
            If File.Exists(strCopy) = True Then
                EvteVik.EvteVik.FileDelete(strCopy, True)
            End If
            ' This single data.org copy is separate from DsSave's timestamped backups, which are
            ' named like data_mdb_yyyyMMdd_HHmmssfff.org.
            File.Copy(strAcc, strCopy, False)

            ' DAO's CompactDatabase creates a new destination file and fails if that file already
            ' exists, so any leftover .bak is removed first.
            If File.Exists(strBackupFile) = True Then
                EvteVik.EvteVik.FileDelete(strBackupFile, True)
            End If
            Dim objDbEngine As New Access.Dao.DBEngine()
            objDbEngine.CompactDatabase(strAcc, strBackupFile)
            ' The compacted file replaces the original by overwriting it. If this step fails, the
            ' data.org copy still holds the pre-compact state.
            File.Copy(strBackupFile, strAcc, True)
            If File.Exists(strBackupFile) = True Then
                EvteVik.EvteVik.FileDelete(strBackupFile, True)
            End If

            StatusStripText("")
            Return True
        Catch
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Manual compaction: tells the user when the database is not Jet, asks for confirmation, and
    ''' reports success. When DbCompact returns False no message follows.
    ''' </summary>
    Private Sub DbCompactWithDlg()
        Try
            If _dbDc.CheckCnnTables(True) = False Then Exit Sub
            If _dbDc.DataProviderType <> enumDcPfType.OleDbJet Then
                MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_DbCompactWrongFormat", "Die aktuelle Datenbank ist keine MS-Access Datenbank!"), MsgBoxStyle.Information, clsGlobal.Rm.GetString("Msg_Info", "Information"))
                Exit Sub
            End If
            If MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_DbCompactQuestion", "Wollen Sie die Datenbank: '{0}' komprimieren?", _dbDc.DataSourceFile), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, clsGlobal.Rm.GetString("Msg_Question", "Question")) = MsgBoxResult.No Then Exit Sub

            If DbCompact() Then MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_DbCompactFinished", "Finished Compacting Database!"), MsgBoxStyle.Information, clsGlobal.Rm.GetString("Msg_Info", "Information"))

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Compaction on close, driven by the DbCompactMode setting, which defaults to NotCompact. A
    ''' read-only database is skipped here, a check DbCompact itself does not make.
    ''' </summary>
    Private Sub DbCompactFormClosing()
        Try
            Dim enumCompactMode As clsPGAllUsersSettings.enumDbCompactMode = clsGlobal.StA("DbCompactMode", clsPGAllUsersSettings.enumDbCompactMode.NotCompact)
            If enumCompactMode = clsPGAllUsersSettings.enumDbCompactMode.NotCompact Then Exit Sub
            If _dbDc.CheckCnnTables(True) = False Then Exit Sub
            If clsGlobal.IsDbReadOnly = True Then Exit Sub
            If _dbDc.DataProviderType <> enumDcPfType.OleDbJet Then Exit Sub

            ' Only AskBeforeCompact prompts; any other mode that is not NotCompact compacts
            ' without asking.
            If enumCompactMode = clsPGAllUsersSettings.enumDbCompactMode.AskBeforeCompact Then
                If MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_DbCompactQuestion", "Wollen Sie die Datenbank: '{0}' komprimieren?", _dbDc.DataSourceFile), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, clsGlobal.Rm.GetString("Msg_Question", "Question")) = MsgBoxResult.No Then
                    Exit Sub
                End If
            End If
            ' The Boolean result is ignored, and failures are shown by the Catch below.
            DbCompact()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub
#End Region ' DbCompact

#Region " DbSave"
    ''' <summary>
    ''' Backup on close, driven by DbSaveMode (default NotSave) and DbSaveCount (default 1). A count
    ''' of 0 disables it just as NotSave does.
    ''' </summary>
    Private Sub DbSaveFormClosing()
        Try
            Dim enumSaveMode As clsPGAllUsersSettings.enumDbSaveMode = clsGlobal.StA("DbSaveMode", clsPGAllUsersSettings.enumDbSaveMode.NotSave)
            If enumSaveMode = clsPGAllUsersSettings.enumDbSaveMode.NotSave Then Exit Sub
            If CInt(clsGlobal.StA("DbSaveCount", 1)) = 0 Then Exit Sub

            If _dbDc.CheckCnnTables(True) = False Then Exit Sub
            If clsGlobal.IsDbReadOnly = True Then Exit Sub
            If _dbDc.DataProviderType <> enumDcPfType.OleDbJet Then Exit Sub

            ' Only AskBeforeSave prompts; other save modes continue straight to the backup.
            If enumSaveMode = clsPGAllUsersSettings.enumDbSaveMode.AskBeforeSave Then
                If MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_DbSaveQuestion", "Wollen Sie die Datenbank: '{0}' sichern?", _dbDc.DataSourceFile), MsgBoxStyle.Question Or MsgBoxStyle.YesNo, clsGlobal.Rm.GetString("Msg_Question", "Question")) = MsgBoxResult.No Then
                    Exit Sub
                End If
            End If

            ' A backup task is started only when _objTask is not already set. The field is cleared
            ' right after Run returns.
            If _objTask Is Nothing Then
                _objTask = New MyTask(Me, MyTask.enumMyTask.mtForm, clsGlobal.Rm.GetString("msg_DataSave", "Daten sichern"))
                ' DsSave is called with bolMsg False, so its CheckCnnTables call gets False and
                ' its errors are not shown to the user.
                _objTask.TaskAdd(New Task(Sub() DsSave(_objTask, False)))
                _objTask.Run(Me, clsGlobal.TaskTimeoutTask)
                _objTask = Nothing
            End If


        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub
#End Region ' DbSave

#Region " DsSave"
    ''' <summary>
    ''' Writes timestamped XML and/or file copies of the Jet database next to it, then prunes old
    ''' copies down to DbSaveCount. Does nothing when the count is 0, the database is read-only, or
    ''' the provider is not OleDbJet.
    ''' </summary>
    Private Sub DsSave(objMyTask As MyTask, bolMsg As Boolean)

        Try
            ' As in DsUpdate, this needs to run inside a Task, or .Value throws.
            Dim intTaskID As Integer = Task.CurrentId.Value
            If Not (objMyTask Is Nothing) Then
                Dim evArg As LorvotroProgressChangedEventArgs = objMyTask(intTaskID)
                evArg.ProgressState = 19
                evArg.ProgressText = "DsSave"
                evArg.ProgressValue = 0
            End If

            ' A negative count passes this check but fails the intCount > 0 tests below, so
            ' backups are still written but never pruned.
            Dim intCount As Integer = clsGlobal.StA("DbSaveCount", 1)
            If intCount = 0 Then Exit Sub
            ' DbSaveFileMode is tested with And, so the xml and db flags can both be set, and then
            ' both kinds of backup are made.
            Dim enumSaveMode As clsPGAllUsersSettings.enumDbSaveFileMode =
                CType(clsGlobal.StA("DbSaveFileMode", clsPGAllUsersSettings.enumDbSaveFileMode.db), clsPGAllUsersSettings.enumDbSaveFileMode)

            If _dbDc.CheckCnnTables(bolMsg) = False Then Exit Sub
            If clsGlobal.IsDbReadOnly = True Then Exit Sub
            If _dbDc.DataProviderType <> enumDcPfType.OleDbJet Then Exit Sub

            Dim fiMdb As New System.IO.FileInfo(_dbDc.DataSourceFile)
            ' Dots are replaced so the extension becomes part of the base name: data.mdb becomes
            ' data_mdb.
            Dim strDbDateiname As String = fiMdb.Name.Replace(".", "_")

            StatusStripText(clsGlobal.Rm.GetString("Msg_DsSave_Begin", "Datenbank sichern '{0}' ...", _dbDc.DataSourceFile))
            If (enumSaveMode And clsPGAllUsersSettings.enumDbSaveFileMode.xml) = clsPGAllUsersSettings.enumDbSaveFileMode.xml Then
                ' The timestamp is the database file's LastWriteTime, not the current time. If the
                ' file has not changed since the last backup, the name already exists and nothing
                ' new is written.
                Dim strPfadDateiname As String = System.IO.Path.Combine(fiMdb.DirectoryName, strDbDateiname & "_" & fiMdb.LastWriteTime.ToString("yyyyMMdd_HHmmssfff") & ".xml")
                If System.IO.File.Exists(strPfadDateiname) = False Then
                    DsToXml(objMyTask, strPfadDateiname, bolMsg)

                    'Alte Dateien löschen
                    If intCount > 0 Then
                        ' The wildcards match the 8 characters of yyyyMMdd and the 9 of HHmmssfff,
                        ' so only backups of this database in this naming pattern are picked up.
                        Dim strDeleteFilter As String = strDbDateiname & "_????????_?????????.xml"
                        Dim strFiles() As String = System.IO.Directory.GetFiles(fiMdb.DirectoryName, strDeleteFilter, System.IO.SearchOption.TopDirectoryOnly)
                        If intCount > 0 And strFiles.Length > intCount Then
                            ' Deletes the first Length minus intCount files in the order GetFiles
                            ' returns them and never the file just written. For example, with
                            ' count 3 and 5 files, indices 0 and 1 are deleted.
                            For i As Integer = 0 To strFiles.Length - intCount - 1
                                If strFiles(i).ToLower <> strPfadDateiname.ToLower Then EvteVik.EvteVik.FileDelete(strFiles(i), True)
                            Next
                        End If
                    End If
                End If
            End If

            If (enumSaveMode And clsPGAllUsersSettings.enumDbSaveFileMode.db) = clsPGAllUsersSettings.enumDbSaveFileMode.db Then
                ' The same naming and pruning is applied to plain copies of the database file with
                ' the .org extension.
                Dim strPfadDateiname As String = System.IO.Path.Combine(fiMdb.DirectoryName, strDbDateiname & "_" & fiMdb.LastWriteTime.ToString("yyyyMMdd_HHmmssfff") & ".org")
                If System.IO.File.Exists(strPfadDateiname) = False Then
                    ' CopyTo does not overwrite, and the existence check above ensures the target
                    ' is new.
                    fiMdb.CopyTo(strPfadDateiname)

                    'Alte Dateien löschen
                    If intCount > 0 Then
                        Dim strDeleteFilter As String = strDbDateiname & "_????????_?????????.org"
                        Dim strFiles() As String = System.IO.Directory.GetFiles(fiMdb.DirectoryName, strDeleteFilter, System.IO.SearchOption.TopDirectoryOnly)
                        If intCount > 0 And strFiles.Length > intCount Then
                            For i As Integer = 0 To strFiles.Length - intCount - 1
                                If strFiles(i).ToLower <> strPfadDateiname.ToLower Then EvteVik.EvteVik.FileDelete(strFiles(i), True)
                            Next
                        End If
                    End If
                End If
            End If


            StatusStripText("")

        Catch ex As Exception
            ' Errors are shown only when bolMsg is True; otherwise they are swallowed and the
            ' status text is left as it was.
            If bolMsg Then MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub
#End Region ' DsSave
End Class
