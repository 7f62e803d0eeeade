''' <summary>
''' Field-only record of a sheet: dimensions, offset, material, two Int64 counters, an IsNew flag
''' and a SheetRel string.
''' </summary>
Public Class clsNstSht
    Public key As String
    Public Sheet As String
    Public Path As String
    Public Offset As Double
    Public Material As String
    Public Thickness As Double
    Public Width As Double
    Public Height As Double

    Public ValSet As Int64
    Public ValActual As Int64
    Public IsNew As Boolean
    Public SheetRel As String

End Class
