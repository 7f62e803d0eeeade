' Records how many rows a SqlBulkCopy has copied from its SqlRowsCopied events, and aborts the
' copy once the given token is cancelled.
Imports System.Data.SqlClient
Imports System.Threading

Public Class MySqlBulkCopy
    Private WithEvents _bulkCopy As SqlBulkCopy = Nothing
    Public Sub New(bulkCopy As SqlBulkCopy, ct As CancellationToken)
        _bulkCopy = bulkCopy
        _ct = ct
    End Sub
    Private _ct As New CancellationToken

    Private _RowsCopied As Integer = 0
    Public ReadOnly Property RowsCopied As Integer
        Get
            Return _RowsCopied
        End Get
    End Property
    Private Sub _bulkCopy_SqlRowsCopied(sender As Object, e As SqlRowsCopiedEventArgs) Handles _bulkCopy.SqlRowsCopied
        ' The event reports a running total for the copy, so the value is assigned, not added.
        _RowsCopied = e.RowsCopied
        If _ct.IsCancellationRequested Then
            e.Abort = True
        End If
    End Sub

End Class
