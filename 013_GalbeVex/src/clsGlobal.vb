' ReSharper disable UseNameofExpression

Friend Class clsGlobal

  ''' <summary>
  ''' Shared and not ReadOnly, so one assignment changes it for every caller.
  ''' </summary>
  Public Shared Size16 As Size = New Size(16, 16)

End Class
