<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PluginCtlPepsView
   Inherits System.Windows.Forms.UserControl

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
      Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
      Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
      Me.UltraToolbarsManager1 = New Infragistics.Win.UltraWinToolbars.UltraToolbarsManager(Me.components)
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Left = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Right = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Top = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Bottom = New Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
      Me.PictureBox1 = New System.Windows.Forms.PictureBox
      Me.BackgroundWorker1 = New AbortableBackgroundWorker()
      Me.StatusStrip1.SuspendLayout()
      CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).BeginInit()
      CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
      Me.SuspendLayout()
      '
      'StatusStrip1
      '
      Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
      Me.StatusStrip1.Location = New System.Drawing.Point(0, 128)
      Me.StatusStrip1.Name = "StatusStrip1"
      Me.StatusStrip1.Size = New System.Drawing.Size(150, 22)
      Me.StatusStrip1.TabIndex = 1
      Me.StatusStrip1.Text = "StatusStrip1"
      '
      'ToolStripStatusLabel1
      '
      Me.ToolStripStatusLabel1.DoubleClickEnabled = True
      Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
      Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(104, 17)
      Me.ToolStripStatusLabel1.Spring = True
      Me.ToolStripStatusLabel1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
      '
      'UltraToolbarsManager1
      '
      Me.UltraToolbarsManager1.DesignerFlags = 1
      Me.UltraToolbarsManager1.DockWithinContainer = Me
      '
      '_PluginCtlPepsView_Toolbars_Dock_Area_Left
      '
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Left.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Left.BackColor = System.Drawing.SystemColors.Control
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Left.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Left
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Left.ForeColor = System.Drawing.SystemColors.ControlText
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Left.Location = New System.Drawing.Point(0, 0)
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Left.Name = "_PluginCtlPepsView_Toolbars_Dock_Area_Left"
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Left.Size = New System.Drawing.Size(0, 128)
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Left.ToolbarsManager = Me.UltraToolbarsManager1
      '
      '_PluginCtlPepsView_Toolbars_Dock_Area_Right
      '
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Right.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Right.BackColor = System.Drawing.SystemColors.Control
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Right.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Right
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Right.ForeColor = System.Drawing.SystemColors.ControlText
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Right.Location = New System.Drawing.Point(150, 0)
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Right.Name = "_PluginCtlPepsView_Toolbars_Dock_Area_Right"
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Right.Size = New System.Drawing.Size(0, 128)
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Right.ToolbarsManager = Me.UltraToolbarsManager1
      '
      '_PluginCtlPepsView_Toolbars_Dock_Area_Top
      '
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Top.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Top.BackColor = System.Drawing.SystemColors.Control
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Top.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Top
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Top.ForeColor = System.Drawing.SystemColors.ControlText
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Top.Location = New System.Drawing.Point(0, 0)
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Top.Name = "_PluginCtlPepsView_Toolbars_Dock_Area_Top"
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Top.Size = New System.Drawing.Size(150, 0)
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Top.ToolbarsManager = Me.UltraToolbarsManager1
      '
      '_PluginCtlPepsView_Toolbars_Dock_Area_Bottom
      '
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Bottom.AccessibleRole = System.Windows.Forms.AccessibleRole.Grouping
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Bottom.BackColor = System.Drawing.SystemColors.Control
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Bottom.DockedPosition = Infragistics.Win.UltraWinToolbars.DockedPosition.Bottom
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Bottom.ForeColor = System.Drawing.SystemColors.ControlText
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Bottom.Location = New System.Drawing.Point(0, 128)
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Bottom.Name = "_PluginCtlPepsView_Toolbars_Dock_Area_Bottom"
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Bottom.Size = New System.Drawing.Size(150, 0)
      Me._PluginCtlPepsView_Toolbars_Dock_Area_Bottom.ToolbarsManager = Me.UltraToolbarsManager1
      '
      'PictureBox1
      '
      Me.PictureBox1.Dock = System.Windows.Forms.DockStyle.Fill
      Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
      Me.PictureBox1.Name = "PictureBox1"
      Me.PictureBox1.Size = New System.Drawing.Size(150, 128)
      Me.PictureBox1.TabIndex = 6
      Me.PictureBox1.TabStop = False
      '
      'PluginCtlPepsView
      '
      Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
      Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
      Me.Controls.Add(Me.PictureBox1)
      Me.Controls.Add(Me._PluginCtlPepsView_Toolbars_Dock_Area_Left)
      Me.Controls.Add(Me._PluginCtlPepsView_Toolbars_Dock_Area_Right)
      Me.Controls.Add(Me._PluginCtlPepsView_Toolbars_Dock_Area_Bottom)
      Me.Controls.Add(Me.StatusStrip1)
      Me.Controls.Add(Me._PluginCtlPepsView_Toolbars_Dock_Area_Top)
      Me.Name = "PluginCtlPepsView"
      Me.StatusStrip1.ResumeLayout(False)
      Me.StatusStrip1.PerformLayout()
      CType(Me.UltraToolbarsManager1, System.ComponentModel.ISupportInitialize).EndInit()
      CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
      Me.ResumeLayout(False)
      Me.PerformLayout()

   End Sub

   Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
   Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
   Friend WithEvents UltraToolbarsManager1 As Infragistics.Win.UltraWinToolbars.UltraToolbarsManager
   Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
   Friend WithEvents _PluginCtlPepsView_Toolbars_Dock_Area_Left As Global.Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
   Friend WithEvents _PluginCtlPepsView_Toolbars_Dock_Area_Right As Global.Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
   Friend WithEvents _PluginCtlPepsView_Toolbars_Dock_Area_Bottom As Global.Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
   Friend WithEvents _PluginCtlPepsView_Toolbars_Dock_Area_Top As Global.Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea
   Friend WithEvents BackgroundWorker1 As AbortableBackgroundWorker

End Class
