''' <summary>
''' Plain message dialog: the caller puts its content (text box, grid, tree) into Panel1 and shows
''' or hides the OK, Ignore and Cancel buttons.
''' </summary>
Public Class dlgInfo
  Inherits System.Windows.Forms.Form

  Friend WithEvents Panel1 As System.Windows.Forms.Panel
  Friend WithEvents PanelButtons As System.Windows.Forms.FlowLayoutPanel
  Friend WithEvents OK_Button As System.Windows.Forms.Button
  ''' <summary>
  ''' Hidden by default. When a caller shows it, it closes the dialog with Ignore through its
  ''' DialogResult.
  ''' </summary>
  Friend WithEvents Ignor_Button As System.Windows.Forms.Button
  Friend WithEvents Cancel_Button As System.Windows.Forms.Button

  Public Sub New()
    InitializeComponent()
  End Sub

  Private Sub InitializeComponent()
    Me.Panel1 = New System.Windows.Forms.Panel()
    Me.PanelButtons = New System.Windows.Forms.FlowLayoutPanel()
    Me.OK_Button = New System.Windows.Forms.Button()
    Me.Ignor_Button = New System.Windows.Forms.Button()
    Me.Cancel_Button = New System.Windows.Forms.Button()
    Me.PanelButtons.SuspendLayout()
    Me.SuspendLayout()
    '
    'Panel1
    '
    Me.Panel1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.Panel1.Name = "Panel1"
    Me.Panel1.TabIndex = 0
    '
    'PanelButtons
    '
    Me.PanelButtons.Controls.AddRange(New System.Windows.Forms.Control() {Me.Cancel_Button, Me.Ignor_Button, Me.OK_Button})
    Me.PanelButtons.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.PanelButtons.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
    Me.PanelButtons.Height = 35
    Me.PanelButtons.Name = "PanelButtons"
    Me.PanelButtons.TabIndex = 1
    '
    'OK_Button
    '
    Me.OK_Button.Name = "OK_Button"
    Me.OK_Button.Size = New System.Drawing.Size(90, 25)
    Me.OK_Button.TabIndex = 2
    Me.OK_Button.Text = "OK"
    '
    'Ignor_Button
    '
    Me.Ignor_Button.DialogResult = System.Windows.Forms.DialogResult.Ignore
    Me.Ignor_Button.Name = "Ignor_Button"
    Me.Ignor_Button.Size = New System.Drawing.Size(90, 25)
    Me.Ignor_Button.TabIndex = 3
    Me.Ignor_Button.Text = "Ignorieren"
    Me.Ignor_Button.Visible = False
    '
    'Cancel_Button
    '
    Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.Cancel_Button.Name = "Cancel_Button"
    Me.Cancel_Button.Size = New System.Drawing.Size(90, 25)
    Me.Cancel_Button.TabIndex = 4
    Me.Cancel_Button.Text = "Abbrechen"
    '
    'dlgInfo
    '
    Me.AcceptButton = Me.OK_Button
    Me.CancelButton = Me.Cancel_Button
    Me.ClientSize = New System.Drawing.Size(640, 420)
    Me.Controls.Add(Me.Panel1)
    Me.Controls.Add(Me.PanelButtons)
    Me.MinimizeBox = False
    Me.Name = "dlgInfo"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.PanelButtons.ResumeLayout(False)
    Me.ResumeLayout(False)
  End Sub

  ''' <summary>Public, so a caller can also close the dialog with OK from its own control (double-click).</summary>
  Public Overridable Sub OK_Button_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OK_Button.Click
    ' OK_Button has no DialogResult of its own, so this handler sets it. An override, such as the
    ' one in dlgFileSearchCheck, replaces the closing entirely.
    Me.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.Close()
  End Sub

End Class
