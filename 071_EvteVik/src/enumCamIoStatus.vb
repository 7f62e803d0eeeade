''' <summary>
''' OperationError is 0, so an unassigned status reads as an error. Cancel is the only negative
''' value.
''' </summary>
Public Enum enumCamIoStatus
    OperationCancelAll = -1
    OperationError = 0
    OperationSucceed = 1
    ' The names the callers test for.
    Cancel = OperationCancelAll
    Successful = OperationSucceed
    Done = OperationSucceed
    Ready = OperationSucceed
    processed = OperationSucceed
End Enum
