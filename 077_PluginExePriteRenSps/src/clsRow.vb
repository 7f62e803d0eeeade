''' <summary>
''' Holds one row of values as public string fields, each initialised to an empty string so an unset
''' field reads as empty. With no methods or checks, any parsing or validation falls to the code
''' that fills or reads it.
''' </summary>
Public Class clsRow
  Public Pruefungsart As String = ""
  Public Pruefungs_Nr As String = ""
  Public Ueberschrift As String = ""
  Public Ergebnis As String = ""
  Public Wartezeit As String = ""
  Public Rmin As String = ""
  Public Rmax As String = ""
  Public Rist As String = ""
  Public Pruefzeit As String = ""
  Public Usoll As String = ""
  Public Uist As String = ""

  Public Masterdatei As String = ""
  Public Masterkurve As String = ""
  Public Anschluss As String = ""
  Public Pruefspannung As String = ""
  Public Huellkurve As String = ""
  Public Toleranz_max As String = ""
  Public Toleranz_ist As String = ""
  Public Ergebniskurve As String = ""
  Public Rampenzeit As String = ""
  Public Ustart As String = ""

  Public Imin As String = ""
  Public Imax As String = ""
  Public Iist As String = ""
  Public Bild As String = ""

  Public PCU As String = ""
  Public UType As String = ""

End Class
