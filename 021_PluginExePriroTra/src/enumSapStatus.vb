''' <summary>
''' Lists the Dxf, Nc, Wick and Sap status values; with no explicit values set, they number from
''' zero in declaration order.
''' </summary>
Public Enum enumSapStatus
    DxfInProcess
    DxfError
    DxfCreate

    NcInProcess
    NcError
    NcCreate

    WickInProduction
    WickError
    WickClosed

    NcInProduction
    NcErroProduction
    NcClosed

    SapAnnounced
    SapBooked
End Enum
