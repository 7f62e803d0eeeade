<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ctlUgFilterNumeric
	Inherits System.Windows.Forms.UserControl

	'UserControl overrides dispose to clean up the component list.
	<System.Diagnostics.DebuggerNonUserCode()> _
	Protected Overrides Sub Dispose(ByVal disposing As Boolean)
		If disposing AndAlso components IsNot Nothing Then
			components.Dispose()
		End If
		MyBase.Dispose(disposing)
	End Sub
	Friend WithEvents tb1 As System.Windows.Forms.TextBox

	'Required by the Windows Form Designer
	Private components As System.ComponentModel.IContainer

	'NOTE: The following procedure is required by the Windows Form Designer
	'It can be modified using the Windows Form Designer.  
	'Do not modify it using the code editor.
	<System.Diagnostics.DebuggerStepThrough()> _
	Private Sub InitializeComponent()
		Me.tb1 = New System.Windows.Forms.TextBox
		Me.tb2 = New System.Windows.Forms.TextBox
		Me.SuspendLayout()
		'
		'tb1
		'
		Me.tb1.Location = New System.Drawing.Point(0, 0)
		Me.tb1.Name = "tb1"
		Me.tb1.Size = New System.Drawing.Size(50, 20)
		Me.tb1.TabIndex = 0
		'
		'tb2
		'
		Me.tb2.Location = New System.Drawing.Point(50, 0)
		Me.tb2.Name = "tb2"
		Me.tb2.Size = New System.Drawing.Size(50, 20)
		Me.tb2.TabIndex = 1
		'
		'ctlUgFilterNumeric
		'
		Me.Controls.Add(Me.tb2)
		Me.Controls.Add(Me.tb1)
		Me.Name = "ctlUgFilterNumeric"
		Me.Size = New System.Drawing.Size(100, 20)
		Me.ResumeLayout(False)
		Me.PerformLayout()

	End Sub
	Friend WithEvents tb2 As System.Windows.Forms.TextBox

End Class
