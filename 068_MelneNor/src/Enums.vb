''' <summary>
''' Axis for twips and pixel conversion (Measure). The wu names are the same axes.
''' </summary>
Public Enum MeasureDirection
    Horizontal
    Vertical
    wuHorizontal = Horizontal
    wuVertical = Vertical
End Enum

''' <summary>
''' What MyInputBox accepts. Int32, Integer, Numeric and NumericUpDown are the names callers give
''' the whole-number kinds.
''' </summary>
Public Enum enumInputBoxType
    typeText
    typeNatural
    typeInt16
    typeInt32
    typeDouble
    Int32 = typeInt32
    [Integer] = typeInt32
    Numeric = typeNatural
    NumericUpDown = typeNatural
End Enum
