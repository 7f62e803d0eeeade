''' <summary>
''' Window helpers. They act through Windows Forms on this program's own windows; a window of
''' another program is left alone, and nothing here throws for a handle it does not know.
''' </summary>
Public Class WinApi

    Private Shared Function OwnForm(ByVal hWnd As IntPtr) As Form
        If hWnd = IntPtr.Zero Then Return Nothing
        Return Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.IsHandleCreated AndAlso f.Handle = hWnd)
    End Function

    Private Shared Function Activate(ByVal frm As Form) As Boolean
        If frm IsNot Nothing Then
            If frm.WindowState = FormWindowState.Minimized Then frm.WindowState = FormWindowState.Normal
            frm.Activate()
            frm.BringToFront()
        End If
        Return True
    End Function

    ''' <summary>
    ''' Restores a minimized window or raises any other. Returns True in every case, also when the
    ''' handle does not name one of this program's windows.
    ''' </summary>
    Public Shared Function ActivateWindow(ByVal hWnd As IntPtr) As Boolean
        Return Activate(OwnForm(hWnd))
    End Function

    Public Shared Function ActivateWindow(ByVal hWnd As Long) As Boolean
        Return ActivateWindow(New IntPtr(hWnd))
    End Function

    ''' <summary>
    ''' The same after a lookup by exact window title.
    ''' </summary>
    Public Shared Function ActivateWindow(ByVal windowName As String) As Boolean
        Return Activate(Application.OpenForms.Cast(Of Form)().FirstOrDefault(Function(f) f.Text = windowName))
    End Function

    ''' <summary>
    ''' Activates the main window when the process is this one.
    ''' </summary>
    Public Shared Function ActivateWindowProcesssId(ByVal processId As Integer) As Boolean
        If processId = Process.GetCurrentProcess().Id AndAlso Application.OpenForms.Count > 0 Then
            Return Activate(Application.OpenForms(0))
        End If
        Return True
    End Function

    ''' <summary>
    ''' Enables a window that was disabled while another program ran.
    ''' </summary>
    Public Shared Sub EnableWindow(ByVal hWnd As IntPtr)
        Dim ctl As Control = If(hWnd = IntPtr.Zero, Nothing, Control.FromHandle(hWnd))
        If ctl IsNot Nothing Then ctl.Enabled = True
    End Sub

    ''' <summary>
    ''' Types a command line into another program's window; there is no such window here.
    ''' </summary>
    Public Shared Sub PostMessage(ByVal hWnd As IntPtr, ByVal text As String, ByVal sleep As Integer, ByVal doEvents As Boolean)
    End Sub

    Public Shared Sub PostMessageEsc(ByVal hWnd As IntPtr, ByVal sleep As Integer, ByVal doEvents As Boolean)
    End Sub

    ''' <summary>
    ''' Shift, Control and Alt are read from the keyboard state; other keys give False.
    ''' </summary>
    Public Shared Function IsKeyDown(ByVal key As Keys) As Boolean
        Dim modifier As Keys = Keys.None
        Select Case key
            Case Keys.ShiftKey, Keys.LShiftKey, Keys.RShiftKey, Keys.Shift : modifier = Keys.Shift
            Case Keys.ControlKey, Keys.LControlKey, Keys.RControlKey, Keys.Control : modifier = Keys.Control
            Case Keys.Menu, Keys.LMenu, Keys.RMenu, Keys.Alt : modifier = Keys.Alt
        End Select
        Return modifier <> Keys.None AndAlso (Control.ModifierKeys And modifier) = modifier
    End Function

    ''' <summary>
    ''' The long form of a path: the full path, as there are no short names here.
    ''' </summary>
    Public Shared Function GetLongPath(ByVal path As String) As String
        If String.IsNullOrEmpty(path) Then Return path
        Try
            Return IO.Path.GetFullPath(path)
        Catch ex As Exception
            Return path
        End Try
    End Function

    ''' <summary>
    ''' True while a modal dialog of this program is open.
    ''' </summary>
    Public Shared Function PopupOpen(ByVal hWnd As IntPtr) As Boolean
        Return Application.OpenForms.Cast(Of Form)().Any(Function(f) f.Modal AndAlso f.Visible)
    End Function

    ''' <summary>
    ''' The shell's file properties dialog does not exist here; nothing is shown.
    ''' </summary>
    Public Shared Sub DisplayFileProperties(ByVal fileName As String, ByVal hWnd As IntPtr)
    End Sub

End Class
