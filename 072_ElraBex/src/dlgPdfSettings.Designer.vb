<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgPdfSettings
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
        Dim UltraDockManager_DockAreaPane1 As Infragistics.Win.UltraWinDock.DockAreaPane = New Infragistics.Win.UltraWinDock.DockAreaPane(Infragistics.Win.UltraWinDock.DockedLocation.DockedRight, New System.Guid("51dffdb6-ce87-4ccd-945f-0c17c3e765ea"))
        Dim DockableControlPane2 As Infragistics.Win.UltraWinDock.DockableControlPane = New Infragistics.Win.UltraWinDock.DockableControlPane(New System.Guid("b87d6edb-80e3-4459-8fbf-98a24cfa6443"), New System.Guid("00000000-0000-0000-0000-000000000000"), -1, New System.Guid("51dffdb6-ce87-4ccd-945f-0c17c3e765ea"), 0)
        Me.WebBrowser1 = New System.Windows.Forms.WebBrowser()
        Me.UltraDockManager1 = New Infragistics.Win.UltraWinDock.UltraDockManager(Me.components)
        Me._dlgPdfSettingsUnpinnedTabAreaLeft = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._dlgPdfSettingsUnpinnedTabAreaRight = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._dlgPdfSettingsUnpinnedTabAreaTop = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._dlgPdfSettingsUnpinnedTabAreaBottom = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._dlgPdfSettingsAutoHideControl = New Infragistics.Win.UltraWinDock.AutoHideControl()
        Me.UltraToolbarsManager1 = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._dlgPdfSettings_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._dlgPdfSettings_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._dlgPdfSettings_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._dlgPdfSettings_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.UltraGrid1 = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.DockableWindow1 = New Infragistics.Win.UltraWinDock.DockableWindow()
        Me.WindowDockingArea2 = New Infragistics.Win.UltraWinDock.WindowDockingArea()
        CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.DockableWindow1.SuspendLayout()
        Me.WindowDockingArea2.SuspendLayout()
        Me.SuspendLayout()
        '
        'WebBrowser1
        '
        Me.WebBrowser1.Location = New System.Drawing.Point(0, 18)
        Me.WebBrowser1.MinimumSize = New System.Drawing.Size(20, 20)
        Me.WebBrowser1.Name = "WebBrowser1"
        Me.WebBrowser1.Size = New System.Drawing.Size(400, 567)
        Me.WebBrowser1.TabIndex = 11
        '
        'UltraDockManager1
        '
        Me.UltraDockManager1.CompressUnpinnedTabs = False
        DockableControlPane2.Control = Me.WebBrowser1
        DockableControlPane2.Key = "WebBrowser1"
        DockableControlPane2.OriginalControlBounds = New System.Drawing.Rectangle(129, 393, 440, 152)
        DockableControlPane2.Size = New System.Drawing.Size(100, 100)
        DockableControlPane2.Text = "WebBrowser1"
        UltraDockManager_DockAreaPane1.Panes.AddRange(New Infragistics.Win.UltraWinDock.DockablePaneBase() {DockableControlPane2})
        UltraDockManager_DockAreaPane1.Size = New System.Drawing.Size(400, 585)
        Me.UltraDockManager1.DockAreas.AddRange(New Infragistics.Win.UltraWinDock.DockAreaPane() {UltraDockManager_DockAreaPane1})
        Me.UltraDockManager1.HostControl = Me
        '
        '_dlgPdfSettingsUnpinnedTabAreaLeft
        '
        Me._dlgPdfSettingsUnpinnedTabAreaLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me._dlgPdfSettingsUnpinnedTabAreaLeft.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._dlgPdfSettingsUnpinnedTabAreaLeft.Location = New System.Drawing.Point(0, 0)
        Me._dlgPdfSettingsUnpinnedTabAreaLeft.Name = "_dlgPdfSettingsUnpinnedTabAreaLeft"
        Me._dlgPdfSettingsUnpinnedTabAreaLeft.Owner = Me.UltraDockManager1
        Me._dlgPdfSettingsUnpinnedTabAreaLeft.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._dlgPdfSettingsUnpinnedTabAreaLeft.Size = New System.Drawing.Size(0, 585)
        Me._dlgPdfSettingsUnpinnedTabAreaLeft.TabIndex = 0
        '
        '_dlgPdfSettingsUnpinnedTabAreaRight
        '
        Me._dlgPdfSettingsUnpinnedTabAreaRight.Dock = System.Windows.Forms.DockStyle.Right
        Me._dlgPdfSettingsUnpinnedTabAreaRight.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._dlgPdfSettingsUnpinnedTabAreaRight.Location = New System.Drawing.Point(800, 0)
        Me._dlgPdfSettingsUnpinnedTabAreaRight.Name = "_dlgPdfSettingsUnpinnedTabAreaRight"
        Me._dlgPdfSettingsUnpinnedTabAreaRight.Owner = Me.UltraDockManager1
        Me._dlgPdfSettingsUnpinnedTabAreaRight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._dlgPdfSettingsUnpinnedTabAreaRight.Size = New System.Drawing.Size(0, 585)
        Me._dlgPdfSettingsUnpinnedTabAreaRight.TabIndex = 1
        '
        '_dlgPdfSettingsUnpinnedTabAreaTop
        '
        Me._dlgPdfSettingsUnpinnedTabAreaTop.Dock = System.Windows.Forms.DockStyle.Top
        Me._dlgPdfSettingsUnpinnedTabAreaTop.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._dlgPdfSettingsUnpinnedTabAreaTop.Location = New System.Drawing.Point(0, 0)
        Me._dlgPdfSettingsUnpinnedTabAreaTop.Name = "_dlgPdfSettingsUnpinnedTabAreaTop"
        Me._dlgPdfSettingsUnpinnedTabAreaTop.Owner = Me.UltraDockManager1
        Me._dlgPdfSettingsUnpinnedTabAreaTop.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._dlgPdfSettingsUnpinnedTabAreaTop.Size = New System.Drawing.Size(800, 0)
        Me._dlgPdfSettingsUnpinnedTabAreaTop.TabIndex = 2
        '
        '_dlgPdfSettingsUnpinnedTabAreaBottom
        '
        Me._dlgPdfSettingsUnpinnedTabAreaBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._dlgPdfSettingsUnpinnedTabAreaBottom.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._dlgPdfSettingsUnpinnedTabAreaBottom.Location = New System.Drawing.Point(0, 585)
        Me._dlgPdfSettingsUnpinnedTabAreaBottom.Name = "_dlgPdfSettingsUnpinnedTabAreaBottom"
        Me._dlgPdfSettingsUnpinnedTabAreaBottom.Owner = Me.UltraDockManager1
        Me._dlgPdfSettingsUnpinnedTabAreaBottom.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._dlgPdfSettingsUnpinnedTabAreaBottom.Size = New System.Drawing.Size(800, 0)
        Me._dlgPdfSettingsUnpinnedTabAreaBottom.TabIndex = 3
        '
        '_dlgPdfSettingsAutoHideControl
        '
        Me._dlgPdfSettingsAutoHideControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._dlgPdfSettingsAutoHideControl.Location = New System.Drawing.Point(0, 0)
        Me._dlgPdfSettingsAutoHideControl.Name = "_dlgPdfSettingsAutoHideControl"
        Me._dlgPdfSettingsAutoHideControl.Owner = Me.UltraDockManager1
        Me._dlgPdfSettingsAutoHideControl.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._dlgPdfSettingsAutoHideControl.Size = New System.Drawing.Size(0, 0)
        Me._dlgPdfSettingsAutoHideControl.TabIndex = 4
        '
        'UltraToolbarsManager1
        '
        Me.UltraToolbarsManager1.DesignerFlags = 1
        Me.UltraToolbarsManager1.DockWithinContainer = Me
        Me.UltraToolbarsManager1.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
        '
        '_dlgPdfSettings_Toolbars_Dock_Area_Left
        '
        Me._dlgPdfSettings_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._dlgPdfSettings_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control
        Me._dlgPdfSettings_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._dlgPdfSettings_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._dlgPdfSettings_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
        Me._dlgPdfSettings_Toolbars_Dock_Area_Left.Name = "_dlgPdfSettings_Toolbars_Dock_Area_Left"
        Me._dlgPdfSettings_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 585)
        Me._dlgPdfSettings_Toolbars_Dock_Area_Left.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_dlgPdfSettings_Toolbars_Dock_Area_Right
        '
        Me._dlgPdfSettings_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._dlgPdfSettings_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control
        Me._dlgPdfSettings_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._dlgPdfSettings_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._dlgPdfSettings_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(800, 0)
        Me._dlgPdfSettings_Toolbars_Dock_Area_Right.Name = "_dlgPdfSettings_Toolbars_Dock_Area_Right"
        Me._dlgPdfSettings_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 585)
        Me._dlgPdfSettings_Toolbars_Dock_Area_Right.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_dlgPdfSettings_Toolbars_Dock_Area_Top
        '
        Me._dlgPdfSettings_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._dlgPdfSettings_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control
        Me._dlgPdfSettings_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._dlgPdfSettings_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._dlgPdfSettings_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._dlgPdfSettings_Toolbars_Dock_Area_Top.Name = "_dlgPdfSettings_Toolbars_Dock_Area_Top"
        Me._dlgPdfSettings_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(800, 0)
        Me._dlgPdfSettings_Toolbars_Dock_Area_Top.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_dlgPdfSettings_Toolbars_Dock_Area_Bottom
        '
        Me._dlgPdfSettings_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._dlgPdfSettings_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control
        Me._dlgPdfSettings_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._dlgPdfSettings_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._dlgPdfSettings_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 585)
        Me._dlgPdfSettings_Toolbars_Dock_Area_Bottom.Name = "_dlgPdfSettings_Toolbars_Dock_Area_Bottom"
        Me._dlgPdfSettings_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(800, 0)
        Me._dlgPdfSettings_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.UltraToolbarsManager1
        '
        'UltraGrid1
        '
        Me.UltraGrid1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UltraGrid1.Location = New System.Drawing.Point(0, 0)
        Me.UltraGrid1.Name = "UltraGrid1"
        Me.UltraGrid1.Size = New System.Drawing.Size(395, 585)
        Me.UltraGrid1.TabIndex = 9
        Me.UltraGrid1.Text = "UltraGrid1"
        '
        'DockableWindow1
        '
        Me.DockableWindow1.Controls.Add(Me.WebBrowser1)
        Me.DockableWindow1.Location = New System.Drawing.Point(5, 0)
        Me.DockableWindow1.Name = "DockableWindow1"
        Me.DockableWindow1.Owner = Me.UltraDockManager1
        Me.DockableWindow1.Size = New System.Drawing.Size(400, 585)
        Me.DockableWindow1.TabIndex = 18
        '
        'WindowDockingArea2
        '
        Me.WindowDockingArea2.Controls.Add(Me.DockableWindow1)
        Me.WindowDockingArea2.Dock = System.Windows.Forms.DockStyle.Right
        Me.WindowDockingArea2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.WindowDockingArea2.Location = New System.Drawing.Point(395, 0)
        Me.WindowDockingArea2.Name = "WindowDockingArea2"
        Me.WindowDockingArea2.Owner = Me.UltraDockManager1
        Me.WindowDockingArea2.Size = New System.Drawing.Size(405, 585)
        Me.WindowDockingArea2.TabIndex = 17
        '
        'dlgPdfSettings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 585)
        Me.Controls.Add(Me._dlgPdfSettingsAutoHideControl)
        Me.Controls.Add(Me.UltraGrid1)
        Me.Controls.Add(Me.WindowDockingArea2)
        Me.Controls.Add(Me._dlgPdfSettingsUnpinnedTabAreaBottom)
        Me.Controls.Add(Me._dlgPdfSettingsUnpinnedTabAreaTop)
        Me.Controls.Add(Me._dlgPdfSettingsUnpinnedTabAreaRight)
        Me.Controls.Add(Me._dlgPdfSettingsUnpinnedTabAreaLeft)
        Me.Controls.Add(Me._dlgPdfSettings_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._dlgPdfSettings_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._dlgPdfSettings_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me._dlgPdfSettings_Toolbars_Dock_Area_Top)
        Me.Name = "dlgPdfSettings"
        Me.Text = "dlgPdfSettings"
        CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.DockableWindow1.ResumeLayout(False)
        Me.WindowDockingArea2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents UltraDockManager1 As Infragistics.Win.UltraWinDock.UltraDockManager
    Friend WithEvents _dlgPdfSettingsAutoHideControl As Infragistics.Win.UltraWinDock.AutoHideControl
    Friend WithEvents _dlgPdfSettingsUnpinnedTabAreaBottom As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _dlgPdfSettingsUnpinnedTabAreaTop As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _dlgPdfSettingsUnpinnedTabAreaRight As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _dlgPdfSettingsUnpinnedTabAreaLeft As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _dlgPdfSettings_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents UltraToolbarsManager1 As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents _dlgPdfSettings_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _dlgPdfSettings_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _dlgPdfSettings_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents WebBrowser1 As System.Windows.Forms.WebBrowser
    Friend WithEvents UltraGrid1 As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents DockableWindow1 As Infragistics.Win.UltraWinDock.DockableWindow
    Friend WithEvents WindowDockingArea2 As Infragistics.Win.UltraWinDock.WindowDockingArea
End Class
