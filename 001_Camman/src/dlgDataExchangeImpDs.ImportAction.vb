' Writes an imported data set into the database and keeps the import dialog's status bar in step
' with the grid. ImportFromDsAction can first save the source set to XML and empty the target
' tables. It then writes added rows and afterwards modified rows of the destination set, table by
' table. Inserts on SQL Server use SqlBulkCopy; everything else uses data adapters whose commands
' a command builder generates. When the database does not hold NcData as one table, its rows are
' cleared from and written to DATA, ELECTRODE, NEST and EXTRA together. StatusStripInit creates
' the named status items that StatusStripText later fills, and the grid handlers trigger that
' refresh.
Option Strict On

Imports MelneNor
Imports MelneNor.UGrid
Imports JalleLia
Imports BrariTro
Imports SolmeFen

Imports Infragistics.Win.UltraWinGrid

Imports System.Data.SqlClient
Imports System.Data.Common

Partial Public Class dlgDataExchangeImpDs
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' In this method _objDsDst supplies the rows written to the database, while _objDsSrc is only
    ''' saved to XML.
    ''' </summary>
    Private _objDsDst As DsNcData
    Private _objDsSrc As DsNcData
    ''' <summary>
    ''' Counts of added rows per table name. StatusStripText looks up the entry named by
    ''' _objImpDs.ImpTable, so a key must exist for whichever table is shown.
    ''' </summary>
    Private _dicDtAdded As Dictionary(Of String, Long)
    ''' <summary>
    ''' Counts of modified rows per table name, read alongside _dicDtAdded in StatusStripText with
    ''' the same key.
    ''' </summary>
    Private _dicDtModified As Dictionary(Of String, Long)
    ''' <summary>
    ''' Supplies the provider factory Pf, the connection string, the provider type and the NcData
    ''' layout check; every connection, command, adapter and builder below comes from it.
    ''' </summary>
    Private _dbDc As BrariTro.BrariTroCls
    ''' <summary>
    ''' Import options read during the write: ImpDbClear, ImpDbOnlyMachines, and ImpTable, which
    ''' selects the status-bar counts.
    ''' </summary>
    Private _objImpDs As clsDataExchangeImpDs

    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents UltraGrid1 As Infragistics.Win.UltraWinGrid.UltraGrid

#Region "Public Function"
    ''' <summary>
    ''' Writes the changes of _objDsDst to the database in this order: optional XML backup, optional
    ''' clearing, then added rows and then modified rows, table by table. Each table write runs in
    ''' its own transaction. Cancellation is checked only when objMyTask is given. On an exception
    ''' the current table's transaction is rolled back and the exception is rethrown to the caller.
    ''' </summary>
    Public Sub ImportFromDsAction(ByVal objMyTask As MyTask, ByVal bolImpDbSaveToXml As Boolean, ByVal strImpDbSaveXml As String)
        Dim cnn As DbConnection = Nothing
        Try
            ' Task.CurrentId is Nothing outside a running Task, and reading Value then throws.
            ' This method must therefore run on a task, and the id is the key of this run's
            ' progress entry in objMyTask.
            Dim intProgressNo As Integer = Task.CurrentId.Value
            Dim objProgressChangedEventArgs As LorvotroProgressChangedEventArgs = Nothing
            ' Without objMyTask no progress is reported. The cancellation and progress blocks
            ' below test objMyTask rather than this variable, so they rely on Item returning an
            ' entry for the current id.
            If objMyTask IsNot Nothing Then objProgressChangedEventArgs = objMyTask.Item(intProgressNo)
            Dim arrImpTable() As String = [Enum].GetNames(GetType(JalleLia.IClsDataExchange.enumTable))

            If bolImpDbSaveToXml Then
                If objProgressChangedEventArgs IsNot Nothing Then
                    objProgressChangedEventArgs.ProgressState = LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText
                    objProgressChangedEventArgs.ProgressText = "DsToXml: " & strImpDbSaveXml
                End If
                ' The backup is written before the connection is opened, so the XML file exists
                ' even if the database write later fails; WriteXml with only a path writes the
                ' data without the schema.
                _objDsSrc.WriteXml(strImpDbSaveXml)
            End If

            ' All database objects come from the provider factory, so this code does not depend on
            ' one provider; only the bulk-copy branch casts to the SQL Server types.
            cnn = _dbDc.Pf.CreateConnection()
            cnn.ConnectionString = _dbDc.CnnStr
            ' Read once and used in both the clear and the write phases. When False, NcData is not
            ' a single table and its rows live in DATA, ELECTRODE, NEST and EXTRA.
            Dim bolNcDataIsTable As Boolean = _dbDc.NcDataIsTable()

            ' A connection fresh from the factory is closed, so this opens it. It stays open
            ' through every step below and is closed at the end or in the error handler.
            If cnn.State = ConnectionState.Closed Then cnn.Open()

            Dim strNcData As String = "NCDATA"
            Dim cmd As DbCommand = Nothing
            If _objImpDs.ImpDbClear Then
                ' Clearing always uses the full enum list, even when ImpDbOnlyMachines later
                ' limits the write to Machine.
                arrImpTable = [Enum].GetNames(GetType(JalleLia.IClsDataExchange.enumTable))
                ' Tables are emptied in the reverse of the enum's declaration order: names A, B, C
                ' are deleted as C, B, A. The write loop later runs in declaration order.
                For Each strImpTable As String In arrImpTable.Reverse
                    If objMyTask IsNot Nothing Then
                        objMyTask.Po.CancellationToken.ThrowIfCancellationRequested()
                        objProgressChangedEventArgs.ProgressState = LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText
                        objProgressChangedEventArgs.ProgressText = "DsUpdate Delete :" & strImpTable
                    End If

                    ' For a split NcData, the four sub tables are emptied inside one transaction,
                    ' so either all of them are cleared or, on any failure, all of them are kept.
                    If strImpTable = "NcData" And bolNcDataIsTable = False Then
                        Dim trans As DbTransaction = cnn.BeginTransaction

                        Try
                            cmd = _dbDc.Pf.CreateCommand
                            cmd.CommandText = "DELETE FROM DATA"
                            cmd.Connection = cnn
                            clsDbPf.CommandFix(cmd)
                            cmd.Transaction = trans
                            MyTask.CommandExecuteNonQuery(objMyTask, cmd)

                            cmd = _dbDc.Pf.CreateCommand
                            cmd.CommandText = "DELETE FROM ELECTRODE"
                            cmd.Connection = cnn
                            clsDbPf.CommandFix(cmd)
                            cmd.Transaction = trans
                            MyTask.CommandExecuteNonQuery(objMyTask, cmd)

                            cmd = _dbDc.Pf.CreateCommand
                            cmd.CommandText = "DELETE FROM EXTRA"
                            cmd.Connection = cnn
                            clsDbPf.CommandFix(cmd)
                            cmd.Transaction = trans
                            MyTask.CommandExecuteNonQuery(objMyTask, cmd)

                            cmd = _dbDc.Pf.CreateCommand
                            cmd.CommandText = "DELETE FROM NEST"
                            cmd.Connection = cnn
                            clsDbPf.CommandFix(cmd)
                            cmd.Transaction = trans
                            MyTask.CommandExecuteNonQuery(objMyTask, cmd)

                            trans.Commit()
                        Catch ex As Exception
                            ' Rollback undoes whichever of the four deletes already ran. Throw
                            ' then leaves the loop and reaches the outer handler, which closes the
                            ' connection.
                            trans.Rollback()
                            Throw
                        End Try
                        trans.Dispose()
                    Else
                        ' Every other table is emptied by one DELETE that gets no transaction and
                        ' is executed directly rather than through MyTask, so each table's delete
                        ' takes effect on its own.
                        cmd = _dbDc.Pf.CreateCommand
                        cmd.CommandText = "DELETE FROM " & strImpTable
                        cmd.Connection = cnn
                        clsDbPf.CommandFix(cmd)
                        cmd.ExecuteNonQuery()
                    End If
                Next
            End If

            ' Only the Machine table is written in this mode.
            If _objImpDs.ImpDbOnlyMachines Then
                arrImpTable = {"Machine"}
            Else
                arrImpTable = [Enum].GetNames(GetType(JalleLia.IClsDataExchange.enumTable))
            End If

            'Änderungen in den DataTable aktivieren   
            Dim dt As DataTable = Nothing
            ' Pass 0 writes added rows and pass 1 writes modified rows, each over all tables. With
            ' tables A and B the order is A added, B added, A modified, B modified, so every
            ' insert is done before any update.
            For i As Integer = 0 To 1
                For Each strTable As String In arrImpTable
                    If objMyTask IsNot Nothing Then
                        objMyTask.Po.CancellationToken.ThrowIfCancellationRequested()
                        objProgressChangedEventArgs.ProgressState = 19
                        objProgressChangedEventArgs.ProgressText = "DsUpdate :" & strTable
                        objProgressChangedEventArgs.ProgressValue = 0
                    End If

                    'Geänderte DataRows finden
                    If i = 0 Then
                        ' GetChanges returns a copy holding only the rows in the given state, or
                        ' Nothing when there are none. Writing the copy leaves the row states in
                        ' _objDsDst unchanged, so the data set still shows these rows as added or
                        ' modified after the import.
                        dt = _objDsDst.Tables(strTable).GetChanges(DataRowState.Added)
                    Else
                        dt = _objDsDst.Tables(strTable).GetChanges(DataRowState.Modified)
                    End If

                    ' A table with no rows in this pass's state is skipped, so no adapter, command
                    ' or transaction is created for it.
                    If IsNothing(dt) Then Continue For

                    '--------------------------------- Write to Db NETBULK
                    If _dbDc.DataProviderType = BrariTro.enumDcPfType.MsSql And i = 0 Then

                        ' Both sides are lower-cased, so a table named NcData matches strNcData
                        ' whatever its letter case.
                        If strTable.ToLower = strNcData.ToLower And bolNcDataIsTable = False Then
                            '------------------------------------ Neue Subtabellen schreiben
                            '--------------------- Get Columns from sub table
                            Dim dtData As DataTable = cnn.GetSchema("Columns", {Nothing, Nothing, "DATA"})
                            Dim dtElectrode As DataTable = cnn.GetSchema("Columns", {Nothing, Nothing, "ELECTRODE"})
                            Dim dtNest As DataTable = cnn.GetSchema("Columns", {Nothing, Nothing, "NEST"})
                            Dim dtExtra As DataTable = cnn.GetSchema("Columns", {Nothing, Nothing, "EXTRA"})

                            ' One transaction covers all four bulk copies. Each SqlBulkCopy is
                            ' handed it, because on a connection with an open transaction
                            ' SqlBulkCopy must be given that transaction.
                            Dim trans As SqlTransaction = CType(cnn.BeginTransaction, SqlTransaction)
                            Try
                                'Transfer data
                                Using SqlBulkCopyInst As New SqlBulkCopy(CType(cnn, SqlConnection),
                                                          SqlBulkCopyOptions.KeepNulls Or SqlBulkCopyOptions.KeepIdentity,
                                                          trans)
                                    ' Rows are sent in batches of 5000. All batches of all four
                                    ' copies still belong to the one transaction, so a commit or
                                    ' rollback covers them all.
                                    SqlBulkCopyInst.BatchSize = 5000
                                    SqlBulkCopyInst.DestinationTableName = "DATA"
                                    ' Only columns present both in DATA and in dt are mapped, by
                                    ' name. If dt has ID, X and Y and DATA has ID and X, then DATA
                                    ' receives ID and X, and Y is left for another sub table.
                                    For Each dr As DataRow In dtData.Rows
                                        Dim strCol As String = CStr(dr.Item("COLUMN_NAME"))
                                        If dt.Columns.Contains(strCol) Then SqlBulkCopyInst.ColumnMappings.Add(strCol, strCol)
                                    Next

                                    If objProgressChangedEventArgs IsNot Nothing Then objProgressChangedEventArgs.ProgressText = "BulkCopy: " & SqlBulkCopyInst.DestinationTableName
                                    ' The maximum is dt's row count for each sub table, since
                                    ' every copy sends all rows of dt.
                                    If objProgressChangedEventArgs IsNot Nothing Then objProgressChangedEventArgs.ProgressMax = dt.Rows.Count
                                    MyTask.SqlBulkCopyWriteToServer(objMyTask, SqlBulkCopyInst, dt)
                                End Using

                                Using SqlBulkCopyInst As New SqlBulkCopy(CType(cnn, SqlConnection),
                                                          SqlBulkCopyOptions.KeepNulls Or SqlBulkCopyOptions.KeepIdentity,
                                                          trans)
                                    SqlBulkCopyInst.BatchSize = 5000
                                    SqlBulkCopyInst.DestinationTableName = "ELECTRODE"
                                    ' Mapped by name against the ELECTRODE columns. The same rows
                                    ' of dt are sent again, and each sub table takes its own
                                    ' column subset.
                                    For Each dr As DataRow In dtElectrode.Rows
                                        Dim strCol As String = CStr(dr.Item("COLUMN_NAME"))
                                        If dt.Columns.Contains(strCol) Then SqlBulkCopyInst.ColumnMappings.Add(strCol, strCol)
                                    Next

                                    If objProgressChangedEventArgs IsNot Nothing Then objProgressChangedEventArgs.ProgressText = "BulkCopy: " & SqlBulkCopyInst.DestinationTableName
                                    If objProgressChangedEventArgs IsNot Nothing Then objProgressChangedEventArgs.ProgressMax = dt.Rows.Count
                                    MyTask.SqlBulkCopyWriteToServer(objMyTask, SqlBulkCopyInst, dt)
                                End Using

                                Using SqlBulkCopyInst As New SqlBulkCopy(CType(cnn, SqlConnection),
                                                          SqlBulkCopyOptions.KeepNulls Or SqlBulkCopyOptions.KeepIdentity,
                                                          trans)
                                    SqlBulkCopyInst.BatchSize = 5000
                                    SqlBulkCopyInst.DestinationTableName = "NEST"
                                    ' Mapped by name against the NEST columns, in the same way as
                                    ' for DATA and ELECTRODE.
                                    For Each dr As DataRow In dtNest.Rows
                                        Dim strCol As String = CStr(dr.Item("COLUMN_NAME"))
                                        If dt.Columns.Contains(strCol) Then SqlBulkCopyInst.ColumnMappings.Add(strCol, strCol)
                                    Next

                                    If objProgressChangedEventArgs IsNot Nothing Then objProgressChangedEventArgs.ProgressText = "BulkCopy: " & SqlBulkCopyInst.DestinationTableName
                                    If objProgressChangedEventArgs IsNot Nothing Then objProgressChangedEventArgs.ProgressMax = dt.Rows.Count
                                    MyTask.SqlBulkCopyWriteToServer(objMyTask, SqlBulkCopyInst, dt)
                                End Using

                                Using SqlBulkCopyInst As New SqlBulkCopy(CType(cnn, SqlConnection),
                                                          SqlBulkCopyOptions.KeepNulls Or SqlBulkCopyOptions.KeepIdentity,
                                                          trans)
                                    SqlBulkCopyInst.BatchSize = 5000
                                    SqlBulkCopyInst.DestinationTableName = "EXTRA"
                                    ' Mapped by name against the EXTRA columns, completing the
                                    ' four copies of the same rows.
                                    For Each dr As DataRow In dtExtra.Rows
                                        Dim strCol As String = CStr(dr.Item("COLUMN_NAME"))
                                        If dt.Columns.Contains(strCol) Then SqlBulkCopyInst.ColumnMappings.Add(strCol, strCol)
                                    Next

                                    If objProgressChangedEventArgs IsNot Nothing Then objProgressChangedEventArgs.ProgressText = "BulkCopy: " & SqlBulkCopyInst.DestinationTableName
                                    If objProgressChangedEventArgs IsNot Nothing Then objProgressChangedEventArgs.ProgressMax = dt.Rows.Count
                                    MyTask.SqlBulkCopyWriteToServer(objMyTask, SqlBulkCopyInst, dt)
                                End Using

                                ' The commit comes only after all four copies have succeeded, so
                                ' the sub tables receive the new rows together.
                                trans.Commit()
                            Catch ex As Exception
                                ' Rollback removes the rows of any sub-table copy that was sent
                                ' before the failure.
                                If trans IsNot Nothing Then trans.Rollback()
                                Throw
                            End Try
                            ' Skips the adapter path below, because the bulk copy has already
                            ' written these rows.
                            Continue For
                        Else
                            Dim trans As SqlTransaction = CType(cnn.BeginTransaction, SqlTransaction)
                            Try
                                '------------ Transfer data
                                Using SqlBulkCopyInst As New SqlBulkCopy(CType(cnn, SqlConnection),
                                                          SqlBulkCopyOptions.KeepNulls Or SqlBulkCopyOptions.KeepIdentity,
                                                          trans)
                                    SqlBulkCopyInst.BatchSize = 5000
                                    ' No ColumnMappings are added here, so SqlBulkCopy maps by
                                    ' ordinal position. The columns of dt must be in the same
                                    ' order as the destination table's columns.
                                    SqlBulkCopyInst.DestinationTableName = strTable
                                    If objProgressChangedEventArgs IsNot Nothing Then objProgressChangedEventArgs.ProgressText = "BulkCopy: " & SqlBulkCopyInst.DestinationTableName
                                    If objProgressChangedEventArgs IsNot Nothing Then objProgressChangedEventArgs.ProgressMax = dt.Rows.Count
                                    MyTask.SqlBulkCopyWriteToServer(objMyTask, SqlBulkCopyInst, dt)
                                End Using
                                trans.Commit()
                            Catch ex As Exception
                                If trans IsNot Nothing Then trans.Rollback()
                                Throw
                            End Try
                            ' Skipping the adapter path means the table is written exactly once in
                            ' this pass.
                            Continue For
                        End If
                    End If

                    '--------------------------------------- Write to Db ADO
                    If strTable.ToLower = strNcData.ToLower And bolNcDataIsTable = False Then

                        ' One adapter is built per sub table, each from a SELECT of that table's
                        ' columns. The builder derives the INSERT or UPDATE from that SELECT, so
                        ' only that sub table's columns are taken from dt's rows.
                        Dim adpData As DbDataAdapter = Nothing
                        Dim bldrData As DbCommandBuilder = Nothing
                        Dim cmdData As DbCommand

                        cmdData = _dbDc.Pf.CreateCommand
                        ' The builder can generate an UPDATE only if this column list includes a
                        ' primary key or unique column of the table; an INSERT has no such need.
                        Dim strDataCol As String = objDs.GetStrDataColumns("DATA", "")
                        cmdData.CommandText = "SELECT " & strDataCol & " FROM DATA"
                        cmdData.Connection = cnn

                        adpData = _dbDc.Pf.CreateDataAdapter
                        adpData.MissingSchemaAction = MissingSchemaAction.AddWithKey
                        adpData.SelectCommand = cmdData

                        bldrData = _dbDc.Pf.CreateCommandBuilder
                        ' The shared conflict option sets what the generated UPDATE puts in its
                        ' WHERE clause, such as the key only or all original values. That decides
                        ' when an update reports a concurrency conflict.
                        bldrData.ConflictOption = clsGlobal.CbConflictOption
                        bldrData.DataAdapter = adpData

                        With adpData
                            ' Only the command needed in this pass is generated. The other stays
                            ' Nothing, which is why the transaction assignments below follow the
                            ' same i test.
                            If i = 0 Then
                                .InsertCommand = bldrData.GetInsertCommand
                            Else
                                .UpdateCommand = bldrData.GetUpdateCommand
                            End If
                        End With

                        Dim adpElectrode As DbDataAdapter = Nothing
                        Dim bldrElectrode As DbCommandBuilder = Nothing
                        Dim cmdElectrode As DbCommand

                        cmdElectrode = _dbDc.Pf.CreateCommand
                        Dim strElectrodeCol As String = objDs.GetStrDataColumns("ELECTRODE", "")
                        cmdElectrode.CommandText = "SELECT " & strElectrodeCol & " FROM ELECTRODE"
                        cmdElectrode.Connection = cnn

                        adpElectrode = _dbDc.Pf.CreateDataAdapter
                        adpElectrode.MissingSchemaAction = MissingSchemaAction.AddWithKey
                        adpElectrode.SelectCommand = cmdElectrode

                        bldrElectrode = _dbDc.Pf.CreateCommandBuilder
                        bldrElectrode.ConflictOption = clsGlobal.CbConflictOption
                        bldrElectrode.DataAdapter = adpElectrode

                        With adpElectrode
                            If i = 0 Then
                                .InsertCommand = bldrElectrode.GetInsertCommand
                            Else
                                .UpdateCommand = bldrElectrode.GetUpdateCommand
                            End If
                        End With

                        Dim adpNest As DbDataAdapter = Nothing
                        Dim bldrNest As DbCommandBuilder = Nothing
                        Dim cmdNest As DbCommand

                        cmdNest = _dbDc.Pf.CreateCommand
                        Dim strNestCol As String = objDs.GetStrDataColumns("NEST", "")
                        cmdNest.CommandText = "SELECT " & strNestCol & " FROM NEST"
                        cmdNest.Connection = cnn

                        adpNest = _dbDc.Pf.CreateDataAdapter
                        adpNest.MissingSchemaAction = MissingSchemaAction.AddWithKey
                        adpNest.SelectCommand = cmdNest

                        bldrNest = _dbDc.Pf.CreateCommandBuilder
                        bldrNest.ConflictOption = clsGlobal.CbConflictOption
                        bldrNest.DataAdapter = adpNest

                        With adpNest
                            If i = 0 Then
                                .InsertCommand = bldrNest.GetInsertCommand
                            Else
                                .UpdateCommand = bldrNest.GetUpdateCommand
                            End If
                        End With

                        Dim adpExtra As DbDataAdapter = Nothing
                        Dim bldrExtra As DbCommandBuilder = Nothing
                        Dim cmdExtra As DbCommand

                        cmdExtra = _dbDc.Pf.CreateCommand
                        Dim strExtraCol As String = objDs.GetStrDataColumns("EXTRA", "")
                        cmdExtra.CommandText = "SELECT " & strExtraCol & " FROM EXTRA"
                        cmdExtra.Connection = cnn

                        adpExtra = _dbDc.Pf.CreateDataAdapter
                        adpExtra.MissingSchemaAction = MissingSchemaAction.AddWithKey
                        adpExtra.SelectCommand = cmdExtra

                        bldrExtra = _dbDc.Pf.CreateCommandBuilder
                        bldrExtra.ConflictOption = clsGlobal.CbConflictOption
                        bldrExtra.DataAdapter = adpExtra

                        With adpExtra
                            If i = 0 Then
                                .InsertCommand = bldrExtra.GetInsertCommand
                            Else
                                .UpdateCommand = bldrExtra.GetUpdateCommand
                            End If
                        End With

                        ' The transaction begins only after all four builders have produced their
                        ' commands. The builders query schema over cnn, and with SqlClient a
                        ' command on a connection with an open local transaction must be enlisted
                        ' in it.
                        Dim trans As DbTransaction = cnn.BeginTransaction
                        Try

                            ' Each generated command is given the transaction explicitly, since a
                            ' command does not take it from the connection.
                            With adpData
                                If i = 0 Then
                                    .InsertCommand.Transaction = trans
                                Else
                                    .UpdateCommand.Transaction = trans
                                End If
                            End With

                            With adpElectrode
                                If i = 0 Then
                                    .InsertCommand.Transaction = trans
                                Else
                                    .UpdateCommand.Transaction = trans
                                End If
                            End With

                            With adpNest
                                If i = 0 Then
                                    .InsertCommand.Transaction = trans
                                Else
                                    .UpdateCommand.Transaction = trans
                                End If
                            End With

                            With adpExtra
                                If i = 0 Then
                                    .InsertCommand.Transaction = trans
                                Else
                                    .UpdateCommand.Transaction = trans
                                End If
                            End With

                            If Not IsNothing(dt) Then
                                If i = 0 Then
                                    If objProgressChangedEventArgs IsNot Nothing Then objProgressChangedEventArgs.ProgressText = "DataAdapterUpdate: Data"
                                    If objProgressChangedEventArgs IsNot Nothing Then objProgressChangedEventArgs.ProgressMax = dt.Rows.Count
                                    ' dt already holds only added rows, so GetChanges returns
                                    ' those rows again as a new copy. Each adapter gets its own
                                    ' copy, so what one update does to row states cannot hide rows
                                    ' from the next.
                                    MyTask.DataAdapterUpdate(objMyTask, adpData, dt.GetChanges(DataRowState.Added))

                                    If objProgressChangedEventArgs IsNot Nothing Then objProgressChangedEventArgs.ProgressText = "DataAdapterUpdate: Electrode"
                                    If objProgressChangedEventArgs IsNot Nothing Then objProgressChangedEventArgs.ProgressMax = dt.Rows.Count
                                    MyTask.DataAdapterUpdate(objMyTask, adpElectrode, dt.GetChanges(DataRowState.Added))

                                    If objProgressChangedEventArgs IsNot Nothing Then objProgressChangedEventArgs.ProgressText = "DataAdapterUpdate: Nest"
                                    If objProgressChangedEventArgs IsNot Nothing Then objProgressChangedEventArgs.ProgressMax = dt.Rows.Count
                                    MyTask.DataAdapterUpdate(objMyTask, adpNest, dt.GetChanges(DataRowState.Added))

                                    If objProgressChangedEventArgs IsNot Nothing Then objProgressChangedEventArgs.ProgressText = "DataAdapterUpdate: Extra"
                                    If objProgressChangedEventArgs IsNot Nothing Then objProgressChangedEventArgs.ProgressMax = dt.Rows.Count
                                    MyTask.DataAdapterUpdate(objMyTask, adpExtra, dt.GetChanges(DataRowState.Added))
                                Else
                                    If objProgressChangedEventArgs IsNot Nothing Then objProgressChangedEventArgs.ProgressText = "DataAdapterUpdate: Data"
                                    If objProgressChangedEventArgs IsNot Nothing Then objProgressChangedEventArgs.ProgressMax = dt.Rows.Count
                                    ' Modified rows go out the same way, one fresh copy per
                                    ' adapter. Each generated UPDATE writes only its own sub
                                    ' table's columns, matched by name.
                                    MyTask.DataAdapterUpdate(objMyTask, adpData, dt.GetChanges(DataRowState.Modified))

                                    If objProgressChangedEventArgs IsNot Nothing Then objProgressChangedEventArgs.ProgressText = "DataAdapterUpdate: Electrode"
                                    If objProgressChangedEventArgs IsNot Nothing Then objProgressChangedEventArgs.ProgressMax = dt.Rows.Count
                                    MyTask.DataAdapterUpdate(objMyTask, adpElectrode, dt.GetChanges(DataRowState.Modified))

                                    If objProgressChangedEventArgs IsNot Nothing Then objProgressChangedEventArgs.ProgressText = "DataAdapterUpdate: Nest"
                                    If objProgressChangedEventArgs IsNot Nothing Then objProgressChangedEventArgs.ProgressMax = dt.Rows.Count
                                    MyTask.DataAdapterUpdate(objMyTask, adpNest, dt.GetChanges(DataRowState.Modified))

                                    If objProgressChangedEventArgs IsNot Nothing Then objProgressChangedEventArgs.ProgressText = "DataAdapterUpdate: Extra"
                                    If objProgressChangedEventArgs IsNot Nothing Then objProgressChangedEventArgs.ProgressMax = dt.Rows.Count
                                    MyTask.DataAdapterUpdate(objMyTask, adpExtra, dt.GetChanges(DataRowState.Modified))
                                End If
                            End If
                            ' One commit covers all four sub tables for this pass, so a failure in
                            ' any of them leaves none of this pass's NcData rows written.
                            trans.Commit()
                        Catch ex As Exception
                            trans.Rollback()
                            Throw
                        End Try
                        trans.Dispose()
                    Else

                        ' Reached by every other table, and by NcData when it is one table: on
                        ' other providers for both passes, on SQL Server only for modified rows.
                        ' One adapter is built the same way from the table's own SELECT.
                        Dim adp As DbDataAdapter = Nothing
                        Dim bldr As DbCommandBuilder = Nothing

                        cmd = _dbDc.Pf.CreateCommand
                        Dim strColumns As String = objDs.GetStrDataColumns(strTable, "")
                        cmd.CommandText = "SELECT " & strColumns & " FROM " & strTable
                        cmd.Connection = cnn

                        adp = _dbDc.Pf.CreateDataAdapter
                        adp.MissingSchemaAction = MissingSchemaAction.AddWithKey
                        adp.SelectCommand = cmd

                        bldr = _dbDc.Pf.CreateCommandBuilder
                        bldr.ConflictOption = clsGlobal.CbConflictOption
                        bldr.DataAdapter = adp

                        With adp
                            If i = 0 Then
                                .InsertCommand = bldr.GetInsertCommand
                            Else
                                .UpdateCommand = bldr.GetUpdateCommand
                            End If
                        End With

                        ' As in the NcData branch, the transaction starts only after the builder
                        ' has generated its command.
                        Dim trans As DbTransaction = cnn.BeginTransaction
                        Try
                            With adp
                                If i = 0 Then
                                    .InsertCommand.Transaction = trans
                                Else
                                    .UpdateCommand.Transaction = trans
                                End If
                            End With

                            If Not IsNothing(dt) Then
                                If i = 0 Then
                                    If objProgressChangedEventArgs IsNot Nothing Then objProgressChangedEventArgs.ProgressText = "DataAdapterUpdate: " & strTable
                                    If objProgressChangedEventArgs IsNot Nothing Then objProgressChangedEventArgs.ProgressMax = dt.Rows.Count
                                    MyTask.DataAdapterUpdate(objMyTask, adp, dt.GetChanges(DataRowState.Added))
                                Else
                                    If objProgressChangedEventArgs IsNot Nothing Then objProgressChangedEventArgs.ProgressText = "DataAdapterUpdate: " & strTable
                                    If objProgressChangedEventArgs IsNot Nothing Then objProgressChangedEventArgs.ProgressMax = dt.Rows.Count
                                    MyTask.DataAdapterUpdate(objMyTask, adp, dt.GetChanges(DataRowState.Modified))
                                End If
                            End If
                            ' Tables committed earlier, in either pass, stay written if a later
                            ' table fails; only the table in progress is rolled back.
                            trans.Commit()
                        Catch ex As Exception
                            trans.Rollback()
                            Throw
                        End Try
                        trans.Dispose()
                    End If
                Next
            Next

            ' On success the connection is closed here. The handler below closes it on any error
            ' before rethrowing, so it is closed on both paths.
            If cnn.State = ConnectionState.Open Then
                cnn.Close()
            End If
        Catch ex As Exception
            If cnn IsNot Nothing Then cnn.Close()
            Throw
        End Try
    End Sub
#End Region

#Region "Private Function"
    ''' <summary>
    ''' Adds the status items in display order, each with the Name that StatusStripText uses as its
    ''' key. It must run before StatusStripText, which looks the items up by those names.
    ''' </summary>
    Private Sub StatusStripInit()
        Try
            Dim sl As ToolStripStatusLabel = Nothing

            sl = New ToolStripStatusLabel
            sl.Name = "Status"
            ' Spring lets the Status label take all the width the other items leave free.
            sl.Spring = True
            sl.TextAlign = ContentAlignment.MiddleLeft
            sl.Text = ""
            StatusStrip1.Items.Add(sl)

            Dim prg As New ToolStripProgressBar
            prg.Name = "Progress"
            prg.Visible = False
            StatusStrip1.Items.Add(prg)

            sl = New ToolStripStatusLabel
            sl.Name = "Added"
            sl.TextAlign = ContentAlignment.MiddleLeft
            sl.Text = ""
            sl.BorderSides = ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(sl)

            sl = New ToolStripStatusLabel
            sl.Name = "Modified"
            sl.TextAlign = ContentAlignment.MiddleLeft
            sl.Text = ""
            sl.BorderSides = ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(sl)

            sl = New ToolStripStatusLabel
            sl.Name = "Select"
            sl.TextAlign = ContentAlignment.MiddleLeft
            sl.Text = ""
            sl.BorderSides = ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(sl)

            sl = New ToolStripStatusLabel
            sl.Name = "Filter"
            sl.TextAlign = ContentAlignment.MiddleLeft
            sl.Text = ""
            sl.BorderSides = ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(sl)

            sl = New ToolStripStatusLabel
            sl.Name = "Sort"
            sl.TextAlign = ContentAlignment.MiddleLeft
            sl.Text = ""
            sl.BorderSides = ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(sl)

            sl = New ToolStripStatusLabel
            sl.Name = "Space"
            sl.TextAlign = ContentAlignment.MiddleLeft
            sl.Text = ""
            sl.BorderSides = ToolStripStatusLabelBorderSides.Left
            ' AutoSize must be off for the fixed Width of 155 to take effect. This last item keeps
            ' a constant gap at the end of the strip.
            sl.AutoSize = False
            sl.Width = 155
            StatusStrip1.Items.Add(sl)

        Catch ex As Exception
            ' Errors are shown in a message box rather than passed on, so a failure partway leaves
            ' the strip only partly built.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub StatusStripText()
        Try
            Dim intActualRow As Integer = 0
            ' VisibleIndex is zero-based, so one is added; having no active row shows as 0.
            If UltraGrid1.ActiveRow IsNot Nothing Then intActualRow = UltraGrid1.ActiveRow.VisibleIndex + 1

            With StatusStrip1
                ' Each text comes from clsGlobal.Rm by key, with a default pattern. The current
                ' row and the number of rows passing the filter fill {0} and {1}: with the fifth
                ' of seven visible rows active, the pattern reads 5 von 7.
                .Items("Status").Text = clsGlobal.Rm.GetString("Status_Status", "Datensatz: {0} von {1}", intActualRow, UltraGrid1.Rows.FilteredInRowCount)
                .Items("Select").Text = clsGlobal.Rm.GetString("Status_Select", "Markiert: {0}", UltraGrid1.Selected.Rows.Count)
                ' This is CBool of the number of rows hidden by the filter. With 10 rows and 7
                ' passing, the difference is 3 and True is shown; with none hidden it is 0 and
                ' False is shown.
                .Items("Filter").Text = clsGlobal.Rm.GetString("Status_Filter", "Gefilter: {0}", CBool(UltraGrid1.Rows.Count - UltraGrid1.Rows.FilteredInRowCount))
                ' Counts only the sorted columns of the first band.
                .Items("Sort").Text = clsGlobal.Rm.GetString("Status_Sort", "Sortiert: {0}", UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Count)

                ' Both counts are read from the dictionaries by the current import table's name. A
                ' name without an entry raises KeyNotFoundException, which the handler below shows
                ' in a message box.
                Dim strTable As String = _objImpDs.ImpTable.ToString
                .Items("Added").Text = clsGlobal.Rm.GetString("Status_Added", "Hinzugefügt: {0}", _dicDtAdded(strTable))
                .Items("Modified").Text = clsGlobal.Rm.GetString("Status_Modified", "Geändert: {0}", _dicDtModified(strTable))
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Its only step is StatusStripText, wrapped in its own error box, so the row-activate handler
    ''' reaches the status bar through here.
    ''' </summary>
    Private Sub DataRefresh()
        Try
            StatusStripText()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Neither grid handler has a Handles clause, so each runs only once attached with AddHandler.
    ''' Both call ChangeActiveRowAppearance with clsGlobal.StA and then refresh the status bar.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowActivate(ByVal sender As Object, ByVal e As System.EventArgs)
        Try
            ChangeActiveRowAppearance(CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid), clsGlobal.StA)
            DataRefresh()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' A selection change alters the selected-row count, so the status bar is rebuilt here as well.
    ''' The call goes straight to StatusStripText, which has the same effect as going through
    ''' DataRefresh.
    ''' </summary>
    Private Sub UltraGrid1_AfterSelectChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs)
        Try
            ChangeActiveRowAppearance(CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid), clsGlobal.StA)
            StatusStripText()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

End Class
