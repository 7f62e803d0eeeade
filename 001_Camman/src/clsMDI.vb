''' <summary>
''' Reports whether an open form with the given name currently exists.
''' </summary>
Public Class clsMdi
  Public Shared Function IsFormOpen(ByVal Name As String) As Boolean
    If My.Application.OpenForms.Item(Name) Is Nothing Then
      Return False
    Else
      Return True
    End If
  End Function
End Class
