Imports SolmeFen

Public Class SolmeFenTests
    ''' <summary>
    ''' The merge of dt2 into dt is wrapped in an unstarted task and registered with TaskAdd; the id
    ''' it returns is handed back ByRef so the test can read that task's progress and message
    ''' through objMyTask(id).
    ''' </summary>
    Private Shared Function MergeTask(objMyTask As MyTask, dt As DataTable, dt2 As DataTable, ByRef id As Integer) As Task
        Dim t As New Task(Of Boolean)(Function() MyTask.DataTableMerge(objMyTask, dt, dt2))
        id = objMyTask.TaskAdd(t)
        Return t
    End Function

    ''' <summary>
    ''' A one-column table named NCDATA with IDs 1 to rows; 0 rows gives an empty table to merge
    ''' into.
    ''' </summary>
    Private Shared Function Table(rows As Integer) As DataTable
        Dim dt As New DataTable("NCDATA")
        dt.Columns.Add("ID", GetType(Integer))
        For i = 1 To rows
            dt.Rows.Add(i)
        Next
        Return dt
    End Function

    <Fact>
    Public Sub MyTaskRunsATaskAndReportsItsProgress()
        Using owner As New Form
            Dim objMyTask As New MyTask(owner, MyTask.enumMyTask.mtForm, "Merge")
            Dim dt = Table(0), id As Integer
            MergeTask(objMyTask, dt, Table(3), id)
            ' Runs the registered tasks with a limit of 10000 ms.
            objMyTask.Run(owner, 10000)
            Assert.True(objMyTask.RetVal)
            Assert.Equal(3, dt.Rows.Count)
            ' Progress ends at 3, the row count of the merged table.
            Assert.Equal(3, objMyTask(id).ProgressValue)
            Assert.Equal("", objMyTask.ErrMsg)
        End Using
    End Sub

    ''' <summary>Status mode on a form without StatusStrip1 shows the task form instead.</summary>
    <Fact>
    Public Sub MyTaskInStatusModeRunsOnAFormWithoutStatusStrip()
        Using owner As New Form
            owner.Show()
            ' Status mode on a shown form; the owner has no StatusStrip1.
            Dim objMyTask As New MyTask(owner, MyTask.enumMyTask.mtStatus, "Merge")
            Dim dt = Table(0), id As Integer
            MergeTask(objMyTask, dt, Table(3), id)
            ' RunAsync returns the overall task; the test waits on it without blocking the message
            ' loop.
            Dim t As Task(Of Boolean) = objMyTask.RunAsync(0)
            ' PumpUntil keeps the messages flowing that the task form needs while it waits.
            Assert.True(XlsxListPluginsTests.PumpUntil(Function() t.IsCompleted, 10000))
            Assert.True(t.Result)
            Assert.Equal(3, dt.Rows.Count)
        End Using
    End Sub

    <Fact>
    Public Sub MyTaskStopsOnCancel()
        Using owner As New Form
            Dim objMyTask As New MyTask(owner, MyTask.enumMyTask.mtForm, "Merge")
            Dim dt = Table(0), id As Integer
            MergeTask(objMyTask, dt, Table(3), id)
            ' Cancelled before Run, so the merge never adds a row.
            objMyTask.Cts.Cancel()
            objMyTask.Run(owner, 10000)
            Assert.Equal(0, dt.Rows.Count)
            ' The task's own message names the cancellation check, and the overall message is
            ' marked ERROR.
            Assert.Contains("IsCancellationRequested", objMyTask(id).ErrMsg)
            Assert.Contains("ERROR", objMyTask.ErrMsg)
        End Using
    End Sub
End Class
