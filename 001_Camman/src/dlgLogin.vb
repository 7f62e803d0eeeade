''' <summary>
''' Login in LoginMode Dialog: the user picks or types the login name (list: setting LoginUsers,
''' separated by ";"); OK writes it to the setting LoginUser.
''' </summary>
Public Class dlgLogin
  Inherits System.Windows.Forms.Form

  Friend WithEvents Label1 As System.Windows.Forms.Label
  Friend WithEvents ComboBox1 As System.Windows.Forms.ComboBox
  Friend WithEvents OK_Button As System.Windows.Forms.Button
  Friend WithEvents Cancel_Button As System.Windows.Forms.Button

  Public Sub New()
    InitializeComponent()
  End Sub

  Private Sub InitializeComponent()
    Me.Label1 = New System.Windows.Forms.Label()
    Me.ComboBox1 = New System.Windows.Forms.ComboBox()
    Me.OK_Button = New System.Windows.Forms.Button()
    Me.Cancel_Button = New System.Windows.Forms.Button()
    Me.SuspendLayout()
    '
    'Label1
    '
    Me.Label1.AutoSize = True
    Me.Label1.Location = New System.Drawing.Point(12, 15)
    Me.Label1.Name = "Label1"
    Me.Label1.Text = "Benutzer"
    '
    'ComboBox1
    '
    Me.ComboBox1.Location = New System.Drawing.Point(90, 12)
    Me.ComboBox1.Name = "ComboBox1"
    Me.ComboBox1.Size = New System.Drawing.Size(220, 21)
    Me.ComboBox1.TabIndex = 0
    '
    'OK_Button
    '
    Me.OK_Button.Location = New System.Drawing.Point(124, 50)
    Me.OK_Button.Name = "OK_Button"
    Me.OK_Button.Size = New System.Drawing.Size(90, 25)
    Me.OK_Button.TabIndex = 1
    Me.OK_Button.Text = "OK"
    '
    'Cancel_Button
    '
    Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.Cancel_Button.Location = New System.Drawing.Point(220, 50)
    Me.Cancel_Button.Name = "Cancel_Button"
    Me.Cancel_Button.Size = New System.Drawing.Size(90, 25)
    Me.Cancel_Button.TabIndex = 2
    Me.Cancel_Button.Text = "Abbrechen"
    '
    'dlgLogin
    '
    Me.AcceptButton = Me.OK_Button
    Me.CancelButton = Me.Cancel_Button
    Me.ClientSize = New System.Drawing.Size(324, 88)
    Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.ComboBox1, Me.OK_Button, Me.Cancel_Button})
    Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "dlgLogin"
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
    Me.Text = "CAMMAN Login"
    Me.ResumeLayout(False)
    Me.PerformLayout()
  End Sub

  Private Sub dlgLogin_Load(sender As Object, e As EventArgs) Handles Me.Load
    ' Any exception in these steps is shown in a message box, and the steps after it are skipped.
    Try
      Me.Text = clsGlobal.Rm.GetString(Me.Name & "_Text", "CAMMAN Login")
      Label1.Text = clsGlobal.Rm.GetString(Me.Name & "_Label1", "Benutzer")
      ' Entries are trimmed and blank ones dropped, so "A; ;B" gives the items "A" and "B";
      ' duplicates are kept.
      For Each strUser As String In CStr(clsGlobal.StA("LoginUsers", "")).Split(";"c)
        If strUser.Trim.Length > 0 Then ComboBox1.Items.Add(strUser.Trim)
      Next
      ' The stored name is shown even if it is not in the list.
      ComboBox1.Text = CStr(clsGlobal.StA("LoginUser", ""))
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>An empty name is refused; the dialog stays open.</summary>
  Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
    Try
      ' The name is trimmed first, so a name of only spaces is refused too.
      If ComboBox1.Text.Trim.Length = 0 Then Exit Sub
      ' The trimmed name is stored, so the next load shows it without surrounding spaces.
      clsGlobal.StA("LoginUser", Nothing) = ComboBox1.Text.Trim
      Me.DialogResult = System.Windows.Forms.DialogResult.OK
      Me.Close()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

End Class
