' Starts, finds, brings forward and ends external programs, and on X11 finds the shown top-level
' window of a process. ShellOpen first reuses an id recorded in _ht under a key made from file
' name and arguments. If there is none, it looks for a running copy of the same executable that
' has a window. Otherwise it starts a new process and records its id. KillPluginExe runs before
' that search and start. MainWindowHandle and MainWindowTitle use Process's own window data first,
' then walk the X11 window tree for a window whose _NET_WM_PID matches the process id. The Env
' default property keeps a second id table, _htEnv. ShellNew, ShellWait and ShellWaitTimeOut start
' processes without recording them and differ only in how they wait.
Imports System.Diagnostics
Imports System.Management
Imports System.Runtime.InteropServices
Imports System.Text
Imports MelneNor

Public Class clsProcess
    <DllImport("psapi.dll", EntryPoint:="GetModuleFileNameEx", SetLastError:=True)>
    Private Shared Function GetModuleFileNameEx(hProcess As IntPtr, hModule As IntPtr, lpFilename As StringBuilder, nSize As Integer) As Integer
    End Function

    ' Under X11 (Mono) Process knows no window of another program: a program names its process on its
    ' top-level window (_NET_WM_PID), whose title is _NET_WM_NAME.
    <DllImport("libX11.so.6")>
    Private Shared Function XOpenDisplay(name As IntPtr) As IntPtr
    End Function
    <DllImport("libX11.so.6")>
    Private Shared Function XCloseDisplay(display As IntPtr) As Integer
    End Function
    <DllImport("libX11.so.6")>
    Private Shared Function XDefaultRootWindow(display As IntPtr) As IntPtr
    End Function
    <DllImport("libX11.so.6")>
    Private Shared Function XInternAtom(display As IntPtr, name As String, onlyIfExists As Boolean) As IntPtr
    End Function
    <DllImport("libX11.so.6")>
    Private Shared Function XQueryTree(display As IntPtr, w As IntPtr, ByRef root As IntPtr, ByRef parent As IntPtr, ByRef children As IntPtr, ByRef n As Integer) As Integer
    End Function
    ''' <summary>
    ''' Offset and length count 32-bit units. The returned data is allocated by Xlib and must be
    ''' released with XFree, which X11Property does.
    ''' </summary>
    <DllImport("libX11.so.6")>
    Private Shared Function XGetWindowProperty(display As IntPtr, w As IntPtr, prop As IntPtr, offset As IntPtr, length As IntPtr, delete As Boolean, reqType As IntPtr,
                                               ByRef actualType As IntPtr, ByRef actualFormat As Integer, ByRef nItems As IntPtr, ByRef bytesAfter As IntPtr, ByRef data As IntPtr) As Integer
    End Function
    <DllImport("libX11.so.6")>
    Private Shared Function XFree(data As IntPtr) As Integer
    End Function
    <DllImport("libX11.so.6")>
    Private Shared Function XGetWindowAttributes(display As IntPtr, w As IntPtr, ByRef attributes As XWindowAttributes) As Integer
    End Function
    ''' <summary>
    ''' Field order follows Xlib's XWindowAttributes. IntPtr stands for each pointer, XID and C long
    ''' field, so the layout also holds where long is 8 bytes. Only map_state is read.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Private Structure XWindowAttributes
        Public x, y, width, height, border_width, depth As Integer
        Public visual, root As IntPtr
        Public [class], bit_gravity, win_gravity, backing_store As Integer
        Public backing_planes, backing_pixel As IntPtr
        Public save_under As Integer
        Public colormap As IntPtr
        Public map_installed, map_state As Integer
        Public all_event_masks, your_event_mask, do_not_propagate_mask As IntPtr
        Public override_redirect As Integer
        Public screen As IntPtr
    End Structure
    ''' <summary>
    ''' Xlib's map_state values are IsUnmapped 0, IsUnviewable 1 and IsViewable 2. IsViewable means
    ''' the window and all its ancestors are mapped.
    ''' </summary>
    Private Const IsViewable As Integer = 2

    Public Sub New()
        Try
            ' Both tables ignore case under the current culture, so "C:\A.exe" and "c:\a.exe"
            ' share one entry.
            _ht = New Hashtable(StringComparer.CurrentCultureIgnoreCase)
            _htEnv = New Hashtable(StringComparer.CurrentCultureIgnoreCase)
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Returns a process id for FileName and Arguments: a recorded live one, a running copy with a
    ''' window, or a new process. It returns 0 when KillPluginExe is cancelled or the new process
    ''' cannot reach input idle. It returns -1 after any other exception, which is shown in a
    ''' message box.
    ''' </summary>
    Public Function ShellOpen(FileName As String, Arguments As String, Optional WindowStyle As ProcessWindowStyle = ProcessWindowStyle.Normal) As Integer
        Try
            ' E.g. "C:\x.exe" with "" gives the key "C:\x.exe", and with "-a" gives "C:\x.exe -a".
            Dim key = GetProcessKey(FileName, Arguments)
            Dim id = GetProcessIdByKey(key)
            If id <> 0 Then
                ' Activation errors are swallowed, so a recorded live process is returned even
                ' when its window cannot be brought forward.
                Try
                    AppActivate(id)
                    WinApi.ActivateWindowProcesssId(id)
                Catch ex As Exception

                End Try
                Return id
            End If

            ' A running PluginExe program must end, after the user agrees, before any search or
            ' start. If the user cancels, 0 is returned.
            If Not KillPluginExe(FileName) Then
                Return 0
            End If

            Dim proc As Process = Nothing
            ' Only an .exe without arguments is matched against running processes, by executable
            ' path alone. Any call with arguments goes on to start a new process.
            If FileName.EndsWith(".exe", StringComparison.CurrentCultureIgnoreCase) AndAlso Arguments.Trim.Length = 0 Then
                Dim lst = Common.ProcessesByName(IO.Path.GetFileNameWithoutExtension(FileName))

                For Each proc1 In lst
                    proc = proc1
                    ' Errors for one process, such as an unreadable path, are swallowed so the
                    ' search moves on to the next candidate.
                    Try
                        If MainWindowHandle(proc) <> 0 Then
                            If ProcessExecutablePath(proc).ToLower() = FileName.ToLower() Then
                                id = proc.Id
                                ' Recording the found id lets the next call with the same key
                                ' return through GetProcessIdByKey without searching.
                                If _ht.ContainsKey(key) Then
                                    _ht(key) = id
                                Else
                                    _ht.Add(key, id)
                                End If
                                AppActivate(id)
                                WinApi.ActivateWindowProcesssId(id)
                                Return id
                            End If
                        End If
                    Catch ex As Exception

                    End Try
                Next
            End If

            Dim psi As New ProcessStartInfo
            With psi
                .FileName = FileName
                If Arguments IsNot Nothing AndAlso Arguments.Length > 0 Then
                    .Arguments = Arguments
                End If

                .WindowStyle = WindowStyle
                .UseShellExecute = False
            End With

            proc = Process.Start(psi)
            Try
                ' WaitForInputIdle throws for a process without a graphical interface. The Catch
                ' then returns 0 and the id is not recorded.
                proc.WaitForInputIdle()
                If proc IsNot Nothing Then
                    If _ht.ContainsKey(key) Then
                        _ht(key) = proc.Id
                    Else
                        _ht.Add(key, proc.Id)
                    End If
                    Return proc.Id
                End If
            Catch ex As Exception
                Return 0
            End Try
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
            Return -1
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Joins file name and arguments with a space and trims the result, so empty arguments leave
    ''' just the file name.
    ''' </summary>
    Public Function GetProcessKey(FileName As String, Arguments As String) As String
        Try
            Dim s = FileName + " " + Arguments
            Return s.Trim
        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Returns the recorded id only while that process is running. A stale entry stays in _ht but
    ''' yields 0, which sends ShellOpen on to search or start.
    ''' </summary>
    Public Function GetProcessIdByKey(key As String) As Integer
        Try
            Dim id As Integer = 0
            If _ht.ContainsKey(key) Then
                id = _ht(key)
                If GetProcessId(id) <> 0 Then
                    Return id
                Else
                    Return 0
                End If
            Else
                Return 0
            End If
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' GetProcessById throws for an id with no process, so both an unknown id and an exited process
    ''' give 0. Otherwise the same id comes back.
    ''' </summary>
    Public Function GetProcessId(processId As Integer) As Integer
        Try
            Dim proc As Process = Process.GetProcessById(processId)
            ' Mono still finds a process it started after that process has ended.
            If proc.HasExited Then Return 0
            Return proc.Id
        Catch ex As Exception
            Return 0
        End Try
    End Function
    Public Function GetProcessIdHwnd(processId As Integer) As IntPtr
        Try
            ' Gives 0 when the process is gone or has no window that MainWindowHandle can find.
            Return MainWindowHandle(Process.GetProcessById(processId))
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Returns the first process of that name that has a main window, or 0 if there is none.
    ''' </summary>
    Public Function GetProcessesByName(name As String) As Integer
        Try
            Dim procList = Common.ProcessesByName(name)
            For Each proc As Process In procList
                If MainWindowHandle(proc) <> 0 Then
                    Return proc.Id
                End If
            Next
            Return 0
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' names is ';'-separated, and each entry is cut to its file name without extension. E.g.
    ''' "C:\a\b.exe;c.exe" tries "b" and then "c". The first nonzero id wins, because the Integer
    ''' converts to True when it is not 0.
    ''' </summary>
    Public Function GetProcessesByNames(names As String) As Integer
        Try
            Dim list = names.Split(";")
            For Each str1 In list
                Dim str = IO.Path.GetFileNameWithoutExtension(str1)
                Dim pid = GetProcessesByName(str)
                If pid Then
                    Return pid
                End If
            Next
            Return 0
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' A process qualifies when its name occurs anywhere inside the whole names string, it has a
    ''' main window, and its long executable path ends with one of the entries. The substring test
    ''' is loose: process "cam" passes for "camman.exe". The EndsWith test on the path makes the
    ''' exact choice. A process is added once per matching entry, so an entry listed twice adds it
    ''' twice.
    ''' </summary>
    Public Function GetListProcessesByNames(names As String) As List(Of Process)
        Dim procList As New List(Of Process)
        Try
            Dim listFileNames = names.Split(";")
            Dim list = Process.GetProcesses()
            For Each proc In list
                Try
                    If names.IndexOf(Common.ProcessName(proc), StringComparison.CurrentCultureIgnoreCase) > -1 Then
                        If MainWindowHandle(proc) <> 0 Then
                            Dim s = clsProcess.ProcessExecutablePath(proc)
                            s = WinApi.GetLongPath(s)
                            For Each str As String In listFileNames
                                If s.EndsWith(str, StringComparison.CurrentCultureIgnoreCase) Then
                                    procList.Add(proc)
                                End If
                            Next
                        End If
                    End If
                Catch ex As Exception

                End Try
            Next
            Return procList
        Catch ex As Exception
            Return procList
        End Try
    End Function
    ''' <summary>
    ''' Common.ProgramFile is tried first. Only if it throws is WMI's Win32_Process scanned for the
    ''' row with the same ProcessID, and its ExecutablePath returned. "" means neither source gave a
    ''' path. An error in the WMI lookup reaches the caller.
    ''' </summary>
    Public Shared Function ProcessExecutablePath(p As Process) As String
        Try
            Return Common.ProgramFile(p)
        Catch

            '' select exename.exe path even exename process started without full path
            Dim query As String = "SELECT ExecutablePath, ProcessID FROM Win32_Process"
            Using search As New ManagementObjectSearcher(query), queryCollection As ManagementObjectCollection = search.[Get]
                For Each process As ManagementObject In queryCollection
                    Dim objProcessId = process("ProcessID")
                    Dim objExecutablepath = process("ExecutablePath")
                    If objExecutablepath IsNot Nothing Then
                        ' ProcessID arrives from WMI as a boxed value, so both ids are compared as
                        ' text.
                        If objProcessId.ToString() = p.Id.ToString() Then
                            Return objExecutablepath.ToString()
                        End If
                    End If
                Next
            End Using
        End Try
        Return ""
    End Function
    Public Shared Function MainWindowHandle(p As Process) As IntPtr
        ' Process.MainWindowHandle is Zero for another program's window under X11, so the X11 tree
        ' walk supplies the handle. The title found there is discarded.
        If p.MainWindowHandle <> IntPtr.Zero Then Return p.MainWindowHandle
        Return X11MainWindow(p.Id, Nothing)
    End Function

    Public Shared Function MainWindowTitle(p As Process) As String
        ' Uses the same order as MainWindowHandle. The result is "" when the X11 walk finds no
        ' window.
        If p.MainWindowHandle <> IntPtr.Zero Then Return p.MainWindowTitle
        Dim strTitle As String = ""
        X11MainWindow(p.Id, strTitle)
        Return strTitle
    End Function

    ''' <summary>
    ''' The shown top-level X11 window of the process and its title; Zero off X11 or where it has none.
    ''' </summary>
    Private Shared Function X11MainWindow(processId As Integer, ByRef title As String) As IntPtr
        ' Needs a Unix platform and a DISPLAY variable. On Windows this returns before any libX11
        ' call, so those imports are never bound there.
        If Environment.OSVersion.Platform <> PlatformID.Unix OrElse String.IsNullOrEmpty(Environment.GetEnvironmentVariable("DISPLAY")) Then Return IntPtr.Zero
        ' A null name makes XOpenDisplay use DISPLAY. The connection is opened per call and closed
        ' in Finally on every return path.
        Dim display As IntPtr = XOpenDisplay(IntPtr.Zero)
        If display = IntPtr.Zero Then Return IntPtr.Zero
        Try
            Dim atomPid As IntPtr = XInternAtom(display, "_NET_WM_PID", True)
            ' With onlyIfExists True, the atom is missing when no client has set _NET_WM_PID. No
            ' window can then carry it, so Zero comes back at once.
            If atomPid = IntPtr.Zero Then Return IntPtr.Zero
            ' Top-level windows are the root's children, or their children where a window manager frames them.
            For Each w As IntPtr In X11Children(display, XDefaultRootWindow(display)).SelectMany(Function(t) {t}.Concat(X11Children(display, t)))
                Dim arrPid As Byte() = X11Property(display, w, atomPid)
                Dim attr As New XWindowAttributes
                ' _NET_WM_PID is a 32-bit value delivered in a C long. The first four bytes, read
                ' as Int32, hold the pid on a little-endian machine. Only viewable windows count,
                ' so hidden windows are skipped and the first shown match wins.
                If arrPid.Length >= 4 AndAlso BitConverter.ToInt32(arrPid, 0) = processId AndAlso
                   XGetWindowAttributes(display, w, attr) <> 0 AndAlso attr.map_state = IsViewable Then
                    ' _NET_WM_NAME holds UTF-8 text. A window without it gives an empty array and
                    ' so the title "".
                    title = Encoding.UTF8.GetString(X11Property(display, w, XInternAtom(display, "_NET_WM_NAME", False)))
                    Return w
                End If
            Next
            Return IntPtr.Zero
        Finally
            XCloseDisplay(display)
        End Try
    End Function

    Private Shared Function X11Children(display As IntPtr, w As IntPtr) As IntPtr()
        Dim root, parent, children As IntPtr
        Dim n As Integer
        ' XQueryTree fills children with an Xlib array of n window ids. A failed call or no
        ' children gives an empty result.
        If XQueryTree(display, w, root, parent, children, n) = 0 OrElse children = IntPtr.Zero Then Return New IntPtr() {}
        Dim arr(n - 1) As IntPtr
        ' The ids are copied into managed memory before XFree releases the Xlib array.
        Marshal.Copy(children, arr, 0, n)
        XFree(children)
        Return arr
    End Function

    ''' <summary>
    ''' The bytes of a window property; 32-bit items come as C longs.
    ''' </summary>
    Private Shared Function X11Property(display As IntPtr, w As IntPtr, prop As IntPtr) As Byte()
        Dim actualType, nItems, bytesAfter, data As IntPtr
        Dim actualFormat As Integer
        ' Reads up to 1024 units from offset 0, with request type 0 (AnyPropertyType) and no
        ' delete. A longer property is cut at that length.
        If XGetWindowProperty(display, w, prop, IntPtr.Zero, New IntPtr(1024), False, IntPtr.Zero, actualType, actualFormat, nItems, bytesAfter, data) <> 0 OrElse data = IntPtr.Zero Then Return New Byte() {}
        ' Format 32 items take IntPtr.Size bytes each, and formats 8 and 16 take 1 and 2. E.g. one
        ' pid item on 64-bit gives arr(7), which is 8 bytes. A 10-byte UTF-8 title in format 8
        ' gives 10 bytes. nItems 0 gives arr(-1), an empty array.
        Dim arr(CInt(nItems) * If(actualFormat = 32, IntPtr.Size, actualFormat \ 8) - 1) As Byte
        Marshal.Copy(data, arr, 0, arr.Length)
        XFree(data)
        Return arr
    End Function

    ''' <summary>
    ''' _ht maps ShellOpen keys to ids, and _htEnv holds ids set through Env. No entry is ever
    ''' removed; reads check whether the process is alive instead.
    ''' </summary>
    Dim _ht As Hashtable
    Dim _htEnv As Hashtable

    ''' <summary>
    ''' UseShellExecute True lets FileName be a document or address opened by its associated
    ''' program. The function returns True once started, or False after showing the error.
    ''' </summary>
    Public Function ShellExecute(FileName As String) As Boolean
        Try
            Dim psi As New ProcessStartInfo
            With psi
                .FileName = FileName
                .UseShellExecute = True
            End With
            Process.Start(psi)
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try
    End Function
    ''' <summary>
    ''' For a file, explorer opens a new window with the file selected; for a folder, it opens that
    ''' folder. Nothing converts to 0, so 0 means the path was not found, no process came back, or
    ''' an error was shown.
    ''' </summary>
    Public Function ShellExplorer(Path As String) As Integer
        Try
            Dim dir As String = Nothing
            If IO.File.Exists(Path) Then
                dir = $"/n,/e,/select,""{Path}"""
            ElseIf IO.Directory.Exists(Path) Then
                dir = $"/n,/e,""{Path}"""
            Else
                Return Nothing
            End If

            Dim psi As New ProcessStartInfo
            With psi
                .FileName = "explorer.exe"
                .Arguments = dir
                .UseShellExecute = False
            End With
            Dim proc As Process = Process.Start(psi)
            If proc IsNot Nothing Then Return proc.Id
            Return Nothing
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try
    End Function
    ''' <summary>
    ''' Read and written as obj("name"). Get returns the stored id while its process runs, and 0 for
    ''' an unknown key or an ended process. Set adds or overwrites without checking the value.
    ''' </summary>
    Default Public Property Env(key As String) As Integer
        Get
            Try
                If _htEnv.ContainsKey(key) Then
                    Dim id As Integer = _htEnv(key)
                    Return GetProcessId(id)
                Else
                    Return Nothing
                End If
            Catch ex As Exception
                Throw
            End Try
        End Get
        Set(value As Integer)
            Try
                If _htEnv.ContainsKey(key) Then
                    _htEnv(key) = value
                Else
                    _htEnv.Add(key, value)
                End If
            Catch ex As Exception
                Throw
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Always starts a new process and records nothing. It returns 0 when input idle cannot be
    ''' reached, e.g. for a console program, and -1 when starting fails.
    ''' </summary>
    Public Function ShellNew(FileName As String, Arguments As String, Optional WindowStyle As ProcessWindowStyle = ProcessWindowStyle.Normal) As Integer
        Try
            Dim psi As New ProcessStartInfo
            With psi
                .FileName = FileName
                If Arguments IsNot Nothing AndAlso Arguments.Length > 0 Then
                    .Arguments = Arguments
                End If

                .WindowStyle = WindowStyle
                .UseShellExecute = False
            End With

            Dim proc As Process = Process.Start(psi)
            Try
                proc.WaitForInputIdle()
                If proc IsNot Nothing Then
                    Return proc.Id
                End If
            Catch ex As Exception
                Return 0
            End Try
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
            Return -1
        End Try
    End Function

    Public Function ShellWait(FileName As String, Arguments As String, Optional WindowStyle As ProcessWindowStyle = ProcessWindowStyle.Normal) As Integer
        Try
            Dim psi As New ProcessStartInfo
            With psi
                .FileName = FileName
                If Arguments IsNot Nothing AndAlso Arguments.Length > 0 Then
                    .Arguments = Arguments
                End If
                .WindowStyle = WindowStyle
                .UseShellExecute = False
            End With

            Dim proc As Process = Process.Start(psi)
            ' Polls every 100 ms while DoEvents pumps UI messages, so the caller's forms stay
            ' responsive and can run other event handlers during the wait. The id of the ended
            ' process is returned.
            While Not proc.HasExited
                Application.DoEvents()
                Threading.Thread.Sleep(100)
            End While

            If proc IsNot Nothing Then
                Return proc.Id
            End If
            Return 0
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
            Return -1
        End Try
    End Function
    Public Function ShellWaitTimeOut(FileName As String, Arguments As String, TimeOut As Integer, Optional WindowStyle As ProcessWindowStyle = ProcessWindowStyle.Normal) As Integer
        Try
            Dim psi As New ProcessStartInfo
            With psi
                .FileName = FileName
                If Arguments IsNot Nothing AndAlso Arguments.Length > 0 Then
                    .Arguments = Arguments
                End If
                .WindowStyle = WindowStyle
                .UseShellExecute = False
            End With

            Dim proc As Process = Process.Start(psi)
            Application.DoEvents()

            ' WaitForExit waits up to TimeOut milliseconds, and -1 waits without limit. On
            ' timeout, 0 is returned and the process keeps running.
            Dim flag = proc.WaitForExit(TimeOut)
            If proc IsNot Nothing And flag Then
                Return proc.Id
            End If

            Return 0
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
            Return -1
        End Try
    End Function
    Public Shared Function GetWindowStyle(intDefault As Integer) As ProcessWindowStyle
        ' Normal 0, Hidden 1, Minimized 2 and Maximized 3 pass through unchanged. Any other value,
        ' e.g. 7, becomes Normal.
        Select Case intDefault
            Case ProcessWindowStyle.Hidden, ProcessWindowStyle.Maximized, ProcessWindowStyle.Minimized,
                 ProcessWindowStyle.Normal
                Return CType(intDefault, ProcessWindowStyle)

            Case Else
                Return ProcessWindowStyle.Normal

        End Select
    End Function


    ''' <summary>
    ''' Versucht einen Programm beenden.
    ''' </summary>
    ''' <param name="FileName">z.B. Plugin2DFraesenApp.exe</param>
    ''' <returns>Wenn der Prozess beendet wird, True</returns>
    ''' <remarks>Existiert kein Programm, wird True zurückgegeben. Nur bei Abbruch des Beendigungsprozess wird False zurückgegeben.</remarks>
    Public Function KillPluginExe(FileName As String) As Boolean
        Try
            Dim PluginExeName = IO.Path.GetFileNameWithoutExtension(FileName)
            ' Only names starting with "PluginExe" are ended. E.g. "PluginExeX.exe" goes on to
            ' "PluginExeX", while "editor.exe" returns True at once.
            If PluginExeName.StartsWith("PluginExe", StringComparison.CurrentCultureIgnoreCase) = False Then
                Return True
            End If

            'Versuchen das Programm zu beenden
            Dim allProcesses() As Process = Common.ProcessesByName(PluginExeName)
            ' No running copy means nothing has to end, so the caller may go ahead.
            If allProcesses.Length = 0 Then
                Return True
            End If

            ' The singular text is replaced by the plural one when more than one process runs.
            ' Both texts come from resource keys with built-in fallbacks.
            Dim msg As String = clsGlobal.Rm.GetString("Msg_KillPluginExe_1", "Vom Programm {0} läuft {1} Prozess! Wollen Sie den Prozess beenden und fortfahren?", PluginExeName, allProcesses.Length)
            If allProcesses.Length > 1 Then
                msg = clsGlobal.Rm.GetString("Msg_KillPluginExe_2", "Vom Programm {0} laufen {1} Prozesse! Wollen Sie die Prozesse beenden und fortfahren?", PluginExeName, allProcesses.Length)
            End If

            Dim result As MsgBoxResult = MyMsgBox.Show(msg, MsgBoxStyle.OkCancel Or MsgBoxStyle.Question, _
                                                     clsGlobal.Rm.GetString("Msg_Question", "Frage"))
            If result = MsgBoxResult.Cancel Then
                Return False
            End If

            For Each p As Process In allProcesses
                If p.HasExited = False Then
                    ' CloseMainWindow only sends a close request, so the exit is awaited. Kill is used
                    ' when there is no main window to close. HasExited is polled, as Mono cannot wait
                    ' on a process it did not start; a program still open after 30 seconds (e.g. its
                    ' own close was cancelled) counts as a cancel.
                    If p.CloseMainWindow() = False Then
                        p.Kill()
                    End If
                    Dim swExit As Stopwatch = Stopwatch.StartNew
                    While Not p.HasExited AndAlso swExit.ElapsedMilliseconds < 30000
                        Threading.Thread.Sleep(100)
                    End While
                    ' One process still running stops the loop with False, and any later processes
                    ' in the list are left alone.
                    If Not p.HasExited Then Return False
                End If
            Next
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

End Class
