' Maintains coordination records in shared database tables so that several workstations can see
' who is working on what. FileLock rows tie a record name to the workstation and user editing it.
' FileLockTaskId rows tie a path to a task id and its owner, plus one usage-counter row per
' workstation and user. The NestCfg table can be emptied. The constructor captures the connection
' holder and the uppercase machine and user names that every lock row uses as identity. Each
' public method opens its own connection, runs parameterized commands passed through CommandFix,
' and closes the connection again. FileLockProcessIdGet and FileLockProcessIdSet both purge this
' user's stale task rows before they do their own work.
Imports BrariTro.clsDbPf
Imports System.Data.Common
Imports MelneNorResources.MelneNorRes
Imports MelneNor

Public Class clsDataEdit
    ''' <summary>
    ''' Holds the connection settings: its Pf member creates each connection and command parameter,
    ''' and CnnStr supplies the connection string.
    ''' </summary>
    Private _dbDc As BrariTro.BrariTroCls
    ''' <summary>
    ''' Stays False when building the connection holder throws; most clearing and setting methods
    ''' then return without touching the database.
    ''' </summary>
    Private _bolInit As Boolean = False
    ''' <summary>
    ''' Uppercase machine name stored as WsId in lock rows; lookups compare it case-insensitively.
    ''' </summary>
    Private _WsId As String = ""
    ''' <summary>
    ''' Uppercase user name stored as UserId in lock rows; paired with _WsId it identifies the
    ''' current owner.
    ''' </summary>
    Private _UserId As String = ""
    ''' <summary>
    ''' Path prefix of the per-user usage rows in FileLockTaskId; in mode 1 the LIKE filters built
    ''' as this prefix plus "%" keep those rows out of the task-id clean-up deletes.
    ''' </summary>
    Private _CamLicPath As String = "LIC_"
    ''' <summary>
    ''' Selects how FileLockTaskId is cleaned: 0 treats every row alike, 1 spares rows whose Path
    ''' starts with _CamLicPath; starts at 1 and no shown code changes it.
    ''' </summary>
    Private _CamLicMode As Integer = 1 ' 0=PC; 1=User

    Public Sub New()
        ' The outer handler covers reading the machine and user names, so a database failure
        ' caught by the inner handler still leaves the identity fields filled.
        Try
            Try
                ' The value returned by clsGlobal.StA for the key "DcCnn", defaulting to an empty
                ' string, is what the connection holder is built from.
                Dim strPath As String = CStr(clsGlobal.StA("DcCnn", ""))
                _dbDc = New BrariTro.BrariTroCls(strPath)
                ' Initialization state is taken from the holder itself, so a constructor that
                ' returns without throwing can still leave the class disabled.
                _bolInit = _dbDc.IsInit
            Catch ex As Exception
                _bolInit = False
            End Try
            Me._WsId = System.Environment.MachineName.ToUpper
            Me._UserId = EvteVik.EvteVik.Username.ToUpper
        Catch ex As Exception
            MsgBox(ex.ToString, vbCritical)
        End Try
    End Sub
#Region "FileLock"
    ''' <summary>
    ''' Removes every record lock of every workstation and user, not only this user's.
    ''' </summary>
    Public Sub FileLockClearAll()
        Try
            If Not _bolInit Then Exit Sub
            If clsGlobal.IsDbReadOnly Then Exit Sub
            Dim dbCnn As DbConnection = _dbDc.Pf.CreateConnection
            dbCnn.ConnectionString = _dbDc.CnnStr
            If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()

            Dim dbCmd As DbCommand = dbCnn.CreateCommand()
            dbCmd.CommandText = "DELETE FROM FileLock"
            CommandFix(dbCmd)
            dbCmd.ExecuteNonQuery()
            If dbCnn.State = ConnectionState.Open Then dbCnn.Close()

        Catch ex As Exception
            MsgBox(ex.ToString, vbCritical)
        End Try
    End Sub
    ''' <summary>
    ''' Removes only the locks held by this exact workstation and user pair; locks of the same user
    ''' on other machines stay.
    ''' </summary>
    Public Sub FileLockClearUser()
        Try
            If Not _bolInit Then Exit Sub
            If clsGlobal.IsDbReadOnly Then Exit Sub
            Dim dbCnn As DbConnection = _dbDc.Pf.CreateConnection
            dbCnn.ConnectionString = _dbDc.CnnStr
            If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()

            Dim dbCmd As DbCommand = dbCnn.CreateCommand()
            With dbCmd
                .Connection = dbCnn
                .CommandText = "DELETE FROM FileLock WHERE WsId=@WsId And UserId=@UserId"
                .Parameters.Add(CreateParameter(_dbDc.Pf, "@WsId", DbType.String, 50, Me._WsId))
                .Parameters.Add(CreateParameter(_dbDc.Pf, "@UserId", DbType.String, 255, Me._UserId))
            End With
            CommandFix(dbCmd)
            dbCmd.ExecuteNonQuery()
            If dbCnn.State = ConnectionState.Open Then dbCnn.Close()

        Catch ex As Exception
            MsgBox(ex.ToString, vbCritical)
        End Try
    End Sub

    ''' <summary>
    ''' Opens a connection just for FileLockGet2 and closes it afterwards; any exception, including
    ''' one rethrown by FileLockGet2, is shown and turned into Fault.
    ''' </summary>
    Public Function FileLockGet(ByVal strFilename As String, ByVal bolMsg As Boolean, ByRef strMsg As String) As enumFileLock
        Try
            Dim dbCnn As DbConnection = _dbDc.Pf.CreateConnection
            dbCnn.ConnectionString = _dbDc.CnnStr
            If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()
            FileLockGet = Me.FileLockGet2(dbCnn, strFilename, bolMsg, strMsg)
            If dbCnn.State = ConnectionState.Open Then dbCnn.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, vbCritical)
            Return enumFileLock.Fault
        End Try
    End Function
    ''' <summary>
    ''' Runs on a connection the caller has already opened and leaves it open. It returns
    ''' CurrentUser, OtherUser or Nobody, and strMsg is only assigned in the OtherUser case.
    ''' </summary>
    Public Function FileLockGet2(ByRef objCnn As DbConnection, ByVal strFilename As String, ByVal bolMsg As Boolean, ByRef strMsg As String) As enumFileLock
        Try
            Dim dbCmd As DbCommand = objCnn.CreateCommand()
            With dbCmd
                .CommandText = "SELECT WsId, UserId, DateId FROM FileLock WHERE Filename=@Filename"
                .Parameters.Add(CreateParameter(_dbDc.Pf, "@Filename", DbType.String, 255, strFilename))
            End With
            CommandFix(dbCmd)
            Dim dbRead As DbDataReader = dbCmd.ExecuteReader()
            If dbRead.HasRows Then
                Dim strWsId As String = ""
                Dim strUserId As String = ""
                Dim strDate As String = ""
                ' Only the first matching row is read; if several rows exist for one filename, the
                ' others are ignored.
                While dbRead.Read
                    strWsId = dbRead.GetString(0)
                    strUserId = dbRead.GetString(1)
                    strDate = dbRead.GetDateTime(2).ToString
                    Exit While
                End While
                ' The reader is closed before returning so the caller can reuse or close the
                ' connection.
                dbRead.Close()
                ' Both identity parts must match ignoring case; a matching user on another
                ' workstation counts as OtherUser.
                If strWsId.ToLower = _WsId.ToLower And strUserId.ToLower = _UserId.ToLower Then
                    Return enumFileLock.CurrentUser
                End If
                ' The resource key has a German fallback text whose placeholders receive the
                ' filename, the holder's user, the holder's workstation and the lock time, in that
                ' order.
                strMsg = clsGlobal.Rm.GetString("Msg_FileLock", "Der Datensatz {0} wird bearbeitet vom Benutzer: {1} am Arbeitsplatz: {2} seit: {3}!", strFilename, strUserId, strWsId, strDate)
                If bolMsg Then MyMsgBox.Show(strMsg, MsgBoxStyle.Information, clsGlobal.Rm.GetString("Msg_Info", "Information"))
                Return enumFileLock.OtherUser
            Else
                dbRead.Close()
                Return enumFileLock.Nobody
            End If
        Catch ex As Exception
            ' Rethrows so the caller decides how to report; FileLockGet turns it into Fault.
            Throw
        End Try
    End Function
    ''' <summary>
    ''' value True takes the lock on strFilename for this workstation and user; False releases it
    ''' whoever holds it.
    ''' </summary>
    Public Sub FileLockSet(ByVal strFilename As String, ByVal value As Boolean)
        Try
            If Not _bolInit Then Exit Sub
            If clsGlobal.IsDbReadOnly Then Exit Sub
            Dim dbCnn As DbConnection = _dbDc.Pf.CreateConnection
            dbCnn.ConnectionString = _dbDc.CnnStr
            If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()
            If value Then
                Dim dbCmd1 As DbCommand = dbCnn.CreateCommand()
                With dbCmd1
                    ' Clearing both this user's old lock and any lock on the target record first
                    ' means a user holds at most one record at a time and takes over another
                    ' user's lock. Example: user B holding record Y and setting record Z deletes
                    ' B's row for Y and any row for Z, then inserts B on Z.
                    .CommandText = "DELETE FROM FileLock WHERE (WsId=@WsId AND UserId=@UserId) OR Filename=@Filename"
                    .Parameters.Add(CreateParameter(_dbDc.Pf, "@WsId", DbType.String, 50, Me._WsId))
                    .Parameters.Add(CreateParameter(_dbDc.Pf, "@UserId", DbType.String, 255, Me._UserId))
                    .Parameters.Add(CreateParameter(_dbDc.Pf, "@Filename", DbType.String, 255, strFilename))
                End With
                CommandFix(dbCmd1)
                dbCmd1.ExecuteNonQuery()
                Dim dbCmd As DbCommand = dbCnn.CreateCommand()
                With dbCmd
                    .CommandText = "INSERT INTO FileLock (Filename, WsId, UserId, DateId) VALUES (@Filename, @WsId, @UserId, @DateId)"
                    .Parameters.Add(CreateParameter(_dbDc.Pf, "@Filename", DbType.String, 255, strFilename))
                    .Parameters.Add(CreateParameter(_dbDc.Pf, "@WsId", DbType.String, 50, Me._WsId))
                    .Parameters.Add(CreateParameter(_dbDc.Pf, "@UserId", DbType.String, 255, Me._UserId))
                    ' The lock time is stored truncated to whole seconds by GetDateTime.
                    .Parameters.Add(CreateParameter(_dbDc.Pf, "@DateId", DbType.DateTime, GetDateTime(Now)))
                End With
                CommandFix(dbCmd)
                dbCmd.ExecuteNonQuery()
            Else
                ' Release does not check the owner: any caller removes the lock on that filename.
                Dim dbCmd As DbCommand = dbCnn.CreateCommand()
                With dbCmd
                    .Connection = dbCnn
                    .CommandText = "DELETE FROM FileLock WHERE Filename=@Filename"
                    .Parameters.Add(CreateParameter(_dbDc.Pf, "@Filename", DbType.String, 255, strFilename))
                End With
                CommandFix(dbCmd)
                dbCmd.ExecuteNonQuery()
            End If
            If dbCnn.State = ConnectionState.Open Then dbCnn.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, vbCritical)
        End Try
    End Sub
    ''' <summary>
    ''' Drops the sub-second part, so 10:15:30.742 becomes 10:15:30; the result's Kind is
    ''' Unspecified because the constructor used takes no Kind.
    ''' </summary>
    Public Function GetDateTime(ByVal val As DateTime) As DateTime
        Return New DateTime(val.Year, val.Month, val.Day, val.Hour, val.Minute, val.Second)
    End Function

#End Region

#Region "FileLockProcessId"
    ''' <summary>
    ''' In mode 0 the whole task table is emptied; in mode 1 only rows whose Path does not start
    ''' with the usage prefix are deleted.
    ''' </summary>
    Public Sub FileLockProcessIdClearAll()
        Try
            If Not _bolInit Then Exit Sub
            If clsGlobal.IsDbReadOnly Then Exit Sub
            Dim dbCnn As DbConnection = _dbDc.Pf.CreateConnection
            dbCnn.ConnectionString = _dbDc.CnnStr
            If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()

            Dim dbCmd As DbCommand = dbCnn.CreateCommand()
            With dbCmd
                If _CamLicMode = 0 Then
                    .CommandText = "DELETE FROM FileLockTaskId"
                Else
                    ' With the prefix "LIC_" the pattern is "LIC_%", so a usage row such as
                    ' "LIC_WS01_USER1" survives this delete.
                    .CommandText = "DELETE FROM FileLockTaskId WHERE NOT(Path LIKE @Path)"
                    .Parameters.Add(CreateParameter(_dbDc.Pf, "@Path", DbType.String, 255, _CamLicPath & "%"))
                End If
            End With
            CommandFix(dbCmd)
            dbCmd.ExecuteNonQuery()
            If dbCnn.State = ConnectionState.Open Then dbCnn.Close()

        Catch ex As Exception
            MsgBox(ex.ToString, vbCritical)
        End Try
    End Sub
    ''' <summary>
    ''' Purges this workstation and user's task rows whose task id no longer resolves to a process.
    ''' The clsProcess lookup returns 0 in that case, and only those rows are deleted. In mode 1 the
    ''' usage rows are excluded both from the query and from the delete.
    ''' </summary>
    Public Sub FileLockProcessIdClearUser()
        Try
            If Not _bolInit Then Exit Sub
            If clsGlobal.IsDbReadOnly Then Exit Sub
            Dim objProcess As New clsProcess
            Dim dbCnn As DbConnection = _dbDc.Pf.CreateConnection
            dbCnn.ConnectionString = _dbDc.CnnStr
            If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()

            Dim dbCmd As DbCommand = dbCnn.CreateCommand()
            With dbCmd
                .Connection = dbCnn
                If _CamLicMode = 0 Then
                    .CommandText = "SELECT TaskId FROM FileLockTaskId WHERE WsId=@WsId AND UserId=@UserId"
                    .Parameters.Add(CreateParameter(_dbDc.Pf, "@WsId", DbType.String, 50, Me._WsId))
                    .Parameters.Add(CreateParameter(_dbDc.Pf, "@UserId", DbType.String, 255, Me._UserId))
                Else
                    .CommandText = "SELECT TaskId FROM FileLockTaskId WHERE WsId=@WsId AND UserId=@UserId AND NOT(Path LIKE @Path)"
                    .Parameters.Add(CreateParameter(_dbDc.Pf, "@WsId", DbType.String, 50, Me._WsId))
                    .Parameters.Add(CreateParameter(_dbDc.Pf, "@UserId", DbType.String, 255, Me._UserId))
                    .Parameters.Add(CreateParameter(_dbDc.Pf, "@Path", DbType.String, 255, _CamLicPath & "%"))
                End If
            End With
            CommandFix(dbCmd)
            ' All matching rows are buffered into a DataTable first, so the per-row delete
            ' commands below run only after the whole result set has been read.
            Dim dbTable As New DataTable("FileLockTaskId")
            dbTable.Load(dbCmd.ExecuteReader)
            For Each rowTaskId As DataRow In dbTable.Rows
                ' Rows with a null TaskId are skipped and therefore never purged here.
                If Not IsDBNull(rowTaskId("TaskId")) Then
                    Dim intTaskId As Integer = CInt(rowTaskId("TaskId"))
                    Dim intProcessId As Integer = objProcess.GetProcessId(intTaskId)
                    If intProcessId = 0 Then 'Der Prozess ist nicht vorhanden, die TaskId wird freigegeben
                        ' The delete repeats the owner filter and, in mode 1, the prefix
                        ' exclusion, so only this user's stale row with that task id is removed.
                        Dim dbComInt As DbCommand = dbCnn.CreateCommand()
                        With dbComInt
                            If _CamLicMode = 0 Then
                                .CommandText = "DELETE FROM FileLockTaskId WHERE WsId=@WsId AND UserId=@UserId AND TaskId=@TaskId"
                                .Parameters.Add(CreateParameter(_dbDc.Pf, "@WsId", DbType.String, 50, Me._WsId))
                                .Parameters.Add(CreateParameter(_dbDc.Pf, "@UserId", DbType.String, 255, Me._UserId))
                                .Parameters.Add(CreateParameter(_dbDc.Pf, "@TaskId", DbType.Int32, intTaskId))
                            Else
                                .CommandText = "DELETE FROM FileLockTaskId WHERE WsId=@WsId AND UserId=@UserId AND TaskId=@TaskId AND NOT(Path LIKE @Path)"
                                .Parameters.Add(CreateParameter(_dbDc.Pf, "@WsId", DbType.String, 50, Me._WsId))
                                .Parameters.Add(CreateParameter(_dbDc.Pf, "@UserId", DbType.String, 255, Me._UserId))
                                .Parameters.Add(CreateParameter(_dbDc.Pf, "@TaskId", DbType.Int32, intTaskId))
                                .Parameters.Add(CreateParameter(_dbDc.Pf, "@Path", DbType.String, 255, _CamLicPath & "%"))
                            End If
                        End With
                        CommandFix(dbComInt)
                        dbComInt.ExecuteNonQuery()
                    End If
                End If
            Next
            If dbCnn.State = ConnectionState.Open Then dbCnn.Close()
            objProcess = Nothing
        Catch ex As Exception
            MsgBox(ex.ToString, vbCritical)
        End Try
    End Sub

    ''' <summary>
    ''' Purges stale task rows first, so a path left behind by an ended process reports Nobody.
    ''' intProcessId receives the stored task id whenever a row exists, also for another user's row,
    ''' and stays unchanged on Nobody. strMsg is only assigned for OtherUser.
    ''' </summary>
    Public Function FileLockProcessIdGet(ByVal strPath As String, ByRef intProcessId As Integer, ByVal bolMsg As Boolean, ByRef strMsg As String) As enumFileLockProcessId
        Try
            Call Me.FileLockProcessIdClearUser()
            Dim dbCnn As DbConnection = _dbDc.Pf.CreateConnection
            dbCnn.ConnectionString = _dbDc.CnnStr
            If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()
            Dim dbCmd As DbCommand = dbCnn.CreateCommand()
            With dbCmd
                .CommandText = "SELECT TaskId, WsId, UserId, DateId FROM FileLockTaskId WHERE Path=@Path"
                .Parameters.Add(CreateParameter(_dbDc.Pf, "@Path", DbType.String, 255, strPath))
            End With
            CommandFix(dbCmd)
            Dim dbRead As DbDataReader = dbCmd.ExecuteReader()
            If dbRead.HasRows Then
                Dim strWsId As String = ""
                Dim strUserId As String = ""
                Dim strDate As String = ""
                ' Only the first row for the path is used, as in FileLockGet2.
                While dbRead.Read
                    intProcessId = dbRead.GetInt32(0)
                    strWsId = dbRead.GetString(1)
                    strUserId = dbRead.GetString(2)
                    strDate = dbRead.GetDateTime(3).ToString
                    Exit While
                End While
                dbRead.Close()
                ' Same case-insensitive workstation and user comparison as for record locks.
                If strWsId.ToLower = _WsId.ToLower And strUserId.ToLower = _UserId.ToLower Then
                    If dbCnn.State = ConnectionState.Open Then dbCnn.Close()
                    Return enumFileLockProcessId.CurrentUser
                End If
                ' Placeholders receive the path, the holder's user, workstation and lock time.
                strMsg = clsGlobal.Rm.GetString("Msg_FileLockProcessId", "Die Datei {0} wird bearbeitet vom Benutzer: {1} am Arbeitsplatz: {2} seit: {3}!", strPath, strUserId, strWsId, strDate)
                If bolMsg Then MyMsgBox.Show(strMsg, MsgBoxStyle.Information, clsGlobal.Rm.GetString("Msg_Info", "Information"))
                If dbCnn.State = ConnectionState.Open Then dbCnn.Close()
                Return enumFileLockProcessId.OtherUser
            Else
                dbRead.Close()
                If dbCnn.State = ConnectionState.Open Then dbCnn.Close()
                Return enumFileLockProcessId.Nobody
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, vbCritical)
            ' Any exception, including a connection failure, is shown and reported as Fault
            ' instead of being thrown.
            Return enumFileLockProcessId.Fault
        End Try
    End Function
    ''' <summary>
    ''' Records that strPath is being worked on by task intProcessId for this workstation and user.
    ''' The stale-row purge always runs first, even when intProcessId is 0, in which case nothing
    ''' else happens.
    ''' </summary>
    Public Sub FileLockProcessIdSet(ByVal strPath As String, ByVal intProcessId As Integer)
        Try
            If clsGlobal.IsDbReadOnly Then Exit Sub
            Call Me.FileLockProcessIdClearUser()
            If intProcessId = 0 Then Exit Sub
            Dim dbCnn As DbConnection = _dbDc.Pf.CreateConnection
            dbCnn.ConnectionString = _dbDc.CnnStr
            If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()

            Dim dbCmd1 As DbCommand = dbCnn.CreateCommand()
            With dbCmd1
                If _CamLicMode = 0 Then
                    ' Deleting by path or task id across all users makes the inserted row the only
                    ' one for that path and for that task id. Example: setting path P to task 42
                    ' removes another user's row for P and any row already using 42.
                    .CommandText = "DELETE FROM FileLockTaskId WHERE Path=@Path OR TaskId=@TaskId"
                    .Parameters.Add(CreateParameter(_dbDc.Pf, "@Path", DbType.String, 255, strPath))
                    .Parameters.Add(CreateParameter(_dbDc.Pf, "@TaskId", DbType.Int32, intProcessId))
                Else
                    ' A second parameter is needed because @Path is bound to the exact path, while
                    ' @Path2 carries the prefix pattern that protects usage rows.
                    .CommandText = "DELETE FROM FileLockTaskId WHERE (Path=@Path OR TaskId=@TaskId) AND NOT(Path LIKE @Path2)"
                    .Parameters.Add(CreateParameter(_dbDc.Pf, "@Path", DbType.String, 255, strPath))
                    .Parameters.Add(CreateParameter(_dbDc.Pf, "@TaskId", DbType.Int32, intProcessId))
                    .Parameters.Add(CreateParameter(_dbDc.Pf, "@Path2", DbType.String, 255, _CamLicPath & "%"))
                End If
            End With
            CommandFix(dbCmd1)
            dbCmd1.ExecuteNonQuery()
            Dim dbCmd As DbCommand = dbCnn.CreateCommand()
            With dbCmd
                .CommandText = "INSERT INTO FileLockTaskId (Path, TaskId, WsId, UserId, DateId) Values(@Path, @TaskId, @WsId, @UserId, @DateId)"
                .Parameters.Add(CreateParameter(_dbDc.Pf, "@Path", DbType.String, 255, strPath))
                .Parameters.Add(CreateParameter(_dbDc.Pf, "@TaskId", DbType.Int32, intProcessId))
                .Parameters.Add(CreateParameter(_dbDc.Pf, "@WsId", DbType.String, 50, Me._WsId))
                .Parameters.Add(CreateParameter(_dbDc.Pf, "@UserId", DbType.String, 255, Me._UserId))
                .Parameters.Add(CreateParameter(_dbDc.Pf, "@DateId", DbType.DateTime, GetDateTime(Now)))
            End With
            CommandFix(dbCmd)
            dbCmd.ExecuteNonQuery()
            If dbCnn.State = ConnectionState.Open Then dbCnn.Close()

        Catch ex As Exception
            MsgBox(ex.ToString, vbCritical)
        End Try
    End Sub

#End Region

#Region "FileLockProcessIdCamLic"

    ''' <summary>
    ''' Deletes every task row, including the usage rows that FileLockProcessIdClearAll keeps in
    ''' mode 1.
    ''' </summary>
    Public Sub FileLockProcessIdCamLicClearAll()
        Try
            If Not _bolInit Then Exit Sub
            If clsGlobal.IsDbReadOnly Then Exit Sub
            Dim dbCnn As DbConnection = _dbDc.Pf.CreateConnection
            dbCnn.ConnectionString = _dbDc.CnnStr
            If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()

            Dim dbCmd As DbCommand = dbCnn.CreateCommand()
            With dbCmd
                .CommandText = "DELETE FROM FileLockTaskId"
            End With
            CommandFix(dbCmd)
            dbCmd.ExecuteNonQuery()
            If dbCnn.State = ConnectionState.Open Then dbCnn.Close()

        Catch ex As Exception
            MsgBox(ex.ToString, vbCritical)
        End Try
    End Sub

    ''' <summary>
    ''' Maintains one usage row per workstation and user, whose TaskId counts the distinct days on
    ''' which this method found a new calendar day. A missing row is inserted with TaskId 1. An
    ''' existing row dated another day gets TaskId plus one and today's date. Example: TaskId 3
    ''' dated yesterday becomes 4, and a second call on the same day changes nothing.
    ''' </summary>
    Public Sub FileLockProcessIdCamLicSet()
        Try
            If clsGlobal.IsDbReadOnly Then Exit Sub
            ' In mode 0 no usage rows are kept.
            If _CamLicMode = 0 Then Exit Sub

            ' For workstation "WS01" and user "USER1" the path is "LIC_WS01_USER1".
            Dim strPath As String = _CamLicPath & _WsId & "_" & _UserId

            Dim dbCnn As DbConnection = _dbDc.Pf.CreateConnection
            dbCnn.ConnectionString = _dbDc.CnnStr
            If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()
            ' Load
            Dim dbCmd As DbCommand = dbCnn.CreateCommand()
            With dbCmd
                .CommandText = "SELECT * FROM FileLockTaskId WHERE Path=@Path"
                .Parameters.Add(CreateParameter(_dbDc.Pf, "@Path", DbType.String, 255, strPath))
            End With
            CommandFix(dbCmd)
            Dim dbTable As New DataTable("FileLockTaskId")
            dbTable.Load(dbCmd.ExecuteReader)
            dbTable.AcceptChanges()
            If dbTable.Rows.Count = 0 Then
                'Insert
                Dim dbCmdInsert As DbCommand = dbCnn.CreateCommand()
                With dbCmdInsert
                    .CommandText = "INSERT INTO FileLockTaskId (Path, TaskId, WsId, UserId, DateId) Values(@Path, @TaskId, @WsId, @UserId, @DateId)"
                    .Parameters.Add(CreateParameter(_dbDc.Pf, "@Path", DbType.String, 255, strPath))
                    .Parameters.Add(CreateParameter(_dbDc.Pf, "@TaskId", DbType.Int32, 1))
                    .Parameters.Add(CreateParameter(_dbDc.Pf, "@WsId", DbType.String, 50, Me._WsId))
                    .Parameters.Add(CreateParameter(_dbDc.Pf, "@UserId", DbType.String, 255, Me._UserId))
                    .Parameters.Add(CreateParameter(_dbDc.Pf, "@DateId", DbType.DateTime, GetDateTime(Now)))
                End With
                CommandFix(dbCmdInsert)
                dbCmdInsert.ExecuteNonQuery()
            Else
                ' Update
                Dim dtNow As Date = Now()
                Dim colDateId As Date = Now()
                ' A null DateId falls back to the current time, which matches today, so no
                ' increment happens.
                If Not IsDBNull(dbTable.Rows(0).Item("DateId")) Then colDateId = CDate(dbTable.Rows(0).Item("DateId"))
                Dim TaskId As Integer = 1
                Dim TaskIdOld As Integer = 1
                ' A null TaskId is treated as 1, so the next new day stores 2.
                If Not IsDBNull(dbTable.Rows(0).Item("TaskId")) Then TaskIdOld = CInt(dbTable.Rows(0).Item("TaskId"))
                ' Only the date parts are compared, so any earlier time on the same day leaves the
                ' row untouched.
                If Not dtNow.Date.Equals(colDateId.Date) Then
                    TaskId = TaskIdOld + 1
                    Dim dbCmdUpdate As DbCommand = dbCnn.CreateCommand()
                    With dbCmdUpdate
                        .CommandText = "UPDATE FileLockTaskId SET TaskId=@TaskId, DateId=@DateId WHERE Path=@Path"
                        .Parameters.Add(CreateParameter(_dbDc.Pf, "@TaskId", DbType.Int32, TaskId))
                        .Parameters.Add(CreateParameter(_dbDc.Pf, "@DateId", DbType.DateTime, GetDateTime(Now)))
                        .Parameters.Add(CreateParameter(_dbDc.Pf, "@Path", DbType.String, 255, strPath))
                    End With
                    CommandFix(dbCmdUpdate)
                    dbCmdUpdate.ExecuteNonQuery()
                End If
            End If
            If dbCnn.State = ConnectionState.Open Then dbCnn.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, vbCritical)
        End Try
    End Sub

#End Region
#Region "NestCfg"
    ''' <summary>
    ''' Empties the whole NestCfg table, with the same initialization and read-only guards as the
    ''' other clearing methods.
    ''' </summary>
    Public Sub NestCfgClearAll()
        Try
            If Not _bolInit Then Exit Sub
            If clsGlobal.IsDbReadOnly Then Exit Sub
            Dim dbCnn As DbConnection = _dbDc.Pf.CreateConnection
            dbCnn.ConnectionString = _dbDc.CnnStr
            If dbCnn.State = ConnectionState.Closed Then dbCnn.Open()

            Dim dbCmd As DbCommand = dbCnn.CreateCommand()
            dbCmd.CommandText = "DELETE FROM NestCfg"
            CommandFix(dbCmd)
            dbCmd.ExecuteNonQuery()
            If dbCnn.State = ConnectionState.Open Then dbCnn.Close()

        Catch ex As Exception
            MsgBox(ex.ToString, vbCritical)
        End Try
    End Sub
#End Region

End Class
