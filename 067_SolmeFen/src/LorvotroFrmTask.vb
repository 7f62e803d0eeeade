' Hosts a modal busy dialog that the ShowBusyDialog overloads create, queue for display with
' BeginInvoke and return at once. When ObjTask is set, Load starts a 1 ms Timer2, whose tick runs
' the task once and then ends the dialog by setting DialogResult. A form opened below full opacity
' fades in through Timer1. The token handed out in CancellationToken is cancelled once ShowDialog
' returns.
Imports System.ComponentModel
Imports System.Threading

Public Class LorvotroFrmTask
    ''' <summary>
    ''' Must be set before the queued ShowDialog reaches Load, or Timer2 never starts and no task
    ''' runs.
    ''' </summary>
    Public ObjTask As MyTask = Nothing
    Public CancellationToken As CancellationToken = Nothing
    Public OwnerLocation As Point = Point.Empty
    Public OwnerSize As Size = Size.Empty

    '''<summary>
    '''タスク実行フレーム開始
    '''</summary>
    Public Shared Function ShowBusyDialog() As LorvotroFrmTask

        Dim lcts = New CancellationTokenSource()
        Dim lfrm As LorvotroFrmTask = New LorvotroFrmTask With {
            .CancellationToken = lcts.Token
        }
        ' Reading Handle creates the window handle, which BeginInvoke requires. The queued
        ' ShowDialog then runs when this thread's message loop next processes messages.
        Dim h = lfrm.Handle

        lfrm.BeginInvoke(
                Sub()
                    lfrm.ShowDialog()
                    ' Cancelled only after ShowDialog returns, so holders of the token learn that
                    ' the dialog has closed.
                    lcts.Cancel()
                    lcts.Dispose()
                End Sub)

        Return lfrm
    End Function


    '''<summary>
    '''タスク実行フレーム開始
    '''</summary>
    Public Shared Function ShowBusyDialog(ByVal owner As IWin32Window, ByVal oLocation As Point, ByVal oSize As Size) As LorvotroFrmTask

        Dim lcts = New CancellationTokenSource()
        Dim lfrm As LorvotroFrmTask = New LorvotroFrmTask With {
            .CancellationToken = lcts.Token
        }
        lfrm.OwnerLocation = oLocation
        lfrm.OwnerSize = oSize

        Dim h = lfrm.Handle

        lfrm.BeginInvoke(
                Sub()
                    lfrm.ShowDialog(owner)
                    lcts.Cancel()
                    lcts.Dispose()
                End Sub)

        Return lfrm
    End Function


    Public ReadOnly Property Ctl() As SolmeFenIface
        Get
            Return SolmeFen1
        End Get
    End Property

    Private Sub LorvotroFrmTask_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Pressing Escape then clicks the embedded control's cancel button.
            Me.CancelButton = SolmeFen1.Cancel_Button

            If StartPosition = FormStartPosition.CenterParent AndAlso Owner IsNot Nothing Then
                Me.CenterToParent()
            End If

            If Me.Opacity < 1 Then
                Me.Timer1.Stop()
                ' Each 100 ms tick adds 0.01 to Opacity, so fading from 0.5 to 1 takes about 50
                ' ticks, roughly 5 seconds.
                Me.Timer1.Interval = 100
                Me.Timer1.Start()
            End If
            If Me.ObjTask IsNot Nothing Then
                Me.Timer2.Stop()
                Me.Timer2.Interval = 1
                Me.Timer2.Start()
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Try
            If Me.Opacity < 1 Then
                Me.Opacity += 0.01
            Else
                Me.Timer1.Stop()
            End If
        Catch ex As Exception
        End Try

    End Sub

    Private Sub LorvotroFrmTask_Closing(sender As Object, e As CancelEventArgs) Handles Me.Closing
        Try
            Me.Timer1.Stop()
            Me.Timer2.Stop()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub LorvotroFrmTask_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.None Then
            e.Cancel = True
        End If
    End Sub


    Private Async Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        ' Stopped first so the task runs only once, even though the tick handler awaits.
        Me.Timer2.Stop()

        If Me.ObjTask IsNot Nothing Then
            Await Me.ObjTask.RunAsync(0)

            ' The modal dialog ends through its DialogResult: a Close is dropped while another modal
            ' dialog (a task run from a timer meanwhile) is active, and this one would stay open.
            If Me.InvokeRequired = True Then
                Me.Invoke(Sub() Me.DialogResult = DialogResult.OK)
            Else
                Me.DialogResult = DialogResult.OK
            End If

        End If

    End Sub


End Class
