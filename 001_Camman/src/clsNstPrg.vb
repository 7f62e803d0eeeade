''' <summary>
''' Field-only record of a nesting program: sheet size, thickness, utilisation and an Int64 counter,
''' plus two clsNstPrt dictionaries whose keys ignore case.
''' </summary>
Public Class clsNstPrg
    Public key As String
    Public Prg As String
    Public Path As String
    Public Thickness As Double
    Public Width As Double
    Public Height As Double
    Public Utilisation As Double
    Public Sheet As String

    Public PrgPrts As New Dictionary(Of String, clsNstPrt)(StringComparer.OrdinalIgnoreCase)
    Public OrdPrts As New Dictionary(Of String, camman.clsNstPrt)(StringComparer.OrdinalIgnoreCase)

    Public ValActual As Int64
End Class
