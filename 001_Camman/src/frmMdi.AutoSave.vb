' Checks whether settings or import dialogs are open, and runs one data save as a tracked task,
' skipping it while a popup is open or a save is running.
Imports System.Threading.Tasks
Imports Infragistics.Win.UltraWinToolbars
Imports SolmeFen
Imports MelneNor
Imports JalleLia

Partial Public Class frmMdi
    Inherits Form

    ''' <summary>
    ''' True while dlgSettings, or any form whose name starts with dlgDataExchangeImp, is open; on
    ''' error it shows the exception and returns False.
    ''' </summary>
    Private Function TimerLock() As Boolean
        Try
            Dim blnInDlg As Boolean = False
            For Each frmOpen As Form In Application.OpenForms
                If frmOpen.Name = "dlgSettings" Then
                    blnInDlg = True
                    Exit For
                End If
                ' Fix v8.2.1.5
                If frmOpen.Name Like "dlgDataExchangeImp*" Then
                    blnInDlg = True
                    Exit For
                End If
                ' End Fix
            Next
            Return blnInDlg
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    Private Async Sub SaveBgw_DoWork(ByVal hwndMdi As IntPtr)
        Try
            If WinApi.PopupOpen(hwndMdi) Then Exit Sub
            ' A non-Nothing _objTask means a save is still running, so saves never overlap here.
            If _objTask IsNot Nothing Then Exit Sub
            _objTask = New MyTask(Me, MyTask.enumMyTask.mtForm, clsGlobal.Rm.GetString("msg_DataSave", "Daten sichern"))
            _objTask.TaskAdd(New Task(Sub() DsSave(_objTask, False)))
            Await _objTask.RunAsync(clsGlobal.TaskTimeoutDvrr)
            _objTask = Nothing
        Catch ex As Exception
            ' ohnehin beenden
            _objTask = Nothing
        Finally
            ' Finally also runs after either early Exit Sub, so the timer restarts whenever its
            ' Tag is 1.
            If _timerSave IsNot Nothing Then
                ' Fix v6.2.3
                If _timerSave.Tag = 1 Then _timerSave.Start()
            End If
        End Try
    End Sub

End Class
