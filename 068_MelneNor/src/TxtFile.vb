''' <summary>
''' Reads and writes text files through StreamReader and StreamWriter, each opened in a Using block
''' so the file is closed when the call returns. Lines come back trimmed, either as a Key=value
''' lookup, the whole text, or a list of non-empty lines. LogWrite adds a timestamp header and
''' appends through the three-argument Write.
''' </summary>
Public Class TxtFile
    Public Shared Function ReadToEnd(FullPath As String) As String
        Try
            Using sr As New IO.StreamReader(FullPath)
                Dim str As String = sr.ReadToEnd
                Return str
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Shared Function ReadLine(FullPath As String, Key As String) As String
        Try
            Using sr As New IO.StreamReader(FullPath)
                Dim result As String = ""
                While sr.Peek <> -1
                    Dim line As String = sr.ReadLine.Trim
                    ' The key is matched as a case-insensitive prefix, so Key "Port" also matches
                    ' "PortX=1"; the line must contain '='.
                    If line.IndexOf(Key, StringComparison.InvariantCultureIgnoreCase) = 0 And line.IndexOf("=", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                        ' Splitting at the first '=' only keeps later '=' in the value: "Port =
                        ' 80" gives "80"; "" is returned when no line matches.
                        result = line.Split("=".ToCharArray(), 2)(1).Trim
                        Exit While
                    End If
                End While
                Return result
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Shared Function ReadToList(FullPath As String) As Generic.List(Of String)
        Try
            Dim res As New Generic.List(Of String)
            Using sr As New IO.StreamReader(FullPath)

                While sr.Peek <> -1
                    Dim line As String = sr.ReadLine.Trim
                    If line.Length > 0 Then res.Add(line)
                End While

            End Using
            Return res
        Catch ex As Exception
            Throw
        End Try
    End Function
    Public Shared Sub Write(FullPath As String, Value As String, Append As Boolean)
        Try
            ' Append False overwrites the file; WriteLine adds a line break after Value.
            Using sw As New IO.StreamWriter(FullPath, Append)
                sw.WriteLine(Value)
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Public Shared Sub Write(FullPath As String, Value As String, Append As Boolean, Encoding As System.Text.Encoding)
        Try
            Using sw As New IO.StreamWriter(FullPath, Append, Encoding)
                sw.WriteLine(Value)
            End Using
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Public Shared Sub LogWrite(LogFile As String, Value As String)
        Try
            ' The header line holds the current time in day.month.year hour.minute.second form.
            Value = "*** " & Now.ToString("dd.MM.yyyy HH.mm.ss") & " ***" & vbNewLine & Value
            Write(LogFile, Value, True)
        Catch ex As Exception
            ' Errors are shown in a system-modal message box and not rethrown, so a failed log
            ' write does not stop the caller.
            MsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
        End Try
    End Sub
End Class
