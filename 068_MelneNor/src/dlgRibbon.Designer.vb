<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgRibbon
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim DockAreaPane8 As Infragistics.Win.UltraWinDock.DockAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.DockedBottom, New System.Guid("50629aca-07ff-4c4f-adc7-3fa40285ce81"))
        Dim DockableControlPane10 As Infragistics.Win.UltraWinDock.DockableControlPane = New Infragistics.Win.UltraWinDock.DockableControlPane(New System.Guid("90e02229-040e-43e1-a1f7-a9cbff3668a1"), New System.Guid("00000000-0000-0000-0000-000000000000"), -1, New System.Guid("50629aca-07ff-4c4f-adc7-3fa40285ce81"), -1)
        Dim DockAreaPane19 As Infragistics.Win.UltraWinDock.DockAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.DockedRight, New System.Guid("a8b974d9-8778-469e-962e-351b19797587"))
        Dim DockableControlPane20 As Infragistics.Win.UltraWinDock.DockableControlPane = New Infragistics.Win.UltraWinDock.DockableControlPane(New System.Guid("6e686bd1-bfb6-49c4-b903-0a5c670097ea"), New System.Guid("00000000-0000-0000-0000-000000000000"), -1, New System.Guid("a8b974d9-8778-469e-962e-351b19797587"), -1)
        Dim DockAreaPane1 As Infragistics.Win.UltraWinDock.DockAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.DockedLeft, New System.Guid("d41bee6e-8a8f-4115-8457-541b816f7994"))
        Dim DockableControlPane2 As Infragistics.Win.UltraWinDock.DockableControlPane = New Infragistics.Win.UltraWinDock.DockableControlPane(New System.Guid("5bf2ae84-14c3-48ec-b74d-33e80c496843"), New System.Guid("00000000-0000-0000-0000-000000000000"), -1, New System.Guid("d41bee6e-8a8f-4115-8457-541b816f7994"), -1)
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.UltraGrid2 = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.UltraToolbarsManager1 = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._dlgRibbon_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._dlgRibbon_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._dlgRibbon_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._dlgRibbon_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.UltraDockManager1 = New Infragistics.Win.UltraWinDock.UltraDockManager(Me.components)
        Me._dlgRibbonUnpinnedTabAreaLeft = New Infragistics.Win.UltraWinDock.UnpinnedTabArea
        Me._dlgRibbonUnpinnedTabAreaRight = New Infragistics.Win.UltraWinDock.UnpinnedTabArea
        Me._dlgRibbonUnpinnedTabAreaTop = New Infragistics.Win.UltraWinDock.UnpinnedTabArea
        Me._dlgRibbonUnpinnedTabAreaBottom = New Infragistics.Win.UltraWinDock.UnpinnedTabArea
        Me._dlgRibbonAutoHideControl = New Infragistics.Win.UltraWinDock.AutoHideControl
        Me.UltraGrid1 = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.WindowDockingArea1 = New Infragistics.Win.UltraWinDock.WindowDockingArea
        Me.DockableWindow1 = New Infragistics.Win.UltraWinDock.DockableWindow
        Me.WindowDockingArea2 = New Infragistics.Win.UltraWinDock.WindowDockingArea
        Me.DockableWindow2 = New Infragistics.Win.UltraWinDock.DockableWindow
        Me.UltraGrid3 = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.WindowDockingArea3 = New Infragistics.Win.UltraWinDock.WindowDockingArea
        Me.DockableWindow3 = New Infragistics.Win.UltraWinDock.DockableWindow
DirectCast(Me.UltraGrid2, System.ComponentModel.ISupportInitialize).BeginInit()
DirectCast(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).BeginInit()
DirectCast(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).BeginInit()
DirectCast(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
Me.WindowDockingArea1.SuspendLayout()
Me.DockableWindow1.SuspendLayout()
Me.WindowDockingArea2.SuspendLayout()
Me.DockableWindow2.SuspendLayout()
DirectCast(Me.UltraGrid3, System.ComponentModel.ISupportInitialize).BeginInit()
Me.WindowDockingArea3.SuspendLayout()
Me.DockableWindow3.SuspendLayout()
Me.SuspendLayout()
'
'TextBox1
'
Me.TextBox1.Location = New System.Drawing.Point(0, 18)
Me.TextBox1.Multiline = True
Me.TextBox1.Name = "TextBox1"
Me.TextBox1.ScrollBars = System.Windows.Forms.ScrollBars.Both
Me.TextBox1.Size = New System.Drawing.Size(918, 77)
Me.TextBox1.TabIndex = 11
Me.TextBox1.WordWrap = False
'
'UltraGrid2
'
Me.UltraGrid2.Location = New System.Drawing.Point(0, 18)
Me.UltraGrid2.Name = "UltraGrid2"
Me.UltraGrid2.Size = New System.Drawing.Size(266, 312)
Me.UltraGrid2.TabIndex = 10
Me.UltraGrid2.Text = "UltraGrid2"
'
'UltraToolbarsManager1
'
Me.UltraToolbarsManager1.DesignerFlags = 1
Me.UltraToolbarsManager1.DockWithinContainer = Me
Me.UltraToolbarsManager1.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
'
'_dlgRibbon_Toolbars_Dock_Area_Left
'
Me._dlgRibbon_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
Me._dlgRibbon_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control
Me._dlgRibbon_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
Me._dlgRibbon_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
Me._dlgRibbon_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
Me._dlgRibbon_Toolbars_Dock_Area_Left.Name = "_dlgRibbon_Toolbars_Dock_Area_Left"
Me._dlgRibbon_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 430)
Me._dlgRibbon_Toolbars_Dock_Area_Left.ToolbarsManager = Me.UltraToolbarsManager1
'
'_dlgRibbon_Toolbars_Dock_Area_Right
'
Me._dlgRibbon_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
Me._dlgRibbon_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control
Me._dlgRibbon_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
Me._dlgRibbon_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
Me._dlgRibbon_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(918, 0)
Me._dlgRibbon_Toolbars_Dock_Area_Right.Name = "_dlgRibbon_Toolbars_Dock_Area_Right"
Me._dlgRibbon_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 430)
Me._dlgRibbon_Toolbars_Dock_Area_Right.ToolbarsManager = Me.UltraToolbarsManager1
'
'_dlgRibbon_Toolbars_Dock_Area_Top
'
Me._dlgRibbon_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
Me._dlgRibbon_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control
Me._dlgRibbon_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
Me._dlgRibbon_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
Me._dlgRibbon_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
Me._dlgRibbon_Toolbars_Dock_Area_Top.Name = "_dlgRibbon_Toolbars_Dock_Area_Top"
Me._dlgRibbon_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(918, 0)
Me._dlgRibbon_Toolbars_Dock_Area_Top.ToolbarsManager = Me.UltraToolbarsManager1
'
'_dlgRibbon_Toolbars_Dock_Area_Bottom
'
Me._dlgRibbon_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
Me._dlgRibbon_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control
Me._dlgRibbon_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
Me._dlgRibbon_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
Me._dlgRibbon_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 430)
Me._dlgRibbon_Toolbars_Dock_Area_Bottom.Name = "_dlgRibbon_Toolbars_Dock_Area_Bottom"
Me._dlgRibbon_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(918, 0)
Me._dlgRibbon_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.UltraToolbarsManager1
'
'UltraDockManager1
'
Me.UltraDockManager1.CompressUnpinnedTabs = False
DockAreaPane8.DockedBefore = New System.Guid("a8b974d9-8778-469e-962e-351b19797587")
DockableControlPane10.Control = Me.TextBox1
DockableControlPane10.OriginalControlBounds = New System.Drawing.Rectangle(159, 299, 302, 82)
DockableControlPane10.Size = New System.Drawing.Size(100, 100)
DockableControlPane10.Text = "TextBox1"
DockAreaPane8.Panes.AddRange(New Infragistics.Win.UltraWinDock.DockablePaneBase() {DockableControlPane10})
DockAreaPane8.Size = New System.Drawing.Size(918, 95)
DockableControlPane20.Control = Me.UltraGrid2
DockableControlPane20.OriginalControlBounds = New System.Drawing.Rectangle(638, 33, 266, 188)
DockableControlPane20.Size = New System.Drawing.Size(100, 100)
DockableControlPane20.Text = "UltraGrid2"
DockAreaPane19.Panes.AddRange(New Infragistics.Win.UltraWinDock.DockablePaneBase() {DockableControlPane20})
DockAreaPane19.Size = New System.Drawing.Size(266, 330)
DockableControlPane2.Control = Me.UltraGrid3
DockableControlPane2.OriginalControlBounds = New System.Drawing.Rectangle(204, 50, 510, 330)
DockableControlPane2.Size = New System.Drawing.Size(100, 100)
DockableControlPane2.Text = "UltraGrid3"
DockAreaPane1.Panes.AddRange(New Infragistics.Win.UltraWinDock.DockablePaneBase() {DockableControlPane2})
DockAreaPane1.Size = New System.Drawing.Size(278, 330)
Me.UltraDockManager1.DockAreas.AddRange(New Infragistics.Win.UltraWinDock.DockAreaPane() {DockAreaPane8, DockAreaPane19, DockAreaPane1})
Me.UltraDockManager1.HostControl = Me
'
'_dlgRibbonUnpinnedTabAreaLeft
'
Me._dlgRibbonUnpinnedTabAreaLeft.Dock = System.Windows.Forms.DockStyle.Left
Me._dlgRibbonUnpinnedTabAreaLeft.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me._dlgRibbonUnpinnedTabAreaLeft.Location = New System.Drawing.Point(0, 0)
Me._dlgRibbonUnpinnedTabAreaLeft.Name = "_dlgRibbonUnpinnedTabAreaLeft"
Me._dlgRibbonUnpinnedTabAreaLeft.Owner = Me.UltraDockManager1
Me._dlgRibbonUnpinnedTabAreaLeft.RightToLeft = System.Windows.Forms.RightToLeft.No
Me._dlgRibbonUnpinnedTabAreaLeft.Size = New System.Drawing.Size(0, 430)
Me._dlgRibbonUnpinnedTabAreaLeft.TabIndex = 4
'
'_dlgRibbonUnpinnedTabAreaRight
'
Me._dlgRibbonUnpinnedTabAreaRight.Dock = System.Windows.Forms.DockStyle.Right
Me._dlgRibbonUnpinnedTabAreaRight.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me._dlgRibbonUnpinnedTabAreaRight.Location = New System.Drawing.Point(918, 0)
Me._dlgRibbonUnpinnedTabAreaRight.Name = "_dlgRibbonUnpinnedTabAreaRight"
Me._dlgRibbonUnpinnedTabAreaRight.Owner = Me.UltraDockManager1
Me._dlgRibbonUnpinnedTabAreaRight.RightToLeft = System.Windows.Forms.RightToLeft.No
Me._dlgRibbonUnpinnedTabAreaRight.Size = New System.Drawing.Size(0, 430)
Me._dlgRibbonUnpinnedTabAreaRight.TabIndex = 5
'
'_dlgRibbonUnpinnedTabAreaTop
'
Me._dlgRibbonUnpinnedTabAreaTop.Dock = System.Windows.Forms.DockStyle.Top
Me._dlgRibbonUnpinnedTabAreaTop.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me._dlgRibbonUnpinnedTabAreaTop.Location = New System.Drawing.Point(0, 0)
Me._dlgRibbonUnpinnedTabAreaTop.Name = "_dlgRibbonUnpinnedTabAreaTop"
Me._dlgRibbonUnpinnedTabAreaTop.Owner = Me.UltraDockManager1
Me._dlgRibbonUnpinnedTabAreaTop.RightToLeft = System.Windows.Forms.RightToLeft.No
Me._dlgRibbonUnpinnedTabAreaTop.Size = New System.Drawing.Size(918, 0)
Me._dlgRibbonUnpinnedTabAreaTop.TabIndex = 6
'
'_dlgRibbonUnpinnedTabAreaBottom
'
Me._dlgRibbonUnpinnedTabAreaBottom.Dock = System.Windows.Forms.DockStyle.Bottom
Me._dlgRibbonUnpinnedTabAreaBottom.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me._dlgRibbonUnpinnedTabAreaBottom.Location = New System.Drawing.Point(0, 430)
Me._dlgRibbonUnpinnedTabAreaBottom.Name = "_dlgRibbonUnpinnedTabAreaBottom"
Me._dlgRibbonUnpinnedTabAreaBottom.Owner = Me.UltraDockManager1
Me._dlgRibbonUnpinnedTabAreaBottom.RightToLeft = System.Windows.Forms.RightToLeft.No
Me._dlgRibbonUnpinnedTabAreaBottom.Size = New System.Drawing.Size(918, 0)
Me._dlgRibbonUnpinnedTabAreaBottom.TabIndex = 7
'
'_dlgRibbonAutoHideControl
'
Me._dlgRibbonAutoHideControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me._dlgRibbonAutoHideControl.Location = New System.Drawing.Point(0, 0)
Me._dlgRibbonAutoHideControl.Name = "_dlgRibbonAutoHideControl"
Me._dlgRibbonAutoHideControl.Owner = Me.UltraDockManager1
Me._dlgRibbonAutoHideControl.RightToLeft = System.Windows.Forms.RightToLeft.No
Me._dlgRibbonAutoHideControl.Size = New System.Drawing.Size(0, 0)
Me._dlgRibbonAutoHideControl.TabIndex = 8
'
'UltraGrid1
'
Me.UltraGrid1.Dock = System.Windows.Forms.DockStyle.Fill
Me.UltraGrid1.Location = New System.Drawing.Point(283, 0)
Me.UltraGrid1.Name = "UltraGrid1"
Me.UltraGrid1.Size = New System.Drawing.Size(364, 330)
Me.UltraGrid1.TabIndex = 9
Me.UltraGrid1.Text = "UltraGrid1"
'
'WindowDockingArea1
'
Me.WindowDockingArea1.Controls.Add(Me.DockableWindow1)
Me.WindowDockingArea1.Dock = System.Windows.Forms.DockStyle.Bottom
Me.WindowDockingArea1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.WindowDockingArea1.Location = New System.Drawing.Point(0, 330)
Me.WindowDockingArea1.Name = "WindowDockingArea1"
Me.WindowDockingArea1.Owner = Me.UltraDockManager1
Me.WindowDockingArea1.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.WindowDockingArea1.Size = New System.Drawing.Size(918, 100)
Me.WindowDockingArea1.TabIndex = 12
'
'DockableWindow1
'
Me.DockableWindow1.Controls.Add(Me.TextBox1)
Me.DockableWindow1.Location = New System.Drawing.Point(0, 5)
Me.DockableWindow1.Name = "DockableWindow1"
Me.DockableWindow1.Owner = Me.UltraDockManager1
Me.DockableWindow1.Size = New System.Drawing.Size(918, 95)
Me.DockableWindow1.TabIndex = 21
'
'WindowDockingArea2
'
Me.WindowDockingArea2.Controls.Add(Me.DockableWindow2)
Me.WindowDockingArea2.Dock = System.Windows.Forms.DockStyle.Right
Me.WindowDockingArea2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.WindowDockingArea2.Location = New System.Drawing.Point(647, 0)
Me.WindowDockingArea2.Name = "WindowDockingArea2"
Me.WindowDockingArea2.Owner = Me.UltraDockManager1
Me.WindowDockingArea2.RightToLeft = System.Windows.Forms.RightToLeft.No
Me.WindowDockingArea2.Size = New System.Drawing.Size(271, 330)
Me.WindowDockingArea2.TabIndex = 13
'
'DockableWindow2
'
Me.DockableWindow2.Controls.Add(Me.UltraGrid2)
Me.DockableWindow2.Location = New System.Drawing.Point(5, 0)
Me.DockableWindow2.Name = "DockableWindow2"
Me.DockableWindow2.Owner = Me.UltraDockManager1
Me.DockableWindow2.Size = New System.Drawing.Size(266, 330)
Me.DockableWindow2.TabIndex = 22
'
'UltraGrid3
'
Me.UltraGrid3.Location = New System.Drawing.Point(0, 18)
Me.UltraGrid3.Name = "UltraGrid3"
Me.UltraGrid3.Size = New System.Drawing.Size(278, 312)
Me.UltraGrid3.TabIndex = 19
Me.UltraGrid3.Text = "UltraGrid3"
'
'WindowDockingArea3
'
Me.WindowDockingArea3.Controls.Add(Me.DockableWindow3)
Me.WindowDockingArea3.Dock = System.Windows.Forms.DockStyle.Left
Me.WindowDockingArea3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
Me.WindowDockingArea3.Location = New System.Drawing.Point(0, 0)
Me.WindowDockingArea3.Name = "WindowDockingArea3"
Me.WindowDockingArea3.Owner = Me.UltraDockManager1
Me.WindowDockingArea3.Size = New System.Drawing.Size(283, 330)
Me.WindowDockingArea3.TabIndex = 20
'
'DockableWindow3
'
Me.DockableWindow3.Controls.Add(Me.UltraGrid3)
Me.DockableWindow3.Location = New System.Drawing.Point(0, 0)
Me.DockableWindow3.Name = "DockableWindow3"
Me.DockableWindow3.Owner = Me.UltraDockManager1
Me.DockableWindow3.Size = New System.Drawing.Size(278, 330)
Me.DockableWindow3.TabIndex = 23
'
'dlgRibbon
'
Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
Me.ClientSize = New System.Drawing.Size(918, 430)
Me.Controls.Add(Me._dlgRibbonAutoHideControl)
Me.Controls.Add(Me.UltraGrid1)
Me.Controls.Add(Me.WindowDockingArea3)
Me.Controls.Add(Me.WindowDockingArea2)
Me.Controls.Add(Me.WindowDockingArea1)
Me.Controls.Add(Me._dlgRibbonUnpinnedTabAreaBottom)
Me.Controls.Add(Me._dlgRibbonUnpinnedTabAreaTop)
Me.Controls.Add(Me._dlgRibbonUnpinnedTabAreaRight)
Me.Controls.Add(Me._dlgRibbonUnpinnedTabAreaLeft)
Me.Controls.Add(Me._dlgRibbon_Toolbars_Dock_Area_Left)
Me.Controls.Add(Me._dlgRibbon_Toolbars_Dock_Area_Right)
Me.Controls.Add(Me._dlgRibbon_Toolbars_Dock_Area_Bottom)
Me.Controls.Add(Me._dlgRibbon_Toolbars_Dock_Area_Top)
Me.Name = "dlgRibbon"
Me.Text = "dlgRibbon"
DirectCast(Me.UltraGrid2, System.ComponentModel.ISupportInitialize).EndInit()
DirectCast(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).EndInit()
DirectCast(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).EndInit()
DirectCast(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).EndInit()
Me.WindowDockingArea1.ResumeLayout(False)
Me.DockableWindow1.ResumeLayout(False)
Me.DockableWindow1.PerformLayout()
Me.WindowDockingArea2.ResumeLayout(False)
Me.DockableWindow2.ResumeLayout(False)
DirectCast(Me.UltraGrid3, System.ComponentModel.ISupportInitialize).EndInit()
Me.WindowDockingArea3.ResumeLayout(False)
Me.DockableWindow3.ResumeLayout(False)
Me.ResumeLayout(False)

End Sub
    Friend WithEvents UltraToolbarsManager1 As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents UltraGrid1 As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents _dlgRibbonAutoHideControl As Infragistics.Win.UltraWinDock.AutoHideControl
    Friend WithEvents UltraDockManager1 As Infragistics.Win.UltraWinDock.UltraDockManager
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents UltraGrid2 As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents WindowDockingArea2 As Infragistics.Win.UltraWinDock.WindowDockingArea
    Friend WithEvents DockableWindow2 As Infragistics.Win.UltraWinDock.DockableWindow
    Friend WithEvents WindowDockingArea1 As Infragistics.Win.UltraWinDock.WindowDockingArea
    Friend WithEvents DockableWindow1 As Infragistics.Win.UltraWinDock.DockableWindow
    Friend WithEvents _dlgRibbonUnpinnedTabAreaBottom As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _dlgRibbonUnpinnedTabAreaTop As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _dlgRibbonUnpinnedTabAreaRight As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _dlgRibbonUnpinnedTabAreaLeft As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _dlgRibbon_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _dlgRibbon_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _dlgRibbon_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _dlgRibbon_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents UltraGrid3 As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents WindowDockingArea3 As Infragistics.Win.UltraWinDock.WindowDockingArea
    Friend WithEvents DockableWindow3 As Infragistics.Win.UltraWinDock.DockableWindow
End Class
