Imports System.Collections.Specialized
Imports System.IO
Imports System.Text

''' <summary>
''' Reads and writes INI files ("[section]", "key=value", ";" comments) in managed code, the way the
''' Windows profile functions do: names in any case, values trimmed, "" or 0 when missing, text in code page
''' 1252 (the ANSI code page of the Western Windows they stand for; Encoding.Default is not that under Mono).
''' </summary>
Public Module MelneNorIniFile

  Public Function GetINIValue(ByVal file As String, ByVal section As String, ByVal key As String) As String
    For Each line As String In GetINISection(file, section)
      Dim pos As Integer = line.IndexOf("="c)
      If pos > 0 AndAlso String.Equals(line.Substring(0, pos).Trim, key, StringComparison.OrdinalIgnoreCase) Then
        Dim value As String = line.Substring(pos + 1).Trim
        If value.Length > 1 AndAlso value.StartsWith("""") AndAlso value.EndsWith("""") Then value = value.Substring(1, value.Length - 2)
        Return value
      End If
    Next
    Return ""
  End Function

  Public Function GetINIInt(ByVal file As String, ByVal section As String, ByVal key As String) As Integer
    Return CInt(Val(GetINIValue(file, section, key)))
  End Function

  Public Function GetINISectionNames(ByVal file As String) As StringCollection
    Dim names As New StringCollection
    For Each line As String In ReadLines(file)
      If IsSectionLine(line) Then names.Add(SectionName(line))
    Next
    Return names
  End Function

  ''' <summary>The lines of the section ("key=value"), without blank and comment lines.</summary>
  Public Function GetINISection(ByVal file As String, ByVal section As String) As StringCollection
    Dim lines As New StringCollection
    Dim inSection As Boolean = False
    For Each line As String In ReadLines(file)
      Dim trimmed As String = line.Trim
      If IsSectionLine(trimmed) Then
        inSection = String.Equals(SectionName(trimmed), section, StringComparison.OrdinalIgnoreCase)
      ElseIf inSection AndAlso trimmed.Length > 0 AndAlso Not trimmed.StartsWith(";") Then
        lines.Add(trimmed)
      End If
    Next
    Return lines
  End Function

  ''' <summary>Sets key=value in the section, adding the key, the section or the file (and its folder, as the
  ''' settings store does) as needed.</summary>
  Public Sub WriteINIValue(ByVal file As String, ByVal section As String, ByVal key As String, ByVal value As String)
    Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(file)))
    Dim lines As New List(Of String)(ReadLines(file))
    Dim sectionLine As Integer = -1
    Dim lastLine As Integer = -1
    For i As Integer = 0 To lines.Count - 1
      Dim trimmed As String = lines(i).Trim
      If IsSectionLine(trimmed) Then
        If sectionLine >= 0 Then Exit For
        If String.Equals(SectionName(trimmed), section, StringComparison.OrdinalIgnoreCase) Then sectionLine = i : lastLine = i
      ElseIf sectionLine >= 0 AndAlso trimmed.Length > 0 Then
        Dim pos As Integer = trimmed.IndexOf("="c)
        If pos > 0 AndAlso String.Equals(trimmed.Substring(0, pos).Trim, key, StringComparison.OrdinalIgnoreCase) Then
          lines(i) = key & "=" & value
          IO.File.WriteAllLines(file, lines, Encoding.GetEncoding(1252))
          Exit Sub
        End If
        lastLine = i
      End If
    Next
    If sectionLine < 0 Then
      lines.Add("[" & section & "]")
      lines.Add(key & "=" & value)
    Else
      lines.Insert(lastLine + 1, key & "=" & value)
    End If
    IO.File.WriteAllLines(file, lines, Encoding.GetEncoding(1252))
  End Sub

  Private Function ReadLines(ByVal file As String) As String()
    If Not IO.File.Exists(file) Then Return New String() {}
    Return IO.File.ReadAllLines(file, Encoding.GetEncoding(1252))
  End Function

  Private Function IsSectionLine(ByVal line As String) As Boolean
    line = line.Trim
    Return line.StartsWith("[") AndAlso line.Contains("]")
  End Function

  Private Function SectionName(ByVal line As String) As String
    line = line.Trim
    Return line.Substring(1, line.IndexOf("]"c) - 1).Trim
  End Function

End Module
