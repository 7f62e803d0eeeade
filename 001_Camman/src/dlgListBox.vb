''' <summary>
''' Selection dialog with one list: the caller fills ListBox1, sets its selection mode and reads the
''' selected items after OK. dlgDemo (demo zip files), dlgPro (running PEPS windows) and dlgCtlFileDir
''' (subfolders) are this dialog under their own names.
''' </summary>
Public Class dlgListBox
  Inherits System.Windows.Forms.Form

  Friend WithEvents ListBox1 As System.Windows.Forms.ListBox
  Friend WithEvents PanelButtons As System.Windows.Forms.FlowLayoutPanel
  Friend WithEvents OK_Button As System.Windows.Forms.Button
  Friend WithEvents Cancel_Button As System.Windows.Forms.Button

  Public Sub New()
    InitializeComponent()
  End Sub

  Private Sub InitializeComponent()
    Me.ListBox1 = New System.Windows.Forms.ListBox()
    Me.PanelButtons = New System.Windows.Forms.FlowLayoutPanel()
    Me.OK_Button = New System.Windows.Forms.Button()
    Me.Cancel_Button = New System.Windows.Forms.Button()
    Me.PanelButtons.SuspendLayout()
    Me.SuspendLayout()
    '
    'ListBox1
    '
    Me.ListBox1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.ListBox1.IntegralHeight = False
    Me.ListBox1.Name = "ListBox1"
    Me.ListBox1.TabIndex = 0
    '
    'PanelButtons
    '
    Me.PanelButtons.Controls.AddRange(New System.Windows.Forms.Control() {Me.Cancel_Button, Me.OK_Button})
    Me.PanelButtons.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.PanelButtons.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
    Me.PanelButtons.Height = 35
    Me.PanelButtons.Name = "PanelButtons"
    Me.PanelButtons.TabIndex = 1
    '
    'OK_Button
    '
    Me.OK_Button.DialogResult = System.Windows.Forms.DialogResult.OK
    Me.OK_Button.Name = "OK_Button"
    Me.OK_Button.Size = New System.Drawing.Size(90, 25)
    Me.OK_Button.TabIndex = 2
    Me.OK_Button.Text = "OK"
    '
    'Cancel_Button
    '
    Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.Cancel_Button.Name = "Cancel_Button"
    Me.Cancel_Button.Size = New System.Drawing.Size(90, 25)
    Me.Cancel_Button.TabIndex = 3
    Me.Cancel_Button.Text = "Abbrechen"
    '
    'dlgListBox
    '
    Me.AcceptButton = Me.OK_Button
    Me.CancelButton = Me.Cancel_Button
    Me.ClientSize = New System.Drawing.Size(520, 300)
    Me.Controls.Add(Me.ListBox1)
    Me.Controls.Add(Me.PanelButtons)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "dlgListBox"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.PanelButtons.ResumeLayout(False)
    Me.ResumeLayout(False)
  End Sub

  Private Sub ListBox1_DoubleClick(sender As Object, e As EventArgs) Handles ListBox1.DoubleClick
    If ListBox1.SelectedIndex > -1 Then
      Me.DialogResult = System.Windows.Forms.DialogResult.OK
      Me.Close()
    End If
  End Sub

End Class

''' <summary>Demo data: the *_Demo10.zip files to import (frmMdi.DsFromZipDemo).</summary>
Public Class dlgDemo
  Inherits dlgListBox
  Public Sub New()
    Me.Name = "dlgDemo"
    Me.Text = "DEMO"
  End Sub
End Class

''' <summary>The PEPS window to work with when several are open (clsPeps).</summary>
Public Class dlgPro
  Inherits dlgListBox
  Public Sub New()
    Me.Name = "dlgPro"
    Me.Text = "PEPS"
  End Sub
End Class

''' <summary>The subfolders to create below a folder (ctlFiles.GetSubDir).</summary>
Public Class dlgCtlFileDir
  Inherits dlgListBox
  Public Sub New()
    Me.Name = "dlgCtlFileDir"
  End Sub
End Class
