' Runs a batch of database and XML jobs as tasks with one shared cancellation source and periodic
' row-count progress, and shows a progress UI only when the work outlasts a timeout. Callers build
' a MyTask, register each unstarted Task with TaskAdd, which creates a progress entry keyed by
' Task.Id, and then call Run or RunAsync. Those start the tasks still in Created state, wait up to
' the timeout, and show a form, control or status-strip item only if work remains. Inside each
' task the shared helper functions find their entry by the current task id, poll row counts into
' Prog on a timer, and hook the token to cancel the command, stream or data they work on. Errors
' are collected per entry and joined by ErrMsg, which decides the result of RunAsync.
Imports System.IO
Imports System.Text
Imports System.Threading
Imports System.Runtime.CompilerServices

Public Class MyTask
    ''' <summary>
    ''' Milliseconds before the first progress poll and between later polls in every helper's timer.
    ''' With 300 and 300, a fill lasting one second reports counts at about 300, 600 and 900 ms,
    ''' plus the final report.
    ''' </summary>
    Public DueTime As Integer = 300
    Public Periode As Integer = 300

    ''' <summary>
    ''' Owner given to the constructor; Run replaces it with its own task form. RunAsync reads its
    ''' Controls and sets its CancelButton in mtForm, mtControl and mtStatus modes, so it must not
    ''' be Nothing there.
    ''' </summary>
    Private _owner As Form = Nothing
    ''' <summary>
    ''' Snapshot of the owner's position and size, taken once in the constructor. mtForm and
    ''' mtDialog place the task form with these values, so later moves of the owner are not
    ''' reflected.
    ''' </summary>
    Private _Location As Point = Point.Empty
    Private _Size As Size = Size.Empty
    ''' <summary>
    ''' UI element chosen by RunAsync for the current run; it receives the text and shared state
    ''' through ProgressStart and is stopped through ProgressStop when the tasks end.
    ''' </summary>
    Private _ctl As SolmeFenIface = Nothing
    ''' <summary>
    ''' One token source shared by every task of this object. Po carries the same token, so checks
    ''' on Cts.Token and on Po.CancellationToken see the same cancellation.
    ''' </summary>
    Private _cts As CancellationTokenSource = Nothing
    Private _mode As MyTask.enumMyTask = MyTask.enumMyTask.mtForm

    Private _po As ParallelOptions = Nothing
    Public ReadOnly Property Cts() As CancellationTokenSource
        Get
            Return _cts
        End Get
    End Property
    Public ReadOnly Property Po() As ParallelOptions
        Get
            Return _po
        End Get
    End Property

    ''' <summary>
    ''' Created in the constructor, so Report posts its callbacks to the synchronization context of
    ''' the thread that built this object.
    ''' </summary>
    Private _prog As IProgress(Of LorvotroProgressChangedEventArgs)
    Public ReadOnly Property Prog() As IProgress(Of LorvotroProgressChangedEventArgs)
        Get
            Return _prog
        End Get
    End Property


    ''' <summary>
    ''' Tasks in the order they were added; they are started and waited on in this order.
    ''' </summary>
    Private _tl As List(Of Tasks.Task)
    ''' <summary>
    ''' One progress entry per task, keyed by Task.Id, filled by TaskAdd and read by the helpers, by
    ''' ErrMsg and by the UI.
    ''' </summary>
    Private _td As Dictionary(Of Integer, LorvotroProgressChangedEventArgs)
    ''' <summary>
    ''' Returns the entry of a task id registered with TaskAdd; an unknown id raises
    ''' KeyNotFoundException from the dictionary.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal taskId As Integer) As LorvotroProgressChangedEventArgs
        Get
            Return _td.Item(taskId)
        End Get
    End Property
    ''' <summary>
    ''' Result of the last Run or RunAsync: True when all tasks finished within the timeout, or, in
    ''' RunAsync, when no error message was collected.
    ''' </summary>
    Private _RetVal As Boolean = False
    Public Property RetVal() As Boolean
        Get
            Return _RetVal
        End Get
        Set(ByVal Value As Boolean)
            _RetVal = Value
        End Set
    End Property
    ''' <summary>
    ''' Messages added outside the task entries, including the one RunAsync adds when the await
    ''' fails. They are kept for the object's lifetime and come first in ErrMsg.
    ''' </summary>
    Private _lstErrMsg As New List(Of String)
    Public Sub ErrMsgAdd(ByVal value As String)
        _lstErrMsg.Add(value)
    End Sub
    ''' <summary>
    ''' Rebuilt on each read: the general messages come first, then, for each entry with an error, a
    ''' header line and its message, all joined with CRLF. Example: with no general messages and
    ''' task 7 having ProgressText Load and ErrMsg timeout, the result is 7 Load ERROR: , a line
    ''' break, then timeout. With no messages at all the result is an empty string.
    ''' </summary>
    Public ReadOnly Property ErrMsg() As String
        Get
            Dim arr As New List(Of String)
            arr.AddRange(_lstErrMsg)
            For Each kvp As KeyValuePair(Of Integer, LorvotroProgressChangedEventArgs) In _td
                If kvp.Value.ErrMsg.Length > 0 Then
                    arr.Add(kvp.Value.TaskId.ToString & " " & kvp.Value.ProgressText & " ERROR: ")
                    arr.Add(kvp.Value.ErrMsg)
                End If
            Next
            ' Assigning to the property name sets the value the getter returns.
            If arr.Count = 0 Then
                ErrMsg = String.Empty
            Else
                ErrMsg = String.Join(vbCrLf, arr.ToArray)
            End If
        End Get
    End Property


    Private _IsBusy As Boolean = False
    Public ReadOnly Property IsBusy() As Boolean
        Get
            Return _IsBusy
        End Get
    End Property

    Private _Text As String = ""
    Public ReadOnly Property Text() As String
        Get
            Return _Text
        End Get
    End Property
    ''' <summary>
    ''' Each instance gets its own token source, progress object, task list and entry dictionary, so
    ''' it is one independent batch. A Nothing owner leaves location and size empty.
    ''' </summary>
    Public Sub New(ByRef owner As Form, ByVal mode As enumMyTask, ByVal text As String)
        _owner = owner
        If _owner IsNot Nothing Then
            _Location = _owner.Location()
            _Size = _owner.Size()
        End If

        _cts = New CancellationTokenSource
        _po = New ParallelOptions
        _po.CancellationToken = _cts.Token

        _prog = New Progress(Of LorvotroProgressChangedEventArgs)
        _tl = New List(Of Tasks.Task)
        _td = New Dictionary(Of Integer, LorvotroProgressChangedEventArgs)
        _mode = mode
        _Text = text

    End Sub

    ''' <summary>
    ''' Registers the task and a fresh entry under its Task.Id and returns that id. The task is not
    ''' started here. Adding the same task twice fails in the dictionary Add.
    ''' </summary>
    Public Function TaskAdd(ByVal item As System.Threading.Tasks.Task) As Integer
        Dim id As Integer = item.Id
        _tl.Add(item)
        _td.Add(id, New LorvotroProgressChangedEventArgs(id))
        TaskAdd = id
    End Function
    Public ReadOnly Property TaskCount() As Integer
        Get
            TaskCount = _tl.Count
        End Get
    End Property
    ''' <summary>
    ''' Timer callback: copies the current row count into the entry and reports it. Exceptions are
    ''' swallowed because this runs on a timer thread, where an unhandled exception ends the
    ''' process, while the counted object is still changing.
    ''' </summary>
    Public Sub ActionCountDt(ByVal pce As LorvotroProgressChangedEventArgs, ByRef dt As DataTable)
        Try
            pce.ProgressValue = dt.Rows.Count
            Prog.Report(pce)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Same as ActionCountDt, but counts rows across the tables of the dataset through
    ''' MyData.DsDtRowsCount.
    ''' </summary>
    Public Sub ActionCountDs(ByVal pce As LorvotroProgressChangedEventArgs, ByRef ds As DataSet)
        Try
            pce.ProgressValue = MyData.DsDtRowsCount(ds)
            Prog.Report(pce)
        Catch ex As Exception
        End Try
    End Sub
    Public Sub ActionCountBulkCopy(ByVal pce As LorvotroProgressChangedEventArgs, ByRef bulkCopy As MySqlBulkCopy)
        Try
            pce.ProgressValue = bulkCopy.RowsCopied
            Prog.Report(pce)
        Catch ex As Exception
        End Try
    End Sub
    Public Sub ActionCountDa(ByVal pce As LorvotroProgressChangedEventArgs, ByRef da As MyDataAdapter)
        Try
            pce.ProgressValue = da.RowCount
            Prog.Report(pce)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Cancellation callback: cancels the running command. When the connection's string form
    ''' contains Oracle, in any letter case, it also closes the connection.
    ''' </summary>
    Public Sub ActionCancelCmd(ByVal cmd As System.Data.Common.DbCommand, ByVal ct As CancellationToken)
        If ct.IsCancellationRequested Then
            cmd.Cancel()
            If cmd.Connection.ToString().IndexOf("Oracle", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                cmd.Connection.Close()
            End If
        End If
    End Sub
    ''' <summary>
    ''' Closing the stream or reader makes the ReadXml in progress fail; the helper's catch then
    ''' reports that failure as a cancellation because the token is set.
    ''' </summary>
    Public Sub ActionCancelStream(ByVal st As Stream, ByVal ct As CancellationToken)
        If ct.IsCancellationRequested Then
            st.Close()
        End If
    End Sub
    Public Sub ActionCancelStringReader(ByVal sr As IO.StringReader, ByVal ct As CancellationToken)
        If ct.IsCancellationRequested Then
            sr.Close()
        End If
    End Sub

    ''' <summary>
    ''' Clears the merge source, schema included, once cancellation is requested. The helper's catch
    ''' reports any resulting failure of the running Merge as a cancellation.
    ''' </summary>
    Public Sub ActionCancelDsMerge(ByVal ds2 As DataSet, ByVal ct As CancellationToken)
        If ct.IsCancellationRequested Then
            ds2.Reset()
        End If
    End Sub

    Public Sub ActionCancelDtMerge(ByVal dt2 As DataTable, ByVal ct As CancellationToken)
        If ct.IsCancellationRequested Then
            dt2.Reset()
        End If
    End Sub

    Public Sub ActionCancelSqlBulkCopy(ByVal bulkCopy As SqlClient.SqlBulkCopy, ByVal ct As CancellationToken)

        If ct.IsCancellationRequested Then
        End If
    End Sub
    ''' <summary>
    ''' Resets the table being updated; as with the merge callbacks, a failure caused this way
    ''' surfaces as a cancellation.
    ''' </summary>
    Public Sub ActionCancelDa(ByVal dt As DataTable, ByVal ct As CancellationToken)
        If ct.IsCancellationRequested Then
            dt.Reset()
        End If
    End Sub

    ''' <summary>
    ''' Lets task code report an entry at any point; errors while reporting are swallowed, as in the
    ''' timer callbacks.
    ''' </summary>
    Public Sub FillProgress(ByVal pce As LorvotroProgressChangedEventArgs)
        Try
            Prog.Report(pce)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Shared image with a lazy default: until a value is set, each get falls back to the image
    ''' from the project resources. Setting Nothing restores that fallback.
    ''' </summary>
    Private Shared _ImageCancel As Image = Nothing
    Public Shared Property ImageCancel() As Image
        Get
            If _ImageCancel Is Nothing Then
                ImageCancel = My.Resources.ImageCancel
            Else
                ImageCancel = _ImageCancel
            End If
        End Get
        Set(ByVal Value As Image)
            _ImageCancel = Value
        End Set
    End Property
    ''' <summary>
    ''' Same lazy default as ImageCancel, for the drop-down image.
    ''' </summary>
    Private Shared _ImageDropDown As Image = Nothing
    Public Shared Property ImageDropDown() As Image
        Get
            If _ImageDropDown Is Nothing Then
                ImageDropDown = My.Resources.ImageDropDown
            Else
                ImageDropDown = _ImageDropDown
            End If
        End Get
        Set(ByVal Value As Image)
            _ImageDropDown = Value
        End Set
    End Property
    ''' <summary>
    ''' Synchronous run: starts the created tasks and waits up to iTimeout ms. If they have not all
    ''' finished, it shows a modal task form bound to this object. Example: iTimeout 0 skips the
    ''' wait and shows the form at opacity 1. With iTimeout 500 and work still running after 500 ms,
    ''' the form is shown at opacity 0.
    ''' </summary>
    Public Sub Run(ByVal owner As IWin32Window, ByVal iTimeout As Integer)
        Dim sb As New StringBuilder
        For Each task As Tasks.Task In _tl
            If task.Status = TaskStatus.Created Then
                task.Start()
            End If
        Next

        If iTimeout > 0 Then
            ' WaitAll returns False when the timeout expires first; it throws AggregateException
            ' when all tasks ended and any of them faulted or was cancelled.
            _RetVal = Threading.Tasks.Task.WaitAll(_tl.ToArray, iTimeout)
        End If

        If _RetVal = False Then
            Using frm As New LorvotroFrmTask
                If iTimeout = 0 Then
                    frm.Opacity = 1
                Else
                    frm.Opacity = 0
                End If
                ' Switches the mode to mtControl and makes the form the owner. A later RunAsync on
                ' this object therefore places its SolmeFen control on that form.
                _mode = enumMyTask.mtControl
                frm.ObjTask = Me
                _owner = frm
                Dim Result As DialogResult = frm.ShowDialog(owner)
            End Using
        End If

    End Sub
    ''' <summary>
    ''' Fills dt from the adapter inside a registered task. It clears the table and its ERROR
    ''' property, polls dt.Rows.Count into the entry, and cancels the select command when the token
    ''' fires. It returns True only on success. Any failure, cancellation included, is stored in the
    ''' ERROR property and in the entry instead of being thrown. Without a MyTask, failures only
    ''' show as False and in the ERROR property.
    ''' </summary>
    Public Shared Function DataAdapterFill(ByVal objMyTask As MyTask, ByVal da As Common.DbDataAdapter, ByVal dt As DataTable) As Boolean
        Dim RetVal As Boolean = False
        ' The entry is looked up by the current task id before the Try. Outside a task, or in a
        ' task not added with TaskAdd, this lookup throws to the caller.
        Dim iCurId As Integer = Tasks.Task.CurrentId
        Dim pce As LorvotroProgressChangedEventArgs = Nothing
        If objMyTask IsNot Nothing Then
            pce = objMyTask.Item(iCurId)
        End If
        Try
            MyData.DtExtendedPropertiesItem(dt, "ERROR") = String.Empty
            dt.Clear()
            If objMyTask IsNot Nothing Then
                ' Already cancelled: the exception is caught by the outer handler and recorded, so
                ' the command never runs.
                If objMyTask.Cts.Token.IsCancellationRequested Then
                    MyData.DtExtendedPropertiesItem(dt, "ERROR") = dt.TableName & " : IsCancellationRequested"
                    Throw New Exception(dt.TableName & " : IsCancellationRequested")
                End If
            End If
            Dim tim As System.Threading.Timer = Nothing
            Dim ctr As CancellationTokenRegistration = Nothing
            If objMyTask IsNot Nothing Then
                ' The lambda captures the same pce and dt, so each poll reads the table being
                ' filled; the first poll comes after DueTime ms.
                tim = New System.Threading.Timer(Sub(state As Object) objMyTask.ActionCountDt(pce, dt), Nothing, objMyTask.DueTime, objMyTask.Periode)
                ctr = objMyTask.Cts.Token.Register(Sub() objMyTask.ActionCancelCmd(da.SelectCommand, objMyTask.Cts.Token))
            End If
            ' BeginLoadData suspends notifications, index upkeep and constraints during the load.
            ' EndLoadData in Finally turns them back on and can throw if the loaded rows break a
            ' constraint.
            dt.BeginLoadData()
            Try
                da.Fill(dt)
                If objMyTask IsNot Nothing Then
                    ' Timer and registration are disposed before the final report, so no new poll
                    ' is scheduled after the real count; Finally disposes them again on every
                    ' path.
                    tim.Dispose()
                    ctr.Dispose()
                    pce.ProgressValue = dt.Rows.Count
                    objMyTask.Prog.Report(pce)
                End If
                RetVal = True
            Catch ex As Exception
                MyData.DtExtendedPropertiesItem(dt, "ERROR") = dt.TableName & " :" & ex.Message
                If objMyTask IsNot Nothing Then
                    ' A failure while the token is set becomes an OperationCanceledException.
                    ' Otherwise the original exception is rethrown. Both reach the outer catch.
                    If objMyTask.Po.CancellationToken.IsCancellationRequested Then
                        objMyTask.Po.CancellationToken.ThrowIfCancellationRequested()
                    Else
                        Throw ex
                    End If
                Else
                    Throw ex
                End If
            Finally
                dt.EndLoadData()
                If objMyTask IsNot Nothing Then
                    tim.Dispose()
                    ctr.Dispose()
                End If
            End Try
        Catch ex As Exception
            ' Records the message of any failure in the task's entry. Without a MyTask the message
            ' is dropped and only the return value shows the failure.
            If pce IsNot Nothing Then pce.ErrMsgAdd(ex.Message)
        End Try

        DataAdapterFill = RetVal
    End Function
    ''' <summary>
    ''' Same flow and error rules as DataAdapterFill, but runs cmd as a reader and loads it with
    ''' DataTable.Load; cancellation cancels cmd.
    ''' </summary>
    Public Shared Function DataTableLoad(ByVal objMyTask As MyTask, ByVal cmd As Common.DbCommand, ByVal dt As DataTable) As Boolean
        Dim RetVal As Boolean = False
        Dim iCurId As Integer = Tasks.Task.CurrentId
        Dim pce As LorvotroProgressChangedEventArgs = Nothing
        If objMyTask IsNot Nothing Then
            pce = objMyTask.Item(iCurId)
        End If
        Try
            MyData.DtExtendedPropertiesItem(dt, "ERROR") = String.Empty
            dt.Clear()
            If objMyTask IsNot Nothing Then
                If objMyTask.Cts.Token.IsCancellationRequested Then
                    MyData.DtExtendedPropertiesItem(dt, "ERROR") = dt.TableName & " : IsCancellationRequested"
                    Throw New Exception(dt.TableName & " : IsCancellationRequested")
                End If
            End If
            Dim tim As System.Threading.Timer = Nothing
            Dim ctr As CancellationTokenRegistration = Nothing
            If objMyTask IsNot Nothing Then
                tim = New System.Threading.Timer(Sub(state As Object) objMyTask.ActionCountDt(pce, dt), Nothing, objMyTask.DueTime, objMyTask.Periode)
                ctr = objMyTask.Cts.Token.Register(Sub() objMyTask.ActionCancelCmd(cmd, objMyTask.Cts.Token))
            End If
            dt.BeginLoadData()
            Try
                ' Using closes the reader before the final count is reported.
                Using rdr As Common.DbDataReader = cmd.ExecuteReader()
                    dt.Load(rdr)
                End Using
                If objMyTask IsNot Nothing Then
                    tim.Dispose()
                    ctr.Dispose()
                    pce.ProgressValue = dt.Rows.Count
                    objMyTask.Prog.Report(pce)
                End If
                RetVal = True
            Catch ex As Exception
                MyData.DtExtendedPropertiesItem(dt, "ERROR") = dt.TableName & " :" & ex.Message
                If objMyTask IsNot Nothing Then
                    If objMyTask.Po.CancellationToken.IsCancellationRequested Then
                        objMyTask.Po.CancellationToken.ThrowIfCancellationRequested()
                    Else
                        Throw ex
                    End If
                Else
                    Throw ex
                End If

            Finally
                dt.EndLoadData()
                If objMyTask IsNot Nothing Then
                    tim.Dispose()
                    ctr.Dispose()
                End If
            End Try
        Catch ex As Exception
            If pce IsNot Nothing Then pce.ErrMsgAdd(ex.Message)
        End Try

        DataTableLoad = RetVal
    End Function
    ''' <summary>
    ''' Reads an XML file into ds with the same progress and error rules. Progress counts rows over
    ''' all tables of the dataset, and cancellation closes the file stream. ds is not cleared first.
    ''' </summary>
    Public Shared Function DataSetReadXml(ByVal objMyTask As MyTask, ByVal xmlFile As String, ByVal ds As DataSet) As Boolean
        Dim RetVal As Boolean = False
        Dim iCurId As Integer = Tasks.Task.CurrentId
        Dim pce As LorvotroProgressChangedEventArgs = Nothing
        If objMyTask IsNot Nothing Then
            pce = objMyTask.Item(iCurId)
        End If
        Try
            MyData.DsExtendedPropertiesItem(ds, "ERROR") = String.Empty
            If objMyTask IsNot Nothing Then
                If objMyTask.Cts.Token.IsCancellationRequested Then
                    Throw New Exception(xmlFile & " : IsCancellationRequested")
                End If
            End If

            ' The file is opened inside the outer Try, so a missing or locked file is recorded in
            ' the entry like any other failure.
            Using fs As FileStream = System.IO.File.OpenRead(xmlFile)
                Dim tim As System.Threading.Timer = Nothing
                Dim ctr As CancellationTokenRegistration = Nothing
                If objMyTask IsNot Nothing Then
                    tim = New System.Threading.Timer(Sub(state As Object) objMyTask.ActionCountDs(pce, ds), Nothing, objMyTask.DueTime, objMyTask.Periode)
                    ctr = objMyTask.Cts.Token.Register(Sub() objMyTask.ActionCancelStream(fs, objMyTask.Cts.Token))
                End If
                Try
                    ds.ReadXml(fs)
                    If objMyTask IsNot Nothing Then
                        tim.Dispose()
                        ctr.Dispose()
                        pce.ProgressValue = MyData.DsDtRowsCount(ds)
                        objMyTask.Prog.Report(pce)
                    End If
                    RetVal = True
                Catch ex As Exception
                    MyData.DsExtendedPropertiesItem(ds, "ERROR") = ds.DataSetName & " :" & ex.Message
                    If objMyTask IsNot Nothing Then
                        If objMyTask.Po.CancellationToken.IsCancellationRequested Then
                            objMyTask.Po.CancellationToken.ThrowIfCancellationRequested()
                        Else
                            Throw ex
                        End If
                    Else
                        Throw ex
                    End If
                Finally
                    If objMyTask IsNot Nothing Then
                        tim.Dispose()
                        ctr.Dispose()
                    End If
                End Try
            End Using
        Catch ex As Exception
            If pce IsNot Nothing Then pce.ErrMsgAdd(ex.Message)
        End Try
        DataSetReadXml = RetVal
    End Function
    ''' <summary>
    ''' Same as DataSetReadXml, but parses the XML held in s through a StringReader, which
    ''' cancellation closes.
    ''' </summary>
    Public Shared Function DataSetStringReader(ByVal objMyTask As MyTask, ByVal s As String, ByVal ds As DataSet) As Boolean
        Dim RetVal As Boolean = False
        Dim iCurId As Integer = Tasks.Task.CurrentId
        Dim pce As LorvotroProgressChangedEventArgs = Nothing
        If objMyTask IsNot Nothing Then
            pce = objMyTask.Item(iCurId)
        End If
        Try
            MyData.DsExtendedPropertiesItem(ds, "ERROR") = String.Empty
            If objMyTask IsNot Nothing Then
                If objMyTask.Cts.Token.IsCancellationRequested Then
                    Throw New Exception("StringReader" & " : IsCancellationRequested")
                End If
            End If
            Using sr As StringReader = New StringReader(s)
                Dim tim As System.Threading.Timer = Nothing
                Dim ctr As CancellationTokenRegistration = Nothing
                If objMyTask IsNot Nothing Then
                    tim = New System.Threading.Timer(Sub(state As Object) objMyTask.ActionCountDs(pce, ds), Nothing, objMyTask.DueTime, objMyTask.Periode)
                    ctr = objMyTask.Cts.Token.Register(Sub() objMyTask.ActionCancelStringReader(sr, objMyTask.Cts.Token))
                End If
                Try
                    ds.ReadXml(sr)
                    If objMyTask IsNot Nothing Then
                        tim.Dispose()
                        ctr.Dispose()
                        pce.ProgressValue = MyData.DsDtRowsCount(ds)
                        objMyTask.Prog.Report(pce)
                    End If
                    RetVal = True
                Catch ex As Exception
                    MyData.DsExtendedPropertiesItem(ds, "ERROR") = ds.DataSetName & " :" & ex.Message
                    If objMyTask IsNot Nothing Then
                        If objMyTask.Po.CancellationToken.IsCancellationRequested Then
                            objMyTask.Po.CancellationToken.ThrowIfCancellationRequested()
                        Else
                            Throw ex
                        End If
                    Else
                        Throw ex
                    End If
                Finally
                    If objMyTask IsNot Nothing Then
                        tim.Dispose()
                        ctr.Dispose()
                    End If
                End Try
            End Using
        Catch ex As Exception
            If pce IsNot Nothing Then pce.ErrMsgAdd(ex.Message)
        End Try
        DataSetStringReader = RetVal
    End Function

    ''' <summary>
    ''' Merges ds2 into ds. Progress counts rows of the target ds, and cancellation resets the
    ''' source ds2. With preserveChanges True, DataSet.Merge keeps the current values of target rows
    ''' that have changes.
    ''' </summary>
    Public Shared Function DataSetMerge(ByVal objMyTask As MyTask, ByVal ds As DataSet, ByVal ds2 As DataSet, Optional preserveChanges As Boolean = False) As Boolean
        Dim RetVal As Boolean = False
        Dim iCurId As Integer = Tasks.Task.CurrentId
        Dim pce As LorvotroProgressChangedEventArgs = Nothing
        If objMyTask IsNot Nothing Then
            pce = objMyTask.Item(iCurId)
        End If

        Try
            MyData.DsExtendedPropertiesItem(ds, "ERROR") = String.Empty
            If objMyTask IsNot Nothing Then
                If objMyTask.Cts.Token.IsCancellationRequested Then
                    Throw New Exception(ds.DataSetName & " : IsCancellationRequested")
                End If
            End If
            Dim tim As System.Threading.Timer = Nothing
            Dim ctr As CancellationTokenRegistration = Nothing
            If objMyTask IsNot Nothing Then
                tim = New System.Threading.Timer(Sub(state As Object) objMyTask.ActionCountDs(pce, ds), Nothing, objMyTask.DueTime, objMyTask.Periode)
                ctr = objMyTask.Cts.Token.Register(Sub() objMyTask.ActionCancelDsMerge(ds2, objMyTask.Cts.Token))
            End If
            Try
                ds.Merge(ds2, preserveChanges)
                If objMyTask IsNot Nothing Then
                    tim.Dispose()
                    ctr.Dispose()
                    pce.ProgressValue = MyData.DsDtRowsCount(ds)
                    objMyTask.Prog.Report(pce)
                End If
                RetVal = True
            Catch ex As Exception
                MyData.DsExtendedPropertiesItem(ds, "ERROR") = ds.DataSetName & " :" & ex.Message
                If objMyTask IsNot Nothing Then
                    If objMyTask.Po.CancellationToken.IsCancellationRequested Then
                        objMyTask.Po.CancellationToken.ThrowIfCancellationRequested()
                    Else
                        Throw ex
                    End If
                Else
                    Throw ex
                End If
            Finally
                If objMyTask IsNot Nothing Then
                    tim.Dispose()
                    ctr.Dispose()
                End If
            End Try
        Catch ex As Exception
            If pce IsNot Nothing Then pce.ErrMsgAdd(ex.Message)
        End Try
        DataSetMerge = RetVal
    End Function

    ''' <summary>
    ''' Table form of DataSetMerge: progress and the final count come from dt, and cancellation
    ''' resets dt2. dt is not cleared before merging.
    ''' </summary>
    Public Shared Function DataTableMerge(ByVal objMyTask As MyTask, ByVal dt As DataTable, ByVal dt2 As DataTable, Optional preserveChanges As Boolean = False) As Boolean
        Dim RetVal As Boolean = False
        Dim iCurId As Integer = Tasks.Task.CurrentId
        Dim pce As LorvotroProgressChangedEventArgs = Nothing
        If objMyTask IsNot Nothing Then
            pce = objMyTask.Item(iCurId)
        End If

        Try
            MyData.DtExtendedPropertiesItem(dt, "ERROR") = String.Empty
            If objMyTask IsNot Nothing Then
                If objMyTask.Cts.Token.IsCancellationRequested Then
                    Throw New Exception(dt.TableName & " : IsCancellationRequested")
                End If
            End If
            Dim tim As System.Threading.Timer = Nothing
            Dim ctr As CancellationTokenRegistration = Nothing
            If objMyTask IsNot Nothing Then
                tim = New System.Threading.Timer(Sub(state As Object) objMyTask.ActionCountDt(pce, dt), Nothing, objMyTask.DueTime, objMyTask.Periode)
                ctr = objMyTask.Cts.Token.Register(Sub() objMyTask.ActionCancelDtMerge(dt2, objMyTask.Cts.Token))
            End If
            Try
                dt.Merge(dt2, preserveChanges)
                If objMyTask IsNot Nothing Then
                    tim.Dispose()
                    ctr.Dispose()
                    pce.ProgressValue = dt.Rows.Count
                    objMyTask.Prog.Report(pce)
                End If
                RetVal = True
            Catch ex As Exception
                MyData.DtExtendedPropertiesItem(dt, "ERROR") = dt.TableName & " :" & ex.Message
                If objMyTask IsNot Nothing Then
                    If objMyTask.Po.CancellationToken.IsCancellationRequested Then
                        objMyTask.Po.CancellationToken.ThrowIfCancellationRequested()
                    Else
                        Throw ex
                    End If
                Else
                    Throw ex
                End If
            Finally
                If objMyTask IsNot Nothing Then
                    tim.Dispose()
                    ctr.Dispose()
                End If
            End Try
        Catch ex As Exception
            If pce IsNot Nothing Then pce.ErrMsgAdd(ex.Message)
        End Try
        DataTableMerge = RetVal
    End Function

    ''' <summary>
    ''' Writes dt to the server, polling rows copied through a MySqlBulkCopy wrapper built with the
    ''' shared token. There is no outer catch here. A token already cancelled, or any write failure
    ''' including a cancellation, propagates to the caller instead of being recorded in the entry.
    ''' </summary>
    Public Shared Function SqlBulkCopyWriteToServer(ByVal objMyTask As MyTask, ByVal bulkCopy As SqlClient.SqlBulkCopy, ByVal dt As DataTable) As Boolean
        Dim RetVal As Boolean = False
        Dim iCurId As Integer = Tasks.Task.CurrentId
        Dim pce As LorvotroProgressChangedEventArgs = Nothing
        If objMyTask IsNot Nothing Then
            pce = objMyTask.Item(iCurId)
        End If
        MyData.DtExtendedPropertiesItem(dt, "ERROR") = String.Empty
        ' The wrapper gets the shared token, or CancellationToken.None without a MyTask; the timer
        ' reads its RowsCopied.
        Dim bc As New MySqlBulkCopy(bulkCopy, If(objMyTask IsNot Nothing, objMyTask.Cts.Token, CancellationToken.None))
        If objMyTask IsNot Nothing Then
            If objMyTask.Cts.Token.IsCancellationRequested Then
                Throw New Exception(dt.TableName & " : IsCancellationRequested")
            End If
        End If
        Dim tim As System.Threading.Timer = Nothing
        Dim ctr As CancellationTokenRegistration = Nothing
        If objMyTask IsNot Nothing Then
            tim = New System.Threading.Timer(Sub(state As Object) objMyTask.ActionCountBulkCopy(pce, bc), Nothing, objMyTask.DueTime, objMyTask.Periode)
            ctr = objMyTask.Cts.Token.Register(Sub() objMyTask.ActionCancelSqlBulkCopy(bulkCopy, objMyTask.Cts.Token))
        End If
        Try
            ' A timeout of 0 means no time limit for the write; NotifyAfter 50 raises
            ' SqlRowsCopied after every 50 rows.
            bulkCopy.BulkCopyTimeout = 0
            bulkCopy.NotifyAfter = 50
            bulkCopy.WriteToServer(dt)
            If objMyTask IsNot Nothing Then
                tim.Dispose()
                ctr.Dispose()
                ' The final value is the table's row count. For example, 1,000 rows report 1,000
                ' even if the last poll saw 950.
                pce.ProgressValue = dt.Rows.Count
                objMyTask.Prog.Report(pce)
            End If
            RetVal = True
        Catch ex As Exception
            MyData.DtExtendedPropertiesItem(dt, "ERROR") = dt.TableName & " :" & ex.Message
            If objMyTask IsNot Nothing Then
                If objMyTask.Po.CancellationToken.IsCancellationRequested Then
                    objMyTask.Po.CancellationToken.ThrowIfCancellationRequested()
                Else
                    Throw ex
                End If
            Else
                Throw ex
            End If
        Finally
            If objMyTask IsNot Nothing Then
                tim.Dispose()
                ctr.Dispose()
            End If
        End Try

        SqlBulkCopyWriteToServer = RetVal
    End Function

    ''' <summary>
    ''' Sends dt's changes through the adapter, with progress read from a MyDataAdapter wrapper;
    ''' cancellation resets dt. As in the bulk copy helper, failures propagate to the caller and the
    ''' ERROR property is not set. The final progress value is the table's whole row count, not the
    ''' number of rows changed.
    ''' </summary>
    Public Shared Function DataAdapterUpdate(ByVal objMyTask As MyTask, ByVal da As Common.DbDataAdapter, ByVal dt As DataTable) As Boolean
        Dim RetVal As Boolean = False
        Dim iCurId As Integer = Tasks.Task.CurrentId
        Dim pce As LorvotroProgressChangedEventArgs = Nothing
        If objMyTask IsNot Nothing Then
            pce = objMyTask.Item(iCurId)
        End If
        Dim da1 As MyDataAdapter = New MyDataAdapter(da, If(objMyTask IsNot Nothing, objMyTask.Cts.Token, CancellationToken.None))
        If objMyTask IsNot Nothing Then
            If objMyTask.Cts.Token.IsCancellationRequested Then
                Throw New Exception(dt.TableName & " : IsCancellationRequested")
            End If
        End If
        Dim tim As System.Threading.Timer = Nothing
        Dim ctr As CancellationTokenRegistration = Nothing
        If objMyTask IsNot Nothing Then
            tim = New System.Threading.Timer(Sub(state As Object) objMyTask.ActionCountDa(pce, da1), Nothing, objMyTask.DueTime, objMyTask.Periode)
            ctr = objMyTask.Cts.Token.Register(Sub() objMyTask.ActionCancelDa(dt, objMyTask.Cts.Token))
        End If
        Try
            da.Update(dt)
            If objMyTask IsNot Nothing Then
                tim.Dispose()
                ctr.Dispose()
                pce.ProgressValue = dt.Rows.Count
                objMyTask.Prog.Report(pce)
            End If
            RetVal = True
        Catch ex As Exception
            If objMyTask IsNot Nothing Then
                If objMyTask.Po.CancellationToken.IsCancellationRequested Then
                    objMyTask.Po.CancellationToken.ThrowIfCancellationRequested()
                Else
                    Throw ex
                End If
            Else
                Throw ex
            End If
        Finally
            If objMyTask IsNot Nothing Then
                tim.Dispose()
                ctr.Dispose()
            End If
        End Try

        DataAdapterUpdate = RetVal
    End Function
    ''' <summary>
    ''' Runs cmd and returns its affected-row count. The -1 start value is only returned after
    ''' ExecuteNonQuery assigned it, since every failure is rethrown. No timer runs because there is
    ''' no count to poll during execution.
    ''' </summary>
    Public Shared Function CommandExecuteNonQuery(ByVal objMyTask As MyTask, ByVal cmd As Common.DbCommand) As Integer
        Dim RetVal As Integer = -1
        Dim iCurId As Integer = Tasks.Task.CurrentId
        Dim pce As LorvotroProgressChangedEventArgs = Nothing
        If objMyTask IsNot Nothing Then
            pce = objMyTask.Item(iCurId)
        End If
        If objMyTask IsNot Nothing Then
            If objMyTask.Cts.Token.IsCancellationRequested Then
                Throw New Exception(cmd.CommandText & " : IsCancellationRequested")
            End If
        End If
        Dim ctr As CancellationTokenRegistration = Nothing
        If objMyTask IsNot Nothing Then
            ctr = objMyTask.Cts.Token.Register(Sub() objMyTask.ActionCancelCmd(cmd, objMyTask.Cts.Token))
        End If
        Try
            RetVal = cmd.ExecuteNonQuery()
            If objMyTask IsNot Nothing Then
                ctr.Dispose()
                pce.ProgressValue = RetVal
                objMyTask.Prog.Report(pce)
            End If
        Catch ex As Exception
            If objMyTask IsNot Nothing Then
                If objMyTask.Po.CancellationToken.IsCancellationRequested Then
                    objMyTask.Po.CancellationToken.ThrowIfCancellationRequested()
                Else
                    Throw ex
                End If
            Else
                Throw ex
            End If
        Finally
            If objMyTask IsNot Nothing Then
                ctr.Dispose()
            End If
        End Try
        Return RetVal
    End Function
    ''' <summary>
    ''' Asynchronous run: starts the created tasks and waits up to iTimeout ms. Only if work remains
    ''' does it show progress UI in the chosen mode while awaiting the tasks. IsBusy stays True for
    ''' the whole call. Example: with iTimeout 1000 and tasks done after 400 ms, it returns True
    ''' with no UI. With iTimeout 0 the UI is always shown, and the result then depends only on
    ''' ErrMsg.
    ''' </summary>
    Public Async Function RunAsync(ByVal iTimeout As Integer) As Threading.Tasks.Task(Of Boolean)
        _RetVal = False
        _IsBusy = True

        Dim clock As New Stopwatch()
        clock.Start()

        For Each task As Threading.Tasks.Task In _tl
            If task.Status = TaskStatus.Created Then
                task.Start()
            End If
        Next

        If iTimeout > 0 Then
            ' This wait blocks the calling thread for up to iTimeout ms before any await happens.
            _RetVal = Threading.Tasks.Task.WaitAll(_tl.ToArray, iTimeout)
        End If

        If _RetVal = False Then
            Dim frm As LorvotroFrmTask
            frm = Nothing
            ' mtControl reuses a direct child named SolmeFen1 or adds a hidden one, so repeated
            ' runs share one control.
            If _mode = enumMyTask.mtControl Then
                If _owner.Controls.ContainsKey("SolmeFen1") Then
                    _ctl = DirectCast(_owner.Controls("SolmeFen1"), SolmeFenIface)
                Else
                    _ctl = New SolmeFen
                    _ctl.Name = "SolmeFen1"
                    _ctl.Visible = False
                    _owner.Controls.Add(_ctl)
                End If
                _owner.CancelButton = _ctl.Cancel_Button

            ElseIf _mode = enumMyTask.mtStatus Then
                Dim strip As StatusStrip
                Dim c() As Control
                ' mtStatus searches nested controls for StatusStrip1 and reuses or appends a
                ' 200-pixel item. With no strip, the object falls back to mtForm, and that mode
                ' stays set for later runs.
                c = _owner.Controls.Find("StatusStrip1", True)
                If c.Count > 0 Then
                    strip = DirectCast(c(0), StatusStrip)
                    If strip.Items.ContainsKey("SolmeFenStatusToolStrip1") Then
                        _ctl = DirectCast(strip.Items("SolmeFenStatusToolStrip1"), SolmeFenIface)
                    Else
                        _ctl = New SolmeFenStatusToolStrip
                        _ctl.Name = "SolmeFenStatusToolStrip1"
                        _ctl.Visible = False
                        Dim index As Integer = strip.Items.Add(CType(_ctl, SolmeFenStatusToolStrip))
                        strip.Items(index).Width = 200
                    End If
                    _owner.CancelButton = _ctl.Cancel_Button
                Else
                    _mode = enumMyTask.mtForm
                End If

            End If
            ' The form is shown modeless, so the await below keeps the owner's message loop
            ' running while its controls are disabled.
            If _mode = enumMyTask.mtForm Then
                frm = New LorvotroFrmTask
                frm.OwnerLocation = _Location
                frm.OwnerSize = _Size
                _ctl = frm.Ctl
                frm.Show(_owner)
                _owner.CancelButton = _ctl.Cancel_Button
                For Each ctl As Control In _owner.Controls 'disable all other controls.
                    ctl.Enabled = False
                Next

            ElseIf _mode = enumMyTask.mtDialog Then
                frm = LorvotroFrmTask.ShowBusyDialog(_owner, _Location, _Size)
                _ctl = frm.Ctl
            End If
            _ctl.Text = Text
            ' ProgressStart receives the state the UI shares with the tasks: the token source, the
            ' stopwatch started before the tasks, the progress object and the per-task entries.
            _ctl.ProgressStart(_cts, clock, _prog, _td)


            Try
                Await Task.WhenAll(_tl.ToArray)

            Catch ex As Exception
                ErrMsgAdd("ERROR: " & ex.Message)
                ' Awaiting WhenAll rethrows only one failure, so every task is checked and each
                ' faulted task's first inner message is copied into its own entry.
                For Each t As Task In _tl
                    If t.Status = TaskStatus.Faulted Then
                        _td(t.Id).ErrMsgAdd(t.Exception.InnerException.Message)
                    End If
                    t.Dispose()
                Next
                ' Prog is replaced by a new progress object, so later runs on this object can still report.
                _prog = New Progress(Of LorvotroProgressChangedEventArgs)
            End Try

            ' The result comes from ErrMsg, not from task status. The helpers catch their own
            ' errors into the entries, so a task can finish normally and still make the run return
            ' False.
            If ErrMsg.Length = 0 Then
                _RetVal = True
            Else
                _RetVal = False
            End If
            ' Teardown per mode: reused controls and strip items stay on the owner and only the
            ' cancel button is cleared. Forms from mtForm and mtDialog are closed and disposed,
            ' and mtForm re-enables each direct child of the owner.
            _ctl.ProgressStop()
            If _mode = enumMyTask.mtControl Then
                _owner.CancelButton = Nothing
            ElseIf _mode = enumMyTask.mtStatus Then
                _owner.CancelButton = Nothing
            Else
                If _mode = enumMyTask.mtForm Then
                    frm.Close()
                    frm.Dispose()
                    _owner.CancelButton = Nothing

                    For Each ctl As Control In _owner.Controls
                        ctl.Enabled = True
                    Next
                Else
                    frm.Close()
                    frm.Dispose()
                End If
            End If

        End If

        _IsBusy = False
        Return _RetVal
    End Function

    ''' <summary>
    ''' mtForm shows a modeless task form and disables the owner's controls, mtControl uses a
    ''' SolmeFen on the owner, mtStatus an item in StatusStrip1, and mtDialog ShowBusyDialog.
    ''' </summary>
    Public Enum enumMyTask As Integer
        ''' <summary>
        ''' mtForm is the default mode and the one mtStatus falls back to when no StatusStrip1
        ''' exists.
        ''' </summary>
        mtForm = 0
        mtControl = 1
        mtStatus = 2
        mtDialog = 3
    End Enum
End Class
