''' <summary>
''' Holds three strings passed to the constructor, normalising the first and third. A leading
''' "NCDATAPRT." is cut off up to the first dot, so "NCDATAPRT.A7" becomes "A7". A leading
''' "NCDATAORD." becomes "XO" plus the rest, so "NCDATAORD.123" becomes "XO123". Any other value is
''' kept as is, and the middle string is never changed. sP1 and sP2 must not be Nothing, because
''' StartsWith is called on them. Err starts empty and callers can write to it.
''' </summary>
Public Class NstPrtComp
    Private _P1 As String
    Private _C As String
    Private _P2 As String
    Private _Err As String = ""

    Public ReadOnly Property P1
        Get
            Return _P1
        End Get
    End Property
    Public ReadOnly Property C
        Get
            Return _C
        End Get
    End Property
    Public ReadOnly Property P2
        Get
            Return _P2
        End Get
    End Property
    Public Property Err As String
        Get
            Return _Err
        End Get
        Set(value As String)
            _Err = value
        End Set
    End Property

    Public Sub New(sP1 As String, sC As String, sP2 As String)
        If sP1.StartsWith("NCDATAPRT.") Then
            _P1 = sP1.Substring(sP1.IndexOf(".") + 1)
        ElseIf sP1.StartsWith("NCDATAORD.") Then
            _P1 = "XO" + sP1.Substring(sP1.IndexOf(".") + 1)
        Else
            _P1 = sP1
        End If
        _C = sC

        If sP2.StartsWith("NCDATAPRT.") Then
            _P2 = sP2.Substring(sP2.IndexOf(".") + 1)
        ElseIf sP2.StartsWith("NCDATAORD.") Then
            _P2 = "XO" + sP2.Substring(sP2.IndexOf(".") + 1)
        Else
            _P2 = sP2
        End If

    End Sub
End Class
