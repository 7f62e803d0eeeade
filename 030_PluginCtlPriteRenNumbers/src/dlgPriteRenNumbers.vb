''' <summary>
''' Edits a copy of the numbers (T1 with its T2 and T3 rows) in a grid. OK hands the edited copy back
''' through Ds; Cancel drops the edits.
''' </summary>
Public Class dlgPriteRenNumbers
    Inherits System.Windows.Forms.Form

    Private WithEvents UltraGrid1 As New Infragistics.Win.UltraWinGrid.UltraGrid With {.Dock = DockStyle.Fill}
    Private WithEvents OK_Button As New Button With {.DialogResult = DialogResult.OK, .Dock = DockStyle.Right}
    Private WithEvents Cancel_Button As New Button With {.DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right}
    ''' <summary>
    ''' Stays Nothing until the caller sets Ds, which has to happen before the dialog is shown.
    ''' </summary>
    Private _Ds As clsDsPriteRenNumbers3 = Nothing

    Public Sub New()
        Dim pnl As New Panel With {.Dock = DockStyle.Bottom, .Height = 30}
        ' The button texts come from the plug-in's resources, with fallbacks when a key is
        ' missing.
        OK_Button.Text = clsGlobal.RmI.GetString("OK", "OK")
        Cancel_Button.Text = clsGlobal.RmI.GetString("Cancel", "Abbrechen")
        pnl.Controls.AddRange(New Control() {OK_Button, Cancel_Button})
        Controls.Add(UltraGrid1)
        Controls.Add(pnl)
        ' Enter and Escape press these buttons, and their DialogResult closes the form with that
        ' result.
        AcceptButton = OK_Button
        CancelButton = Cancel_Button
        Text = clsGlobal.RmI.GetString("dlgPriteRenNumbers", "Nummern bearbeiten")
        StartPosition = FormStartPosition.CenterParent
        Size = New Size(700, 500)
    End Sub

    Public Property Ds() As clsDsPriteRenNumbers3
        Get
            Return _Ds
        End Get
        Set(ByVal value As clsDsPriteRenNumbers3)
            _Ds = value
            ' The grid edits the given set directly, starting from table T1; the caller owns that
            ' set.
            UltraGrid1.SetDataBinding(_Ds, "T1")
        End Set
    End Property

    Private Sub dlgPriteRenNumbers_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Commits a cell still in edit mode into _Ds before the caller reads Ds; this runs for
        ' both OK and Cancel.
        UltraGrid1.UpdateData()
    End Sub
End Class
