''' <summary>
''' EvteVik's own helpers, so that it does not depend on MelneNor.
''' </summary>
Friend Module clsGlobal
    ''' <summary>
    ''' Returns valueIfNull for Nothing and DBNull, else the value itself.
    ''' </summary>
    Public Function NZ(ByVal value As Object, ByVal valueIfNull As Object) As Object
        If value Is Nothing OrElse IsDBNull(value) Then Return valueIfNull
        Return value
    End Function
End Module
