' Converts between twips and screen pixels along one axis, using the screen's logical pixels per
' inch, which are read again from the desktop device context on every call; 1440 twips make one
' inch.
Imports System.Windows.Forms

Public Class Measure

    Const WU_LOGPIXELSX = 88
    Const WU_LOGPIXELSY = 90

    Public Shared Function ConvertTwipsToPixels(ByVal twips As Integer, ByVal direction As MeasureDirection) As Integer
        Dim PixelsPerInch As Integer
        PixelsPerInch = GetPixPerInch(direction)
        ' Example at 96 pixels per inch: 720 twips give 720*96/1440 = 48 pixels; CInt rounds a
        ' half to the even integer.
        Return CInt((CDbl(twips) * PixelsPerInch) / 1440)
    End Function

    Public Shared Function ConvertPixelsToTwips(ByVal pixels As Integer, ByVal direction As MeasureDirection) As Integer
        Dim PixelsPerInch As Integer
        PixelsPerInch = GetPixPerInch(direction)
        Return CInt((pixels * 1440.0) / PixelsPerInch)
    End Function


    Private Shared Function GetPixPerInch(ByVal direction As MeasureDirection) As Integer
        Dim hDC As IntPtr
        hDC = MelneNorPInvoke.User32.GetDC(IntPtr.Zero)
        Dim iTemp As Integer
        If direction = MeasureDirection.wuHorizontal Then
            iTemp = MelneNorPInvoke.Gdi32.GetDeviceCaps(hDC, WU_LOGPIXELSX)
        Else
            iTemp = MelneNorPInvoke.Gdi32.GetDeviceCaps(hDC, WU_LOGPIXELSY)
        End If
        MelneNorPInvoke.User32.ReleaseDC(IntPtr.Zero, hDC)
        Return iTemp
    End Function
End Class
