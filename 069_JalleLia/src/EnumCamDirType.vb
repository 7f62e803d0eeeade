Public Enum EnumCamDirType
    ''' <summary>
    ''' The other members are distinct powers of two, so they can be combined with Or.
    ''' </summary>
    file = 0   ' no underlying directory, but file itself
    dirAll = 1
    dirJob = 2
    dirNc = 4
    dirOpt = 8

End Enum
