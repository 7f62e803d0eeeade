' Extends BackgroundWorker so running work can be stopped by force. OnDoWork records the thread
' running DoWork, Abort raises a thread abort there, and OnDoWork turns that abort into a
' cancelled completion.
Imports System.Threading
Imports System.ComponentModel

Public Class AbortableBackgroundWorker
    Inherits BackgroundWorker

    Private workerThread As Thread

    Protected Overrides Sub OnDoWork(ByVal e As DoWorkEventArgs)
        workerThread = Thread.CurrentThread
        Try
            MyBase.OnDoWork(e)
        Catch ex As ThreadAbortException
            e.Cancel = True  'We must set Cancel property to true!
            Thread.ResetAbort() 'Prevents ThreadAbortException propagation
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
