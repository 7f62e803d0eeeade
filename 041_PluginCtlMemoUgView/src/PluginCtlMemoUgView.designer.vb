<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PluginCtlMemoUgView
    Inherits System.Windows.Forms.UserControl

    'UserControl-Ã¼berschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benÃ¶tigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.UltraGrid1 = New Infragistics.Win.UltraWinGrid.UltraGrid()
        Me.UltraToolbarsManager1 = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea()
        Me.UltraGridExcelExporter1 = New Infragistics.Win.UltraWinGrid.ExcelExport.UltraGridExcelExporter(Me.components)
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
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
        Me.Button1.Size = New System.Drawing.Size(25, 300)
        Me.Button1.TabIndex = 0
        Me.Button1.UseVisualStyleBackColor = True
        '
        'UltraGrid1
        '
        Me.UltraGrid1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UltraGrid1.Location = New System.Drawing.Point(0, 0)
        Me.UltraGrid1.Name = "UltraGrid1"
        Me.UltraGrid1.Size = New System.Drawing.Size(442, 300)
        Me.UltraGrid1.TabIndex = 14
        Me.UltraGrid1.Text = "UltraGrid1"
        '
        'UltraToolbarsManager1
        '
        Me.UltraToolbarsManager1.DesignerFlags = 1
        Me.UltraToolbarsManager1.DockWithinContainer = Me
        '
        '_PluginCtlMemoUgView_Toolbars_Dock_Area_Left
        '
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Left.Name = "_PluginCtlMemoUgView_Toolbars_Dock_Area_Left"
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 300)
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Left.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_PluginCtlMemoUgView_Toolbars_Dock_Area_Right
        '
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(471, 0)
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Right.Name = "_PluginCtlMemoUgView_Toolbars_Dock_Area_Right"
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 300)
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Right.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_PluginCtlMemoUgView_Toolbars_Dock_Area_Top
        '
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Top.Name = "_PluginCtlMemoUgView_Toolbars_Dock_Area_Top"
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(471, 0)
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Top.ToolbarsManager = Me.UltraToolbarsManager1
        '
        '_PluginCtlMemoUgView_Toolbars_Dock_Area_Bottom
        '
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 300)
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Bottom.Name = "_PluginCtlMemoUgView_Toolbars_Dock_Area_Bottom"
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(471, 0)
        Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.UltraToolbarsManager1
        '
        'UltraGridExcelExporter1
        '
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
        Me.SplitContainer1.SplitterDistance = 25
        Me.SplitContainer1.TabIndex = 27
        '
        'PluginCtlMemoUgView
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.Controls.Add(Me.SplitContainer1)
        Me.Controls.Add(Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Left)
        Me.Controls.Add(Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Right)
        Me.Controls.Add(Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Bottom)
        Me.Controls.Add(Me._PluginCtlMemoUgView_Toolbars_Dock_Area_Top)
        Me.Name = "PluginCtlMemoUgView"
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
    Friend WithEvents _PluginCtlMemoUgView_Toolbars_Dock_Area_Left As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _PluginCtlMemoUgView_Toolbars_Dock_Area_Right As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _PluginCtlMemoUgView_Toolbars_Dock_Area_Bottom As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents _PluginCtlMemoUgView_Toolbars_Dock_Area_Top As Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
    Friend WithEvents Button1 As Windows.Forms.Button
    Friend WithEvents UltraGrid1 As Infragistics.Win.UltraWinGrid.UltraGrid
    Friend WithEvents UltraGridExcelExporter1 As Infragistics.Win.UltraWinGrid.ExcelExport.UltraGridExcelExporter
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
End Class
