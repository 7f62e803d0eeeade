<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgPdfExtractionSettings
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DockAreaPane2 As Infragistics.Win.UltraWinDock.DockAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.DockedRight, New System.Guid("a2c05c17-3f39-4da6-a73e-60af9d9c23b7"))
        Dim DockableControlPane1 As Infragistics.Win.UltraWinDock.DockableControlPane = New Infragistics.Win.UltraWinDock.DockableControlPane(New System.Guid("f0038d92-7414-45c9-ab57-0074a86c1fe9"), New System.Guid("00000000-0000-0000-0000-000000000000"), -1, New System.Guid("a2c05c17-3f39-4da6-a73e-60af9d9c23b7"), -1)
        Dim DockableControlPane2 As Infragistics.Win.UltraWinDock.DockableControlPane = New Infragistics.Win.UltraWinDock.DockableControlPane(New System.Guid("440bdf7e-5ad5-448c-801b-c0d6901d959c"), New System.Guid("00000000-0000-0000-0000-000000000000"), -1, New System.Guid("a2c05c17-3f39-4da6-a73e-60af9d9c23b7"), -1)
        Dim DockableControlPane3 As Infragistics.Win.UltraWinDock.DockableControlPane = New Infragistics.Win.UltraWinDock.DockableControlPane(New System.Guid("f4bf8302-a3a3-4840-b8b5-b4bcfef56e63"), New System.Guid("00000000-0000-0000-0000-000000000000"), -1, New System.Guid("a2c05c17-3f39-4da6-a73e-60af9d9c23b7"), -1)
        Me.UctrlPanel1 = New Global.ElraBex.uctrlPanel()
        Me.UltraGrid2 = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.UltraDockManager1 = New Infragistics.Win.UltraWinDock.UltraDockManager(Me.components)
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaLeft = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaRight = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaTop = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaBottom = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._dlgPdfExtractionSettingsAutoHideControl = New Infragistics.Win.UltraWinDock.AutoHideControl()
        Me.UltraToolbarsManager1 = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.UltraGrid1 = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.WindowDockingArea1 = New Infragistics.Win.UltraWinDock.WindowDockingArea()
        Me.DockableWindow1 = New Infragistics.Win.UltraWinDock.DockableWindow()
        Me.DockableWindow2 = New Infragistics.Win.UltraWinDock.DockableWindow()
        Me.UltraGrid3 = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.DockableWindow3 = New Infragistics.Win.UltraWinDock.DockableWindow()
        CType(Me.UltraGrid2, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.WindowDockingArea1.SuspendLayout()
        Me.DockableWindow1.SuspendLayout()
        Me.DockableWindow2.SuspendLayout()
        CType(Me.UltraGrid3, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DockableWindow3.SuspendLayout()
        Me.SuspendLayout()
        '
        'UctrlPanel1
        '
        Me.UctrlPanel1.Location = New System.Drawing.Point(0, 18)
        Me.UctrlPanel1.Name = "UctrlPanel1"
        Me.UctrlPanel1.Size = New System.Drawing.Size(397, 410)
        Me.UctrlPanel1.TabIndex = 15
        '
        'UltraGrid2
        '
        Me.UltraGrid2.Location = New System.Drawing.Point(0, 18)
        Me.UltraGrid2.Name = "UltraGrid2"
        Me.UltraGrid2.Size = New System.Drawing.Size(397, 410)
        Me.UltraGrid2.TabIndex = 21
        Me.UltraGrid2.Text = "UltraGrid2"
        '
        'UltraDockManager1
        '
        Me.UltraDockManager1.CompressUnpinnedTabs = False
        DockAreaPane2.ChildPaneStyle = Infragistics.Win.UltraWinDock.ChildPaneStyle.TabGroup
        DockableControlPane1.Control = Me.UctrlPanel1
        DockableControlPane1.OriginalControlBounds = New System.Drawing.Rectangle(538, 193, 200, 100)
        DockableControlPane1.Size = New System.Drawing.Size(100, 100)
        DockableControlPane1.Text = "UctrlPanel1"
        DockableControlPane2.Control = Me.UltraGrid2
        DockableControlPane2.OriginalControlBounds = New System.Drawing.Rectangle(206, 31, 386, 335)
        DockableControlPane2.Size = New System.Drawing.Size(100, 100)
        DockableControlPane2.Text = "UltraGrid2"
        DockableControlPane3.Control = Me.UltraGrid3
        DockableControlPane3.OriginalControlBounds = New System.Drawing.Rectangle(202, 20, 397, 410)
        DockableControlPane3.Size = New System.Drawing.Size(100, 100)
        DockableControlPane3.Text = "UltraGrid3"
        DockAreaPane2.Panes.AddRange(New Infragistics.Win.UltraWinDock.DockablePaneBase() {DockableControlPane1, DockableControlPane2, DockableControlPane3})
        DockAreaPane2.Size = New System.Drawing.Size(397, 450)
        Me.UltraDockManager1.DockAreas.AddRange(New Infragistics.Win.UltraWinDock.DockAreaPane() {DockAreaPane2})
        Me.UltraDockManager1.HostControl = Me
        '
        '_dlgPdfExtractionSettingsUnpinnedTabAreaLeft
        '
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaLeft.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaLeft.Location = New System.Drawing.Point(0, 0)
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaLeft.Name = "_dlgPdfExtractionSettingsUnpinnedTabAreaLeft"
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaLeft.Owner = Me.UltraDockManager1
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaLeft.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaLeft.Size = New System.Drawing.Size(0, 450)
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaLeft.TabIndex = 0
        '
        '_dlgPdfExtractionSettingsUnpinnedTabAreaRight
        '
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaRight.Dock = System.Windows.Forms.DockStyle.Right
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaRight.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaRight.Location = New System.Drawing.Point(800, 0)
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaRight.Name = "_dlgPdfExtractionSettingsUnpinnedTabAreaRight"
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaRight.Owner = Me.UltraDockManager1
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaRight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaRight.Size = New System.Drawing.Size(0, 450)
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaRight.TabIndex = 1
        '
        '_dlgPdfExtractionSettingsUnpinnedTabAreaTop
        '
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaTop.Dock = System.Windows.Forms.DockStyle.Top
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaTop.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaTop.Location = New System.Drawing.Point(0, 0)
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaTop.Name = "_dlgPdfExtractionSettingsUnpinnedTabAreaTop"
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaTop.Owner = Me.UltraDockManager1
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaTop.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaTop.Size = New System.Drawing.Size(800, 0)
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaTop.TabIndex = 2
        '
        '_dlgPdfExtractionSettingsUnpinnedTabAreaBottom
        '
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaBottom.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaBottom.Location = New System.Drawing.Point(0, 450)
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaBottom.Name = "_dlgPdfExtractionSettingsUnpinnedTabAreaBottom"
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaBottom.Owner = Me.UltraDockManager1
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaBottom.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaBottom.Size = New System.Drawing.Size(800, 0)
        Me._dlgPdfExtractionSettingsUnpinnedTabAreaBottom.TabIndex = 3
        '
        '_dlgPdfExtractionSettingsAutoHideControl
        '
        Me._dlgPdfExtractionSettingsAutoHideControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._dlgPdfExtractionSettingsAutoHideControl.Location = New System.Drawing.Point(0, 0)
        Me._dlgPdfExtractionSettingsAutoHideControl.Name = "_dlgPdfExtractionSettingsAutoHideControl"
        Me._dlgPdfExtractionSettingsAutoHideControl.Owner = Me.UltraDockManager1
        Me._dlgPdfExtractionSettingsAutoHideControl.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._dlgPdfExtractionSettingsAutoHideControl.Size = New System.Drawing.Size(0, 0)
        Me._dlgPdfExtractionSettingsAutoHideControl.TabIndex = 4
        '
        'UltraToolbarsManager1
        '
        Me.UltraToolbarsManager1.DesignerFlags = 1
        Me.UltraToolbarsManager1.DockWithinContainer = Me
        Me.UltraToolbarsManager1.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
        '
        '_dlgPdfExtractionSettings_Toolbars_Dock_Area_Left
        '
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Left.Name = "_dlgPdfExtractionSettings_Toolbars_Dock_Area_Left"
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 450)
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Left.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_dlgPdfExtractionSettings_Toolbars_Dock_Area_Right
        '
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(800, 0)
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Right.Name = "_dlgPdfExtractionSettings_Toolbars_Dock_Area_Right"
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 450)
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Right.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_dlgPdfExtractionSettings_Toolbars_Dock_Area_Top
        '
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Top.Name = "_dlgPdfExtractionSettings_Toolbars_Dock_Area_Top"
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(800, 0)
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Top.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_dlgPdfExtractionSettings_Toolbars_Dock_Area_Bottom
        '
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 450)
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Bottom.Name = "_dlgPdfExtractionSettings_Toolbars_Dock_Area_Bottom"
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(800, 0)
        Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.UltraToolbarsManager1
        '
        'UltraGrid1
        '
        Me.UltraGrid1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UltraGrid1.Location = New System.Drawing.Point(0, 0)
        Me.UltraGrid1.Name = "UltraGrid1"
        Me.UltraGrid1.Size = New System.Drawing.Size(398, 450)
        Me.UltraGrid1.TabIndex = 10
        Me.UltraGrid1.Text = "UltraGrid1"
        '
        'WindowDockingArea1
        '
        Me.WindowDockingArea1.Controls.Add(Me.DockableWindow1)
        Me.WindowDockingArea1.Controls.Add(Me.DockableWindow2)
        Me.WindowDockingArea1.Controls.Add(Me.DockableWindow3)
        Me.WindowDockingArea1.Dock = System.Windows.Forms.DockStyle.Right
        Me.WindowDockingArea1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WindowDockingArea1.Location = New System.Drawing.Point(398, 0)
        Me.WindowDockingArea1.Name = "WindowDockingArea1"
        Me.WindowDockingArea1.Owner = Me.UltraDockManager1
        Me.WindowDockingArea1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.WindowDockingArea1.Size = New System.Drawing.Size(402, 450)
        Me.WindowDockingArea1.TabIndex = 16
        '
        'DockableWindow1
        '
        Me.DockableWindow1.Controls.Add(Me.UctrlPanel1)
        Me.DockableWindow1.Location = New System.Drawing.Point(5, 0)
        Me.DockableWindow1.Name = "DockableWindow1"
        Me.DockableWindow1.Owner = Me.UltraDockManager1
        Me.DockableWindow1.Size = New System.Drawing.Size(397, 430)
        Me.DockableWindow1.TabIndex = 21
        '
        'DockableWindow2
        '
        Me.DockableWindow2.Controls.Add(Me.UltraGrid2)
        Me.DockableWindow2.Location = New System.Drawing.Point(-10000, 0)
        Me.DockableWindow2.Name = "DockableWindow2"
        Me.DockableWindow2.Owner = Me.UltraDockManager1
        Me.DockableWindow2.Size = New System.Drawing.Size(397, 430)
        Me.DockableWindow2.TabIndex = 22
        '
        'UltraGrid3
        '
        Me.UltraGrid3.Location = New System.Drawing.Point(0, 18)
        Me.UltraGrid3.Name = "UltraGrid3"
        Me.UltraGrid3.Size = New System.Drawing.Size(397, 410)
        Me.UltraGrid3.TabIndex = 22
        Me.UltraGrid3.Text = "UltraGrid3"
        '
        'DockableWindow3
        '
        Me.DockableWindow3.Controls.Add(Me.UltraGrid3)
        Me.DockableWindow3.Location = New System.Drawing.Point(-10000, 0)
        Me.DockableWindow3.Name = "DockableWindow3"
        Me.DockableWindow3.Owner = Me.UltraDockManager1
        Me.DockableWindow3.Size = New System.Drawing.Size(397, 430)
        Me.DockableWindow3.TabIndex = 23
        '
        'dlgPdfExtractionSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 450)
        Me.Controls.Add(Me._dlgPdfExtractionSettingsAutoHideControl)
        Me.Controls.Add(Me.UltraGrid1)
        Me.Controls.Add(Me.WindowDockingArea1)
        Me.Controls.Add(Me._dlgPdfExtractionSettingsUnpinnedTabAreaBottom)
        Me.Controls.Add(Me._dlgPdfExtractionSettingsUnpinnedTabAreaTop)
        Me.Controls.Add(Me._dlgPdfExtractionSettingsUnpinnedTabAreaRight)
        Me.Controls.Add(Me._dlgPdfExtractionSettingsUnpinnedTabAreaLeft)
        Me.Controls.Add(Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me._dlgPdfExtractionSettings_Toolbars_Dock_Area_Top)
        Me.Name = "dlgPdfExtractionSettings"
        Me.Text = "dlgPdfExtractionSettings"
        CType(Me.UltraGrid2, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.WindowDockingArea1.ResumeLayout(False)
        Me.DockableWindow1.ResumeLayout(False)
        Me.DockableWindow2.ResumeLayout(False)
        CType(Me.UltraGrid3, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DockableWindow3.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents UltraDockManager1 As Infragistics.Win.UltraWinDock.UltraDockManager
    Friend WithEvents _dlgPdfExtractionSettingsAutoHideControl As Infragistics.Win.UltraWinDock.AutoHideControl
    Friend WithEvents _dlgPdfExtractionSettingsUnpinnedTabAreaBottom As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _dlgPdfExtractionSettingsUnpinnedTabAreaTop As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _dlgPdfExtractionSettingsUnpinnedTabAreaRight As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _dlgPdfExtractionSettingsUnpinnedTabAreaLeft As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _dlgPdfExtractionSettings_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents UltraToolbarsManager1 As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents _dlgPdfExtractionSettings_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _dlgPdfExtractionSettings_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _dlgPdfExtractionSettings_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents UltraGrid1 As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents UctrlPanel1 As uctrlPanel
    Friend WithEvents WindowDockingArea1 As Infragistics.Win.UltraWinDock.WindowDockingArea
    Friend WithEvents DockableWindow1 As Infragistics.Win.UltraWinDock.DockableWindow
    Friend WithEvents UltraGrid2 As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents DockableWindow2 As Infragistics.Win.UltraWinDock.DockableWindow
    Friend WithEvents UltraGrid3 As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents DockableWindow3 As Infragistics.Win.UltraWinDock.DockableWindow
End Class
