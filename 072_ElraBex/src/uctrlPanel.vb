' Panel that paints itself double-buffered to cut flicker on redraw.
Imports System.Windows.Forms
Public Class uctrlPanel
    Inherits Panel

    Public Sub New()
        SetStyle(ControlStyles.DoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint, True)
    End Sub
End Class
