''' <summary>
''' Wraps a raw window handle as an IWin32Window, fixed at construction, so WinForms dialogs can
''' take it as their owner.
''' </summary>
Public Class WindowWrapper
    Implements System.Windows.Forms.IWin32Window

    Private _hwnd As IntPtr

    Public ReadOnly Property Handle() As IntPtr Implements System.Windows.Forms.IWin32Window.Handle
        Get
            Return _hwnd
        End Get
    End Property

    Public Sub New(ByVal handle As IntPtr)
        _hwnd = handle
    End Sub

End Class
