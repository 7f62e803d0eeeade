' Stand-in for SystemWindow of the Managed Windows API library (ManagedWinapi.Windows), a window of any program reached
' by its handle through user32, which does not exist here: it reaches only this program's own forms (by their handle);
' any other handle is a window that is not there (no title, no children) and is left as it is.
Namespace ManagedWinapi.Windows

  Public Class SystemWindow
    Private ReadOnly _Form As Form

    Public Sub New(HWnd As IntPtr)
      _Form = TryCast(Control.FromHandle(HWnd), Form)
    End Sub

    Private Sub New(frm As Form)
      _Form = frm
    End Sub

    Public ReadOnly Property Title As String
      Get
        Return If(_Form?.Text, "")
      End Get
    End Property

    Public ReadOnly Property ClassName As String
      Get
        Return If(_Form Is Nothing, "", _Form.GetType.Name)
      End Get
    End Property

    Public ReadOnly Property Visible As Boolean
      Get
        Return _Form IsNot Nothing AndAlso _Form.Visible
      End Get
    End Property

    Public ReadOnly Property WindowState As FormWindowState
      Get
        Return If(_Form Is Nothing, FormWindowState.Normal, _Form.WindowState)
      End Get
    End Property

    ''' <summary>The MDI children of the form.</summary>
    Public ReadOnly Property AllChildWindows As SystemWindow()
      Get
        If _Form Is Nothing Then Return {}
        Return _Form.MdiChildren.Select(Function(f) New SystemWindow(f)).ToArray
      End Get
    End Property

    Public Sub Restore()
      If _Form IsNot Nothing Then _Form.WindowState = FormWindowState.Normal
    End Sub

    Public Sub Activate()
      _Form?.Activate()
    End Sub

    ''' <summary>Brings the window to the front.</summary>
    Public Sub ForegroundWindow()
      _Form?.Activate()
    End Sub
  End Class

End Namespace
