Imports System.Runtime.InteropServices
Imports System.Drawing
Imports Microsoft.VisualBasic

''' <summary>
''' Wraps user32 calls that restore or raise another application's top-level window.
''' </summary>
Public Class clsWinApi

  Friend NotInheritable Class NativeMethods

    ''' <summary>
    ''' Two 32-bit fields in declaration order, matching the Win32 POINT layout; structures are
    ''' sequential by default.
    ''' </summary>
    Public Structure POINT

      Public X As Integer
      Public Y As Integer

      Public Sub New(ByVal X As Integer, ByVal Y As Integer)
        Me.X = X
        Me.Y = Y
      End Sub
    End Structure

    ''' <summary>
    ''' Marshaled as a Win32 RECT. The properties take no space; only the four private fields form
    ''' the native layout.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure RECT

      ''' <summary>
      ''' Converts edges, not sizes: Rectangle(10, 20, 100, 50) becomes Left 10, Top 20, Right 110,
      ''' Bottom 70.
      ''' </summary>
      Public Sub New(ByVal Rectangle As Rectangle)
        Me.New(Rectangle.Left, Rectangle.Top, Rectangle.Right, Rectangle.Bottom)
      End Sub


      Public Sub New(ByVal Left As Integer, ByVal Top As Integer, ByVal Right As Integer, ByVal Bottom As Integer)
        _Left = Left
        _Top = Top
        _Right = Right
        _Bottom = Bottom
      End Sub

      ''' <summary>
      ''' Declaration order sets the native layout, Left, Top, Right, Bottom. Reordering these
      ''' fields breaks the marshaling of WINDOWPLACEMENT.
      ''' </summary>
      Private _Left, _Top, _Right, _Bottom As Integer

      ''' <summary>
      ''' Setting X moves the rectangle and keeps its width, unlike Left, which moves only the left
      ''' edge. Example: Left 10, Right 110 with X set to 30 gives Right 130.
      ''' </summary>
      Public Property X() As Integer

        Get
          Return _Left
        End Get
        Set(ByVal value As Integer)

          _Right = _Right - _Left + value
          _Left = value
        End Set
      End Property

      ''' <summary>
      ''' Y keeps the height in the same way; Top moves only the top edge.
      ''' </summary>
      Public Property Y() As Integer
        Get
          Return _Top
        End Get
        Set(ByVal value As Integer)

          _Bottom = _Bottom - _Top + value
          _Top = value
        End Set
      End Property

      Public Property Left() As Integer
        Get
          Return _Left
        End Get
        Set(ByVal value As Integer)
          _Left = value
        End Set
      End Property

      Public Property Top() As Integer
        Get
          Return _Top
        End Get
        Set(ByVal value As Integer)
          _Top = value
        End Set
      End Property

      Public Property Right() As Integer
        Get
          Return _Right
        End Get
        Set(ByVal value As Integer)
          _Right = value
        End Set
      End Property

      Public Property Bottom() As Integer
        Get
          Return _Bottom
        End Get
        Set(ByVal value As Integer)
          _Bottom = value
        End Set
      End Property

      ''' <summary>
      ''' The Height and Width setters keep Top and Left fixed and move the far edge.
      ''' </summary>
      Public Property Height() As Integer
        Get
          Return _Bottom - _Top
        End Get
        Set(ByVal value As Integer)
          _Bottom = value + _Top
        End Set
      End Property

      Public Property Width() As Integer
        Get
          Return _Right - _Left
        End Get
        Set(ByVal value As Integer)
          _Right = value + _Left
        End Set
      End Property

      ''' <summary>
      ''' Moves the rectangle to the new top-left and keeps its size.
      ''' </summary>
      Public Property Location() As NativeMethods.POINT
        Get
          Return New NativeMethods.POINT(Left, Top)
        End Get
        Set(ByVal value As NativeMethods.POINT)
          _Right = _Right - _Left + value.X
          _Bottom = _Bottom - _Top + value.Y
          _Left = value.X
          _Top = value.Y
        End Set
      End Property

      Public Property Size() As Size
        Get
          Return New Size(Width, Height)
        End Get
        Set(ByVal value As Size)
          _Right = value.Width + _Left
          _Bottom = value.Height + _Top
        End Set
      End Property

      ''' <summary>
      ''' Width and Height turn the edges back into a size, so converting a Rectangle to RECT and
      ''' back gives the same Rectangle.
      ''' </summary>
      Public Shared Widening Operator CType(ByVal Rectangle As NativeMethods.RECT) As Rectangle
        Return New Rectangle(Rectangle.Left, Rectangle.Top, Rectangle.Width, Rectangle.Height)
      End Operator

      Public Shared Widening Operator CType(ByVal Rectangle As Rectangle) As NativeMethods.RECT
        Return New NativeMethods.RECT(Rectangle.Left, Rectangle.Top, Rectangle.Right, Rectangle.Bottom)
      End Operator

      Public Shared Operator =(ByVal Rectangle1 As NativeMethods.RECT, ByVal Rectangle2 As NativeMethods.RECT) As Boolean
        Return Rectangle1.Equals(Rectangle2)
      End Operator

      Public Shared Operator <>(ByVal Rectangle1 As NativeMethods.RECT, ByVal Rectangle2 As NativeMethods.RECT) As Boolean
        Return Not Rectangle1.Equals(Rectangle2)
      End Operator

      Public Overrides Function ToString() As String
        Return "{Left: " & _Left & "; " & "Top: " & _Top & "; Right: " & _Right & "; Bottom: " & _Bottom & "}"
      End Function

      Public Overloads Function Equals(ByVal Rectangle As NativeMethods.RECT) As Boolean
        Return Rectangle.Left = _Left AndAlso Rectangle.Top = _Top AndAlso Rectangle.Right = _Right AndAlso Rectangle.Bottom = _Bottom
      End Function

      ''' <summary>
      ''' A Rectangle counts as equal when its edges match; any other object gives False.
      ''' </summary>
      Public Overrides Function Equals(ByVal [Object] As Object) As Boolean

        If TypeOf [Object] Is NativeMethods.RECT Then
          Return Equals(CType([Object], NativeMethods.RECT))
        ElseIf TypeOf [Object] Is Rectangle Then
          Return Equals(New NativeMethods.RECT(DirectCast([Object], Rectangle)))
        End If

        Return False
      End Function

    End Structure

    ''' <summary>
    ''' Matches the Win32 WINDOWPLACEMENT layout. GetWindowPlacement expects length to be set to the
    ''' structure's size before the call.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential)>
    Public Structure WINDOWPLACEMENT
      Public length As Integer
      Public flags As Integer
      Public showCmd As NativeMethods.ShowWindowCommand
      Public minPosition As NativeMethods.POINT
      Public maxPosition As NativeMethods.POINT
      Public normalPosition As NativeMethods.RECT
    End Structure

    ''' <summary>
    ''' Values are the Win32 SW_ show commands. Maximize and ShowMaximized share 3 and compare
    ''' equal.
    ''' </summary>
    Public Enum ShowWindowCommand As Integer
      ''' <summary>
      ''' Hides the window and activates another window.
      ''' </summary>
      Hide = 0
      ''' <summary>
      ''' Activates and displays a window. If the window is minimized or 
      ''' maximized, the system restores it to its original size and position.
      ''' An application should specify this flag when displaying the window 
      ''' for the first time.
      ''' </summary>
      Normal = 1
      ''' <summary>
      ''' Activates the window and displays it as a minimized window.
      ''' </summary>
      ShowMinimized = 2
      ''' <summary>
      ''' Maximizes the specified window.
      ''' </summary>
      Maximize = 3
      ''' <summary>
      ''' Activates the window and displays it as a maximized window.
      ''' </summary>       
      ShowMaximized = 3
      ''' <summary>
      ''' Displays a window in its most recent size and position. This value 
      ''' is similar to the SW_NORMAL, except that the window is not 
      ''' activated.
      ''' </summary>
      ShowNoActivate = 4
      ''' <summary>
      ''' Activates the window and displays it in its current size and 
      ''' position. 
      ''' </summary>
      Show = 5
      ''' <summary>
      ''' Minimizes the specified window and activates the next top-level 
      ''' window in the Z order.
      ''' </summary>
      Minimize = 6
      ''' <summary>
      ''' Displays the window as a minimized window. This value is similar to
      ''' the SW_SHOWMINIMIZED, except the window is not activated.
      ''' </summary>
      ShowMinNoActive = 7
      ''' <summary>
      ''' Displays the window in its current size and position. This value is 
      ''' similar to the SW_SHOW, except that the window is not activated.
      ''' </summary>
      ShowNA = 8
      ''' <summary>
      ''' Activates and displays the window. If the window is minimized or 
      ''' maximized, the system restores it to its original size and position.
      ''' An application should specify this flag when restoring a minimized window.
      ''' </summary>
      Restore = 9
      ''' <summary>
      ''' Sets the show state based on the SW_* value specified in the 
      ''' STARTUPINFO structure passed to the CreateProcess function by the 
      ''' program that started the application.
      ''' </summary>
      ShowDefault = 10
      ''' <summary>
      ''' Windows 2000/XP: Minimizes a window, even if the thread that owns 
      ''' the window is not responding. This flag should only be used when 
      ''' minimizing windows from a different thread.
      ''' </summary>
      ForceMinimize = 11
    End Enum

    ''' <summary>
    ''' A class name of Nothing matches any class, so only the window title decides. IntPtr.Zero is
    ''' returned when no top-level window matches.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="FindWindow", CharSet:=CharSet.Auto, SetLastError:=True)>
    Friend Shared Function FindWindow(<MarshalAs(UnmanagedType.LPWStr)> ByVal lpClassName As String, <MarshalAs(UnmanagedType.LPWStr)> ByVal lpWindowName As String) As System.IntPtr
    End Function

    ''' <summary>
    ''' Nonzero means success. ByRef passes the structure by pointer so the system can fill it.
    ''' </summary>
    <DllImport("user32.dll", EntryPoint:="GetWindowPlacement")>
    Friend Shared Function GetWindowPlacement(ByVal hWnd As System.IntPtr, ByRef lpwndpl As NativeMethods.WINDOWPLACEMENT) As Integer
    End Function

    <DllImport("user32.dll", EntryPoint:="SetWindowPlacement")>
    Friend Shared Function SetWindowPlacement(ByVal hWnd As System.IntPtr, ByRef lpwndpl As NativeMethods.WINDOWPLACEMENT) As Integer
    End Function


    <DllImport("user32.dll", EntryPoint:="SetForegroundWindow")>
    Friend Shared Function SetForegroundWindow(ByVal hWnd As System.IntPtr) As Integer
    End Function
    <DllImport("user32.dll", EntryPoint:="BringWindowToTop", SetLastError:=True)>
    Friend Shared Function BringWindowToTop(ByVal hwnd As IntPtr) As Integer
    End Function

  End Class 'NativeMethods

  ''' <summary>
  ''' Restores a minimized window or raises any other. Returns True in every case, also when the
  ''' handle does not name a window.
  ''' </summary>
  Public Shared Function ActivateWindow(ByVal ihWnd As Integer) As Boolean
    ' handle is a String containing the handle
    Dim iReturn As Integer
    Dim pHandle As IntPtr = New System.IntPtr(ihWnd)
    Dim wp As NativeMethods.WINDOWPLACEMENT

    wp = New NativeMethods.WINDOWPLACEMENT()
    wp.length = Len(wp)
    iReturn = NativeMethods.GetWindowPlacement(pHandle, wp)
    If iReturn Then
      'if minimized, unminimize, else bring to Top
      If wp.showCmd = NativeMethods.ShowWindowCommand.ShowMinimized Then
        ' flags 0 with the normal show command restores the window to the normalPosition just
        ' read, so its normal bounds stay as they were.
        wp.flags = 0
        wp.showCmd = NativeMethods.ShowWindowCommand.Normal
        iReturn = NativeMethods.SetWindowPlacement(pHandle, wp)
      Else
        'Set the window to the foreground and give it focus.
        NativeMethods.SetForegroundWindow(pHandle)
        ' The results of SetForegroundWindow and BringWindowToTop are not checked. Windows can
        ' refuse a foreground change requested by a process that is not in the foreground.
        iReturn = NativeMethods.BringWindowToTop(pHandle)
      End If
      Return True
    Else
      Return True
    End If
  End Function

  ''' <summary>
  ''' Same steps as the handle overload, after a lookup by exact window title. If no window has that
  ''' title, the handle is zero, GetWindowPlacement fails, and True is still returned.
  ''' </summary>
  Public Shared Function ActivateWindow(ByVal lpWindowName As String) As Boolean
    Dim iReturn As Integer
    Dim pHandle As IntPtr
    Dim wp As NativeMethods.WINDOWPLACEMENT

    'Get the window handle of the program by its window title.
    pHandle = NativeMethods.FindWindow(Nothing, lpWindowName)

    wp = New NativeMethods.WINDOWPLACEMENT()
    wp.length = Len(wp)
    iReturn = NativeMethods.GetWindowPlacement(pHandle, wp)
    If iReturn Then
      'if minimized, unminimize, else bring to Top
      If wp.showCmd = NativeMethods.ShowWindowCommand.ShowMinimized Then
        wp.flags = 0
        wp.showCmd = NativeMethods.ShowWindowCommand.Normal
        iReturn = NativeMethods.SetWindowPlacement(pHandle, wp)
      Else
        'Set the window to the foreground and give it focus.
        NativeMethods.SetForegroundWindow(pHandle)
        iReturn = NativeMethods.BringWindowToTop(pHandle)
      End If
      Return True
    Else
      Return True
    End If
  End Function
End Class
