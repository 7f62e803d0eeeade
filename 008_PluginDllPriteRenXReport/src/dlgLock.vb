''' <summary>
''' Asks for the comment of a lock or unlock (TextBox1).
''' </summary>
Public Class dlgLock
    Inherits Form

    ''' <summary>
    ''' Multiline lets the comment span several lines.
    ''' </summary>
    Friend WithEvents TextBox1 As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True}
    Friend WithEvents OK_Button As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Right}
    Friend WithEvents Cancel_Button As New Button With {.DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right}

    Public Sub New()
        Text = clsGlobal.RmI.GetString("dlgLock_Text", "Kommentar")
        Cancel_Button.Text = clsGlobal.RmI.GetString("dlgLock_Cancel_Button_Text", "Abbrechen")
        Dim pnl As New Panel With {.Dock = DockStyle.Bottom, .Height = 30}
        pnl.Controls.AddRange({OK_Button, Cancel_Button})
        Controls.AddRange({TextBox1, pnl})
        ' Only CancelButton is set, so Esc still cancels while Enter in the multiline box inserts
        ' a line break instead of confirming the dialog.
        CancelButton = Cancel_Button
        StartPosition = FormStartPosition.CenterParent
        Size = New Size(400, 200)
    End Sub
End Class
