''' <summary>
''' Picks one of the configured report filters (ListBox1 holds their texts in lstFilterValues order).
''' </summary>
Public Class dlgFilter
    Inherits Form

    ''' <summary>
    ''' IntegralHeight is off so the list fills its docked area exactly rather than shrinking to
    ''' whole rows; the caller fills it.
    ''' </summary>
    Friend WithEvents ListBox1 As New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False}
    Friend WithEvents OK_Button As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Right}
    Friend WithEvents Cancel_Button As New Button With {.DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right}

    Public Sub New()
        Text = clsGlobal.RmI.GetString("dlgFilter_Text", "Filter")
        Cancel_Button.Text = clsGlobal.RmI.GetString("dlgFilter_Cancel_Button_Text", "Abbrechen")
        Dim pnl As New Panel With {.Dock = DockStyle.Bottom, .Height = 30}
        ' Docking runs from the last-added control to the first, so Cancel takes the far right of
        ' the panel and OK sits to its left.
        pnl.Controls.AddRange({OK_Button, Cancel_Button})
        ' The Fill list is added before the bottom panel, so the panel claims its 30 pixels first
        ' and the list gets the rest.
        Controls.AddRange({ListBox1, pnl})
        AcceptButton = OK_Button
        CancelButton = Cancel_Button
        StartPosition = FormStartPosition.CenterParent
        Size = New Size(400, 300)
    End Sub

    ''' <summary>
    ''' Setting DialogResult on a modal form closes it, so a double-click confirms just like OK.
    ''' </summary>
    Private Sub ListBox1_DoubleClick(sender As Object, e As EventArgs) Handles ListBox1.DoubleClick
        DialogResult = DialogResult.OK
    End Sub
End Class
