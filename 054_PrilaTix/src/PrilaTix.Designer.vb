<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PrilaTix
    Inherits System.Windows.Forms.UserControl

    'UserControl overrides dispose to clean up the component list.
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
        Me.UltraToolbarsManager1 = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._PrilaTix_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._PrilaTix_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._PrilaTix_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._PrilaTix_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.UltraGrid1 = New Infragistics.Win.UltraWinGrid.UltraGrid
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'UltraToolbarsManager1
        '
        Me.UltraToolbarsManager1.DesignerFlags = 1
        Me.UltraToolbarsManager1.DockWithinContainer = Me
        Me.UltraToolbarsManager1.ShowFullMenusDelay = 500
        '
        '_PrilaTix_Toolbars_Dock_Area_Top
        '
        Me._PrilaTix_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._PrilaTix_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control
        Me._PrilaTix_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._PrilaTix_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._PrilaTix_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._PrilaTix_Toolbars_Dock_Area_Top.Name = "_PrilaTix_Toolbars_Dock_Area_Top"
        Me._PrilaTix_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(150, 0)
        Me._PrilaTix_Toolbars_Dock_Area_Top.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_PrilaTix_Toolbars_Dock_Area_Bottom
        '
        Me._PrilaTix_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._PrilaTix_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control
        Me._PrilaTix_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._PrilaTix_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._PrilaTix_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 150)
        Me._PrilaTix_Toolbars_Dock_Area_Bottom.Name = "_PrilaTix_Toolbars_Dock_Area_Bottom"
        Me._PrilaTix_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(150, 0)
        Me._PrilaTix_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_PrilaTix_Toolbars_Dock_Area_Left
        '
        Me._PrilaTix_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._PrilaTix_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control
        Me._PrilaTix_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._PrilaTix_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._PrilaTix_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
        Me._PrilaTix_Toolbars_Dock_Area_Left.Name = "_PrilaTix_Toolbars_Dock_Area_Left"
        Me._PrilaTix_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 150)
        Me._PrilaTix_Toolbars_Dock_Area_Left.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_PrilaTix_Toolbars_Dock_Area_Right
        '
        Me._PrilaTix_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._PrilaTix_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control
        Me._PrilaTix_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._PrilaTix_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._PrilaTix_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(150, 0)
        Me._PrilaTix_Toolbars_Dock_Area_Right.Name = "_PrilaTix_Toolbars_Dock_Area_Right"
        Me._PrilaTix_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 150)
        Me._PrilaTix_Toolbars_Dock_Area_Right.ToolbarsManager = Me.UltraToolbarsManager1
        '
        'UltraGrid1
        '
        Me.UltraGrid1.Location = New System.Drawing.Point(3, 31)
        Me.UltraGrid1.Name = "UltraGrid1"
        Me.UltraGrid1.Size = New System.Drawing.Size(102, 106)
        Me.UltraGrid1.TabIndex = 24
        Me.UltraGrid1.Text = "UltraGrid1"
        '
        'PrilaTix
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.UltraGrid1)
        Me.Controls.Add(Me._PrilaTix_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._PrilaTix_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._PrilaTix_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me._PrilaTix_Toolbars_Dock_Area_Top)
        Me.Name = "PrilaTix"
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents UltraToolbarsManager1 As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents _PrilaTix_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _PrilaTix_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _PrilaTix_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _PrilaTix_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents UltraGrid1 As Infragistics.Win.UltraWinGrid.UltraGrid

End Class
