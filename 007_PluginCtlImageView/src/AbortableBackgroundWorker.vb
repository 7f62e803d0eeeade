' Lets a running DoWork handler be stopped by force. OnDoWork records the thread it runs on, and
' Abort raises a thread abort there, which OnDoWork turns into a cancelled result.
Imports System.ComponentModel
Imports System.Threading

Public Class AbortableBackgroundWorker
    Inherits BackgroundWorker

    Private workerThread As Thread

    Protected Overrides Sub OnDoWork(e As DoWorkEventArgs)
        workerThread = Thread.CurrentThread

        Try
            MyBase.OnDoWork(e)
        Catch exp As ThreadAbortException
            e.Cancel = True
            ' ResetAbort keeps the abort from being raised again when the Catch block ends, so the
            ' worker completes normally with Cancel set.
            Thread.ResetAbort()
        Finally
            workerThread = Nothing
        End Try
    End Sub

    Public Sub Abort()
        If workerThread IsNot Nothing Then
            workerThread.Abort()
            workerThread = Nothing
        End If
    End Sub
End Class
