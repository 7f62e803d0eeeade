Partial Class MyWaitForm

    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
    Partial Friend Class WaitForm
        Inherits System.Windows.Forms.Form

        'Form overrides dispose to clean up the component list.
        <System.Diagnostics.DebuggerNonUserCode()>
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
        <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponent()
            Me.components = New System.ComponentModel.Container()
            Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
            Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
            Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
            Me.TimerProgress = New System.Windows.Forms.Timer(Me.components)
            Me.TimerStart = New System.Windows.Forms.Timer(Me.components)
            Me.StatusStrip1.SuspendLayout()
            Me.SuspendLayout()
            '
            'StatusStrip1
            '
            Me.StatusStrip1.AutoSize = False
            Me.StatusStrip1.BackColor = System.Drawing.SystemColors.Control
            Me.StatusStrip1.Dock = System.Windows.Forms.DockStyle.None
            Me.StatusStrip1.ImageScalingSize = New System.Drawing.Size(32, 32)
            Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
            Me.StatusStrip1.Location = New System.Drawing.Point(18, 17)
            Me.StatusStrip1.Name = "StatusStrip1"
            Me.StatusStrip1.Padding = New System.Windows.Forms.Padding(2, 0, 28, 0)
            Me.StatusStrip1.Size = New System.Drawing.Size(630, 42)
            Me.StatusStrip1.SizingGrip = False
            Me.StatusStrip1.TabIndex = 0
            Me.StatusStrip1.Text = "StatusStrip1"
            '
            'ToolStripStatusLabel1
            '
            Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
            Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(600, 37)
            Me.ToolStripStatusLabel1.Spring = True
            '
            'ProgressBar1
            '
            Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right, System.Windows.Forms.AnchorStyles)
            Me.ProgressBar1.Location = New System.Drawing.Point(18, 69)
            Me.ProgressBar1.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
            Me.ProgressBar1.Name = "ProgressBar1"
            Me.ProgressBar1.Size = New System.Drawing.Size(630, 19)
            Me.ProgressBar1.TabIndex = 1
            '
            'WaitForm
            '
            Me.AutoScaleDimensions = New System.Drawing.SizeF(12.0!, 25.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.BackColor = System.Drawing.SystemColors.ActiveCaption
            Me.ClientSize = New System.Drawing.Size(666, 104)
            Me.Controls.Add(Me.ProgressBar1)
            Me.Controls.Add(Me.StatusStrip1)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
            Me.Margin = New System.Windows.Forms.Padding(6, 6, 6, 6)
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "WaitForm"
            Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
            Me.Text = "WaitForm"
            Me.StatusStrip1.ResumeLayout(False)
            Me.StatusStrip1.PerformLayout()
            Me.ResumeLayout(False)

        End Sub

        Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
        Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
        Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
        Friend WithEvents TimerProgress As System.Windows.Forms.Timer
        Friend WithEvents TimerStart As System.Windows.Forms.Timer

    End Class

End Class
