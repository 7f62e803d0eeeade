''' <summary>
''' Plain container of header text fields. Every field starts as an empty string, so an unset field
''' reads as empty rather than Nothing; the class has no methods or checks.
''' </summary>
Public Class clsHead
  Public Programmname As String = ""
  Public Ergebnis As String = ""
  Public Pruefer As String = ""
  Public Geprueft_am As String = ""
  Public Projekt As String = ""
  Public Auftrags_Nr As String = ""
  Public Pruefvorschrift As String = ""
  Public Benennung As String = ""
  Public Bemerkung As String = ""
  Public Pruefling_Nr As String = ""
  Public Zeichnungs_Nr As String = ""
  Public Zeichnungsdatum As String = ""
  Public Aenderungsdatum As String = ""
  Public Benutzer As String = ""
  Public Erstellt_am As String = ""
End Class
