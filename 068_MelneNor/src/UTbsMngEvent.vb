Imports Infragistics.Win.UltraWinToolbars

''' <summary>
''' Kept by a form for the lifetime of its toolbars manager, created once Init, Localize and the
''' restore point are done. After the user customized the toolbars, the manager is merged again, so
''' an MDI child's changes reach its parent's ribbon, as the ribbon customization dialogs do.
''' </summary>
Public Class UTbsMngEvent

    Private WithEvents _UTbsMng As UltraToolbarsManager

    Public Sub New(ByVal UTbsMng As UltraToolbarsManager)
        _UTbsMng = UTbsMng
    End Sub

    Private Sub _UTbsMng_AfterCustomizeDialogClosed(ByVal sender As Object, ByVal e As EventArgs) Handles _UTbsMng.AfterCustomizeDialogClosed
        _UTbsMng.RefreshMerge()
    End Sub

End Class
