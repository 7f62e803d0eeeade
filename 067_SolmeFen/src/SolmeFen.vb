' Shows a progress panel for several concurrent tasks keyed by integer id. ProgressStart builds
' one bar per task from the caller's dictionary and starts a timer; reports from the Progress(Of
' T) event are copied into the stored per-task args, and each timer tick repaints the bars from
' those args. Reports only record state and all drawing happens on ticks, which share _DicGcEa,
' _DicGcPb and _NextPending with the report handler. The cancel button cancels the shared
' CancellationTokenSource, which both handlers check before doing any work.
' SolmeFenStatusToolStrip forwards the same interface to a hosted status control, and
' LorvotroProgressChangedEventArgs carries each task's state as bit flags.
Imports System.Threading

''' <summary>
''' SolmeFen
''' </summary>
Public Class SolmeFen
    Implements SolmeFenIface

    ''' <summary>
    ''' Summary bar in cell (0,0) of TableLayoutPanel1. It shows the header text and elapsed time,
    ''' and its height sets the size of the cancel button and of every task bar.
    ''' </summary>
    Private _GcPb00 As LorvotroCtlProgressBar = Nothing

    ''' <summary>
    ''' Maps each task id to its bar. ProgressStart fills it, each tick reads it and ProgressStop
    ''' clears it.
    ''' </summary>
    Dim _DicGcPb As Dictionary(Of Integer, LorvotroCtlProgressBar) = Nothing

    ''' <summary>Dictionary(Of Integer, LorvotroProgressChangedEventArgs)</summary> 
    Private _DicGcEa As Dictionary(Of Integer, LorvotroProgressChangedEventArgs) = Nothing

    ''' <summary>
    ''' Holds the ids of tasks whose ProgressNext report has not yet been consumed; the tick removes
    ''' an id when it steps that task's bar.
    ''' </summary>
    Private _NextPending As New HashSet(Of Integer)

    Private _sw As Stopwatch = Nothing
    ''' <summary>
    ''' Set only by the cancel button, so the tick can stop even when _cts is Nothing.
    ''' </summary>
    Private _Cancel As Boolean = False
    Private _cts As CancellationTokenSource = Nothing

    ' Have the progress handler update the UI.  
    Public WithEvents _prog As Progress(Of LorvotroProgressChangedEventArgs) = Nothing

    ''' <summary>
    ''' _hg flips between _hg1 and _hg2 on each tick to animate the header; it starts equal to _hg1.
    ''' </summary>
    Private _hg As String = Convert.ToChar(&H231B)
    Private _hg1 As String = Convert.ToChar(&H231B)
    Private _hg2 As String = Convert.ToChar(&H23F3)

    Public Sub New()
        MyBase.New()

        ' 此為設計工具所需的呼叫。
        InitializeComponent()

        ' 在 InitializeComponent() 呼叫之後加入任何初始設定。
        Try
            _GcPb00 = New LorvotroCtlProgressBar
            With _GcPb00
                .Dock = DockStyle.Fill
                .Style = ProgressBarStyle.Continuous
                .Text = ""
                .Margin = New Padding(0)
            End With

            With TableLayoutPanel1
                .Controls.Add(_GcPb00, 0, 0)
            End With

            With Cancel_Button
                ' Makes the button a square whose side equals the summary bar's height.
                .Size = New Size(_GcPb00.Height, _GcPb00.Height)
                .ImageAlign = ContentAlignment.MiddleCenter
                .Image = MyTask.ImageCancel
            End With

            _DicGcPb = New Dictionary(Of Integer, LorvotroCtlProgressBar)
            _DicGcEa = New Dictionary(Of Integer, LorvotroProgressChangedEventArgs)
            ' The timer stays stopped until ProgressStart. Each tick restarts it only after
            ' finishing, so 500 ms is the pause between ticks, not a fixed rate.
            With TimerProgress
                .Stop()
                .Interval = 500
            End With
            BackColor = Color.FromArgb(1, 88, 44, 55)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private ReadOnly Property SolmeFenIface_Cancel_Button As Button Implements SolmeFenIface.Cancel_Button
        Get
            Return Me.Cancel_Button
        End Get
    End Property

    Private ReadOnly Property SolmeFenIface_DropDown_Button As PictureBox
        Get
            Return Nothing
        End Get
    End Property

    Private Property SolmeFenIface_Name As String Implements SolmeFenIface.Name
        Get
            Return Me.Name
        End Get
        Set(value As String)
            Me.Name = value
        End Set
    End Property

    Private Property SolmeFenIface_Visible As Boolean Implements SolmeFenIface.Visible
        Get
            Return Me.Visible
        End Get
        Set(value As Boolean)
            Me.Visible = value
        End Set
    End Property

    Private Property SolmeFenIface_Text As String Implements SolmeFenIface.Text
        Get
            Return Me.Text
        End Get
        Set(value As String)
            Me.Text = value
        End Set
    End Property
    ''' <summary>
    ''' Keeps references to the caller's token source, stopwatch, Progress and task dictionary, then
    ''' rebuilds the task bars. The args stored in _DicGcEa are the caller's own objects, so the
    ''' report handler's updates also appear in the caller's dictionary. A parent form is needed
    ''' because the size and location are computed from ParentForm.
    ''' </summary>
    Public Sub ProgressStart(ByRef cts As CancellationTokenSource, ByRef sw As Stopwatch, ByRef Prog As Progress(Of LorvotroProgressChangedEventArgs), ByRef td As Dictionary(Of Integer, LorvotroProgressChangedEventArgs)) Implements SolmeFenIface.ProgressStart
        Try
            _Cancel = False
            _cts = cts
            _sw = sw
            _prog = Prog
            ' Clearing all three collections first lets a new run start without stale task ids
            ' from the previous one.
            _DicGcPb.Clear()
            _DicGcEa.Clear()
            _NextPending.Clear()

            Dim gcpb As LorvotroCtlProgressBar = Nothing
            ' Each newly added bar docked Top goes above the earlier ones, so adding them in
            ' reverse makes the bars read top-down in the dictionary's enumeration order.
            For Each kvp In td.Reverse()
                Dim taskId As Integer = kvp.Key
                _DicGcEa.Add(taskId, kvp.Value)

                gcpb = New LorvotroCtlProgressBar
                ' The id is formatted with two digits, so task 7 gives the suffix 07 and an id of
                ' 100 prints in full.
                gcpb.Name = "LorvotroCtlProgressBar_" & taskId.ToString("00")
                _DicGcPb.Add(taskId, gcpb)
                gcpb.Height = _GcPb00.Height
                Panel1.Controls.Add(gcpb)
                gcpb.Dock = DockStyle.Top
                clsGlobal.DebugPrint("Add LorvotroCtlProgressBar:" & gcpb.Name)

                gcpb.Text = kvp.Value.ProgressText
            Next
            Panel1.AutoScroll = True

            Dock = DockStyle.Fill

            Refresh()
            ' Width is two thirds of the parent form and the panel is centred horizontally. For a
            ' 900x600 form and a 40-pixel-high panel, width is 600, X is (900-600)/2 = 150 and Y
            ' is (600-120)/2 = 240.
            Me.Size = New Size(ParentForm.Width * 2 / 3, Me.Size.Height)
            Me.Location = New Point(
           (ParentForm.Width - Size.Width) / 2,
           (ParentForm.Height - Size.Height * 3) / 2)
            With _GcPb00
                ' Marquee shows activity while there is no total; ProgressStop sets the bar back
                ' to Continuous.
                .Style = ProgressBarStyle.Marquee
            End With

            Visible = True
            BringToFront()

            Me.Cancel_Button.Enabled = True
            ' The timer starts last, after the bars and dictionaries are ready, because the tick
            ' reads them.
            TimerProgress.Start()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Hides the panel, resets the summary bar, then disposes the task bars and empties both
    ''' dictionaries so the next ProgressStart starts fresh. The timer is stopped first so no later
    ''' tick touches the disposed bars.
    ''' </summary>
    Public Sub ProgressStop() Implements SolmeFenIface.ProgressStop
        Try
            TimerProgress.Stop()
            SendToBack()
            Visible = False
            With _GcPb00
                .Style = ProgressBarStyle.Continuous
                .Value = 0
                .Text = " "
            End With
            If _DicGcPb IsNot Nothing Then
                For Each kvp In _DicGcPb
                    Controls.Remove(kvp.Value)
                    kvp.Value.Dispose()
                    clsGlobal.DebugPrint("Remove LorvotroCtlProgressBar:" & kvp.Key)
                Next
                _DicGcPb.Clear()
                _DicGcEa.Clear()
            End If
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Runs for each report posted through the Progress(Of T) and only copies it into the stored
    ''' args for its task; painting waits for the next tick. Reports after cancellation, reports
    ''' with empty text and reports for an id not given to ProgressStart are dropped.
    ''' </summary>
    Private Sub _prog_ProgressChanged(sender As Object, e As LorvotroProgressChangedEventArgs) Handles _prog.ProgressChanged
        Try
            If _cts Is Nothing OrElse _cts.IsCancellationRequested Then
                Return
            End If
            If e.ProgressText.Length = 0 Then
                Return
            End If
            If _DicGcEa.Count = 0 Then
                Return
            End If

            If Not _DicGcEa.ContainsKey(e.TaskId) Then
                Return
            End If
            clsGlobal.DebugPrint("ProgressChanged 0: " & e.ProgressText)
            ' ProgressState is assigned first because its setter zeroes ProgressMax and
            ' ProgressValue when their flags are missing. Assigning it last would wipe the values
            ' just copied from the report.
            With _DicGcEa(e.TaskId)
                .ProgressState = e.ProgressState
                .ProgressMax = e.ProgressMax
                .ProgressText = e.ProgressText
                .ProgressFileCount = e.ProgressFileCount
                .ProgressValue = e.ProgressValue
            End With
            ' Marks the task for a one-step advance. The tick steps the bar only if the stored
            ' state still carries the Next flag at that time.
            If (e.ProgressState And LorvotroProgressChangedEventArgs.ProgressStateType.ProgressNext) = LorvotroProgressChangedEventArgs.ProgressStateType.ProgressNext Then
                _NextPending.Add(e.TaskId)
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Stops ticks, disables the button and cancels the shared token. After this, the report
    ''' handler and the tick return early, and the tick's Finally no longer restarts the timer.
    ''' </summary>
    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Try
            TimerProgress.Stop()
            Dim btn As Button = CType(sender, Button)
            btn.Enabled = False
            _Cancel = True
            If _cts IsNot Nothing Then
                _cts.Cancel()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Repaints every task bar from its stored args, then updates the summary header. The timer is
    ''' stopped on entry and restarted in Finally unless cancelled, so ticks never overlap, and an
    ''' exception in one tick does not stop later ticks.
    ''' </summary>
    Private Sub TimerProgress_Tick(sender As Object, e As EventArgs) Handles TimerProgress.Tick
        Try
            Dim tm As System.Windows.Forms.Timer = CType(sender, System.Windows.Forms.Timer)
            tm.Stop()
            If _cts Is Nothing OrElse _cts.IsCancellationRequested Then
                Return
            End If
            For Each KeyValue In _DicGcEa
                Dim gcpb As LorvotroCtlProgressBar = Nothing
                Dim iMaxValue = KeyValue.Value.ProgressMax
                Dim iValue = KeyValue.Value.ProgressValue
                clsGlobal.DebugPrint("ProgressChanged 2: " & KeyValue.Value.ProgressText)
                ' A task with no bar returns from the whole tick, which skips the later tasks and
                ' the header. Finally still restarts the timer.
                If _DicGcPb.ContainsKey(KeyValue.Key) Then
                    gcpb = _DicGcPb(KeyValue.Key)
                    clsGlobal.DebugPrint("Item LorvotroCtlProgressBar:" & gcpb.Name)
                Else
                    Return
                End If
                ' With the Max flag set, the bar's maximum follows the report. Without it there is
                ' no known total, so the bar switches to Marquee.
                If (KeyValue.Value.ProgressState And LorvotroProgressChangedEventArgs.ProgressStateType.ProgressMax) = LorvotroProgressChangedEventArgs.ProgressStateType.ProgressMax Then
                    If gcpb.Maximum <> iMaxValue Then
                        gcpb.Maximum = iMaxValue
                    End If
                ElseIf Not gcpb.Style = ProgressBarStyle.Marquee Then
                    gcpb.Style = ProgressBarStyle.Marquee
                End If

                If (KeyValue.Value.ProgressState And LorvotroProgressChangedEventArgs.ProgressStateType.ProgressValue) = LorvotroProgressChangedEventArgs.ProgressStateType.ProgressValue Then
                    ' ProgressBar.Value throws outside Minimum to Maximum, so a value above the
                    ' current maximum is skipped. For example, with a maximum of 10, a reported 12
                    ' is ignored.
                    If gcpb.Value <> iValue And iValue <= gcpb.Maximum Then
                        gcpb.Value = iValue
                    End If
                End If

                ' Steps the bar by one per tick that had a Next report, not per report. Several
                ' Next reports between ticks count as one step.
                If (KeyValue.Value.ProgressState And LorvotroProgressChangedEventArgs.ProgressStateType.ProgressNext) = LorvotroProgressChangedEventArgs.ProgressStateType.ProgressNext Then
                    ' Stepping starts from the bar's displayed value, not the reported one, and
                    ' iValue keeps the result for the text and the completion check below. For
                    ' example, a bar at 4 with a pending Next gives 5; without a pending entry it
                    ' stays 4.
                    iValue = gcpb.Value
                    If _NextPending.Remove(KeyValue.Key) Then
                        iValue += 1
                        If gcpb.Value <> iValue And iValue <= gcpb.Maximum Then
                            gcpb.Value = iValue
                        End If
                    End If
                End If

                ' The text layout depends on the flags. FileCount with Value or Next shows the
                ' value, the max when known, and the file count; FileCount alone shows only the
                ' file count; without FileCount it shows the value and max. For example, text
                ' Copy, value 3 and max 10 give Copy padded to 20 columns, then ': ', 3
                ' right-aligned in 6, ' / ', and 10 left-aligned in 6.
                If (KeyValue.Value.ProgressState And LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText) = LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText Then
                    If (KeyValue.Value.ProgressState And LorvotroProgressChangedEventArgs.ProgressStateType.ProgressFileCount) = LorvotroProgressChangedEventArgs.ProgressStateType.ProgressFileCount Then

                        If (KeyValue.Value.ProgressState And LorvotroProgressChangedEventArgs.ProgressStateType.ProgressValue) = LorvotroProgressChangedEventArgs.ProgressStateType.ProgressValue OrElse
                                (KeyValue.Value.ProgressState And LorvotroProgressChangedEventArgs.ProgressStateType.ProgressNext) = LorvotroProgressChangedEventArgs.ProgressStateType.ProgressNext Then
                            ' A max of 0 means there is no total, so the max part is left out.
                            If iMaxValue = 0 Then
                                gcpb.Text = String.Format("{0,-20}: {1,6} | {2,-6}",
                                                                     KeyValue.Value.ProgressText.ToString,
                                                                     iValue,
                                                                     KeyValue.Value.ProgressFileCount)
                            Else
                                gcpb.Text = String.Format("{0,-20}: {1,6} / {2,-6} | {3,-6}",
                                                                  KeyValue.Value.ProgressText.ToString,
                                                                  iValue,
                                                                  iMaxValue,
                                                                  KeyValue.Value.ProgressFileCount)
                            End If
                        Else
                            gcpb.Text = String.Format("{0,-20}: {1,6}",
                                KeyValue.Value.ProgressText.ToString,
                                KeyValue.Value.ProgressFileCount)
                        End If
                    Else
                        If iMaxValue = 0 Then
                            gcpb.Text = String.Format("{0,-20}: {1,6}",
                                                   KeyValue.Value.ProgressText.ToString,
                                                   iValue)
                        Else
                            gcpb.Text = String.Format("{0,-20}: {1,6} / {2,-6}",
                                                               KeyValue.Value.ProgressText.ToString,
                                                               iValue,
                                                               iMaxValue)
                        End If
                    End If
                End If
                ' On completion the bar switches back to Continuous. Value is reset to 0 before
                ' Maximum is set so the two are never out of range while changing. For example,
                ' with iValue and iMaxValue both 10, the bar becomes 0, then max 10, then 10.
                If iValue > 0 AndAlso iValue = iMaxValue AndAlso gcpb.Style <> ProgressBarStyle.Continuous Then
                    gcpb.Style = ProgressBarStyle.Continuous
                    gcpb.Value = 0
                    gcpb.Maximum = iMaxValue
                    gcpb.Value = iValue
                End If
                gcpb.Refresh()
                ' Checked after each bar so painting stops as soon as cancellation is seen.
                If _Cancel Or _cts.IsCancellationRequested Then
                    TimerProgress.Stop()
                    Exit For
                End If
            Next
            ' Flips the glyph on each tick to animate the header.
            If _hg = _hg1 Then
                _hg = _hg2
            Else
                _hg = _hg1
            End If
            ' The header is the control text, the task count in parentheses, the current glyph and
            ' the elapsed time. The backslashes escape the colons and dot, as TimeSpan custom
            ' formats require. For example, Import with 3 tasks after 65.25 seconds gives
            ' Import(3), the glyph, then 00:01:05.250.
            _GcPb00.Text = Me.Text & "(" & _DicGcEa.Count & ") " & _hg & " " & _sw.Elapsed.ToString("hh\:mm\:ss\.fff")
            _GcPb00.Refresh()
            Me.Update()
        Catch ex As Exception
            clsGlobal.DebugPrint(ex.Message)
        Finally
            ' There is no restart after cancellation, so the timer stays stopped until the next
            ' ProgressStart.
            If _Cancel OrElse (_cts IsNot Nothing AndAlso _cts.IsCancellationRequested) Then

            Else
                CType(sender, System.Windows.Forms.Timer).Start()
            End If
        End Try
    End Sub
End Class
''' <summary>
''' Hosts SolmeFenStatus in a tool strip and forwards ProgressStart and ProgressStop to it.
''' </summary>
Public Class SolmeFenStatusToolStrip
    Inherits ToolStripControlHost
    Implements SolmeFenIface
    ''' <summary>
    ''' Hosts a new SolmeFenStatus and makes both the host and the control fill the strip at a fixed
    ''' size. Overflow.Always keeps the item in the strip's overflow menu.
    ''' </summary>
    Public Sub New()
        MyBase.New(New SolmeFenStatus())
        Me.AutoSize = False
        Me.Alignment = ToolStripItemAlignment.Left
        Me.Overflow = ToolStripItemOverflow.Always
        Me.Dock = DockStyle.Fill
        Me.Control.AutoSize = False
        Me.Control.Dock = DockStyle.Fill
    End Sub
    Public ReadOnly Property Cancel_Button As Button Implements SolmeFenIface.Cancel_Button
        Get
            'Get Me.Control For Convert
            Return CType(Me.Control, SolmeFenStatus).Cancel_Button
        End Get
    End Property
    Public ReadOnly Property DropDown_Button As PictureBox
        Get
            Return CType(Me.Control, SolmeFenStatus).DropDown_Button
        End Get
    End Property

    ''' <summary>
    ''' Name, Visible and Text act on the tool strip host item, not on the hosted status control.
    ''' </summary>
    Private Property SolmeFenIface_Name1 As String Implements SolmeFenIface.Name
        Get
            Return Me.Name
        End Get
        Set(value As String)
            Me.Name = value
        End Set
    End Property
    Private Property SolmeFenIface_Visible1 As Boolean Implements SolmeFenIface.Visible
        Get
            Return Me.Visible
        End Get
        Set(value As Boolean)
            Me.Visible = value
        End Set
    End Property
    Private Property SolmeFenIface_Text1 As String Implements SolmeFenIface.Text
        Get
            Return Me.Text
        End Get
        Set(value As String)
            Me.Text = value
        End Set
    End Property
    Public Sub ProgressStart(ByRef cts As CancellationTokenSource, ByRef sw As Stopwatch, ByRef prog As Progress(Of LorvotroProgressChangedEventArgs), ByRef td As Dictionary(Of Integer, LorvotroProgressChangedEventArgs)) Implements SolmeFenIface.ProgressStart
        ' Forwards the call to the hosted control when there is one; otherwise the call is
        ' ignored.
        If Me.Control IsNot Nothing Then
            CType(Me.Control, SolmeFenStatus).ProgressStart(cts, sw, prog, td)
        End If
    End Sub
    Public Sub ProgressStop() Implements SolmeFenIface.ProgressStop
        If Me.Control IsNot Nothing Then
            CType(Me.Control, SolmeFenStatus).ProgressStop()
        End If
    End Sub
End Class
''' <summary>
''' Progress state for one task: its id, any collected error messages, and values whose meaning
''' depends on the ProgressState flags. SolmeFen keeps one instance per task and overwrites it on
''' each report.
''' </summary>
Public Class LorvotroProgressChangedEventArgs
    ''' <summary>LorvotroProgressChangedEventArgs(int taskId)</summary> 
    Public Sub New(taskId As Integer)
        _TaskId = taskId
    End Sub

    ''' <summary>TaskId</summary> 
    Private _TaskId As Integer = 0
    ''' <summary>TaskId</summary> 
    Public Property TaskId() As Integer
        Get
            Return _TaskId
        End Get
        Set(ByVal Value As Integer)
            _TaskId = Value
        End Set
    End Property

    ''' <summary>ErrMsgList</summary> 
    Private _lstErrMsg As New List(Of String)
    ''' <summary>ErrMsgAdd( string value)</summary> 
    Public Sub ErrMsgAdd(value As String)
        _lstErrMsg.Add(value)
    End Sub

    ''' <summary>ErrMsg</summary> 
    Public ReadOnly Property ErrMsg() As String
        Get
            If _lstErrMsg.Count = 0 Then
                Return String.Empty
            Else
                ' Joins the messages one per line; returns an empty string when there are none.
                Return String.Join(vbCrLf, _lstErrMsg.ToArray)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Bit flags combined with And and Or. For example, Text, Value and Max give 1+2+16 = 19.
    ''' </summary>
    Public Enum ProgressStateType
        ProgressText = 1
        ProgressValue = 2
        ProgressNext = 4
        ProgressFileCount = 8
        ProgressMax = 16
    End Enum
    ''' <summary>ProgressState</summary> 
    Private _ProgressState As Integer = ProgressStateType.ProgressText
    ''' <summary>ProgressState</summary> 
    Public Property ProgressState() As Integer
        Get
            Return _ProgressState
        End Get
        Set(ByVal Value As Integer)
            ' Setting the state clears values whose flag is absent: a missing Max flag zeroes the
            ' max, and a missing Value flag zeroes both the value and the max. So a max survives
            ' only when both the Max and Value flags are set; state 17 (Text and Max) still ends
            ' with max 0.
            _ProgressState = Value
            If (_ProgressState And ProgressStateType.ProgressMax) <> ProgressStateType.ProgressMax Then
                _ProgressMax = 0
            End If
            If (_ProgressState And ProgressStateType.ProgressValue) <> ProgressStateType.ProgressValue Then
                _ProgressValue = 0
                _ProgressMax = 0
            End If
        End Set
    End Property

    ''' <summary>ProgressText</summary> 
    Private _ProgressText As String = String.Empty
    ''' <summary>ProgressText</summary> 
    Public Property ProgressText() As String
        Get
            Return _ProgressText
        End Get
        Set(ByVal Value As String)
            _ProgressText = Value
        End Set
    End Property

    ''' <summary>ProgressValue</summary> 
    Private _ProgressValue As Integer = 0
    ''' <summary>ProgressValue</summary> 
    Public Property ProgressValue() As Integer
        Get
            Return _ProgressValue
        End Get
        Set(ByVal Value As Integer)
            _ProgressValue = Value
        End Set
    End Property

    ''' <summary>ProgressFileCount</summary> 
    Private _ProgressFileCount As Integer = 0
    ''' <summary>ProgressFileCount</summary> 
    Public Property ProgressFileCount() As Integer
        Get
            Return _ProgressFileCount
        End Get
        Set(ByVal Value As Integer)
            _ProgressFileCount = Value
        End Set
    End Property

    ''' <summary>ProgressMax</summary> 
    Private _ProgressMax As Integer = 0
    ''' <summary>ProgressMax</summary> 
    Public Property ProgressMax() As Integer
        Get
            Return _ProgressMax
        End Get
        Set(ByVal Value As Integer)
            _ProgressMax = Value
        End Set
    End Property
End Class
