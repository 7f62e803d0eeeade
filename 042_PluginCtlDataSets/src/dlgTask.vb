' Shows a modal progress window for a running Task and closes itself when that task finishes. The
' caller passes in the task, its cancellation source, a stopwatch and a progress reporter. Reports
' arrive through the ProgressChanged event and are copied into one shared snapshot (_e). A 100 ms
' timer, started by a one-shot start timer after Load, reads that snapshot and refreshes the bar,
' the status labels and the elapsed time. Cancel or Escape stops the timer and signals the token;
' the window still closes only when the task completes.
Imports System.Threading

Public Class dlgTask
    Private _task As Task
    Private _sw As Stopwatch
    ''' <summary>
    ''' Set by DlgCancel and by a real close; the progress tick checks it last and stops its own
    ''' timer.
    ''' </summary>
    Private _Cancel As Boolean = False
    Private _CancellationTokenSource As CancellationTokenSource
    'http://tech.pro/blog/1359/winforms-showing-progress-from-asynchronous-tasks
    Private WithEvents _Progress As Progress(Of MyProgressChangedEventArgs)
    ''' <summary>
    ''' [OPTIONAL] Transparency value (0-1; 1 = opaque; 0.5 = semitransparent)
    ''' </summary>
    Private _Opacity As Double = 0
    ''' <summary>
    ''' [OPTIONAL] Text displayed next to the progress bar.
    ''' </summary>
    ''' <remarks>can be changed by form</remarks>
    Private _ProgressText As String = String.Empty
    ''' <summary>
    ''' max value, can be changed by progress reports
    ''' </summary>
    Private _ProgressMax As Integer = 0
    ''' <summary>
    ''' Shown in the second status label; zero leaves the label blank.
    ''' </summary>
    Private _ProgressFileCount As Integer = 0
    ''' <summary>
    ''' Holds only the latest report. The handler overwrites it and the timer reads it every 100 ms,
    ''' so of several reports between two ticks only the last one is displayed.
    ''' </summary>
    Private _e As MyProgressChangedEventArgs = Nothing
    ''' <summary>
    ''' Adds a counter only when a maximum is known. For example, text "Load", value 5 and max 120
    ''' give "Load      5/   120", with both numbers right-aligned in six characters.
    ''' </summary>
    Private ReadOnly Property StatusText() As String
        Get
            Dim _Return As String
            If _ProgressMax > 0 Then
                _Return = String.Format("{0} {1,6}/{2,6}", _ProgressText, ProgressBar1.Value, _ProgressMax)
            Else
                _Return = _ProgressText
            End If
            Return _Return
        End Get
    End Property
    ''' <summary>
    ''' task with progress
    ''' </summary>
    ''' <param name="progressText">[OPTIONAL] Text displayed next to the progress bar.</param>
    ''' <param name="opacity">[OPTIONAL] Transparency value (0-1; 1 = opaque; 0.5 = semitransparent)</param>
    Public Sub New(ByRef task As Task,
                   ByRef CancellationTokenSource As CancellationTokenSource,
                   ByRef sw As Stopwatch,
                   ByRef progress As IProgress(Of MyProgressChangedEventArgs),
                   progressText As String,
                   opacity As Double,
                   progressMaximun As Integer)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.

        _task = task
        _CancellationTokenSource = CancellationTokenSource
        _sw = sw
        ' The WithEvents field needs the ProgressChanged event, so only a Progress(Of
        ' MyProgressChangedEventArgs) instance works; any other IProgress implementation makes
        ' CType throw InvalidCastException.
        _Progress = CType(progress, Progress(Of MyProgressChangedEventArgs))
        _ProgressText = progressText
        _Opacity = opacity
        _ProgressMax = progressMaximun
        ' The progress timer reads _e from its first tick, so it must exist before any report
        ' arrives.
        _e = New MyProgressChangedEventArgs
    End Sub

    Private Sub dlgTask_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' ExecuteSynchronously runs this on whatever thread completes the task, which is why
            ' CloseMe marshals to the UI thread.
            _task.ContinueWith(Sub()
                                   Me.CloseMe()
                               End Sub, TaskContinuationOptions.ExecuteSynchronously)
            'Restore opacity
            If 0 <= _Opacity And _Opacity <= 1 Then
                Me.Opacity = _Opacity
            Else
                Me.Opacity = 1
            End If

            ProgressBarInit()

            With TimerProgress
                .Stop()
                .Interval = 100
            End With

            ' A 1 ms one-shot timer defers the start of polling until after Load has returned and
            ' the form can paint.
            With TimerStart
                .Stop()
                .Interval = 1
                .Start()
            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub dlgTask_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            TimerStart.Stop()
            ' A close with reason None is refused. Any other reason stops the progress timer and
            ' marks the dialog as cancelled.
            If e.CloseReason = CloseReason.None Then
                e.Cancel = True
            Else
                Me.TimerProgress.Stop()
                _Cancel = True
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        DlgCancel()
    End Sub

    Private Sub TimerStart_Tick(sender As Object, e As EventArgs) Handles TimerStart.Tick
        Try
            '#################################################################
            'wenn eine Laufleiste angezeigt wird, Laden der Daten erst nach ein paar Millisekunden starten. grund:
            'https://docs.microsoft.com/en-us/dotnet/framework/winforms/controls/how-to-display-progress-in-the-progress-bar-control
            'The task that requires the progress bar is a multithreaded process.
            'Because of the nature of the operation, you must perform the task in another thread
            'so your application doesn't stop responding while the task is running.
            '#################################################################
            TimerStart.Stop()
            Me.UseWaitCursor = True
            ' The form shows the wait cursor, but the Cancel button keeps the normal one so that
            ' it still looks clickable.
            Me.Cancel_Button.UseWaitCursor = False
            TimerProgress.Start()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub TimerProgress_Tick(sender As Object, e As EventArgs) Handles TimerProgress.Tick
        Try
            If Me.Opacity < 1 Then
                ' Fade-in: starting from 0 and adding 0.01 every 100 ms tick, the window becomes
                ' opaque after about 100 ticks, roughly 10 seconds.
                Me.Opacity += 0.01
            End If

            ' Each field is applied only when its flag is set in ProgressState. A new maximum
            ' re-runs ProgressBarInit, which can switch between continuous and marquee styles.
            If (_e.ProgressState And ProgressState.ProgressMax) = ProgressState.ProgressMax Then
                If _ProgressMax <> _e.ProgressMax Then
                    _ProgressMax = _e.ProgressMax
                    ProgressBarInit()
                End If
            End If
            If (_e.ProgressState And ProgressState.ProgressText) = ProgressState.ProgressText Then _ProgressText = _e.ProgressText
            If (_e.ProgressState And ProgressState.ProgressFileCount) = ProgressState.ProgressFileCount Then _ProgressFileCount = _e.ProgressFileCount

            If (_e.ProgressState And ProgressState.ProgressValue) = ProgressState.ProgressValue Then
                With ProgressBar1
                    ' A reported value outside the bar's range resets the bar to Minimum instead
                    ' of raising an exception.
                    If .Minimum <= _e.ProgressValue And _e.ProgressValue <= .Maximum Then
                        .Value = _e.ProgressValue
                    Else
                        .Value = .Minimum
                    End If
                    .Refresh()
                End With
            End If

            If (_e.ProgressState And ProgressState.ProgressStep) = ProgressState.ProgressStep Then
                With ProgressBar1
                    ' A step report adds one per tick and wraps back to Minimum once Maximum is
                    ' reached.
                    If .Value < .Maximum Then
                        'Mir ist es egal ob es auch weniger als ich erwarte, aber dann rutscht die String hinten weg, also lieber kleiner
                        .Value += 1
                    Else
                        .Value = .Minimum
                    End If
                    .Refresh()
                End With
            End If

            ToolStripStatusLabel1.Text = StatusText
            If _ProgressFileCount = 0 Then
                ToolStripStatusLabel2.Text = ""
            Else
                ToolStripStatusLabel2.Text = _ProgressFileCount.ToString
            End If

            ' The colons and the dot are escaped because custom TimeSpan format strings treat them
            ' as literals only when escaped.
            ToolStripStatusLabel3.Text = _sw.Elapsed.ToString("hh\:mm\:ss\.fff")
            StatusStrip1.Refresh()
            If _Cancel Then Me.TimerProgress.Stop()
            Me.Update()
        Catch ex As Exception
        End Try
    End Sub

    Public Sub CloseMe()
        If Me.InvokeRequired Then
            ' Re-enters itself on the UI thread, because Close must not be called from the task's
            ' thread.
            Me.Invoke(New MethodInvoker(AddressOf CloseMe))
        Else
            Me.Close()
        End If
    End Sub

    Private Sub _Progress_ProgressChanged(sender As Object, e As MyProgressChangedEventArgs) Handles _Progress.ProgressChanged
        ' Copies each field into the shared snapshot instead of keeping the sender's object.
        _e.ProgressState = e.ProgressState
        _e.ProgressMax = e.ProgressMax
        _e.ProgressText = e.ProgressText
        _e.ProgressFileCount = e.ProgressFileCount
        _e.ProgressValue = e.ProgressValue

    End Sub

    Private Sub ProgressBarInit()
        With Me.ProgressBar1
            If _ProgressMax > 0 Then
                .Style = ProgressBarStyle.Continuous
                ' Value is reset before Maximum changes, so the current value never lies outside
                ' the new range.
                .Value = 0
                .Maximum = _ProgressMax
            Else
                ' Without a known maximum, the bar only animates and StatusText shows just the
                ' text.
                .MarqueeAnimationSpeed = 30
                .Style = ProgressBarStyle.Marquee
            End If
            .Refresh()
        End With
    End Sub

    Private Sub dlgTask_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then
            DlgCancel()
        End If
    End Sub

    Private Sub DlgCancel()
        Try
            TimerProgress.Stop()
            Me.Cancel_Button.Enabled = False
            _Cancel = True
            ' This only signals the token; the task must observe it and end, and its continuation
            ' then closes the window.
            _CancellationTokenSource.Cancel()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


End Class
