Imports System.ComponentModel
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinDock
Imports Infragistics.Win.UltraWinGrid.ExcelExport
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTree

Partial Public Class PluginCtlDataSets
  Inherits System.Windows.Forms.UserControl

#Region " Component Designer generated code "

  ' NOTE: The following procedure is required by the Component Designer
  ' It can be modified using the Component Designer.  
  ' Do not modify it using the code editor.
  <System.Diagnostics.DebuggerStepThrough()> _
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container
    Dim DockAreaPane1 As Infragistics.Win.UltraWinDock.DockAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.DockedLeft, New System.Guid("d88ebfe5-da4a-4652-b75b-a0abc64a1a5d"))
    Dim DockableControlPane1 As Infragistics.Win.UltraWinDock.DockableControlPane = New Infragistics.Win.UltraWinDock.DockableControlPane(New System.Guid("7923abff-1da6-46db-82a7-b01a890601fa"), New System.Guid("00000000-0000-0000-0000-000000000000"), -1, New System.Guid("d88ebfe5-da4a-4652-b75b-a0abc64a1a5d"), -1)
    Dim DockAreaPane2 As Infragistics.Win.UltraWinDock.DockAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.DockedLeft, New System.Guid("77199425-60fa-46ab-8365-2f9cd4e2ec63"))
    Dim DockableControlPane2 As Infragistics.Win.UltraWinDock.DockableControlPane = New Infragistics.Win.UltraWinDock.DockableControlPane(New System.Guid("6bcd1a91-891a-4c16-88b4-2fdff02a94d8"), New System.Guid("00000000-0000-0000-0000-000000000000"), -1, New System.Guid("77199425-60fa-46ab-8365-2f9cd4e2ec63"), -1)
    Me.UltraGrid1 = New Infragistics.Win.UltraWinGrid.UltraGrid
    Me.UltraGrid2 = New Infragistics.Win.UltraWinGrid.UltraGrid
    Me.UltraToolbarsManager1 = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Me.UltraDockManager1 = New Infragistics.Win.UltraWinDock.UltraDockManager(Me.components)
    Me._PluginCtlDataSetsAutoHideControl = New Infragistics.Win.UltraWinDock.AutoHideControl
    Me._PluginCtlDataSetsUnpinnedTabAreaRight = New Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Me._PluginCtlDataSetsUnpinnedTabAreaBottom = New Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Me._PluginCtlDataSetsUnpinnedTabAreaTop = New Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Me._PluginCtlDataSetsUnpinnedTabAreaLeft = New Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Me.WindowDockingArea1 = New Infragistics.Win.UltraWinDock.WindowDockingArea
    Me.DockableWindow1 = New Infragistics.Win.UltraWinDock.DockableWindow
    Me.WindowDockingArea2 = New Infragistics.Win.UltraWinDock.WindowDockingArea
    Me.DockableWindow2 = New Infragistics.Win.UltraWinDock.DockableWindow
    Me.UltraGridExcelExporter1 = New Infragistics.Win.UltraWinGrid.ExcelExport.UltraGridExcelExporter(Me.components)
    CType(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.UltraGrid2, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.WindowDockingArea1.SuspendLayout()
    Me.DockableWindow1.SuspendLayout()
    Me.WindowDockingArea2.SuspendLayout()
    Me.DockableWindow2.SuspendLayout()
    Me.SuspendLayout()
    '
    'UltraGrid1
    '
    Me.UltraGrid1.Location = New System.Drawing.Point(0, 18)
    Me.UltraGrid1.Name = "UltraGrid1"
    Me.UltraGrid1.Size = New System.Drawing.Size(262, 282)
    Me.UltraGrid1.TabIndex = 14
    Me.UltraGrid1.Text = "UltraGrid1"
    '
    'UltraGrid2
    '
    Me.UltraGrid2.Location = New System.Drawing.Point(0, 18)
    Me.UltraGrid2.Name = "UltraGrid2"
    Me.UltraGrid2.Size = New System.Drawing.Size(204, 282)
    Me.UltraGrid2.TabIndex = 15
    Me.UltraGrid2.Text = "UltraGrid2"
    '
    'UltraToolbarsManager1
    '
    Me.UltraToolbarsManager1.DesignerFlags = 1
    Me.UltraToolbarsManager1.DockWithinContainer = Me
    '
    '_PluginCtlDataSets_Toolbars_Dock_Area_Left
    '
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Left.Name = "_PluginCtlDataSets_Toolbars_Dock_Area_Left"
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 300)
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Left.ToolbarsManager = Me.UltraToolbarsManager1
    '
    '_PluginCtlDataSets_Toolbars_Dock_Area_Right
    '
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(471, 0)
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Right.Name = "_PluginCtlDataSets_Toolbars_Dock_Area_Right"
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 300)
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Right.ToolbarsManager = Me.UltraToolbarsManager1
    '
    '_PluginCtlDataSets_Toolbars_Dock_Area_Top
    '
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Top.Name = "_PluginCtlDataSets_Toolbars_Dock_Area_Top"
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(471, 0)
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Top.ToolbarsManager = Me.UltraToolbarsManager1
    '
    '_PluginCtlDataSets_Toolbars_Dock_Area_Bottom
    '
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 300)
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Bottom.Name = "_PluginCtlDataSets_Toolbars_Dock_Area_Bottom"
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(471, 0)
    Me._PluginCtlDataSets_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.UltraToolbarsManager1
    '
    'UltraDockManager1
    '
    Me.UltraDockManager1.CompressUnpinnedTabs = False
    DockAreaPane1.DockedBefore = New System.Guid("77199425-60fa-46ab-8365-2f9cd4e2ec63")
    DockableControlPane1.Control = Me.UltraGrid1
    DockableControlPane1.OriginalControlBounds = New System.Drawing.Rectangle(77, 68, 143, 163)
    DockableControlPane1.Size = New System.Drawing.Size(100, 100)
    DockableControlPane1.Text = "UltraGrid1"
    DockAreaPane1.Panes.AddRange(New Infragistics.Win.UltraWinDock.DockablePaneBase() {DockableControlPane1})
    DockAreaPane1.Size = New System.Drawing.Size(262, 300)
    DockableControlPane2.Control = Me.UltraGrid2
    DockableControlPane2.OriginalControlBounds = New System.Drawing.Rectangle(267, 74, 161, 156)
    DockableControlPane2.Size = New System.Drawing.Size(100, 100)
    DockableControlPane2.Text = "UltraGrid2"
    DockAreaPane2.Panes.AddRange(New Infragistics.Win.UltraWinDock.DockablePaneBase() {DockableControlPane2})
    DockAreaPane2.Size = New System.Drawing.Size(204, 300)
    DockAreaPane2.UnfilledSize = New System.Drawing.Size(100, 300)
    Me.UltraDockManager1.DockAreas.AddRange(New Infragistics.Win.UltraWinDock.DockAreaPane() {DockAreaPane1, DockAreaPane2})
    Me.UltraDockManager1.HostControl = Me
    Me.UltraDockManager1.LayoutStyle = Infragistics.Win.UltraWinDock.DockAreaLayoutStyle.FillContainer
    '
    '_PluginCtlDataSetsAutoHideControl
    '
    Me._PluginCtlDataSetsAutoHideControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me._PluginCtlDataSetsAutoHideControl.Location = New System.Drawing.Point(0, 0)
    Me._PluginCtlDataSetsAutoHideControl.Name = "_PluginCtlDataSetsAutoHideControl"
    Me._PluginCtlDataSetsAutoHideControl.Owner = Me.UltraDockManager1
    Me._PluginCtlDataSetsAutoHideControl.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me._PluginCtlDataSetsAutoHideControl.Size = New System.Drawing.Size(0, 0)
    Me._PluginCtlDataSetsAutoHideControl.TabIndex = 9
    '
    '_PluginCtlDataSetsUnpinnedTabAreaRight
    '
    Me._PluginCtlDataSetsUnpinnedTabAreaRight.Dock = System.Windows.Forms.DockStyle.Right
    Me._PluginCtlDataSetsUnpinnedTabAreaRight.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me._PluginCtlDataSetsUnpinnedTabAreaRight.Location = New System.Drawing.Point(471, 0)
    Me._PluginCtlDataSetsUnpinnedTabAreaRight.Name = "_PluginCtlDataSetsUnpinnedTabAreaRight"
    Me._PluginCtlDataSetsUnpinnedTabAreaRight.Owner = Me.UltraDockManager1
    Me._PluginCtlDataSetsUnpinnedTabAreaRight.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me._PluginCtlDataSetsUnpinnedTabAreaRight.Size = New System.Drawing.Size(0, 300)
    Me._PluginCtlDataSetsUnpinnedTabAreaRight.TabIndex = 6
    '
    '_PluginCtlDataSetsUnpinnedTabAreaBottom
    '
    Me._PluginCtlDataSetsUnpinnedTabAreaBottom.Dock = System.Windows.Forms.DockStyle.Bottom
    Me._PluginCtlDataSetsUnpinnedTabAreaBottom.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me._PluginCtlDataSetsUnpinnedTabAreaBottom.Location = New System.Drawing.Point(0, 300)
    Me._PluginCtlDataSetsUnpinnedTabAreaBottom.Name = "_PluginCtlDataSetsUnpinnedTabAreaBottom"
    Me._PluginCtlDataSetsUnpinnedTabAreaBottom.Owner = Me.UltraDockManager1
    Me._PluginCtlDataSetsUnpinnedTabAreaBottom.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me._PluginCtlDataSetsUnpinnedTabAreaBottom.Size = New System.Drawing.Size(471, 0)
    Me._PluginCtlDataSetsUnpinnedTabAreaBottom.TabIndex = 8
    '
    '_PluginCtlDataSetsUnpinnedTabAreaTop
    '
    Me._PluginCtlDataSetsUnpinnedTabAreaTop.Dock = System.Windows.Forms.DockStyle.Top
    Me._PluginCtlDataSetsUnpinnedTabAreaTop.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me._PluginCtlDataSetsUnpinnedTabAreaTop.Location = New System.Drawing.Point(0, 0)
    Me._PluginCtlDataSetsUnpinnedTabAreaTop.Name = "_PluginCtlDataSetsUnpinnedTabAreaTop"
    Me._PluginCtlDataSetsUnpinnedTabAreaTop.Owner = Me.UltraDockManager1
    Me._PluginCtlDataSetsUnpinnedTabAreaTop.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me._PluginCtlDataSetsUnpinnedTabAreaTop.Size = New System.Drawing.Size(471, 0)
    Me._PluginCtlDataSetsUnpinnedTabAreaTop.TabIndex = 7
    '
    '_PluginCtlDataSetsUnpinnedTabAreaLeft
    '
    Me._PluginCtlDataSetsUnpinnedTabAreaLeft.Dock = System.Windows.Forms.DockStyle.Left
    Me._PluginCtlDataSetsUnpinnedTabAreaLeft.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me._PluginCtlDataSetsUnpinnedTabAreaLeft.Location = New System.Drawing.Point(0, 0)
    Me._PluginCtlDataSetsUnpinnedTabAreaLeft.Name = "_PluginCtlDataSetsUnpinnedTabAreaLeft"
    Me._PluginCtlDataSetsUnpinnedTabAreaLeft.Owner = Me.UltraDockManager1
    Me._PluginCtlDataSetsUnpinnedTabAreaLeft.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me._PluginCtlDataSetsUnpinnedTabAreaLeft.Size = New System.Drawing.Size(0, 300)
    Me._PluginCtlDataSetsUnpinnedTabAreaLeft.TabIndex = 5
    '
    'WindowDockingArea1
    '
    Me.WindowDockingArea1.Controls.Add(Me.DockableWindow1)
    Me.WindowDockingArea1.Dock = System.Windows.Forms.DockStyle.Left
    Me.WindowDockingArea1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.WindowDockingArea1.Location = New System.Drawing.Point(0, 0)
    Me.WindowDockingArea1.Name = "WindowDockingArea1"
    Me.WindowDockingArea1.Owner = Me.UltraDockManager1
    Me.WindowDockingArea1.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.WindowDockingArea1.Size = New System.Drawing.Size(267, 300)
    Me.WindowDockingArea1.TabIndex = 16
    '
    'DockableWindow1
    '
    Me.DockableWindow1.Controls.Add(Me.UltraGrid1)
    Me.DockableWindow1.Location = New System.Drawing.Point(0, 0)
    Me.DockableWindow1.Name = "DockableWindow1"
    Me.DockableWindow1.Owner = Me.UltraDockManager1
    Me.DockableWindow1.Size = New System.Drawing.Size(262, 300)
    Me.DockableWindow1.TabIndex = 22
    '
    'WindowDockingArea2
    '
    Me.WindowDockingArea2.Controls.Add(Me.DockableWindow2)
    Me.WindowDockingArea2.Dock = System.Windows.Forms.DockStyle.Fill
    Me.WindowDockingArea2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me.WindowDockingArea2.Location = New System.Drawing.Point(267, 0)
    Me.WindowDockingArea2.Name = "WindowDockingArea2"
    Me.WindowDockingArea2.Owner = Me.UltraDockManager1
    Me.WindowDockingArea2.RightToLeft = System.Windows.Forms.RightToLeft.No
    Me.WindowDockingArea2.Size = New System.Drawing.Size(204, 300)
    Me.WindowDockingArea2.TabIndex = 17
    '
    'DockableWindow2
    '
    Me.DockableWindow2.Controls.Add(Me.UltraGrid2)
    Me.DockableWindow2.Location = New System.Drawing.Point(0, 0)
    Me.DockableWindow2.Name = "DockableWindow2"
    Me.DockableWindow2.Owner = Me.UltraDockManager1
    Me.DockableWindow2.Size = New System.Drawing.Size(204, 300)
    Me.DockableWindow2.TabIndex = 23
    '
    'PluginCtlDataSets
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.Controls.Add(Me._PluginCtlDataSetsAutoHideControl)
    Me.Controls.Add(Me.WindowDockingArea2)
    Me.Controls.Add(Me.WindowDockingArea1)
    Me.Controls.Add(Me._PluginCtlDataSetsUnpinnedTabAreaBottom)
    Me.Controls.Add(Me._PluginCtlDataSetsUnpinnedTabAreaTop)
    Me.Controls.Add(Me._PluginCtlDataSetsUnpinnedTabAreaRight)
    Me.Controls.Add(Me._PluginCtlDataSetsUnpinnedTabAreaLeft)
    Me.Controls.Add(Me._PluginCtlDataSets_Toolbars_Dock_Area_Left)
    Me.Controls.Add(Me._PluginCtlDataSets_Toolbars_Dock_Area_Right)
    Me.Controls.Add(Me._PluginCtlDataSets_Toolbars_Dock_Area_Bottom)
    Me.Controls.Add(Me._PluginCtlDataSets_Toolbars_Dock_Area_Top)
    Me.Name = "PluginCtlDataSets"
    Me.Size = New System.Drawing.Size(471, 300)
    CType(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.UltraGrid2, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.WindowDockingArea1.ResumeLayout(False)
    Me.DockableWindow1.ResumeLayout(False)
    Me.WindowDockingArea2.ResumeLayout(False)
    Me.DockableWindow2.ResumeLayout(False)
    Me.ResumeLayout(False)

  End Sub

  Friend WithEvents UltraToolbarsManager1 As UltraWinToolbars.UltraToolbarsManager
  Friend WithEvents _PluginCtlDataSets_Toolbars_Dock_Area_Left As UltraWinToolbars.UltraToolbarsDockArea
  Friend WithEvents _PluginCtlDataSets_Toolbars_Dock_Area_Right As UltraWinToolbars.UltraToolbarsDockArea
  Friend WithEvents _PluginCtlDataSets_Toolbars_Dock_Area_Bottom As UltraWinToolbars.UltraToolbarsDockArea
  Friend WithEvents _PluginCtlDataSets_Toolbars_Dock_Area_Top As UltraWinToolbars.UltraToolbarsDockArea
  Friend WithEvents _PluginCtlDataSetsAutoHideControl As UltraWinDock.AutoHideControl
  Friend WithEvents UltraDockManager1 As Infragistics.Win.UltraWinDock.UltraDockManager
  Friend WithEvents _PluginCtlDataSetsUnpinnedTabAreaBottom As UltraWinDock.UnpinnedTabArea
  Friend WithEvents _PluginCtlDataSetsUnpinnedTabAreaTop As UltraWinDock.UnpinnedTabArea
  Friend WithEvents _PluginCtlDataSetsUnpinnedTabAreaRight As UltraWinDock.UnpinnedTabArea
#End Region

End Class
