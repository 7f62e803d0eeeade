''' <summary>
''' Shared state of the control: whether SaveLayout also writes the toolbar and grid layouts.
''' </summary>
Public Class clsGlobal
    Public Shared LayoutSave As Boolean = True
End Class
