' Shows the progress of several keyed tasks in one panel: a header bar with cancel and list
' buttons, plus one bar per task in a drop-down list that opens above the panel. ProgressStart
' takes the caller's cancellation source, stopwatch, Progress object and per-task report table,
' builds one bar per task and starts a 500 ms timer. ProgressChanged reports only store the latest
' values, and each timer tick copies them onto the bars and the header. Cancel requests
' cancellation and stops the ticks, ProgressStop tears the bars down, and all per-task tables
' share the integer task id as key.
Imports System.Threading

#Region "SolmeFenStatus"
Public Class SolmeFenStatus
    Inherits Panel
    Implements SolmeFenIface
    ''' <summary>
    ''' Holds one hosted bar per task; its Tag doubles as the open/closed toggle state that the list
    ''' button reads.
    ''' </summary>
    Private WithEvents DropDown As ToolStripDropDown = Nothing
    Public WithEvents DropDown_Button As PictureBox = Nothing
    Public WithEvents Cancel_Button As Button = Nothing
    ''' <summary>
    ''' Drives all bar updates; reports between ticks are only stored, so the screen changes at most
    ''' every 500 ms.
    ''' </summary>
    Private WithEvents TimerProgress As System.Windows.Forms.Timer = Nothing
    ''' <summary>
    ''' Header bar that stays in the panel; its text shows the task count, an alternating hourglass
    ''' glyph and the elapsed stopwatch time.
    ''' </summary>
    Private _GcPb00 As LorvotroCtlProgressBar = Nothing
    Private _DicGcPb As Dictionary(Of Integer, LorvotroCtlProgressBar) = Nothing
    Private _DicGcCh As Dictionary(Of Integer, ToolStripControlHost) = Nothing
    ''' <summary>
    ''' Latest report per task, filled from the caller's table in ProgressStart and overwritten by
    ''' each ProgressChanged; the tick reads only from here.
    ''' </summary>
    Private _DicGcEa As Dictionary(Of Integer, LorvotroProgressChangedEventArgs) = Nothing
    ''' <summary>
    ''' Task ids with a Next report since the last tick; a set, so several Next reports between two
    ''' ticks give one step.
    ''' </summary>
    Private _NextPending As New HashSet(Of Integer)
    Private _sw As Stopwatch = Nothing
    ''' <summary>
    ''' Set only by the cancel button; together with the token it keeps the timer from being
    ''' restarted.
    ''' </summary>
    Private _Cancel As Boolean = False
    Private _cts As CancellationTokenSource = Nothing
    ''' <summary>
    ''' WithEvents, so assigning a new Progress object in ProgressStart moves the ProgressChanged
    ''' handler onto it.
    ''' </summary>
    Public WithEvents _prog As Progress(Of LorvotroProgressChangedEventArgs) = Nothing

    Const WM_USER As Integer = &H400
    Const WM_REFLECT As Integer = WM_USER + &H1C00
    Const WM_COMMAND As Integer = &H111
    Const CBN_DROPDOWN As Integer = 7
    ''' <summary>
    ''' The tick opens the list by itself only while this is False and bars exist, then sets it so
    ''' it happens once.
    ''' </summary>
    Dim _IsFirstDropDown As Boolean = False

    Dim _hg As String = Convert.ToChar(8987)
    Dim _hg1 As String = Convert.ToChar(8987) 'HOURGLASS chrW(8987),"⌛"
    Dim _hg2 As String = Convert.ToChar(9203) 'HOURGLASS chrW(9203),"⏳"

    ''' <summary>
    ''' Builds the fixed controls once and leaves the timer stopped; the per-task bars are created
    ''' later by ProgressStart. Any failure here is shown in a message box instead of being thrown.
    ''' </summary>
    Public Sub New()
        Try

            DropDown_Button = New PictureBox
            DropDown_Button.Size = New Size(20, 20)
            DropDown_Button.SizeMode = PictureBoxSizeMode.StretchImage
            DropDown_Button.Dock = DockStyle.Right
            DropDown_Button.Image = MyTask.ImageDropDown
            Me.Controls.Add(DropDown_Button)

            Cancel_Button = New Button
            Cancel_Button.FlatStyle = FlatStyle.Flat
            Cancel_Button.FlatAppearance.BorderSize = 1
            Cancel_Button.FlatAppearance.BorderColor = SystemColors.ControlDark
            Cancel_Button.Size = New Size(20, 20)
            Cancel_Button.ImageAlign = ContentAlignment.MiddleCenter
            Cancel_Button.Image = MyTask.ImageCancel
            Cancel_Button.Dock = DockStyle.Right
            Me.Controls.Add(Cancel_Button)

            _GcPb00 = New LorvotroCtlProgressBar
            _GcPb00.Dock = DockStyle.Fill
            _GcPb00.Text = ""
            _GcPb00.Style = ProgressBarStyle.Marquee

            Me.Controls.Add(_GcPb00)

            DropDown = New ToolStripDropDown
            DropDown.Padding = Padding.Empty
            DropDown.AutoSize = True
            DropDown.LayoutStyle = ToolStripLayoutStyle.Table

            _DicGcPb = New Dictionary(Of Integer, LorvotroCtlProgressBar)
            _DicGcCh = New Dictionary(Of Integer, ToolStripControlHost)
            _DicGcEa = New Dictionary(Of Integer, LorvotroProgressChangedEventArgs)

            TimerProgress = New System.Windows.Forms.Timer
            With TimerProgress
                .Stop()
                .Interval = 500
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub
    ''' <summary>
    ''' A click on the list button first closes the open list as an outside click; Tag = True then
    ''' makes the following button Click take the close branch instead of reopening. Any other close
    ''' reason clears Tag so the next click opens the list.
    ''' </summary>
    Private Sub DropDown_Closing(sender As Object, e As ToolStripDropDownClosingEventArgs) Handles DropDown.Closing
        If e.CloseReason = ToolStripDropDownCloseReason.AppClicked Then
            If DropDown_Button.Bounds.Contains(PointToClient(MousePosition)) Then
                DropDown.Tag = True
            Else
                DropDown.Tag = Nothing
            End If
        Else
            DropDown.Tag = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Toggles the list using Tag: Nothing means closed, so open it; otherwise close it and clear
    ''' the state.
    ''' </summary>
    Private Sub DropDown_Button_Click(sender As Object, e As EventArgs) Handles DropDown_Button.Click
        If DropDown.Tag Is Nothing Then
            ShowDropDown()
            DropDown.Tag = True
        Else
            DropDown.Close()
            DropDown.Tag = Nothing
        End If
    End Sub
    ''' <summary>
    ''' Bars are resized to the panel width on every opening, so they follow any resizing of the
    ''' panel since the last time.
    ''' </summary>
    Private Sub ShowDropDown()
        If DropDown IsNot Nothing Then
            If _DicGcPb IsNot Nothing Then
                For Each kv As KeyValuePair(Of Integer, LorvotroCtlProgressBar) In _DicGcPb
                    kv.Value.Width = Me.Width
                Next
            End If
            DropDown.Show(Me, New Point(0, 0), ToolStripDropDownDirection.AboveRight)
        End If

    End Sub
    ''' <summary>
    ''' Returns the upper 16 bits, e.g. &amp;H70000 gives 7, which is where the notification code
    ''' sits in WParam.
    ''' </summary>
    Public Shared Function HIWORD(n As Integer) As Integer
        Return (n >> 16) And 65535
    End Function
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' This reflected notification opens the list without passing the message on to the base
        ' handler.
        If m.Msg = WM_REFLECT + WM_COMMAND Then
            If HIWORD(CInt(m.WParam)) = CBN_DROPDOWN Then
                clsGlobal.DebugPrint("WndProc")
                ShowDropDown()
                Return
            End If
        End If
        MyBase.WndProc(m)
    End Sub
    ''' <summary>
    ''' Disposes the list and the timer it created; the buttons and the header bar are in Controls
    ''' and go with the base dispose.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then
            If DropDown IsNot Nothing Then
                DropDown.Dispose()
                DropDown = Nothing
            End If
            If TimerProgress IsNot Nothing Then
                TimerProgress.Stop()
                TimerProgress.Dispose()
                TimerProgress = Nothing
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
    Private ReadOnly Property Interface_Cancel_Button As Button Implements SolmeFenIface.Cancel_Button
        Get
            Return Cancel_Button
        End Get
    End Property

    Private ReadOnly Property Interface_DropDown_Button As PictureBox
        Get
            Return DropDown_Button
        End Get
    End Property
    Property Interface_Name As String Implements SolmeFenIface.Name
        Get
            Return Name
        End Get
        Set(value As String)
            Name = value
        End Set
    End Property

    Property Interface_Visible As Boolean Implements SolmeFenIface.Visible
        Get
            Return Me.Visible
        End Get
        Set(value As Boolean)
            Me.Visible = value
        End Set
    End Property
    Property Interface_Text As String Implements SolmeFenIface.Text
        Get
            Return Text
        End Get
        Set(value As String)
            Text = value
        End Set
    End Property

    ''' <summary>
    ''' The ByRef arguments are only read and kept as references, so cancelling through the caller's
    ''' source, or reading its stopwatch, affects this panel too.
    ''' </summary>
    Public Sub ProgressStart(
                             ByRef cts As CancellationTokenSource,
                             ByRef sw As Stopwatch,
                             ByRef Prog As Progress(Of LorvotroProgressChangedEventArgs),
                             ByRef td As Dictionary(Of Integer, LorvotroProgressChangedEventArgs)
                            ) Implements SolmeFenIface.ProgressStart

        Try
            _Cancel = False
            _cts = cts
            _sw = sw
            _prog = Prog

            ' The tables are cleared but old hosts are only taken out of the list by ProgressStop,
            ' so that call must come before a new start.
            _DicGcCh.Clear()
            _DicGcPb.Clear()
            _DicGcEa.Clear()
            _NextPending.Clear()

            Dim GcPb As LorvotroCtlProgressBar = Nothing

            For Each kv As KeyValuePair(Of Integer, LorvotroProgressChangedEventArgs) In td
                ' Each report from td is stored as given and becomes the entry that later reports
                ' overwrite.
                _DicGcEa.Add(kv.Key, kv.Value)
                GcPb = New LorvotroCtlProgressBar

                ' Key 3 gives "LorvotroCtlProgressBar_03".
                GcPb.Name = "LorvotroCtlProgressBar_" & kv.Key.ToString("00")
                _DicGcPb.Add(kv.Key, GcPb)
                ' Task bars take the header bar's height so the rows in the list match it.
                GcPb.Height = _GcPb00.Height

                Dim gch = New ToolStripControlHost(GcPb)

                gch.Name = "LorvotroCtlProgressBar_" & kv.Key.ToString("00") & "_CH"
                _DicGcCh.Add(kv.Key, gch)

                gch.Dock = DockStyle.Top
                DropDown.Items.Add(gch)

                clsGlobal.DebugPrint("Add LorvotroCtlProgressBar:" & GcPb.Name)

                GcPb.Text = kv.Value.ProgressText

            Next
            AutoSize = True
            Refresh()

            _GcPb00.Style = ProgressBarStyle.Marquee

            Visible = True

            Cancel_Button.Enabled = True
            DropDown_Button.Enabled = True

            ' The first tick comes after 500 ms; until then the task bars only show the initial
            ' report text.
            TimerProgress.Start()
            _IsFirstDropDown = True

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)

        End Try
    End Sub
    ''' <summary>
    ''' Stops ticking, closes the list and returns the header to an empty, continuous state; each
    ''' task bar is removed from the list and disposed, and all per-task tables are emptied.
    ''' </summary>
    Public Sub ProgressStop() Implements SolmeFenIface.ProgressStop
        Try
            TimerProgress.Stop()
            DropDown.Close()
            Cancel_Button.Enabled = False
            DropDown_Button.Enabled = False
            _GcPb00.Style = ProgressBarStyle.Continuous
            _GcPb00.Value = 0

            _GcPb00.Text = " "

            If _DicGcPb IsNot Nothing Then
                For Each kv As KeyValuePair(Of Integer, LorvotroCtlProgressBar) In _DicGcPb
                    Dim gch As ToolStripControlHost = _DicGcCh(kv.Key)
                    DropDown.Items.Remove(gch)
                    Controls.Remove(kv.Value)
                    kv.Value.Dispose()

                    clsGlobal.DebugPrint("Remove LorvotroCtlProgressBar:" & CStr(kv.Key))

                Next
                _DicGcCh.Clear()
                _DicGcPb.Clear()
                _DicGcEa.Clear()
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)

        End Try
    End Sub
    ''' <summary>
    ''' Raised through the Progress object, so it runs on the context that object was created on.
    ''' Reports after cancellation, with empty text or for an id not given to ProgressStart are
    ''' dropped; errors are swallowed so a bad report cannot stop the work.
    ''' </summary>
    Private Sub _prog_ProgressChanged(sender As Object, e As LorvotroProgressChangedEventArgs) Handles _prog.ProgressChanged
        Try
            If _cts Is Nothing OrElse _cts.IsCancellationRequested Then Return
            If e.ProgressText.Length = 0 Then Exit Sub
            If _DicGcEa.Count = 0 Then Exit Sub

            If Not _DicGcEa.ContainsKey(e.TaskId) Then Exit Sub
            clsGlobal.DebugPrint("ProgressChanged 0: " & e.ProgressText)

            With _DicGcEa.Item(e.TaskId)
                .ProgressState = e.ProgressState
                .ProgressMax = e.ProgressMax
                .ProgressText = e.ProgressText
                .ProgressFileCount = e.ProgressFileCount
                .ProgressValue = e.ProgressValue
            End With
            ' Only the pending mark is recorded here; the step itself is applied by the next tick.
            If e.ProgressState And LorvotroProgressChangedEventArgs.ProgressStateType.ProgressNext Then _NextPending.Add(e.TaskId)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Stops the timer before cancelling so no tick runs after the request; the Finally of the tick
    ''' also checks _Cancel so it will not restart. Bars stay until ProgressStop is called.
    ''' </summary>
    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Try
            TimerProgress.Stop()
            Cancel_Button.Enabled = False
            DropDown_Button.Enabled = False
            _Cancel = True
            If _cts IsNot Nothing Then
                _cts.Cancel()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Stopping on entry and starting again in Finally makes the 500 ms count from the end of each
    ''' pass, and no start happens once cancelled.
    ''' </summary>
    Private Sub TimerProgress_Tick(sender As Object, e As EventArgs) Handles TimerProgress.Tick
        Try
            CType(sender, System.Windows.Forms.Timer).Stop()
            If _cts Is Nothing OrElse _cts.IsCancellationRequested Then Return
            For Each kv As KeyValuePair(Of Integer, LorvotroProgressChangedEventArgs) In _DicGcEa
                Dim GcPb As LorvotroCtlProgressBar = Nothing
                Dim ProgressMax As Integer = kv.Value.ProgressMax
                Dim ProgressValue As Integer = kv.Value.ProgressValue

                clsGlobal.DebugPrint("ProgressChanged 2: " & kv.Value.ProgressText)
                If _DicGcPb.ContainsKey(kv.Key) Then
                    GcPb = _DicGcPb.Item(kv.Key)
                    clsGlobal.DebugPrint("Item LorvotroCtlProgressBar:" & GcPb.Name)
                Else
                    ' A report without a bar ends the whole tick early; Finally still restarts the
                    ' timer.
                    Exit Sub
                End If
                ' Without the Max flag there is no known total, so the bar is switched to marquee.
                If kv.Value.ProgressState And LorvotroProgressChangedEventArgs.ProgressStateType.ProgressMax Then
                    If GcPb.Maximum <> ProgressMax Then
                        GcPb.Maximum = ProgressMax
                    End If
                Else
                    If GcPb.Style <> ProgressBarStyle.Marquee Then
                        GcPb.Style = ProgressBarStyle.Marquee
                    End If
                End If
                If kv.Value.ProgressState And LorvotroProgressChangedEventArgs.ProgressStateType.ProgressValue Then
                    If GcPb.Value <> ProgressValue Then
                        ' Values above the current Maximum are dropped, not clamped; the bar keeps
                        ' its old value.
                        If ProgressValue <= GcPb.Maximum Then
                            GcPb.Value = ProgressValue
                        End If
                    End If
                End If
                If kv.Value.ProgressState And LorvotroProgressChangedEventArgs.ProgressStateType.ProgressNext Then
                    ' Increment counts from the bar's own value, not the reported one. The bar
                    ' advances one step per tick that had a Next report.
                    ProgressValue = GcPb.Value
                    If _NextPending.Remove(kv.Key) Then ProgressValue = ProgressValue + 1
                    If GcPb.Value <> ProgressValue Then
                        If ProgressValue <= GcPb.Maximum Then
                            GcPb.Value = ProgressValue
                        End If
                    End If
                End If

                ' The flags choose the label. E.g. text "Copy", value 3, max 10, file count 5 with
                ' FileCount and Value gives "Copy" padded to 20, ":", 3 right-aligned in 6, "/
                ' 10", "| 5"; with max 0 the "/ max" part is left out.
                If kv.Value.ProgressState And LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText Then

                    If kv.Value.ProgressState And LorvotroProgressChangedEventArgs.ProgressStateType.ProgressFileCount Then
                        If kv.Value.ProgressState And LorvotroProgressChangedEventArgs.ProgressStateType.ProgressValue OrElse kv.Value.ProgressState And LorvotroProgressChangedEventArgs.ProgressStateType.ProgressNext Then
                            If ProgressMax = 0 Then

                                GcPb.Text = String.Format("{0,-20}: {1,6} | {2,-6}",
                                                          kv.Value.ProgressText,
                                                          ProgressValue,
                                                          kv.Value.ProgressFileCount)

                            Else
                                GcPb.Text = String.Format("{0,-20}: {1,6} / {2,-6} | {3,-6}",
                                                          kv.Value.ProgressText,
                                                          ProgressValue,
                                                          ProgressMax,
                                                          kv.Value.ProgressFileCount)

                            End If

                        Else
                            ' FileCount without Value or Next shows the file count alone, in the
                            ' place of the value.
                            GcPb.Text = String.Format("{0,-20}: {1,6}",
                                                          kv.Value.ProgressText,
                                                          kv.Value.ProgressFileCount)
                        End If

                    Else

                        If ProgressMax = 0 Then
                            GcPb.Text = String.Format("{0,-20}: {1,6}",
                                                      kv.Value.ProgressText,
                                                      ProgressValue)

                        Else
                            GcPb.Text = String.Format("{0,-20}: {1,6} / {2,-6}",
                                                      kv.Value.ProgressText,
                                                      ProgressValue,
                                                      ProgressMax)
                        End If
                    End If
                    ' Checked only when the Text flag is set: once value equals max, e.g. 10 of
                    ' 10, the bar switches to continuous, and the value is set to 0 and reapplied
                    ' after Maximum so it ends full.
                    If ProgressValue > 0 Then
                        If ProgressValue = ProgressMax Then
                            If GcPb.Style <> ProgressBarStyle.Continuous Then
                                GcPb.Style = ProgressBarStyle.Continuous
                                GcPb.Value = 0
                                GcPb.Maximum = ProgressMax
                                GcPb.Value = ProgressValue
                            End If
                        End If
                    End If
                End If

                GcPb.Refresh()
                ' Cancelling during a pass stops at the current bar, leaving the rest with their
                ' old values.
                If _Cancel Or _cts.IsCancellationRequested Then
                    TimerProgress.Stop()
                    Exit For
                End If
            Next
            ' Swapping the two glyphs each tick makes the header visibly alternate while work goes
            ' on.
            If _hg = _hg1 Then
                _hg = _hg2
            Else
                _hg = _hg1
            End If
            ' Gives e.g. the panel text, "(3) ", the glyph and "00:01:05.250" for three tasks
            ' after 65.25 seconds.
            _GcPb00.Text = Me.Text & "(" & _DicGcEa.Count & ") " & _hg & " " & _sw.Elapsed.ToString("hh\:mm\:ss\.fff")
            _GcPb00.Refresh()
            ' Repaints right away instead of waiting for the message queue.
            Update()

            If _IsFirstDropDown = False Then
                If DropDown.Visible = False And (_DicGcPb.Count > 0) Then
                    _IsFirstDropDown = True
                    ' Reuses the button handler so the Tag toggle state stays consistent with a
                    ' manual click.
                    DropDown_Button_Click(DropDown_Button, Nothing)
                End If
            End If

        Catch ex As Exception
            clsGlobal.DebugPrint(ex.Message)
        Finally
            ' Restarts only when neither the cancel button nor the token has asked to stop; in
            ' either case updates end here.
            If _Cancel OrElse (_cts IsNot Nothing AndAlso _cts.IsCancellationRequested) Then
            Else
                CType(sender, System.Windows.Forms.Timer).Start()
            End If
        End Try

    End Sub
End Class
#End Region
