''' <summary>
''' Shows the bill-of-materials rows before frmBom writes them (CSV or xlsx): OK writes them, Cancel does not.
''' </summary>
Public Class dlgCsv
  Inherits Form

  Friend ReadOnly DataGridView1 As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False}
  Friend ReadOnly OK_Button As New Button With {.DialogResult = DialogResult.OK, .Text = "OK", .AutoSize = True}
  Friend ReadOnly Cancel_Button As New Button With {.DialogResult = DialogResult.Cancel, .Text = "Abbrechen", .AutoSize = True}

  Public Sub New()
    Name = "dlgCsv"
    Dim pnl As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .AutoSize = True}
    pnl.Controls.AddRange({Cancel_Button, OK_Button})
    Controls.Add(DataGridView1)
    Controls.Add(pnl)
    AcceptButton = OK_Button
    CancelButton = Cancel_Button
  End Sub

End Class
