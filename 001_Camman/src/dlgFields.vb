''' <summary>
''' Base of the small input dialogs: a two-column table (label, control) above OK and Cancel.
''' A derived dialog adds its rows with AddRow in its own InitializeComponent.
''' </summary>
Public Class dlgFields
  Inherits System.Windows.Forms.Form

  Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
  Friend WithEvents PanelButtons As System.Windows.Forms.FlowLayoutPanel
  Friend WithEvents OK_Button As System.Windows.Forms.Button
  Friend WithEvents Cancel_Button As System.Windows.Forms.Button

  Public Sub New()
    InitializeComponent()
  End Sub

  Private Sub InitializeComponent()
    Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel()
    Me.PanelButtons = New System.Windows.Forms.FlowLayoutPanel()
    Me.OK_Button = New System.Windows.Forms.Button()
    Me.Cancel_Button = New System.Windows.Forms.Button()
    Me.PanelButtons.SuspendLayout()
    Me.SuspendLayout()
    '
    'TableLayoutPanel1
    '
    Me.TableLayoutPanel1.AutoScroll = True
    Me.TableLayoutPanel1.ColumnCount = 2
    Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.AutoSize))
    Me.TableLayoutPanel1.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
    Me.TableLayoutPanel1.Dock = System.Windows.Forms.DockStyle.Fill
    Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
    Me.TableLayoutPanel1.Padding = New System.Windows.Forms.Padding(6)
    Me.TableLayoutPanel1.TabIndex = 0
    '
    'PanelButtons
    '
    Me.PanelButtons.Controls.AddRange(New System.Windows.Forms.Control() {Me.Cancel_Button, Me.OK_Button})
    Me.PanelButtons.Dock = System.Windows.Forms.DockStyle.Bottom
    Me.PanelButtons.FlowDirection = System.Windows.Forms.FlowDirection.RightToLeft
    Me.PanelButtons.Height = 35
    Me.PanelButtons.Name = "PanelButtons"
    '
    'OK_Button
    '
    Me.OK_Button.Name = "OK_Button"
    Me.OK_Button.Size = New System.Drawing.Size(90, 25)
    Me.OK_Button.Text = "OK"
    '
    'Cancel_Button
    '
    Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.Cancel_Button.Name = "Cancel_Button"
    Me.Cancel_Button.Size = New System.Drawing.Size(90, 25)
    Me.Cancel_Button.Text = "Abbrechen"
    '
    'dlgFields
    '
    Me.AcceptButton = Me.OK_Button
    Me.CancelButton = Me.Cancel_Button
    Me.ClientSize = New System.Drawing.Size(460, 200)
    Me.Controls.Add(Me.TableLayoutPanel1)
    Me.Controls.Add(Me.PanelButtons)
    Me.MaximizeBox = False
    Me.MinimizeBox = False
    Me.Name = "dlgFields"
    Me.ShowInTaskbar = False
    Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
    Me.PanelButtons.ResumeLayout(False)
    Me.ResumeLayout(False)
  End Sub

  ''' <summary>Adds one row: the caption (label text) and the control, which fills the second column.</summary>
  Protected Sub AddRow(strCaption As String, ctl As System.Windows.Forms.Control)
    ' The control always fills its cell. Only the caption label is auto-sized and anchored left.
    ctl.Dock = System.Windows.Forms.DockStyle.Fill
    ' A row without a caption puts the control across both columns, as used for check boxes and
    ' grids.
    If strCaption Is Nothing Then
      Me.TableLayoutPanel1.Controls.Add(ctl)
      Me.TableLayoutPanel1.SetColumnSpan(ctl, 2)
    Else
      ' With ColumnCount 2, the panel places controls in the order they are added. The label
      ' therefore lands in column 0 and the control in column 1 of the same row, so these two Add
      ' calls must stay in this order.
      Me.TableLayoutPanel1.Controls.Add(New System.Windows.Forms.Label With {.Text = strCaption, .AutoSize = True, .Anchor = System.Windows.Forms.AnchorStyles.Left})
      Me.TableLayoutPanel1.Controls.Add(ctl)
    End If
  End Sub

  ''' <summary>OK runs Accept of the derived dialog; False keeps the dialog open.</summary>
  Protected Overridable Function Accept() As Boolean
    ' By default every input is accepted.
    Return True
  End Function

  Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
    Try
      ' When Accept returns False, no DialogResult is set and the dialog stays open. An exception
      ' thrown by Accept is shown here, and the dialog also stays open.
      If Not Accept() Then Exit Sub
      ' OK_Button has no DialogResult of its own, so OK is set only after Accept succeeds.
      Me.DialogResult = System.Windows.Forms.DialogResult.OK
      Me.Close()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>Also closes the modeless dialogs (dlgFilesFilter), which a DialogResult alone does not close.</summary>
  Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
    Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    Me.Close()
  End Sub

End Class
