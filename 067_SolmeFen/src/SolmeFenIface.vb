Public Interface SolmeFenIface
    Property Name As String
    Property Text As String
    Property Visible As Boolean
    ReadOnly Property Cancel_Button As Button

    ''' <summary>
    ''' All arguments are ByRef, so an implementation can replace the caller's token source,
    ''' stopwatch, progress object and dictionary.
    ''' </summary>
    Sub ProgressStart(ByRef cts As Threading.CancellationTokenSource, ByRef sw As Stopwatch, ByRef prog As Progress(Of LorvotroProgressChangedEventArgs), ByRef td As Dictionary(Of Integer, LorvotroProgressChangedEventArgs))
    Sub ProgressStop()
End Interface 'SolmeFenIface

Namespace Extensions
Public Delegate Sub RowUpdatingEventHandler(sender As Object, e As System.Data.Common.RowUpdatingEventArgs)
Public Delegate Sub RowUpdatedEventHandler(sender As Object, e As System.Data.Common.RowUpdatedEventArgs)
Public Module DbDataAdapterExtension
    ''' <summary>
    ''' DbDataAdapter has no RowUpdated event: each provider's adapter declares its own, with its own
    ''' handler type, so the handler is bound to the concrete adapter's event by reflection.
    ''' </summary>
    Public Sub AddRowUpdatedHandler(da As System.Data.Common.DbDataAdapter, handler As RowUpdatedEventHandler)
        Dim ev = da.GetType.GetEvent("RowUpdated")
        If ev IsNot Nothing Then ev.AddEventHandler(da, [Delegate].CreateDelegate(ev.EventHandlerType, handler.Target, handler.Method))
    End Sub
End Module
End Namespace
