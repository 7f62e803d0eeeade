''' <summary>
''' Holds nesting settings as plain properties. OffsetCal is Offset minus half of Partdistance,
''' clamped at zero: Offset 5 with Partdistance 4 gives 3, and Offset 1 with Partdistance 4 gives 0.
''' </summary>
Public Class clsNstCfg
    Public Property Filename As String
    Public Property Machine As String
    Public Property Material As String
    Public Property Materialthickness As Double
    Public Property Offset As Double
    Public Property Partdistance As Double
    Public ReadOnly Property OffsetCal As Double
        Get
            Dim Os As Double = Offset
            Dim pd As Double = Partdistance
            Os = Os - (pd / 2)
            If Os < 0.0 Then Os = 0.0
            Return Os
        End Get
    End Property

End Class
