' Wraps a DbDataAdapter and totals the RowCount and RecordsAffected values reported by its
' RowUpdated events during updates. Once the given token is cancelled, it tells the adapter to
' skip all remaining rows.
Imports System.Data.Common
Imports System.Threading

Public Class MyDataAdapter
    Private WithEvents _da As DbDataAdapter = Nothing
    Public Sub New(da As DbDataAdapter, ct As CancellationToken)
        _da = da
        _ct = ct
        Extensions.DbDataAdapterExtension.AddRowUpdatedHandler(_da, AddressOf OnRowUpdated)
    End Sub
    ''' <summary>
    ''' This field is declared after the constructor, but field initializers run before the
    ''' constructor body, so the token passed to New is the one kept.
    ''' </summary>
    Private _ct As New CancellationToken

    Private _RowCount As Integer = 0
    Private _RecordsAffected As Integer = 0
    Private Sub OnRowUpdated(sender As Object, e As Common.RowUpdatedEventArgs)
        _RowCount += e.RowCount
        _RecordsAffected += e.RecordsAffected
        If _ct.IsCancellationRequested Then
            e.Status = System.Data.UpdateStatus.SkipAllRemainingRows
        End If
    End Sub
    Public ReadOnly Property RowCount As Integer
        Get
            Return _RowCount
        End Get
    End Property
    Public ReadOnly Property RecordsAffected As Integer
        Get
            Return _RecordsAffected
        End Get
    End Property
End Class
