' Stand-in for the maker's MelneNorPInvoke library (gdi32 wrappers): screen metrics from managed code.

Public NotInheritable Class Gdi32

  Public Const LOGPIXELSX As Integer = 88
  Public Const LOGPIXELSY As Integer = 90

  ''' <summary>Screen pixels per inch for LOGPIXELSX/LOGPIXELSY (96 when no display answers), else 0.</summary>
  Public Shared Function GetDeviceCaps(ByVal hdc As IntPtr, ByVal nIndex As Integer) As Integer
    If nIndex <> LOGPIXELSX AndAlso nIndex <> LOGPIXELSY Then Return 0
    Try
      Using g As Graphics = Graphics.FromHwnd(IntPtr.Zero)
        Return CInt(If(nIndex = LOGPIXELSX, g.DpiX, g.DpiY))
      End Using
    Catch ex As Exception
      Return 96
    End Try
  End Function

End Class
