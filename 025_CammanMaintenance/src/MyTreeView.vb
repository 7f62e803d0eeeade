' A TreeView that swallows every left-button double-click message, returning a zero result without
' calling the base handler, so no default double-click processing runs.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.Windows.Forms

Public Class MyTreeView
  Inherits System.Windows.Forms.TreeView

#Region "DoubleClick mit Schutzschild"
  Const WM_LBUTTONDBLCLK As Integer = &H203

  Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
    If m.Msg = WM_LBUTTONDBLCLK Then
      m.Result = IntPtr.Zero
    Else
      MyBase.WndProc(m)
    End If
  End Sub
#End Region

End Class
