' Declares the designer half of a partial Windows Forms dialog class: the controls it holds and
' the private state the class's other code works with. Two grids, a tree, docking areas with
' dockable windows, a tooltip manager, a status strip and several buttons are declared WithEvents,
' so handlers in the class can bind to their events. The private fields hold datasets, tables, a
' view, a bitmap cache, a string list, a dropdown and tooltip info. None is initialized here, so
' each stays Nothing until other code assigns it.
Imports MelneNor
Imports JalleLia
Imports EvteVik
Imports Newtonsoft.Json
Imports Infragistics.Win.UltraWinToolTip
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinGrid
Imports GalsaRen
Imports Infragistics.Win.UltraWinTree
Imports PluginCtlPriteRenNumbers

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class dlgDataLake
  Inherits System.Windows.Forms.Form

  'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
  <System.Diagnostics.DebuggerNonUserCode()> _
  Protected Overrides Sub Dispose(ByVal disposing As Boolean)
    Try
      ' Releases the component container only on an explicit Dispose call, not from a finalizer,
      ' and only if the container was created.
      If disposing AndAlso components IsNot Nothing Then
        components.Dispose()
      End If
    Finally
      ' Runs in Finally, so the base form is still disposed if releasing the components throws.
      MyBase.Dispose(disposing)
    End Try
  End Sub

  'Wird vom Windows Form-Designer benötigt.
  Private components As System.ComponentModel.IContainer

  Friend WithEvents Button1 As System.Windows.Forms.Button
  Friend WithEvents OK_Button As System.Windows.Forms.Button
  Friend WithEvents Cancel_Button As System.Windows.Forms.Button
  Friend WithEvents Button2 As System.Windows.Forms.Button
  Friend WithEvents Button3 As System.Windows.Forms.Button
  Friend WithEvents UltraToolTipManager1 As Infragistics.Win.UltraWinToolTip.UltraToolTipManager
  Friend WithEvents UltraGrid1 As Infragistics.Win.UltraWinGrid.UltraGrid
  Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
  Friend WithEvents UltraTree1 As Infragistics.Win.UltraWinTree.UltraTree
  Friend WithEvents _dlgDataLakeAutoHideControl As Infragistics.Win.UltraWinDock.AutoHideControl
  Friend WithEvents UltraDockManager1 As Infragistics.Win.UltraWinDock.UltraDockManager
  Friend WithEvents _dlgDataLakeUnpinnedTabAreaBottom As Infragistics.Win.UltraWinDock.UnpinnedTabArea
  Friend WithEvents _dlgDataLakeUnpinnedTabAreaTop As Infragistics.Win.UltraWinDock.UnpinnedTabArea
  Friend WithEvents _dlgDataLakeUnpinnedTabAreaRight As Infragistics.Win.UltraWinDock.UnpinnedTabArea
  Friend WithEvents _dlgDataLakeUnpinnedTabAreaLeft As Infragistics.Win.UltraWinDock.UnpinnedTabArea
  Friend WithEvents WindowDockingArea1 As Infragistics.Win.UltraWinDock.WindowDockingArea
  Friend WithEvents DockableWindow1 As Infragistics.Win.UltraWinDock.DockableWindow
  Friend WithEvents UltraGrid2 As Infragistics.Win.UltraWinGrid.UltraGrid
  Friend WithEvents WindowDockingArea2 As Infragistics.Win.UltraWinDock.WindowDockingArea
  Friend WithEvents DockableWindow2 As Infragistics.Win.UltraWinDock.DockableWindow
  Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
  Friend WithEvents btn_Copy3 As System.Windows.Forms.Button
  Friend WithEvents btn_Copy2 As System.Windows.Forms.Button
  Friend WithEvents btn_Copy1 As System.Windows.Forms.Button

#Region "Property"
  Private _DsDataLakeUt As clsDsDataLakeUt
  ''' <summary>
  ''' Bitmaps are looked up by string key; Add throws on a duplicate key, and the indexer throws on
  ''' a missing key.
  ''' </summary>
  Private _dicBmp As Dictionary(Of String, Bitmap)
  Private _dtD As DataTable
  Private _dtM As DataTable
#End Region

#Region "Variablen"
#End Region

#Region "Dataset, DataTable, DataView"
  Private _DsPriteRenNumbers3 As clsDsPriteRenNumbers3
  ''' <summary>
  ''' Keeps each string at most once; Add returns False for a duplicate rather than throwing.
  ''' </summary>
  Private _HsUniqueID As HashSet(Of String)
  Private _Dv As DataView
  Private _dtOutlook As DataTable
  Private _dtOutlookStatus As DataTable
#End Region

#Region "Variable Mailversand"
  Private _lstEmail As List(Of String)
#End Region

#Region "Controls"
  ''' <summary>
  ''' Unlike the controls above, this is not WithEvents, so handlers for it must be attached with
  ''' AddHandler.
  ''' </summary>
  Private _UddOutlookStatus As UltraDropDown
#End Region

#Region "Variablen für Infotext"
  Private _Utti As UltraToolTipInfo
#End Region

End Class
