' Shows a message box and moves it so it opens near the mouse cursor. Show starts a
' BackgroundWorker before the blocking MsgBox call, and the worker polls the calling thread's
' windows until the dialog appears. EnumWindow stores the dialog's handle, rectangle and position
' in shared fields. When the worker completes, CenterMsgBox uses those fields to place the dialog.
' Concurrent calls share these fields.
Imports MelneNorPInvoke.User32

#Region "CLASS MyMsgBox"
Public Class MyMsgBox
  Public Shared Function Show(Prompt As Object, Optional Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, _
                              Optional Title As Object = Nothing) As MsgBoxResult
    ' Must start before MsgBox, which blocks until the box is closed.
    SetMsgBoxPosToCursor()
    Return MsgBox(Prompt, Buttons, Title)
  End Function

  Private Shared Sub SetMsgBoxPosToCursor()
    ' The dialog belongs to the calling thread, but enumeration runs on a worker thread, so the
    ' thread id is captured here.
    mTid = MelneNorPInvoke.Kernel32.GetCurrentThreadId

    mHwnd = IntPtr.Zero
    Dim w As New System.ComponentModel.BackgroundWorker
    AddHandler w.DoWork, AddressOf FindMsgBox
    AddHandler w.RunWorkerCompleted, AddressOf CenterMsgBox
    w.RunWorkerAsync()
  End Sub

  Private Shared Sub FindMsgBox(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
    ' Up to four tries, 30 ms apart, give the dialog about 120 ms to appear.
    For i As Integer = 1 To 4
      EnumThreadWindows(mTid, AddressOf EnumWindow, IntPtr.Zero)
      If mHwnd <> IntPtr.Zero Then Exit For
      Threading.Thread.Sleep(30)
    Next
  End Sub

  Private Shared Sub CenterMsgBox(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
    If mHwnd = IntPtr.Zero Then Exit Sub
    Dim Scr = Screen.FromPoint(Cursor.Position)
    Dim p As New Point(Cursor.Position)
    ' The cursor ends up about a third into the box: a box 300 pixels wide moves 100 pixels left.
    p.X -= mRect.Width / 3
    p.Y -= mRect.Height / 3


    ' Clamps to the working area. With X 0, width 1920 and a 300-pixel box, p.X 1700 becomes 1620.
    If p.X + mRect.Width > Scr.WorkingArea.X + Scr.WorkingArea.Width Then p.X = Scr.WorkingArea.X + Scr.WorkingArea.Width - mRect.Width
    If p.X < Scr.WorkingArea.X Then p.X = Scr.WorkingArea.X
    If p.Y + mRect.Height > Scr.WorkingArea.Y + Scr.WorkingArea.Height Then p.Y = Scr.WorkingArea.Y + Scr.WorkingArea.Height - mRect.Height
    If p.Y < Scr.WorkingArea.Y Then p.Y = Scr.WorkingArea.Y

    If p.X <> mPos.X Or p.Y <> mPos.Y Then
      If Not (Scr.WorkingArea.Left <= p.X And p.X <= Scr.WorkingArea.Left + Scr.WorkingArea.Width) Then p.X = Scr.WorkingArea.Left
      If Not (Scr.WorkingArea.Top <= p.Y And p.Y <= Scr.WorkingArea.Top + Scr.WorkingArea.Height) Then p.Y = Scr.WorkingArea.Top
    End If

    ' SWP_NOSIZE makes the zero width and height ignored, so only the position changes.
    SetWindowPos(mHwnd, IntPtr.Zero, p.X, p.Y, 0, 0, SetWindowPosFlags.SWP_NOSIZE)
  End Sub

  Private Shared mRect As Rectangle
  Private Shared mTid As IntPtr
  Private Shared mHwnd As IntPtr
  Private Shared mPos As Point

  '7.A 42392: 27.10.23 Ermitteln der Location und Groesse der MessageBox
  Private Shared Function EnumWindow(hWnd As IntPtr, lp As IntPtr) As Boolean
    Dim s As New System.Text.StringBuilder(256)
    GetClassName(hWnd, s, s.Capacity)
    ' Returning True continues the enumeration. #32770 is the standard dialog window class.
    If s.ToString <> "#32770" Then Return True

    Dim r As RECT
    GetWindowRect(hWnd, r)
    mRect = New Rectangle(r.left, r.top, r.right - r.left, r.bottom - r.top)
    mPos = New Point(r.left, r.top)
    mHwnd = hWnd              ' Abbruch der Enumeration
    Return False
  End Function
End Class
#End Region ' CLASS MyMsgBox
