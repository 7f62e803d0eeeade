' Shared helpers with no state. F6Split breaks line-feed-separated text into up to five trimmed
' fields. The DbNull functions map an empty string or Date.MinValue either to DBNull.Value, for
' parameter values, or to SQL comparison fragments, for building WHERE clauses.
Imports MelneNorSettings.MelneNorSettings
Imports MelneNor.Text

Public Class clsErp
#Region "Constructor"
#End Region
#Region "F6Split"
  ''' <summary>
  ''' Splitta F6 e restituisce campi.
  ''' </summary>
  ''' <returns>Numer di campi splittati</returns>
  Public Shared Function F6Split(ByVal sF6 As String, ByRef sF6_1 As String, ByRef sF6_2 As String, ByRef sF_3 As String, ByRef sF6_4 As String, ByRef sF6_5 As String) As Integer
    Dim ix As Integer = -1
    Dim ss As List(Of String) = Vb6Split(sF6, vbLf, -1, StringComparison.CurrentCulture).ToList()

    If ss.Count >= 1 Then
      sF6_1 = ss(0).Trim
    Else
      sF6_1 = String.Empty
    End If

    If ss.Count >= 2 Then
      sF6_2 = ss(1).Trim
    Else
      sF6_2 = String.Empty
    End If

    ' For the third to fifth lines, everything up to and including the first colon is dropped, so
    ' "Order: 123 " becomes "123". The first two lines keep any colon.
    If ss.Count >= 3 Then
      sF_3 = ss(2).Trim
      ix = sF_3.IndexOf(":")
      If ix > -1 Then
        sF_3 = sF_3.Substring(ix + 1).Trim
      End If
    Else
      sF_3 = String.Empty
    End If

    If ss.Count >= 4 Then
      sF6_4 = ss(3).Trim
      ix = sF6_4.IndexOf(":")
      If ix > -1 Then
        sF6_4 = sF6_4.Substring(ix + 1).Trim
      End If
    Else
      sF6_4 = String.Empty
    End If

    If ss.Count >= 5 Then
      sF6_5 = ss(4).Trim
      ix = sF6_5.IndexOf(":")
      If ix > -1 Then
        sF6_5 = sF6_5.Substring(ix + 1).Trim
      End If
      ' A lone dash in the fifth field counts as empty.
      If sF6_5 = "-" Then
        sF6_5 = String.Empty
      End If
    Else
      sF6_5 = String.Empty
    End If

    ' Returns the full line count, which can exceed five; lines past the fifth are ignored.
    Return ss.Count
  End Function
#End Region
#Region "DbNull"
  Public Shared Function DbNullString(value As String) As Object
    If (value.Length = 0) Then
      Return System.DBNull.Value
    Else
      Return value
    End If
  End Function
  Public Shared Function DbNullString2(value As String) As Object
    If (value.Length = 0) Then
      Return " Is Null"
    Else
      ' Single quotes are doubled, so "it's" gives ='it''s'. The Is Null branch starts with a
      ' space so it can follow a column name directly.
      Return "='" & value.Replace("'", "''") & "'"
    End If
  End Function
  Public Shared Function DbNullDateTime(value As Date) As Object
    If (value = Date.MinValue) Then
      Return System.DBNull.Value
    Else
      Return value
    End If
  End Function
  Public Shared Function DbNullDateTime2(value As Date) As String
    If (value = Date.MinValue) Then
      Return " Is Null"
    Else
      ' The date is written with ToString, so its text follows the current culture's format.
      Return "='" & value.ToString & "'"
    End If
  End Function
#End Region


End Class
