''' <summary>
''' The drawing surface of the viewer: a panel painted double-buffered and anew on every resize, so
''' the image does not flicker while it is zoomed or moved.
''' </summary>
Public Class ctlPanel
    Inherits Panel

    Public Sub New()
        SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.ResizeRedraw, True)
    End Sub
End Class
