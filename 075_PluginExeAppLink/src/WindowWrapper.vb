' Wraps a raw window handle as an IWin32Window so WinForms calls that take an owner window can use
' it.
Imports System.Windows.Forms

Public Class WindowWrapper
  Implements System.Windows.Forms.IWin32Window
  Public Sub New(ByVal handle As IntPtr)
    _hwnd = handle
  End Sub

  Public ReadOnly Property Handle() As IntPtr Implements System.Windows.Forms.IWin32Window.Handle
    Get
      Return _hwnd
    End Get
  End Property

  ''' <summary>
  ''' Set only by the constructor and returned unchecked.
  ''' </summary>
  Private _hwnd As IntPtr
End Class
