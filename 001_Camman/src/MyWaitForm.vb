' Shows a modal marquee progress box with a running millisecond count on its own background
' thread, so it keeps animating while the calling thread is busy. Show starts a thread that builds
' a WaitForm and runs it with ShowDialog. Close, called from the original thread, waits for that
' form's handle and then marshals CloseLoadingForm onto the form's thread. The shared loadingForm
' field links the two threads, and nothing closes unless Show ran first. Inside WaitForm, Load
' starts a stopwatch and a one-shot timer, which then starts a 100 ms timer that refreshes the
' status label.
Partial Public Class MyWaitForm

    Private loadingForm As WaitForm
    Private loadthread As Threading.Thread

    ''' <summary>
    ''' Shows a loading form.
    ''' </summary>
    Public Sub Show()
        loadthread = New Threading.Thread(New Threading.ThreadStart(AddressOf LoadingProcessEx))
        loadthread.Start()
    End Sub

    ''' <summary>
    ''' Shows a loading form.
    ''' </summary>
    Public Sub Show(parent As Form)
        loadthread = New Threading.Thread(New Threading.ParameterizedThreadStart(AddressOf LoadingProcessEx))
        loadthread.Start(parent)
    End Sub

    ''' <summary>
    ''' Closes the loading form.
    ''' </summary>
    Public Sub Close()
        ' Waits until the loading thread has created the form and its handle, or has ended.
        Do While loadthread IsNot Nothing AndAlso loadthread.IsAlive AndAlso (loadingForm Is Nothing OrElse Not loadingForm.IsHandleCreated)
            ' Polls in 10 ms steps because the BeginInvoke below needs a created handle and would
            ' fail if called earlier.
            Threading.Thread.Sleep(10)
        Loop
        If loadingForm IsNot Nothing Then
            ' BeginInvoke runs the close on the form's own thread and returns without waiting for
            ' it to finish.
            loadingForm.BeginInvoke(New Threading.ThreadStart(AddressOf loadingForm.CloseLoadingForm))
            ' Clearing both fields lets a later Show start afresh and makes a second Close do
            ' nothing.
            loadingForm = Nothing
            loadthread = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Creates and shows the loading form.
    ''' </summary>
    Private Sub LoadingProcessEx()
        loadingForm = New WaitForm()
        loadingForm.ShowDialog()
    End Sub

    ''' <summary>
    ''' Creates and shows the loading form.
    ''' </summary>
    Private Sub LoadingProcessEx(parent As Object)
        ' An argument that is not a Form becomes Nothing, so the constructor centers the box and
        ' uses the Camman icon.
        Dim form1 As Form = TryCast(parent, Form)
        loadingForm = New WaitForm(form1)
        loadingForm.ShowDialog()
    End Sub

    Partial Friend Class WaitForm

        Private _sw As Stopwatch = Nothing
        Private _closeRequested As Boolean = False

        Public Sub New()
            InitializeComponent()
            Me.StartPosition = FormStartPosition.CenterParent
        End Sub

        Public Sub New(parent As Form)
            InitializeComponent()
            If parent IsNot Nothing Then
                Me.StartPosition = FormStartPosition.Manual
                ' Centers the box over the parent by hand: a parent at X 100 with width 800 and a
                ' box of width 300 gives 100 + 400 - 150 = 350.
                Me.Location = New Point(CInt(parent.Location.X + (parent.Width / 2) - (Me.Width / 2)), CInt(parent.Location.Y + (parent.Height / 2) - (Me.Height / 2)))
                Me.Icon = parent.Icon
            Else
                Me.StartPosition = FormStartPosition.CenterParent
                Me.Icon = clsGlobal.Rm.GetIcon("Camman")
            End If
        End Sub

        Public Sub CloseLoadingForm()
            ' Form.Close also reports UserClosing, so this flag is what lets FormClosing accept
            ' this close.
            _closeRequested = True
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End Sub

        Private Sub WaitForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
            Try
                _sw = New Stopwatch()
                _sw.Start()

                With ProgressBar1
                    .MarqueeAnimationSpeed = 30
                    .Style = ProgressBarStyle.Marquee
                End With
                ToolStripStatusLabel1.TextAlign = ContentAlignment.MiddleLeft

                With TimerProgress
                    .Stop()
                    .Interval = 100
                End With

                With TimerStart
                    .Stop()
                    ' This 1 ms one-shot timer moves the rest of the start-up to the first tick
                    ' after Load, once the form's message loop is running.
                    .Interval = 1
                    .Start()
                End With
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Critical)
            End Try

        End Sub

        Private Sub WaitForm_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
            Try
                ' Closes reported as UserClosing, other than the one from CloseLoadingForm, are
                ' cancelled, so the user cannot dismiss the box.
                If e.CloseReason = CloseReason.UserClosing AndAlso Not _closeRequested Then
                    e.Cancel = True
                    Exit Sub
                End If
                ' Fermo Timer
                TimerStart.Stop()
                TimerProgress.Stop()
                _sw.Stop()

            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Critical)
            End Try
        End Sub

        Private Sub TimerStart_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerStart.Tick
            Try
                TimerStart.Stop()
                Me.UseWaitCursor = True
                StatusText("")
                TimerProgress.Start()
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End Try
        End Sub

        Private Sub TimerProgress_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerProgress.Tick
            Try
                ' The spaces in the format are literal, so 250 ms appears as seven spaces followed
                ' by "250 ms ...".
                Dim mess As String = String.Format("{0} ms ...", _sw.ElapsedMilliseconds.ToString("       0"))
                StatusText(mess)
            Catch ex As Exception

            End Try
        End Sub

        Private Sub StatusText(ByVal strText As String)
            Try
                ToolStripStatusLabel1.Text = strText
                StatusStrip1.Refresh()
            Catch ex As Exception

            End Try
        End Sub

    End Class

End Class
