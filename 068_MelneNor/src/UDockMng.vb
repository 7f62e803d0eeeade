''' <summary>
''' Switches off an UltraDockManager's STA thread warning by setting a non-public field through
''' reflection, then gives it the Office 2007 window style with the shared black color scheme.
''' </summary>
Public Class UDockMng
    Public Shared Sub SuspendSTAThreadWarning(dockManager As Infragistics.Win.UltraWinDock.UltraDockManager)
        dockManager.GetType().GetField("STAThreadWarningSuspended", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic).SetValue(dockManager, True)
        Infragistics.Win.Office2007ColorTable.ColorScheme = Infragistics.Win.Office2007ColorScheme.Black
        dockManager.WindowStyle = Infragistics.Win.UltraWinDock.WindowStyle.Office2007
    End Sub
End Class
