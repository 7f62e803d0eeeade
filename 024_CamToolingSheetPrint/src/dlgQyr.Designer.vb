<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class dlgQyr
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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
        Me.cmd_set = New System.Windows.Forms.Button()
        Me.cmd_nc = New System.Windows.Forms.Button()
        Me.cmd_xls = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'cmd_set
        '
        Me.cmd_set.Location = New System.Drawing.Point(12, 12)
        Me.cmd_set.Name = "cmd_set"
        Me.cmd_set.Size = New System.Drawing.Size(127, 31)
        Me.cmd_set.TabIndex = 0
        Me.cmd_set.Text = "Einrichteblatt"
        Me.cmd_set.UseVisualStyleBackColor = True
        '
        'cmd_nc
        '
        Me.cmd_nc.Location = New System.Drawing.Point(12, 49)
        Me.cmd_nc.Name = "cmd_nc"
        Me.cmd_nc.Size = New System.Drawing.Size(127, 31)
        Me.cmd_nc.TabIndex = 1
        Me.cmd_nc.Text = "NC-Datei"
        Me.cmd_nc.UseVisualStyleBackColor = True
        '
        'cmd_xls
        '
        Me.cmd_xls.Location = New System.Drawing.Point(12, 86)
        Me.cmd_xls.Name = "cmd_xls"
        Me.cmd_xls.Size = New System.Drawing.Size(127, 31)
        Me.cmd_xls.TabIndex = 2
        Me.cmd_xls.Text = "XLS(X)-Datei"
        Me.cmd_xls.UseVisualStyleBackColor = True
        '
        'dlgQyr
        '
        Me.AcceptButton = Me.cmd_set
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(153, 131)
        Me.Controls.Add(Me.cmd_xls)
        Me.Controls.Add(Me.cmd_nc)
        Me.Controls.Add(Me.cmd_set)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "dlgQyr"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Druckauswahl"
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmd_set As Button
    Friend WithEvents cmd_nc As Button
    Friend WithEvents cmd_xls As Button
End Class
