' Runs one of several sequences against an external program while a waiting dialog is shown: the
' caller sets Mode and the file, executable, argument, process and config properties, then shows
' the form. Load titles the window from Mode, starts a stopwatch and a marquee bar, and starts
' Timer1 at 300 ms. Each tick performs one step of the chosen sequence, tracked in _intCmdStatus,
' and then re-arms the timer. The dialog closes itself with OK when the awaited state is reached
' and with Cancel when a watched process vanishes. The Cancel button and FormClosing stop the
' timer, and FormClosing also discards the stopwatch that every tick checks first.
Imports System.Threading
Imports System.Diagnostics

Public Class dlgPeps
    Private _Stopwatch As Stopwatch
    Private _strPepsExes As String
    ''' <summary>
    ''' Process id used only by the shutdown branch, found from the configured executable names;
    ''' kept apart from _ProId, which the other modes use.
    ''' </summary>
    Private _intProId As Integer
    ''' <summary>
    ''' Step within the current mode: 0 means the launch or command is still to be sent, and 1 and 2
    ''' mark later waiting stages. It is never reset outside the shutdown branch, so one dialog
    ''' instance runs one sequence.
    ''' </summary>
    Private _intCmdStatus As Int32 = 0
    Private _Mode As Int32 = 0
    Private _FullFile As String = ""
    Private _Filename As String = ""
    Private _ExeFile As String = ""
    Private _Args As String = ""
    Private _ProId As Int32 = 0
    Private _CfgFile As String = ""

    ''' <summary>The values of Mode that the callers name: shut down, start with a file, open a file.</summary>
    Public Enum enumMode As Int32
        Close = 0
        ChangeStart = 1
        Change = 2
    End Enum


    ''' <summary>
    ''' Selects the branch in Timer1_Tick; values 3 and 4 are handled as plain integers beyond
    ''' enumMode, and any value other than 1 to 4 runs the shutdown branch.
    ''' </summary>
    Public Property Mode As Int32
        Get
            Return _Mode
        End Get
        Set(value As Int32)
            _Mode = value
        End Set
    End Property

    Public Property FullFile As String
        Get
            Return _FullFile
        End Get
        Set(value As String)
            _FullFile = value
            ' Setting FullFile also derives Filename, e.g. C:\jobs\part7.cam gives part7; set
            ' Filename afterwards to override it.
            _Filename = System.IO.Path.GetFileNameWithoutExtension(_FullFile)
        End Set
    End Property

    Public Property Filename As String
        Get
            Return _Filename
        End Get
        Set(value As String)
            _Filename = value
        End Set
    End Property

    Public Property ExeFile As String
        Get
            Return _ExeFile
        End Get
        Set(value As String)
            _ExeFile = value
        End Set
    End Property

    Public Property Args As String
        Get
            Return _Args
        End Get
        Set(value As String)
            _Args = value
        End Set
    End Property

    ''' <summary>
    ''' Mode 2 expects the caller to set this to the already running process; modes 1, 3 and 4
    ''' overwrite it with the id of the process they launch.
    ''' </summary>
    Public Property ProId As Int32
        Get
            Return _ProId
        End Get
        Set(value As Int32)
            _ProId = value
        End Set
    End Property

    ''' <summary>
    ''' Only mode 4 reads this, quoting it into the commands it posts.
    ''' </summary>
    Public Property CfgFile As String
        Get
            Return _CfgFile
        End Get
        Set(value As String)
            _CfgFile = value
        End Set
    End Property

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Try
            ' Stopping first keeps a pending tick from taking another step after the result is
            ' set.
            Timer1.Stop()
            DialogResult = Windows.Forms.DialogResult.Cancel
            Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub dlgPeps_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            Timer1.Stop()

            _Stopwatch.Stop()
            ' Clearing the stopwatch makes any tick still delivered leave at its first check.
            _Stopwatch = Nothing

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub dlgPeps_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' Mode 4 reuses the mode 3 resource key, so both show the same title.
            If _Mode = 1 Then
                Text = Rm.GetString("dlgPeps_1_Text", "PEPS '{0}' starten", _Filename)
            ElseIf _Mode = 2 Then
                Text = Rm.GetString("dlgPeps_2_Text", "PEPS '{0}' öffnen", _Filename)
            ElseIf _Mode = 3 Then
                Text = Rm.GetString("dlgPeps_3_Text", "PEPS '{0}' nesten", _Filename)
            ElseIf _Mode = 4 Then
                Text = Rm.GetString("dlgPeps_3_Text", "PEPS '{0}' nesten", _Filename)
            Else
                Text = Rm.GetString("dlgPeps_0_Text", "PEPS beenden")
            End If
            With Cancel_Button
                .Text = ""

                .Image = Rm.GetImage("Button_Cancel", Size24)
            End With

            _Stopwatch = New Stopwatch
            _Stopwatch.Reset()
            _Stopwatch.Start()

            With ProgressBar1
                .Minimum = 0
                .Maximum = 100
                .Value = 0
                .MarqueeAnimationSpeed = 30
                .Style = ProgressBarStyle.Marquee
            End With

            ' Executable names the shutdown branch searches when it holds no live process id.
            _strPepsExes = CStr(StA("PepsExes", ""))

            With Timer1
                .Stop()
                .Interval = 300
                .Start()
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Try
            ' Stopped for the whole step because the DoEvents calls below can dispatch another
            ' Tick. Timer1.Start at the end re-arms it, so an exception, which skips that restart,
            ' ends polling.
            Timer1.Stop()

            If _Stopwatch Is Nothing Then Exit Sub

            ' Elapsed wait rounded to one decimal, e.g. 2.46 s shows as 2.5.
            ToolStripStatusLabel1.Text = Rm.GetString("dlgPeps_Status_Text", "Warte: {0}s", Math.Round(_Stopwatch.Elapsed.TotalSeconds, 1))

            Application.DoEvents()

            If _Mode = 1 Then   '   Starte PEPS
                If _intCmdStatus = 0 Then
                    _ProId = Pro.ShellOpen(_ExeFile, _Args, ProcessWindowStyle.Normal)
                    _intCmdStatus = 1
                Else
                    ' Success once the file lookup reports the same id as the launched process;
                    ' otherwise keep waiting unless that process has ended, which cancels.
                    If _ProId = clsPeps.GetProIdByCamFile(_FullFile) Then
                        DialogResult = Windows.Forms.DialogResult.OK
                        Close()
                        Exit Sub
                    Else
                        If Pro.GetProcessId(_ProId) = 0 Then
                            DialogResult = Windows.Forms.DialogResult.Cancel
                            Close()
                            Exit Sub
                        End If
                    End If
                End If
            ElseIf _Mode = 2 Then   '   Öffne Datei
                If _intCmdStatus = 0 Then
                    Dim hwnd As IntPtr
                    Dim strCmd As String
                    hwnd = Pro.GetProcessIdHwnd(_ProId)
                    clsPeps.PepsAppActivate(_ProId)
                    ' Activation and the two Escape posts come before the command text on the same
                    ' handle; the explicit sleep and DoEvents that follow are governed by the same
                    ' two settings.
                    MelneNor.WinApi.PostMessageEsc(hwnd, WinApiPostMessageSleep, WinApiPostMessageDoEvents)
                    MelneNor.WinApi.PostMessageEsc(hwnd, WinApiPostMessageSleep, WinApiPostMessageDoEvents)
                    If WinApiPostMessageSleep > 0 Then Thread.Sleep(WinApiPostMessageSleep)
                    If WinApiPostMessageDoEvents Then Application.DoEvents()
                    strCmd = String.Format("open '{0}'", _FullFile)
                    MelneNor.WinApi.PostMessage(hwnd, strCmd, WinApiPostMessageSleep, WinApiPostMessageDoEvents)
                    _intCmdStatus = 1
                Else
                    ' Same wait as mode 1: OK when the file lookup names _ProId, Cancel when that
                    ' process is gone.
                    If _ProId = clsPeps.GetProIdByCamFile(_FullFile) Then
                        DialogResult = Windows.Forms.DialogResult.OK
                        Close()
                        Exit Sub
                    Else
                        If Pro.GetProcessId(_ProId) = 0 Then
                            DialogResult = Windows.Forms.DialogResult.Cancel
                            Close()
                            Exit Sub
                        End If
                    End If
                End If
            ElseIf _Mode = 3 Then   '   Warte auf Nest
                If _intCmdStatus = 0 Then
                    _ProId = Pro.ShellOpen(_ExeFile, _Args, ProcessWindowStyle.Normal)
                    _intCmdStatus = 1
                ElseIf _intCmdStatus = 1 Then
                    ' Unlike modes 1 and 2 the lookup uses the bare Filename, and no branch here
                    ' cancels: stage 2 waits until the process has no window handle and then
                    ' reports OK, so only the Cancel button ends an earlier wait.
                    If _ProId = clsPeps.GetProIdByCamFile(_Filename) Then
                        _intCmdStatus = 2
                    End If
                ElseIf Pro.GetProcessIdHwnd(_ProId) = 0 Then
                    DialogResult = Windows.Forms.DialogResult.OK
                    Close()
                    Exit Sub
                End If
            ElseIf _Mode = 4 Then   '   Plaziere
                If _intCmdStatus = 0 Then
                    _ProId = Pro.ShellOpen(_ExeFile, _Args, ProcessWindowStyle.Normal)
                    _intCmdStatus = 1
                ElseIf _intCmdStatus = 1 Then
                    If _ProId = clsPeps.GetProIdByCamFile(_Filename) Then
                        Dim hwnd As IntPtr
                        hwnd = Pro.GetProcessIdHwnd(_ProId)

                        ' Sent once, on the tick the file lookup first matches; stage 2 prevents
                        ' resending and then waits, as in mode 3, for the window handle to
                        ' disappear.
                        MelneNor.WinApi.PostMessage(hwnd, "i_CammanNestActive=1", WinApiPostMessageSleep, WinApiPostMessageDoEvents)
                        MelneNor.WinApi.PostMessage(hwnd, "cal cm_nest nest1 '" & _CfgFile & "'", WinApiPostMessageSleep, WinApiPostMessageDoEvents)
                        MelneNor.WinApi.PostMessage(hwnd, "nes '" & _CfgFile & "' 1", WinApiPostMessageSleep, WinApiPostMessageDoEvents)
                        _intCmdStatus = 2
                    End If
                ElseIf Pro.GetProcessIdHwnd(_ProId) = 0 Then
                    DialogResult = Windows.Forms.DialogResult.OK
                    Close()
                    Exit Sub
                End If
            Else    '   Beende PEPS
                ' A remembered id is refreshed each tick, and a zero result is treated as that
                ' process having ended.
                If _intProId <> 0 Then
                    _intProId = Pro.GetProcessId(_intProId)
                End If

                If _intProId = 0 Then
                    ' Resetting the step lets a newly found process receive its own quit command;
                    ' when no process is found the dialog reports OK.
                    _intProId = Pro.GetProcessesByNames(_strPepsExes)
                    _intCmdStatus = 0
                End If

                If _intProId = 0 Then
                    DialogResult = Windows.Forms.DialogResult.OK
                    Close()
                    Exit Sub
                End If

                If _intCmdStatus = 0 Then
                    Dim hwnd As IntPtr
                    hwnd = Pro.GetProcessIdHwnd(_intProId)
                    ' A zero handle leaves the step at 0, so the next tick retries activation and
                    ' the fin 0 command.
                    If hwnd <> 0 Then
                        clsPeps.PepsAppActivate(_intProId)
                        MelneNor.WinApi.PostMessageEsc(hwnd, WinApiPostMessageSleep, WinApiPostMessageDoEvents)
                        MelneNor.WinApi.PostMessageEsc(hwnd, WinApiPostMessageSleep, WinApiPostMessageDoEvents)
                        If WinApiPostMessageSleep > 0 Then Thread.Sleep(WinApiPostMessageSleep)
                        If WinApiPostMessageDoEvents Then Application.DoEvents()
                        MelneNor.WinApi.PostMessage(hwnd, "fin 0", WinApiPostMessageSleep, WinApiPostMessageDoEvents)
                        _intCmdStatus = 1
                    End If
                End If
            End If

            Application.DoEvents()
            Timer1.Start()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
