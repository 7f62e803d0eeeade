' Stand-in for the maker's MelneNorPInvoke library (wrappers of the Windows DLLs user32, kernel32 and
' gdi32, which do not exist off Windows). The members the callers use do the managed equivalent for
' this program's own windows, or nothing, and never throw.
Imports System.Text

Public NotInheritable Class User32

  Public Structure RECT
    Public left As Integer
    Public top As Integer
    Public right As Integer
    Public bottom As Integer
  End Structure

  <Flags>
  Public Enum SetWindowPosFlags As UInteger
    SWP_NOSIZE = &H1
  End Enum

  Public Delegate Function EnumThreadDelegate(ByVal hWnd As IntPtr, ByVal lParam As IntPtr) As Boolean

  ''' <summary>There are no native windows to list: the callback is never called.</summary>
  Public Shared Function EnumThreadWindows(ByVal dwThreadId As IntPtr, ByVal lpfn As EnumThreadDelegate, ByVal lParam As IntPtr) As Boolean
    Return True
  End Function

  ''' <summary>No native window classes: nothing is written, 0 characters.</summary>
  Public Shared Function GetClassName(ByVal hWnd As IntPtr, ByVal lpClassName As StringBuilder, ByVal nMaxCount As Integer) As Integer
    Return 0
  End Function

  ''' <summary>Screen bounds of a control of this program.</summary>
  Public Shared Function GetWindowRect(ByVal hWnd As IntPtr, ByRef lpRect As RECT) As Boolean
    Dim ctl As Control = Control.FromHandle(hWnd)
    If ctl Is Nothing Then Return False
    Dim r As Rectangle = If(ctl.Parent Is Nothing, ctl.Bounds, ctl.Parent.RectangleToScreen(ctl.Bounds))
    lpRect = New RECT With {.left = r.Left, .top = r.Top, .right = r.Right, .bottom = r.Bottom}
    Return True
  End Function

  ''' <summary>Moves (and sizes unless SWP_NOSIZE) a control of this program.</summary>
  Public Shared Function SetWindowPos(ByVal hWnd As IntPtr, ByVal hWndInsertAfter As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal cx As Integer, ByVal cy As Integer, ByVal uFlags As SetWindowPosFlags) As Boolean
    Dim ctl As Control = Control.FromHandle(hWnd)
    If ctl Is Nothing Then Return False
    ctl.Location = New Point(X, Y)
    If (uFlags And SetWindowPosFlags.SWP_NOSIZE) = 0 Then ctl.Size = New Size(cx, cy)
    Return True
  End Function

  ''' <summary>A window of another program cannot become a parent here: nothing changes, IntPtr.Zero
  ''' (failure) as user32 answers.</summary>
  Public Shared Function SetParent(ByVal hWndChild As IntPtr, ByVal hWndNewParent As IntPtr) As IntPtr
    Return IntPtr.Zero
  End Function

  ''' <summary>A device context stands for the screen here: GetDeviceCaps answers for it.</summary>
  Public Shared Function GetDC(ByVal hWnd As IntPtr) As IntPtr
    Return IntPtr.Zero
  End Function

  Public Shared Function ReleaseDC(ByVal hWnd As IntPtr, ByVal hDC As IntPtr) As Integer
    Return 1
  End Function

End Class
