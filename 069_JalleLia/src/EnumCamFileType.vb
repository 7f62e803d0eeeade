''' <summary>
''' Five file kinds, implicitly numbered 0 to 4 in declaration order.
''' </summary>
Public Enum EnumCamFileType
    job
    nc
    dat
    iso
    opt
End Enum
