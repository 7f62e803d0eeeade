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

    Private Declare Function readlink Lib "libc" (ByVal path As String, ByVal buf As Byte(), ByVal size As IntPtr) As IntPtr

    ''' <summary>
    ''' Under Mono a program runs inside the runtime, so its process bears the runtime's name and
    ''' file; the program is then the first .exe on the process's command line, taken from the
    ''' process's working folder when it is relative. "" otherwise.
    ''' </summary>
    Private Function MonoProgramFile(p As Process) As String
        Try
            If Environment.OSVersion.Platform <> PlatformID.Unix Then Return ""
            Dim args = System.IO.File.ReadAllText("/proc/" & p.Id & "/cmdline").Split(ChrW(0))
            If Not System.IO.Path.GetFileName(args(0)).StartsWith("mono") Then Return ""
            Dim strProgram As String = If(args.Skip(1).FirstOrDefault(Function(a) a.EndsWith(".exe", StringComparison.OrdinalIgnoreCase)), "")
            Dim buf(4095) As Byte
            Dim n As Integer = readlink("/proc/" & p.Id & "/cwd", buf, New IntPtr(buf.Length)).ToInt32()
            If strProgram.Length = 0 OrElse n <= 0 Then Return strProgram
            Return System.IO.Path.GetFullPath(System.IO.Path.Combine(System.Text.Encoding.UTF8.GetString(buf, 0, n), strProgram))
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The file of the program a process runs: under Mono the runtime's program, else its main module.
    ''' </summary>
    Public Function ProgramFile(p As Process) As String
        Dim strMonoProgram As String = MonoProgramFile(p)
        If strMonoProgram.Length > 0 Then Return strMonoProgram
        Try
            Return p.MainModule.FileName
        Catch ex As InvalidOperationException
            ' The process has ended since the list was taken: it runs no program.
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Process.GetProcessesByName; under Mono, where a program's process bears the runtime's name, the
    ''' processes whose program file has that name.
    ''' </summary>
    Public Function ProcessesByName(name As String) As Process()
        Dim procList = Process.GetProcessesByName(name)
        If procList.Length = 0 Then procList = Process.GetProcesses().Where(Function(p) String.Compare(ProcessName(p), name, True) = 0).ToArray()
        Return procList
    End Function

    Public Function ProcessName(p As Process) As String
        Dim strMonoProgram As String = MonoProgramFile(p)
        If strMonoProgram.Length > 0 Then Return System.IO.Path.GetFileNameWithoutExtension(strMonoProgram)
        Try
            Return p.ProcessName
        Catch ex As InvalidOperationException
            ' The process has ended since the list was taken.
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Process.WaitForExit(ms) for a process of another program, which Mono does not wait for (it
    ''' returns False at once): True when the process has ended within ms.
    ''' </summary>
    Public Function WaitForExit(p As Process, ms As Integer) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew()
        While Not p.HasExited AndAlso sw.ElapsedMilliseconds < ms
            Threading.Thread.Sleep(100)
        End While
        Return p.HasExited
    End Function

End Module
End Namespace
