''' <summary>
''' Starts a print dialog for an XML file named on the command line, owned by the main window of the
''' first running "camman" process. Main finds that window, parses the switches with GetCmdDic, and
''' exits quietly unless /f names a file that exists. It sets the shared pSimulation flag before the
''' dialog opens. Any exception is shown in a system-modal message box.
''' </summary>
Module mdlMain

    Public pSimulation As Boolean

    <STAThread>
    Public Sub Main()

        Try

            ' Stays IntPtr.Zero when no camman process is running.
            Dim mainHwnd As IntPtr = IntPtr.Zero
            Dim procs() As Process = Process.GetProcessesByName("camman")
            If procs.Length > 0 Then
                mainHwnd = procs(0).MainWindowHandle
            End If

            Dim cmdDic As Dictionary(Of String, String) = GetCmdDic()
            If Not cmdDic.ContainsKey("f") Then
                Return
            End If

            Dim xmlPath As String = cmdDic("f")
            ' Only the presence of /simulation matters, so any value after it is ignored.
            pSimulation = cmdDic.ContainsKey("simulation")

            If Not IO.File.Exists(xmlPath) Then
                Return
            End If

            Dim dlgPrint As New dlgPrint(xmlPath)
            dlgPrint.ShowDialog(New WindowWrapper(mainHwnd))
            dlgPrint.Dispose()
        Catch ex As Exception
            MsgBox(ex.ToString(), vbSystemModal Or vbCritical, My.Application.Info.AssemblyName)
        End Try

    End Sub

    Private Function GetCmdDic() As Dictionary(Of String, String)
        Dim dic As New Dictionary(Of String, String)
        ' Switches split on "/" at a word start, so values may be paths with "/": /f 'C:\a.xml'
        ' /simulation gives f = C:\a.xml and simulation with no value.
        Dim cmdStrList() As String = Text.RegularExpressions.Regex.Split(" " & Command.Trim(), "\s/(?=\w+(?:\s|$))")
        For Each cmdStr As String In cmdStrList
            ' Splitting into at most two parts keeps spaces in the value: "f C:\My Files\a.xml"
            ' gives key "f" and value "C:\My Files\a.xml".
            Dim sp() As String = cmdStr.Split(" ", 2, StringSplitOptions.None)
            If sp.Length = 1 Then
                Dim key As String = sp(0).Trim.ToLower
                ' The first occurrence wins. Keys are lowercased, so a later /F after /f is
                ' dropped.
                If Not dic.ContainsKey(key) Then
                    dic.Add(key, "")
                End If
            ElseIf sp.Length = 2 Then
                Dim key As String = sp(0).Trim.ToLower
                Dim value As String = sp(1).Trim
                ' This removes quote characters anywhere in the value, not only at its ends.
                value = value.Trim.Replace("""", "").Replace("'", "")
                If Not dic.ContainsKey(key) Then
                    dic.Add(key, value)
                End If
            End If
        Next
        Return dic
    End Function

End Module
