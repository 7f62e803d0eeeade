Public Interface SolmeFenIface
    Property Name As String
    Property Text As String
    Property Visible As Boolean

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
End Namespace
