''' <summary>
''' Lists data kinds; All is -1, so Prt is 0 and Elc 5.
''' </summary>
Public Enum enumCamDataType
    All = -1
    Prt
    Ord
    Asm
    Prg
    Sht
    Elc
End Enum
