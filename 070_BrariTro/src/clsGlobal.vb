Public Class clsGlobal
    ''' <summary>
    ''' Shared mutable field: assigning it changes the size for every caller.
    ''' </summary>
    Public Shared Size16 As System.Drawing.Size = New System.Drawing.Size(16, 16)
End Class
