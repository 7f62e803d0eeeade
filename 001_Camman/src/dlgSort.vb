''' <summary>
''' Declares the dialog class dlgSort; no members are defined here.
''' </summary>
Public Class dlgSort

End Class
