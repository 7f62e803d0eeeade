Imports System.Runtime.InteropServices 'Declare
Imports System.ComponentModel
Imports System.Text

''' <summary>
''' Shows a MsgBox and moves it near the mouse cursor, or onto the main window, while it is open.
''' The shared fields hold one box at a time, so overlapping calls overwrite each other.
''' </summary>
Public Class MyMsgBox

#Region "API-Declarations"

  <DllImport("user32.dll", EntryPoint:="EnumThreadWindows", CharSet:=CharSet.Auto, SetLastError:=True)>
  Private Shared Function EnumThreadWindows(ByVal tid As IntPtr,
                                            ByVal callback As EnumThreadDelegate,
                                            ByVal lp As IntPtr) As Boolean
  End Function

  <DllImport("user32.dll", EntryPoint:="GetClassName", CharSet:=CharSet.Auto, SetLastError:=True)>
  Private Shared Function GetClassName(ByVal hWnd As IntPtr,
                                       ByVal name As StringBuilder,
                                       ByVal maxlen As Integer) As Integer
  End Function

  <DllImport("kernel32.dll", EntryPoint:="GetCurrentThreadId", CharSet:=CharSet.Auto, SetLastError:=True)>
  Private Shared Function GetCurrentThreadId() As IntPtr
  End Function

  <DllImport("user32.dll", EntryPoint:="SetWindowPos", CharSet:=CharSet.Auto, SetLastError:=True)>
  Private Shared Function SetWindowPos(
        ByVal hWnd As IntPtr,
        ByVal hAfter As IntPtr,
        ByVal X As Integer,
        ByVal Y As Integer,
        ByVal cx As Integer,
        ByVal cy As Integer,
        ByVal uFlags As UInteger
    ) As Boolean
  End Function

  <DllImport("user32.dll", EntryPoint:="GetWindowRect", CharSet:=CharSet.Auto, SetLastError:=True)>
  Private Shared Function GetWindowRect(ByVal hWnd As IntPtr, ByRef lpRect As RECT) As Boolean
  End Function

#End Region

#Region "Constants and Types"

  Private Structure RECT
    Public Left As Integer
    Public Top As Integer
    Public Right As Integer
    Public Bottom As Integer
  End Structure

  Private Delegate Function EnumThreadDelegate(ByVal hWnd As IntPtr, ByVal lp As IntPtr) As Boolean
  ''' <summary>
  ''' Keeps the box's size; the width and height passed to SetWindowPos are ignored.
  ''' </summary>
  Private Const SWP_NOSIZE As Integer = 1

#End Region

#Region "Private Member"

  Private Shared mRect As System.Drawing.Rectangle
  Private Shared mTid As IntPtr
  Private Shared mHwnd As IntPtr
  Private Shared mPos As Point

#End Region

#Region "Public Interface"

  Public Overloads Shared Function Show(ByVal Prompt As Object,
                                        Optional ByVal Buttons As MsgBoxStyle = MsgBoxStyle.OkOnly,
                                        Optional ByVal Title As Object = Nothing) As MsgBoxResult

    ' This must run before MsgBox, which blocks until the box closes; the worker searches for the
    ' box in the meantime.
    SetMsgBoxPosToCursor()     ' Set Worktread which will wait untill the MessageBox is displayed on the current screen.
    Return MsgBox(Prompt, Buttons, Title) ' It's important to reach this line then need where the messagebox will appear

  End Function

  Private Shared Sub SetMsgBoxPosToCursor()
    'Set worker to detect when the window appear and position it to center on screen before it appear
    mTid = GetCurrentThreadId()
    ' The thread id is taken on the calling thread because EnumThreadWindows must list that
    ' thread's windows, not the worker's. The handle is cleared so one from an earlier box is not
    ' reused.
    mHwnd = IntPtr.Zero
    Dim Worker As New BackgroundWorker
    AddHandler Worker.DoWork, AddressOf FindMsgBox
    ' RunWorkerCompleted is raised through the caller's synchronization context, here the UI
    ' thread running the message box loop, so the move happens while the box is shown.
    AddHandler Worker.RunWorkerCompleted, AddressOf CenterMsgBox
    Worker.RunWorkerAsync()
  End Sub

  Private Shared Sub FindMsgBox(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs)
    'Try to find window every 30 ms in 12 times.  If after this 12 iteration, the window is not found , then get out.
    For i As Integer = 1 To 4 'default was 12, reduced to wait only 4 x 30 = 120ms, otherwise too slow exit
      EnumThreadWindows(mTid, AddressOf EnumWindow, IntPtr.Zero)
      If Not (mHwnd = IntPtr.Zero) Then Exit For
      Threading.Thread.Sleep(30)
    Next
  End Sub

  Private Shared Sub CenterMsgBox(sender As Object, e As RunWorkerCompletedEventArgs)
    'set locaton of window to cursor position
    If Not (mHwnd = IntPtr.Zero) Then
      Dim hwMain As IntPtr = Diagnostics.Process.GetCurrentProcess().MainWindowHandle
      'set position of window as mainwindow will be found
      Dim lpMain As RECT
      Dim rectMain As Rectangle
      Dim pointMain As Point
      If Not hwMain = IntPtr.Zero Then
        GetWindowRect(hwMain, lpMain)
        rectMain = New Rectangle(lpMain.Left, lpMain.Top, lpMain.Right - lpMain.Left, lpMain.Bottom - lpMain.Top)
        pointMain = New Point(lpMain.Left, lpMain.Top)
      End If

      'find screen
      Dim scr As Screen = Screen.FromPoint(Cursor.Position)
      Dim pt As Point = New Point(Cursor.Position)

      'define top-left of screen
      pt.X = pt.X - mRect.Width / 3
      pt.Y = pt.Y - mRect.Height / 3

      'check maximum xy
      If pt.X + mRect.Width > scr.WorkingArea.X + scr.WorkingArea.Width Then pt.X = scr.WorkingArea.X + scr.WorkingArea.Width - mRect.Width
      If pt.X < scr.WorkingArea.X Then pt.X = scr.WorkingArea.X
      If pt.Y + mRect.Height > scr.WorkingArea.Y + scr.WorkingArea.Height Then pt.Y = scr.WorkingArea.Y + scr.WorkingArea.Height - mRect.Height
      If pt.Y < scr.WorkingArea.Y Then pt.Y = scr.WorkingArea.Y

      'if main form could be found, and cursor not hovering the form, then show MessageBox in main form

      If Not hwMain = IntPtr.Zero And Not rectMain.Contains(Cursor.Position) Then
        pt.X = rectMain.X + rectMain.Width / 2 - mRect.Width / 2
        pt.Y = rectMain.Y + rectMain.Height / 2 - mRect.Height / 2
      End If

      If (pt.X <> mPos.X) Or (pt.Y <> mPos.Y) Then
        'at least one is changed
        'Sometimes on two monitors the value for form is invalid
        If scr.WorkingArea.Left <= pt.X And pt.X <= (scr.WorkingArea.Left + scr.WorkingArea.Width) Then
          'ok
        Else
          'try only lefttop
          pt.X = scr.WorkingArea.Left
        End If
        If scr.WorkingArea.Top <= pt.Y And pt.Y <= (scr.WorkingArea.Top + scr.WorkingArea.Height) Then
          'ok
        Else
          'try only lefttop
          pt.Y = scr.WorkingArea.Top
        End If
      End If

      ' Set to the new Position
      SetWindowPos(mHwnd, IntPtr.Zero, pt.X, pt.Y, 0, 0, SWP_NOSIZE)

    End If
  End Sub

  ''' <summary>
  ''' Called for each top-level window of the thread; returning False stops the enumeration. The
  ''' first window of the standard dialog class "#32770" is taken, which may be another dialog of
  ''' that thread.
  ''' </summary>
  Private Shared Function EnumWindow(ByVal hWnd As IntPtr, ByVal lp As IntPtr) As Boolean

    '    EnumWindow() is fired until that function returns False
    'this will be the case, if found dialog (home page opened, but after action

    Dim sb As New StringBuilder(256)

    'Get Windowhandle and check if it's the MessageBox Form
    GetClassName(hWnd, sb, sb.Capacity)
    Dim lpMain As RECT
    If sb.ToString <> "#32770" Then Return True

    ' It's the MessageBox
    ' Get Size and store window handle in Member

    GetWindowRect(hWnd, lpMain)
    ' Size and position are read here on the worker thread and used later on the UI thread.
    mRect = New Rectangle(lpMain.Left, lpMain.Top, lpMain.Right - lpMain.Left, lpMain.Bottom - lpMain.Top)
    mPos = New Point(lpMain.Left, lpMain.Top)
    mHwnd = hWnd
    Return False

  End Function

#End Region

End Class
