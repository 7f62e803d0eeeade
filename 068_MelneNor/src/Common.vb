Imports System.Text.RegularExpressions

''' <summary>
''' Small helpers shared by the programs and plug-ins. A namespace, so that under Imports MelneNor
''' and Imports System.Data a file's Common.DbConnection still finds System.Data.Common.
''' </summary>
Namespace Common
Public Module CommonModule

    ''' <summary>
    ''' Both Nothing and DBNull give the default.
    ''' </summary>
    Public Function NZ(ByVal Value As Object, ByVal DefaultValue As Object) As Object
        If Value Is Nothing OrElse IsDBNull(Value) Then
            Return DefaultValue
        End If
        Return Value
    End Function

    ''' <summary>
    ''' "/hwnd 1234 /cmd settings /f /home/a/b.xml" gives hwnd=1234, cmd=settings and f=/home/a/b.xml.
    ''' A key is a word after " /" that is followed by a blank or the end, so a path or URL value
    ''' stays whole. Keys ignore case, the first occurrence wins, a switch without a value maps to "".
    ''' </summary>
    Public Function GetCommandLineArgs(ByVal commandLine As String) As Dictionary(Of String, String)
        Dim args As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        If String.IsNullOrEmpty(commandLine) Then Return args

        Dim keys As MatchCollection = Regex.Matches(commandLine, "(?<=^|\s)/([^\s/]+)(?=\s|$)")
        For i As Integer = 0 To keys.Count - 1
            Dim valueStart As Integer = keys(i).Index + keys(i).Length
            Dim valueEnd As Integer = If(i < keys.Count - 1, keys(i + 1).Index, commandLine.Length)
            Dim key As String = keys(i).Groups(1).Value
            If Not args.ContainsKey(key) Then
                args.Add(key, commandLine.Substring(valueStart, valueEnd - valueStart).Trim())
            End If
        Next
        Return args
    End Function

    Public Function Is64BitOS() As Boolean
        Return Environment.Is64BitOperatingSystem
    End Function

    Public Function Is64BitApp() As Boolean
        Return Environment.Is64BitProcess
    End Function

    ''' <summary>
    ''' Windows 11 reports version 10.0 with build 22000 or later. Other systems give False.
    ''' </summary>
    Public Function IsWindows11OrGreater() As Boolean
        With Environment.OSVersion
            Return .Platform = PlatformID.Win32NT AndAlso .Version.Major >= 10 AndAlso .Version.Build >= 22000
        End With
    End Function

End Module
End Namespace
