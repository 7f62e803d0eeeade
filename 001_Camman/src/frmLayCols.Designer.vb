<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLayCols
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
        Me.components = New System.ComponentModel.Container
        Me.UltraDockManager1 = New Infragistics.Win.UltraWinDock.UltraDockManager(Me.components)
        Me._frmLayColUnpinnedTabAreaLeft = New Infragistics.Win.UltraWinDock.UnpinnedTabArea
        Me._frmLayColUnpinnedTabAreaRight = New Infragistics.Win.UltraWinDock.UnpinnedTabArea
        Me._frmLayColUnpinnedTabAreaTop = New Infragistics.Win.UltraWinDock.UnpinnedTabArea
        Me._frmLayColUnpinnedTabAreaBottom = New Infragistics.Win.UltraWinDock.UnpinnedTabArea
        Me._frmLayColAutoHideControl = New Infragistics.Win.UltraWinDock.AutoHideControl
        Me.UltraToolbarsManager1 = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._frmLayCol_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._frmLayCol_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._frmLayCol_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._frmLayCol_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.UltraGrid1 = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'UltraDockManager1
        '
        Me.UltraDockManager1.CompressUnpinnedTabs = False
        Me.UltraDockManager1.HostControl = Me
        '
        '_frmLayColUnpinnedTabAreaLeft
        '
        Me._frmLayColUnpinnedTabAreaLeft.Dock = System.Windows.Forms.DockStyle.Left
        Me._frmLayColUnpinnedTabAreaLeft.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frmLayColUnpinnedTabAreaLeft.Location = New System.Drawing.Point(0, 0)
        Me._frmLayColUnpinnedTabAreaLeft.Name = "_frmLayColUnpinnedTabAreaLeft"
        Me._frmLayColUnpinnedTabAreaLeft.Owner = Me.UltraDockManager1
        Me._frmLayColUnpinnedTabAreaLeft.Size = New System.Drawing.Size(0, 244)
        Me._frmLayColUnpinnedTabAreaLeft.TabIndex = 0
        '
        '_frmLayColUnpinnedTabAreaRight
        '
        Me._frmLayColUnpinnedTabAreaRight.Dock = System.Windows.Forms.DockStyle.Right
        Me._frmLayColUnpinnedTabAreaRight.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frmLayColUnpinnedTabAreaRight.Location = New System.Drawing.Point(292, 0)
        Me._frmLayColUnpinnedTabAreaRight.Name = "_frmLayColUnpinnedTabAreaRight"
        Me._frmLayColUnpinnedTabAreaRight.Owner = Me.UltraDockManager1
        Me._frmLayColUnpinnedTabAreaRight.Size = New System.Drawing.Size(0, 244)
        Me._frmLayColUnpinnedTabAreaRight.TabIndex = 1
        '
        '_frmLayColUnpinnedTabAreaTop
        '
        Me._frmLayColUnpinnedTabAreaTop.Dock = System.Windows.Forms.DockStyle.Top
        Me._frmLayColUnpinnedTabAreaTop.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frmLayColUnpinnedTabAreaTop.Location = New System.Drawing.Point(0, 0)
        Me._frmLayColUnpinnedTabAreaTop.Name = "_frmLayColUnpinnedTabAreaTop"
        Me._frmLayColUnpinnedTabAreaTop.Owner = Me.UltraDockManager1
        Me._frmLayColUnpinnedTabAreaTop.Size = New System.Drawing.Size(292, 0)
        Me._frmLayColUnpinnedTabAreaTop.TabIndex = 2
        '
        '_frmLayColUnpinnedTabAreaBottom
        '
        Me._frmLayColUnpinnedTabAreaBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me._frmLayColUnpinnedTabAreaBottom.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frmLayColUnpinnedTabAreaBottom.Location = New System.Drawing.Point(0, 244)
        Me._frmLayColUnpinnedTabAreaBottom.Name = "_frmLayColUnpinnedTabAreaBottom"
        Me._frmLayColUnpinnedTabAreaBottom.Owner = Me.UltraDockManager1
        Me._frmLayColUnpinnedTabAreaBottom.Size = New System.Drawing.Size(292, 0)
        Me._frmLayColUnpinnedTabAreaBottom.TabIndex = 3
        '
        '_frmLayColAutoHideControl
        '
        Me._frmLayColAutoHideControl.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me._frmLayColAutoHideControl.Location = New System.Drawing.Point(0, 0)
        Me._frmLayColAutoHideControl.Name = "_frmLayColAutoHideControl"
        Me._frmLayColAutoHideControl.Owner = Me.UltraDockManager1
        Me._frmLayColAutoHideControl.Size = New System.Drawing.Size(0, 0)
        Me._frmLayColAutoHideControl.TabIndex = 4
        '
        'UltraToolbarsManager1
        '
        Me.UltraToolbarsManager1.DesignerFlags = 1
        Me.UltraToolbarsManager1.DockWithinContainer = Me
        Me.UltraToolbarsManager1.DockWithinContainerBaseType = GetType(System.Windows.Forms.Form)
        '
        '_frmLayCol_Toolbars_Dock_Area_Left
        '
        Me._frmLayCol_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._frmLayCol_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control
        Me._frmLayCol_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._frmLayCol_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frmLayCol_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
        Me._frmLayCol_Toolbars_Dock_Area_Left.Name = "_frmLayCol_Toolbars_Dock_Area_Left"
        Me._frmLayCol_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 244)
        Me._frmLayCol_Toolbars_Dock_Area_Left.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_frmLayCol_Toolbars_Dock_Area_Right
        '
        Me._frmLayCol_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._frmLayCol_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control
        Me._frmLayCol_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._frmLayCol_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frmLayCol_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(292, 0)
        Me._frmLayCol_Toolbars_Dock_Area_Right.Name = "_frmLayCol_Toolbars_Dock_Area_Right"
        Me._frmLayCol_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 244)
        Me._frmLayCol_Toolbars_Dock_Area_Right.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_frmLayCol_Toolbars_Dock_Area_Top
        '
        Me._frmLayCol_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._frmLayCol_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control
        Me._frmLayCol_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._frmLayCol_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frmLayCol_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._frmLayCol_Toolbars_Dock_Area_Top.Name = "_frmLayCol_Toolbars_Dock_Area_Top"
        Me._frmLayCol_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(292, 0)
        Me._frmLayCol_Toolbars_Dock_Area_Top.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_frmLayCol_Toolbars_Dock_Area_Bottom
        '
        Me._frmLayCol_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._frmLayCol_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control
        Me._frmLayCol_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._frmLayCol_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._frmLayCol_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 244)
        Me._frmLayCol_Toolbars_Dock_Area_Bottom.Name = "_frmLayCol_Toolbars_Dock_Area_Bottom"
        Me._frmLayCol_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(292, 0)
        Me._frmLayCol_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.UltraToolbarsManager1
        '
        'UltraGrid1
        '
        Me.UltraGrid1.Location = New System.Drawing.Point(20, 11)
        Me.UltraGrid1.Name = "UltraGrid1"
        Me.UltraGrid1.Size = New System.Drawing.Size(79, 62)
        Me.UltraGrid1.TabIndex = 11
        Me.UltraGrid1.Text = "UltraGrid1"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 244)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(292, 22)
        Me.StatusStrip1.TabIndex = 10
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'frmLayCols
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(292, 266)
        Me.Controls.Add(Me.UltraGrid1)
        Me.Controls.Add(Me._frmLayColAutoHideControl)
        Me.Controls.Add(Me._frmLayColUnpinnedTabAreaBottom)
        Me.Controls.Add(Me._frmLayColUnpinnedTabAreaTop)
        Me.Controls.Add(Me._frmLayColUnpinnedTabAreaRight)
        Me.Controls.Add(Me._frmLayColUnpinnedTabAreaLeft)
        Me.Controls.Add(Me._frmLayCol_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._frmLayCol_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._frmLayCol_Toolbars_Dock_Area_Top)
        Me.Controls.Add(Me._frmLayCol_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Name = "frmLayCols"
        Me.Text = "frmLayCol"
        CType(Me.UltraDockManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents UltraDockManager1 As Infragistics.Win.UltraWinDock.UltraDockManager
    Friend WithEvents _frmLayColAutoHideControl As Infragistics.Win.UltraWinDock.AutoHideControl
    Friend WithEvents _frmLayColUnpinnedTabAreaBottom As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _frmLayColUnpinnedTabAreaTop As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _frmLayColUnpinnedTabAreaRight As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _frmLayColUnpinnedTabAreaLeft As Infragistics.Win.UltraWinDock.UnpinnedTabArea
    Friend WithEvents _frmLayCol_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents UltraToolbarsManager1 As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents _frmLayCol_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _frmLayCol_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _frmLayCol_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents UltraGrid1 As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
End Class
