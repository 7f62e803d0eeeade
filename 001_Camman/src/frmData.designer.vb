Partial Class frmData
    Inherits System.Windows.Forms.Form

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.UltraDockManager1 = New Infragistics.Win.UltraWinDock.UltraDockManager(Me.components)
        Me._frmDataUnpinnedTabAreaLeft = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._frmDataUnpinnedTabAreaRight = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._frmDataUnpinnedTabAreaTop = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._frmDataUnpinnedTabAreaBottom = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
        Me._frmDataAutoHideControl = New Infragistics.Win.UltraWinDock.AutoHideControl()
        Me._frmData_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.UltraToolbarsManager1 = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._frmData_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._frmData_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._frmData_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.frmData_Fill_Panel = New System.Windows.Forms.Panel()
        Me.UltraGrid1 = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me._CtlFilterOverColumns = New ctlFilterOverColumns()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.TimerUpdate = New System.Windows.Forms.Timer(Me.components)
        Me.HelpProvider1 = New System.Windows.Forms.HelpProvider()
        Me.TimerWebBrowser = New System.Windows.Forms.Timer(Me.components)
        Me.TimerSap = New System.Windows.Forms.Timer(Me.components)
        Me.RowFilterTimer = New System.Windows.Forms.Timer(Me.components)
        CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.frmData_Fill_Panel.SuspendLayout()
        CType(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'UltraDockManager1
        '
        Me.UltraDockManager1.CompressUnpinnedTabs = False
        Me.UltraDockManager1.HostControl = Me
        '
        '_frmDataUnpinnedTabAreaLeft
        '
        Me._frmDataUnpinnedTabAreaLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me._frmDataUnpinnedTabAreaLeft.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frmDataUnpinnedTabAreaLeft.Location = New System.Drawing.Point(0, 0)
        Me._frmDataUnpinnedTabAreaLeft.Name = "_frmDataUnpinnedTabAreaLeft"
        Me._frmDataUnpinnedTabAreaLeft.Owner = Me.UltraDockManager1
        Me._frmDataUnpinnedTabAreaLeft.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frmDataUnpinnedTabAreaLeft.Size = New System.Drawing.Size(0, 240)
        Me._frmDataUnpinnedTabAreaLeft.TabIndex = 0
        '
        '_frmDataUnpinnedTabAreaRight
        '
        Me._frmDataUnpinnedTabAreaRight.Dock = System.Windows.Forms.DockStyle.Right
        Me._frmDataUnpinnedTabAreaRight.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frmDataUnpinnedTabAreaRight.Location = New System.Drawing.Point(332, 0)
        Me._frmDataUnpinnedTabAreaRight.Name = "_frmDataUnpinnedTabAreaRight"
        Me._frmDataUnpinnedTabAreaRight.Owner = Me.UltraDockManager1
        Me._frmDataUnpinnedTabAreaRight.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frmDataUnpinnedTabAreaRight.Size = New System.Drawing.Size(0, 240)
        Me._frmDataUnpinnedTabAreaRight.TabIndex = 1
        '
        '_frmDataUnpinnedTabAreaTop
        '
        Me._frmDataUnpinnedTabAreaTop.Dock = System.Windows.Forms.DockStyle.Top
        Me._frmDataUnpinnedTabAreaTop.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frmDataUnpinnedTabAreaTop.Location = New System.Drawing.Point(0, 0)
        Me._frmDataUnpinnedTabAreaTop.Name = "_frmDataUnpinnedTabAreaTop"
        Me._frmDataUnpinnedTabAreaTop.Owner = Me.UltraDockManager1
        Me._frmDataUnpinnedTabAreaTop.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frmDataUnpinnedTabAreaTop.Size = New System.Drawing.Size(332, 0)
        Me._frmDataUnpinnedTabAreaTop.TabIndex = 2
        '
        '_frmDataUnpinnedTabAreaBottom
        '
        Me._frmDataUnpinnedTabAreaBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._frmDataUnpinnedTabAreaBottom.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frmDataUnpinnedTabAreaBottom.Location = New System.Drawing.Point(0, 240)
        Me._frmDataUnpinnedTabAreaBottom.Name = "_frmDataUnpinnedTabAreaBottom"
        Me._frmDataUnpinnedTabAreaBottom.Owner = Me.UltraDockManager1
        Me._frmDataUnpinnedTabAreaBottom.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frmDataUnpinnedTabAreaBottom.Size = New System.Drawing.Size(332, 0)
        Me._frmDataUnpinnedTabAreaBottom.TabIndex = 3
        '
        '_frmDataAutoHideControl
        '
        Me._frmDataAutoHideControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frmDataAutoHideControl.Location = New System.Drawing.Point(0, 0)
        Me._frmDataAutoHideControl.Name = "_frmDataAutoHideControl"
        Me._frmDataAutoHideControl.Owner = Me.UltraDockManager1
        Me._frmDataAutoHideControl.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me._frmDataAutoHideControl.Size = New System.Drawing.Size(0, 0)
        Me._frmDataAutoHideControl.TabIndex = 4
        '
        '_frmData_Toolbars_Dock_Area_Top
        '
        Me._frmData_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._frmData_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control
        Me._frmData_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._frmData_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frmData_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._frmData_Toolbars_Dock_Area_Top.Name = "_frmData_Toolbars_Dock_Area_Top"
        Me._frmData_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(332, 0)
        Me._frmData_Toolbars_Dock_Area_Top.ToolbarsManager = Me.UltraToolbarsManager1
        '
        'UltraToolbarsManager1
        '
        Me.UltraToolbarsManager1.DesignerFlags = 1
        Me.UltraToolbarsManager1.DockWithinContainer = Me
        Me.UltraToolbarsManager1.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
        '
        '_frmData_Toolbars_Dock_Area_Bottom
        '
        Me._frmData_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._frmData_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control
        Me._frmData_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._frmData_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frmData_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 240)
        Me._frmData_Toolbars_Dock_Area_Bottom.Name = "_frmData_Toolbars_Dock_Area_Bottom"
        Me._frmData_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(332, 0)
        Me._frmData_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_frmData_Toolbars_Dock_Area_Left
        '
        Me._frmData_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._frmData_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control
        Me._frmData_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._frmData_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frmData_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
        Me._frmData_Toolbars_Dock_Area_Left.Name = "_frmData_Toolbars_Dock_Area_Left"
        Me._frmData_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 240)
        Me._frmData_Toolbars_Dock_Area_Left.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_frmData_Toolbars_Dock_Area_Right
        '
        Me._frmData_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._frmData_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control
        Me._frmData_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._frmData_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frmData_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(332, 0)
        Me._frmData_Toolbars_Dock_Area_Right.Name = "_frmData_Toolbars_Dock_Area_Right"
        Me._frmData_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 240)
        Me._frmData_Toolbars_Dock_Area_Right.ToolbarsManager = Me.UltraToolbarsManager1
        '
        'frmData_Fill_Panel
        '
        Me.frmData_Fill_Panel.Controls.Add(Me.UltraGrid1)
        Me.frmData_Fill_Panel.Controls.Add(Me._CtlFilterOverColumns)
        Me.frmData_Fill_Panel.Cursor = System.Windows.Forms.Cursors.Default
        Me.frmData_Fill_Panel.Dock = System.Windows.Forms.DockStyle.Fill
        Me.frmData_Fill_Panel.Location = New System.Drawing.Point(0, 0)
        Me.frmData_Fill_Panel.Name = "frmData_Fill_Panel"
        Me.frmData_Fill_Panel.Size = New System.Drawing.Size(332, 240)
        Me.frmData_Fill_Panel.TabIndex = 13
        '
        'UltraGrid1
        '
        Me.UltraGrid1.Location = New System.Drawing.Point(0, 32)
        Me.UltraGrid1.Name = "UltraGrid1"
        Me.UltraGrid1.Size = New System.Drawing.Size(210, 187)
        Me.UltraGrid1.TabIndex = 1
        Me.UltraGrid1.Text = "UltraGrid1"
        '
        '_CtlFilterOverColumns
        '
        Me._CtlFilterOverColumns.FilterColumns = Nothing
        Me._CtlFilterOverColumns.FilterDicPar = Nothing
        Me._CtlFilterOverColumns.FilterMode = 0
        Me._CtlFilterOverColumns.FilterOn = False
        Me._CtlFilterOverColumns.FilterRow = ""
        Me._CtlFilterOverColumns.FilterSql = ""
        Me._CtlFilterOverColumns.FilterText = ""
        Me._CtlFilterOverColumns.FilterWildcardMode = Camman.clsPGAllUsersSettings.enumFilterRowWildcard.frwOff
        Me._CtlFilterOverColumns.Location = New System.Drawing.Point(0, 0)
        Me._CtlFilterOverColumns.Name = "_CtlFilterOverColumns"
        Me._CtlFilterOverColumns.Size = New System.Drawing.Size(332, 25)
        Me._CtlFilterOverColumns.Stretch = True
        Me._CtlFilterOverColumns.TabIndex = 0
        Me._CtlFilterOverColumns.TabStop = True
        Me._CtlFilterOverColumns.Text = "CtlFilterOverColumns1"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 240)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(332, 22)
        Me.StatusStrip1.TabIndex = 14
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'TimerWebBrowser
        '
        Me.TimerWebBrowser.Interval = 500
        '
        'TimerSap
        '
        Me.TimerSap.Interval = 500
        '
        'frmData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(332, 262)
        Me.Controls.Add(Me._frmDataAutoHideControl)
        Me.Controls.Add(Me.frmData_Fill_Panel)
        Me.Controls.Add(Me._frmDataUnpinnedTabAreaTop)
        Me.Controls.Add(Me._frmDataUnpinnedTabAreaBottom)
        Me.Controls.Add(Me._frmDataUnpinnedTabAreaLeft)
        Me.Controls.Add(Me._frmDataUnpinnedTabAreaRight)
        Me.Controls.Add(Me._frmData_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._frmData_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._frmData_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me._frmData_Toolbars_Dock_Area_Top)
        Me.Name = "frmData"
        Me.Text = "frmData"
        CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.frmData_Fill_Panel.ResumeLayout(False)
        Me.frmData_Fill_Panel.PerformLayout()
        CType(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents UltraDockManager1 As Infragistics.Win.UltraWinDock.UltraDockManager
    Friend WithEvents _frmDataAutoHideControl As Infragistics.Win.UltraWinDock.AutoHideControl
    Friend WithEvents _frmDataUnpinnedTabAreaTop As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _frmDataUnpinnedTabAreaBottom As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _frmDataUnpinnedTabAreaLeft As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _frmDataUnpinnedTabAreaRight As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents frmData_Fill_Panel As System.Windows.Forms.Panel
    Friend WithEvents _frmData_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents UltraToolbarsManager1 As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents _frmData_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _frmData_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _frmData_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents TimerUpdate As System.Windows.Forms.Timer
    Friend WithEvents UltraGrid1 As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents HelpProvider1 As System.Windows.Forms.HelpProvider
    Friend WithEvents TimerWebBrowser As System.Windows.Forms.Timer
    Friend WithEvents TimerSap As System.Windows.Forms.Timer
    Friend WithEvents RowFilterTimer As System.Windows.Forms.Timer
    Friend WithEvents _CtlFilterOverColumns As ctlFilterOverColumns
End Class
