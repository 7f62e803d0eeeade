' Fills a DataTable from a DbDataAdapter on a BackgroundWorker while a modal dialog shows the
' loaded row count, the expected total and the elapsed time. The caller passes the adapter, the
' table, a label and the expected row count, and loading starts once the form is shown. Timer1
' then polls the table's row count every 100 ms to update the progress bar and the status text.
' Cancellation is requested through the worker and enforced by the table's RowChanged handler,
' which throws during Fill. On completion the outcome becomes a DialogResult, Timer2 closes the
' form after a short delay, and the final status stays readable in Msg.
Option Explicit On
Imports System.Diagnostics
Public Class dlgBgwDt
    Private _da As System.Data.Common.DbDataAdapter = Nothing
    ''' <summary>
    ''' WithEvents lets _dt_RowChanged receive the row events that Fill raises on the worker thread.
    ''' </summary>
    Private WithEvents _dt As DataTable = Nothing
    Private _Text As String = ""
    ''' <summary>
    ''' _c is the expected row count and serves as the progress maximum; _i is the row count last
    ''' read from _dt.
    ''' </summary>
    Private _c As Long = 0
    Private _i As Long = 0
    Private _sw As Stopwatch
    ''' <summary>
    ''' The outcome is decided in RunWorkerCompleted and applied when the form closes.
    ''' </summary>
    Private _DialogResult As DialogResult = DialogResult.OK
    Private _Msg As String = ""
    ''' <summary>
    ''' Holds the last status line, including the error text on failure, so the caller can read it
    ''' after the dialog has closed.
    ''' </summary>
    Public ReadOnly Property Msg() As String
        Get
            Msg = _Msg
        End Get
    End Property
    Public Sub New(objDa As System.Data.Common.DbDataAdapter, ByRef objDt As DataTable,
                   strText As String, ByVal lngC As Long)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        _da = objDa
        _dt = objDt
        _Text = strText
        _c = lngC
    End Sub
    ''' <summary>
    ''' Drops the adapter and table references; the load and Timer1 dereference them, so this
    ''' belongs after the dialog has closed.
    ''' </summary>
    Public Sub Clear()
        _da = Nothing
        _dt = Nothing
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        BgwCancel()
    End Sub
    Private Sub dlgBgwDt_Closing(sender As Object, e As FormClosingEventArgs) Handles Me.Closing
        ' A close with no recorded reason is refused, and any close is blocked while the worker is
        ' still filling the table.
        If e.CloseReason = CloseReason.None Then
            e.Cancel = True
        Else
            If BackgroundWorker1.IsBusy Then
                e.Cancel = True
            Else
                DialogResult = _DialogResult
            End If
        End If
    End Sub
    Private Sub dlgBgwDt_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            ' The form starts invisible; Timer1 fades it in only when loading takes longer than
            ' two seconds.
            Me.Opacity = 0
            Me.Cancel_Button.Image = Rm.GetImage("Button_Cancel", Size16)
            With Me.BackgroundWorker1
                ' Progress comes from Timer1 polling the row count, not from ReportProgress.
                .WorkerReportsProgress = False
                .WorkerSupportsCancellation = True
            End With
            Me.ToolStripStatusLabel1.TextAlign = ContentAlignment.MiddleLeft
            Me.Timer1.Stop()
            Me.Timer1.Interval = 100
            Me.Timer2.Stop()
            Me.Timer2.Interval = 100
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub dlgBgwDt_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            Me.UseWaitCursor = True
            Me.Cancel_Button.UseWaitCursor = False
            _sw = New Stopwatch
            _sw.Start()
            _i = 0
            With Me.ProgressBar1
                .Value = 0
                .Maximum = CInt(_c)
            End With
            _Msg = Rm.GetString("dlgBgwDt_Status_Load", "{0}| {1} / {2} | {3}ms | ...",
                                 _Text, _i.ToString("      0"), _c, _sw.ElapsedMilliseconds.ToString("      0"))
            StatusText(_Msg)
            Me.Refresh()
            Me.Timer1.Start()
            Me.BackgroundWorker1.RunWorkerAsync()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Try
            With _dt
                ' BeginLoadData suspends notifications, index maintenance and constraints during
                ' Fill, and EndLoadData restores them.
                .BeginLoadData()
                _da.Fill(_dt)
                .EndLoadData()
            End With
        Catch ex As Exception
            ' Load mode is ended before rethrowing so the table leaves load mode; the rethrown
            ' exception reaches RunWorkerCompleted as e.Error.
            If Not (_dt Is Nothing) Then
                _dt.EndLoadData()
            End If
            Throw
        End Try
    End Sub
    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object,
            ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        Try
            Me.UseWaitCursor = False
            Timer1.Stop()
            _sw.Stop()
            ' The final count also includes rows loaded before a cancel or an error.
            _i = _dt.Rows.Count
            If e.Cancelled Then
                _DialogResult = DialogResult.Cancel
                _Msg = Rm.GetString("dlgBgwDt_Status_Cancel", "{0}| {1} / {2} | {3}ms | Abbruch!",
                                     _Text, _i.ToString("      0"), _c, _sw.ElapsedMilliseconds.ToString("      0"))
                StatusText(_Msg)
                Timer2.Interval = 1000
            ElseIf e.Error IsNot Nothing Then
                ' A cancel made through _dt_RowChanged arrives as an exception with the message
                ' "Canceled", so it is reported as a cancel, not as an error.
                If e.Error.Message = "Canceled" Then
                    _DialogResult = DialogResult.Cancel
                    _Msg = Rm.GetString("dlgBgwDt_Status_Cancel", "{0}| {1} / {2} | {3}ms | Abbruch!",
                                         _Text, _i.ToString("      0"), _c, _sw.ElapsedMilliseconds.ToString("      0"))
                    StatusText(_Msg)
                Else
                    _DialogResult = DialogResult.Abort
                    _Msg = Rm.GetString("dlgBgwDt_Status_Error", "{0}| {1} / {2} | {3}ms | Fehler:",
                                        _Text, _i.ToString("      0"), _c, _sw.ElapsedMilliseconds.ToString("      0")) & " " & e.Error.Message
                    StatusText(_Msg)
                End If
                ' Cancel and error messages stay on screen for one second; on success the form
                ' closes after 1 ms.
                Timer2.Interval = 1000
            Else
                _DialogResult = DialogResult.OK
                _Msg = Rm.GetString("dlgBgwDt_Status_Completed", "{0}| {1} / {2} | {3}ms | Fertig!",
                                     _Text, _i.ToString("      0"), _c, _sw.ElapsedMilliseconds.ToString("      0"))
                StatusText(_Msg)
                Timer2.Interval = 1
            End If
            Timer2.Start()
        Catch ex As Exception
            Throw
        End Try
    End Sub
    Private Sub _dt_RowChanged(sender As Object, e As DataRowChangeEventArgs) Handles _dt.RowChanged
        ' Runs on the worker thread for each row that Fill adds; throwing here aborts Fill, so
        ' CancelAsync takes effect at the next row.
        If BackgroundWorker1.CancellationPending = True Then
            Throw New ApplicationException("Canceled")
        End If
    End Sub
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Try
            ' After a 2000 ms delay, opacity rises by 0.1 per 100 ms tick, so the dialog becomes
            ' fully opaque about one second later and short loads never show it.
            Dim lngOpac As Integer = 2000
            If Me.Opacity < 1 _
                    AndAlso (_sw.ElapsedMilliseconds > lngOpac) Then
                Me.Opacity += 0.1
            End If
            ' The count is read on the UI thread while Fill is still adding rows; any exception on
            ' a tick is ignored and the next tick tries again.
            _i = _dt.Rows.Count
            _Msg = Rm.GetString("dlgBgwDt_Status_Load", "{0}| {1} / {2} | {3}ms | ...",
                                 _Text, _i.ToString("      0"), _c, _sw.ElapsedMilliseconds.ToString("      0"))
            StatusText(_Msg)
        Catch
        End Try
    End Sub
    Private Sub Timer2_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer2.Tick
        Try
            Me.Timer2.Stop()
            ' Set before Close so the closing handler sees the final result; the worker has
            ' already finished, so the close is not refused.
            Me.DialogResult = _DialogResult
            Me.Close()
        Catch
        End Try
    End Sub
    Private Sub StatusText(ByVal strText As String)
        Try
            ' Row counts beyond _c are shown as a full bar.
            Me.ProgressBar1.Value = CInt(Math.Min(_i, CLng(Me.ProgressBar1.Maximum)))
            Me.ToolStripStatusLabel1.Text = strText
            Me.StatusStrip1.Refresh()
        Catch
        End Try
    End Sub
    Private Sub dlgBgwDt_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then BgwCancel()
    End Sub
    Private Sub BgwCancel()
        ' Cancellation is cooperative, so the button stays disabled until the worker stops; when
        ' nothing is running, cancelling just closes the form.
        If Me.BackgroundWorker1.IsBusy Then
            Me.BackgroundWorker1.CancelAsync()
            Me.Cancel_Button.Enabled = False
        Else
            Me.Close()
        End If
    End Sub
End Class
