Imports System.Runtime.InteropServices

Friend NotInheritable Class SomeUtils

    ''' <summary>
    ''' GDI device-cap indices for logical pixels per inch along X and Y.
    ''' </summary>
    Private Const WU_LOGPIXELSX As Integer = 88
    Private Const WU_LOGPIXELSY As Integer = 90

    ' serve a stabilire il contesto
    <DllImport("user32.dll")>
    Private Shared Function GetDC(hWnd As System.IntPtr) As System.IntPtr
    End Function
    <DllImport("user32.dll")>
    Private Shared Function ReleaseDC(hWnd As System.IntPtr, hDC As System.IntPtr) As Boolean
    End Function
    <DllImport("gdi32.dll")>
    Private Shared Function GetDeviceCaps(hdc As System.IntPtr, devCap As Integer) As Integer
    End Function

    ' classe solo di metodi statici: quindi niente costruttore
    Private Sub New()
    End Sub

    ' singola conversione
    Public Shared Function ConvertTwipsToPixels(ByVal twips As Integer, ByVal direction As MeasureDirection) As Integer
        ' un pollice (twips) ha 1440 twips
        Return CInt(CDbl(twips) * GetPixperinch(direction) / 1440)
    End Function
    ' singola conversione
    Public Shared Function ConvertPixelsToTwips(ByVal pixels As Integer, ByVal direction As MeasureDirection) As Integer
        ' Inverse of the twips conversion: 100 px at 96 pixels per inch give 100*1440/96 = 1500
        ' twips.
        Return CInt(pixels * 1440.0 / GetPixperinch(direction))
    End Function

    ''' <summary>
    ''' Reads the screen device context on every call and releases it before returning, so nothing
    ''' is cached between calls.
    ''' </summary>
    Public Shared Function GetPixperinch(ByVal direction As MeasureDirection) As Integer
        Dim res As Integer
        'Crea contesto di riferimento
        Dim lngDC As IntPtr = GetDC(System.IntPtr.Zero)
        'Legge il numero di pixel per pollice
        If direction = MeasureDirection.Horizontal Then
            res = GetDeviceCaps(lngDC, WU_LOGPIXELSX)
        Else
            res = GetDeviceCaps(lngDC, WU_LOGPIXELSY)
        End If
        'Rilascia contesto di riferimento.
        ReleaseDC(System.IntPtr.Zero, lngDC)
        Return res
    End Function

End Class
