''' <summary>
''' Field-only record of one part: identifying strings, rotation and priority integers, material
''' data, an IsAdd flag and four Int64 counters.
''' </summary>
Public Class clsNstPrt
    Public key As String
    Public Ord As String
    Public Prt As String
    Public Asm As String
    Public Path As String
    Public Rot As Integer
    Public Pri As Integer
    Public Mode As String
    Public Material As String
    Public Thickness As Double
    Public Format As String
    Public IsAdd As Boolean

    Public ValOpen As Int64
    Public ValSet As Int64
    Public ValActual As Int64
    Public ValCount As Int64
End Class
