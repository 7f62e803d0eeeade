<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmAddins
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
    Me.UltraDockManager1 = New Infragistics.Win.UltraWinDock.UltraDockManager(Me.components)
    Me._frmAddinsUnpinnedTabAreaLeft = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
    Me._frmAddinsUnpinnedTabAreaRight = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
    Me._frmAddinsUnpinnedTabAreaTop = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
    Me._frmAddinsUnpinnedTabAreaBottom = New Infragistics.Win.UltraWinDock.UnpinnedTabArea()
    Me._frmAddinsAutoHideControl = New Infragistics.Win.UltraWinDock.AutoHideControl()
    Me.UltraToolbarsManager1 = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
    Me._frmAddins_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
    Me._frmAddins_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
    Me._frmAddins_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
    Me._frmAddins_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
    Me.UltraGrid1 = New Infragistics.Win.UltraWinGrid.UltraGrid()
    Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
    CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).BeginInit()
    CType(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'UltraDockManager1
    '
    Me.UltraDockManager1.CompressUnpinnedTabs = False
    Me.UltraDockManager1.DragWindowStyle = Infragistics.Win.UltraWinDock.DragWindowStyle.LayeredWindowWithIndicators
    Me.UltraDockManager1.HostControl = Me
    '
    '_frmAddinsUnpinnedTabAreaLeft
    '
    Me._frmAddinsUnpinnedTabAreaLeft.Dock = System.Windows.Forms.DockStyle.Left
    Me._frmAddinsUnpinnedTabAreaLeft.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me._frmAddinsUnpinnedTabAreaLeft.Location = New System.Drawing.Point(0, 0)
    Me._frmAddinsUnpinnedTabAreaLeft.Name = "_frmAddinsUnpinnedTabAreaLeft"
    Me._frmAddinsUnpinnedTabAreaLeft.Owner = Me.UltraDockManager1
    Me._frmAddinsUnpinnedTabAreaLeft.Size = New System.Drawing.Size(0, 487)
    Me._frmAddinsUnpinnedTabAreaLeft.TabIndex = 0
    '
    '_frmAddinsUnpinnedTabAreaRight
    '
    Me._frmAddinsUnpinnedTabAreaRight.Dock = System.Windows.Forms.DockStyle.Right
    Me._frmAddinsUnpinnedTabAreaRight.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me._frmAddinsUnpinnedTabAreaRight.Location = New System.Drawing.Point(591, 0)
    Me._frmAddinsUnpinnedTabAreaRight.Name = "_frmAddinsUnpinnedTabAreaRight"
    Me._frmAddinsUnpinnedTabAreaRight.Owner = Me.UltraDockManager1
    Me._frmAddinsUnpinnedTabAreaRight.Size = New System.Drawing.Size(0, 487)
    Me._frmAddinsUnpinnedTabAreaRight.TabIndex = 1
    '
    '_frmAddinsUnpinnedTabAreaTop
    '
    Me._frmAddinsUnpinnedTabAreaTop.Dock = System.Windows.Forms.DockStyle.Top
    Me._frmAddinsUnpinnedTabAreaTop.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me._frmAddinsUnpinnedTabAreaTop.Location = New System.Drawing.Point(0, 0)
    Me._frmAddinsUnpinnedTabAreaTop.Name = "_frmAddinsUnpinnedTabAreaTop"
    Me._frmAddinsUnpinnedTabAreaTop.Owner = Me.UltraDockManager1
    Me._frmAddinsUnpinnedTabAreaTop.Size = New System.Drawing.Size(591, 0)
    Me._frmAddinsUnpinnedTabAreaTop.TabIndex = 2
    '
    '_frmAddinsUnpinnedTabAreaBottom
    '
    Me._frmAddinsUnpinnedTabAreaBottom.Dock = System.Windows.Forms.DockStyle.Bottom
    Me._frmAddinsUnpinnedTabAreaBottom.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me._frmAddinsUnpinnedTabAreaBottom.Location = New System.Drawing.Point(0, 487)
    Me._frmAddinsUnpinnedTabAreaBottom.Name = "_frmAddinsUnpinnedTabAreaBottom"
    Me._frmAddinsUnpinnedTabAreaBottom.Owner = Me.UltraDockManager1
    Me._frmAddinsUnpinnedTabAreaBottom.Size = New System.Drawing.Size(591, 0)
    Me._frmAddinsUnpinnedTabAreaBottom.TabIndex = 3
    '
    '_frmAddinsAutoHideControl
    '
    Me._frmAddinsAutoHideControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
    Me._frmAddinsAutoHideControl.Location = New System.Drawing.Point(0, 0)
    Me._frmAddinsAutoHideControl.Name = "_frmAddinsAutoHideControl"
    Me._frmAddinsAutoHideControl.Owner = Me.UltraDockManager1
    Me._frmAddinsAutoHideControl.Size = New System.Drawing.Size(0, 0)
    Me._frmAddinsAutoHideControl.TabIndex = 4
    '
    'UltraToolbarsManager1
    '
    Me.UltraToolbarsManager1.DesignerFlags = 1
    Me.UltraToolbarsManager1.DockWithinContainer = Me
    Me.UltraToolbarsManager1.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
    Me.UltraToolbarsManager1.ShowFullMenusDelay = 500
    '
    '_frmAddins_Toolbars_Dock_Area_Left
    '
    Me._frmAddins_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
    Me._frmAddins_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control
    Me._frmAddins_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
    Me._frmAddins_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
    Me._frmAddins_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
    Me._frmAddins_Toolbars_Dock_Area_Left.Name = "_frmAddins_Toolbars_Dock_Area_Left"
    Me._frmAddins_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 487)
    Me._frmAddins_Toolbars_Dock_Area_Left.ToolbarsManager = Me.UltraToolbarsManager1
    '
    '_frmAddins_Toolbars_Dock_Area_Right
    '
    Me._frmAddins_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
    Me._frmAddins_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control
    Me._frmAddins_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
    Me._frmAddins_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
    Me._frmAddins_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(591, 0)
    Me._frmAddins_Toolbars_Dock_Area_Right.Name = "_frmAddins_Toolbars_Dock_Area_Right"
    Me._frmAddins_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 487)
    Me._frmAddins_Toolbars_Dock_Area_Right.ToolbarsManager = Me.UltraToolbarsManager1
    '
    '_frmAddins_Toolbars_Dock_Area_Top
    '
    Me._frmAddins_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
    Me._frmAddins_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control
    Me._frmAddins_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
    Me._frmAddins_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
    Me._frmAddins_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
    Me._frmAddins_Toolbars_Dock_Area_Top.Name = "_frmAddins_Toolbars_Dock_Area_Top"
    Me._frmAddins_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(591, 0)
    Me._frmAddins_Toolbars_Dock_Area_Top.ToolbarsManager = Me.UltraToolbarsManager1
    '
    '_frmAddins_Toolbars_Dock_Area_Bottom
    '
    Me._frmAddins_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
    Me._frmAddins_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control
    Me._frmAddins_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
    Me._frmAddins_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
    Me._frmAddins_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 487)
    Me._frmAddins_Toolbars_Dock_Area_Bottom.Name = "_frmAddins_Toolbars_Dock_Area_Bottom"
    Me._frmAddins_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(591, 0)
    Me._frmAddins_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.UltraToolbarsManager1
    '
    'UltraGrid1
    '
    Me.UltraGrid1.Location = New System.Drawing.Point(3, 15)
    Me.UltraGrid1.Name = "UltraGrid1"
    Me.UltraGrid1.Size = New System.Drawing.Size(72, 59)
    Me.UltraGrid1.TabIndex = 11
    Me.UltraGrid1.Text = "UltraGrid1"
    '
    'StatusStrip1
    '
    Me.StatusStrip1.Location = New System.Drawing.Point(0, 487)
    Me.StatusStrip1.Name = "StatusStrip1"
    Me.StatusStrip1.Size = New System.Drawing.Size(591, 22)
    Me.StatusStrip1.TabIndex = 10
    Me.StatusStrip1.Text = "StatusStrip1"
    '
    'frmAddins
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.ClientSize = New System.Drawing.Size(591, 509)
    Me.Controls.Add(Me._frmAddinsAutoHideControl)
    Me.Controls.Add(Me.UltraGrid1)
    Me.Controls.Add(Me._frmAddinsUnpinnedTabAreaBottom)
    Me.Controls.Add(Me._frmAddinsUnpinnedTabAreaTop)
    Me.Controls.Add(Me._frmAddinsUnpinnedTabAreaRight)
    Me.Controls.Add(Me._frmAddinsUnpinnedTabAreaLeft)
    Me.Controls.Add(Me._frmAddins_Toolbars_Dock_Area_Left)
    Me.Controls.Add(Me._frmAddins_Toolbars_Dock_Area_Right)
    Me.Controls.Add(Me._frmAddins_Toolbars_Dock_Area_Bottom)
    Me.Controls.Add(Me.StatusStrip1)
    Me.Controls.Add(Me._frmAddins_Toolbars_Dock_Area_Top)
    Me.Name = "frmAddins"
    Me.Text = "frmAddins"
    CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).EndInit()
    CType(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub
  Friend WithEvents UltraDockManager1 As Infragistics.Win.UltraWinDock.UltraDockManager
  Friend WithEvents _frmAddinsAutoHideControl As Infragistics.Win.UltraWinDock.AutoHideControl
  Friend WithEvents _frmAddinsUnpinnedTabAreaBottom As Infragistics.Win.UltraWinDock.UnpinnedTabArea
  Friend WithEvents _frmAddinsUnpinnedTabAreaTop As Infragistics.Win.UltraWinDock.UnpinnedTabArea
  Friend WithEvents _frmAddinsUnpinnedTabAreaRight As Infragistics.Win.UltraWinDock.UnpinnedTabArea
  Friend WithEvents _frmAddinsUnpinnedTabAreaLeft As Infragistics.Win.UltraWinDock.UnpinnedTabArea
  Friend WithEvents _frmAddins_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
  Friend WithEvents UltraToolbarsManager1 As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
  Friend WithEvents _frmAddins_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
  Friend WithEvents _frmAddins_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
  Friend WithEvents _frmAddins_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
  Friend WithEvents UltraGrid1 As Infragistics.Win.UltraWinGrid.UltraGrid
  Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip


End Class
