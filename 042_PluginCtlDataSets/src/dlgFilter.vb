''' <summary>
''' Picks one of the saved filters (lstFilterValues), shown as they read for the current record.
''' </summary>
Public Class dlgFilter
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The field is public, and this form never fills it. Code outside the form reaches its items
    ''' and selection only through it.
    ''' </summary>
    Public ListBox1 As New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False}
    ''' <summary>
    ''' Both buttons close the dialog through their DialogResult. AcceptButton and CancelButton
    ''' below tie them to Enter and Escape.
    ''' </summary>
    Private OK_Button As New Button With {.DialogResult = DialogResult.OK, .Dock = DockStyle.Right}
    Private Cancel_Button As New Button With {.DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right}

    Public Sub New()
        Dim pnl As New Panel With {.Dock = DockStyle.Bottom, .Height = 30}
        OK_Button.Text = clsGlobal.AssemblyResourceManager.GetString("OK", "OK")
        Cancel_Button.Text = clsGlobal.AssemblyResourceManager.GetString("Cancel", "Abbrechen")
        pnl.Controls.AddRange(New Control() {OK_Button, Cancel_Button})
        Controls.Add(ListBox1)
        Controls.Add(pnl)
        AcceptButton = OK_Button
        CancelButton = Cancel_Button
        Text = clsGlobal.AssemblyResourceManager.GetString("dlgFilter_Text", "Filter")
        StartPosition = FormStartPosition.CenterParent
        Size = New Size(600, 300)
    End Sub
End Class
