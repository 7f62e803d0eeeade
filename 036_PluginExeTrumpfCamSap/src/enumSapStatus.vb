''' <summary>
''' Integer status codes 0 to 13, three per stage (in process, error, done), then two SAP states.
''' </summary>
Public Enum enumSapStatus As Integer
    DxfInProcess = 0
    DxfError = 1
    DxfCreate = 2
    NcInProcess = 3
    NcError = 4
    NcCreate = 5
    WickInProduction = 6
    WickError = 7
    WickClosed = 8
    NcInProduction = 9
    NcErroProduction = 10
    NcClosed = 11
    SapAnnounced = 12
    SapBooked = 13
End Enum
