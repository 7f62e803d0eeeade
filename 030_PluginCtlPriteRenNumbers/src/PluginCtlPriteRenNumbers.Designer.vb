<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PluginCtlPriteRenNumbers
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
        Me.Button1 = New System.Windows.Forms.Button
        Me.UltraGrid1 = New Infragistics.Win.UltraWinGrid.UltraGrid
        Me.UltraToolbarsManager1 = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
        Me.UltraGridExcelExporter1 = New Infragistics.Win.UltraWinGrid.ExcelExport.UltraGridExcelExporter(Me.components)
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer
        CType(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Button1.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button1.Location = New System.Drawing.Point(0, 0)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(29, 300)
        Me.Button1.TabIndex = 0
        Me.Button1.UseVisualStyleBackColor = True
        '
        'UltraGrid1
        '
        Me.UltraGrid1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UltraGrid1.Location = New System.Drawing.Point(0, 0)
        Me.UltraGrid1.Name = "UltraGrid1"
        Me.UltraGrid1.Size = New System.Drawing.Size(438, 300)
        Me.UltraGrid1.TabIndex = 14
        Me.UltraGrid1.Text = "UltraGrid1"
        '
        'UltraToolbarsManager1
        '
        Me.UltraToolbarsManager1.DesignerFlags = 1
        Me.UltraToolbarsManager1.DockWithinContainer = Me
        '
        '_PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Left
        '
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Left.Name = "_PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Left"
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 300)
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Left.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Right
        '
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(471, 0)
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Right.Name = "_PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Right"
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 300)
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Right.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Top
        '
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Top.Name = "_PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Top"
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(471, 0)
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Top.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Bottom
        '
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 300)
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Bottom.Name = "_PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Bottom"
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(471, 0)
        Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.UltraToolbarsManager1
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.SplitContainer1.FixedPanel = System.Windows.Forms.FixedPanel.Panel1
        Me.SplitContainer1.Location = New System.Drawing.Point(0, 0)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.Button1)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.UltraGrid1)
        Me.SplitContainer1.Size = New System.Drawing.Size(471, 300)
        Me.SplitContainer1.SplitterDistance = 29
        Me.SplitContainer1.TabIndex = 21
        '
        'PluginCtlPriteRenNumbers
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me._PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Top)
        Me.Name = "PluginCtlPriteRenNumbers"
        Me.Size = New System.Drawing.Size(471, 300)
        CType(Me.UltraGrid1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        CType(Me.SplitContainer1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents UltraToolbarsManager1 As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
    Friend WithEvents _PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _PluginCtlPriteRenNumbers_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents UltraGrid1 As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents UltraGridExcelExporter1 As Infragistics.Win.UltraWinGrid.ExcelExport.UltraGridExcelExporter
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer

End Class
