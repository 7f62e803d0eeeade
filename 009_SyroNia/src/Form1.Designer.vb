<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class Form1
  Inherits System.Windows.Forms.Form

  'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

  'Wird vom Windows Form-Designer benötigt.
  Private components As System.ComponentModel.IContainer

  'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
  'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
  'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
  <System.Diagnostics.DebuggerStepThrough()>
  Private Sub InitializeComponent()
    Me.components = New System.ComponentModel.Container()
    Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
    Me.Button1 = New System.Windows.Forms.Button()
    Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
    Me.NumericUpDown1 = New System.Windows.Forms.NumericUpDown()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.Label2 = New System.Windows.Forms.Label()
    Me.Button2 = New System.Windows.Forms.Button()
    Me.Button3 = New System.Windows.Forms.Button()
    Me.Panel1 = New System.Windows.Forms.Panel()
    Me.PictureBox1 = New System.Windows.Forms.PictureBox()
    Me.Label3 = New System.Windows.Forms.Label()
    CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.Panel1.SuspendLayout()
    CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
    Me.SuspendLayout()
    '
    'Button1
    '
    Me.Button1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.Button1.Location = New System.Drawing.Point(12, 230)
    Me.Button1.Name = "Button1"
    Me.Button1.Size = New System.Drawing.Size(59, 20)
    Me.Button1.TabIndex = 0
    Me.Button1.Text = "wählen"
    Me.Button1.UseVisualStyleBackColor = True
    '
    'NumericUpDown1
    '
    Me.NumericUpDown1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.NumericUpDown1.Location = New System.Drawing.Point(116, 230)
    Me.NumericUpDown1.Maximum = New Decimal(New Integer() {10, 0, 0, 0})
    Me.NumericUpDown1.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
    Me.NumericUpDown1.Name = "NumericUpDown1"
    Me.NumericUpDown1.Size = New System.Drawing.Size(43, 20)
    Me.NumericUpDown1.TabIndex = 2
    Me.NumericUpDown1.Value = New Decimal(New Integer() {1, 0, 0, 0})
    '
    'Label1
    '
    Me.Label1.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.Label1.AutoSize = True
    Me.Label1.Location = New System.Drawing.Point(77, 234)
    Me.Label1.Name = "Label1"
    Me.Label1.Size = New System.Drawing.Size(33, 13)
    Me.Label1.TabIndex = 3
    Me.Label1.Text = "warte"
    '
    'Label2
    '
    Me.Label2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
    Me.Label2.AutoSize = True
    Me.Label2.Location = New System.Drawing.Point(165, 234)
    Me.Label2.Name = "Label2"
    Me.Label2.Size = New System.Drawing.Size(12, 13)
    Me.Label2.TabIndex = 4
    Me.Label2.Text = "s"
    '
    'Button2
    '
    Me.Button2.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.Button2.Location = New System.Drawing.Point(282, 234)
    Me.Button2.Name = "Button2"
    Me.Button2.Size = New System.Drawing.Size(69, 20)
    Me.Button2.TabIndex = 5
    Me.Button2.Text = "OK"
    Me.Button2.UseVisualStyleBackColor = True
    '
    'Button3
    '
    Me.Button3.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
    Me.Button3.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.Button3.Location = New System.Drawing.Point(357, 234)
    Me.Button3.Name = "Button3"
    Me.Button3.Size = New System.Drawing.Size(69, 20)
    Me.Button3.TabIndex = 6
    Me.Button3.Text = "Abbrechen"
    Me.Button3.UseVisualStyleBackColor = True
    '
    'Panel1
    '
    Me.Panel1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right) _
            Or System.Windows.Forms.AnchorStyles.Top) _
            Or System.Windows.Forms.AnchorStyles.Left, System.Windows.Forms.AnchorStyles)
    Me.Panel1.AutoScroll = True
    Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
    Me.Panel1.Controls.Add(Me.Label3)
    Me.Panel1.Controls.Add(Me.PictureBox1)
    Me.Panel1.Location = New System.Drawing.Point(12, 12)
    Me.Panel1.Name = "Panel1"
    Me.Panel1.Size = New System.Drawing.Size(413, 212)
    Me.Panel1.TabIndex = 7
    '
    'PictureBox1
    '
    Me.PictureBox1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
    Me.PictureBox1.Location = New System.Drawing.Point(0, 0)
    Me.PictureBox1.Name = "PictureBox1"
    Me.PictureBox1.Size = New System.Drawing.Size(0, 0)
    Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
    Me.PictureBox1.TabIndex = 0
    Me.PictureBox1.TabStop = False
    '
    'Label3
    '
    Me.Label3.AutoSize = True
    Me.Label3.Location = New System.Drawing.Point(3, 9)
    Me.Label3.Name = "Label3"
    Me.Label3.Size = New System.Drawing.Size(0, 13)
    Me.Label3.TabIndex = 1
    '
    'Form1
    '
    Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
    Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
    Me.CancelButton = Me.Button3
    Me.ClientSize = New System.Drawing.Size(438, 261)
    Me.Controls.Add(Me.Panel1)
    Me.Controls.Add(Me.Button3)
    Me.Controls.Add(Me.Button2)
    Me.Controls.Add(Me.Label2)
    Me.Controls.Add(Me.Label1)
    Me.Controls.Add(Me.NumericUpDown1)
    Me.Controls.Add(Me.Button1)
    Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
    Me.Name = "Form1"
    Me.Text = "Bildschirmausschnitt"
    CType(Me.NumericUpDown1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.Panel1.ResumeLayout(False)
    Me.Panel1.PerformLayout()
    CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
    Me.ResumeLayout(False)
    Me.PerformLayout()

  End Sub

  Friend WithEvents Button1 As Windows.Forms.Button
  Friend WithEvents Timer1 As Windows.Forms.Timer
  Friend WithEvents NumericUpDown1 As Windows.Forms.NumericUpDown
  Friend WithEvents Label1 As Windows.Forms.Label
  Friend WithEvents Label2 As Windows.Forms.Label
  Friend WithEvents Button2 As Windows.Forms.Button
  Friend WithEvents Button3 As Windows.Forms.Button
  Friend WithEvents Panel1 As Windows.Forms.Panel
  Friend WithEvents PictureBox1 As Windows.Forms.PictureBox
  Friend WithEvents Label3 As Windows.Forms.Label
End Class
