''' <summary>
''' The new transfer group of frmMain's btn_Add: Modus (1 contours, 2 to 4 a step file), Objekt, Name and whether the
''' group is released for transfer (GruppeUebertragen).
''' </summary>
Public Class dlgAdd
    Inherits Form

    ''' <summary>
    ''' These public fields are the dialog's result. They keep their values (1, "", "", True on a
    ''' fresh dialog) unless OK is clicked, so Cancel or Esc leaves them as they were.
    ''' </summary>
    Public _Modus As Short = 1
    Public _Objekt As String = ""
    Public _Name As String = ""
    Public _GruppeUebertragen As Boolean = True

    ''' <summary>
    ''' The range 1 to 4 is the only limit on Modus, so CShort in btn_OK_Click cannot overflow.
    ''' MaxLength caps Objekt at 250 characters and Name at 50.
    ''' </summary>
    Private ReadOnly numModus As New NumericUpDown With {.Minimum = 1, .Maximum = 4, .Value = 1, .Dock = DockStyle.Fill}
    Private ReadOnly txtObjekt As New TextBox With {.MaxLength = 250, .Dock = DockStyle.Fill}
    Private ReadOnly txtName As New TextBox With {.MaxLength = 50, .Dock = DockStyle.Fill}
    Private ReadOnly chkGruppeUebertragen As New CheckBox With {.Text = "GruppeUebertragen", .Checked = True, .Dock = DockStyle.Fill}
    Private WithEvents btn_OK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
    Private ReadOnly btn_Cancel As New Button With {.Text = "Abbrechen", .DialogResult = DialogResult.Cancel}

    Public Sub New()
        ' The layout has five rows of two columns: labels on the left and editors on the right.
        ' The check box sits in row 3 with an empty left cell, and the two buttons share row 4.
        Dim tlp As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .RowCount = 5}
        tlp.Controls.Add(New Label With {.Text = "Modus", .AutoSize = True}, 0, 0)
        tlp.Controls.Add(numModus, 1, 0)
        tlp.Controls.Add(New Label With {.Text = "Objekt", .AutoSize = True}, 0, 1)
        tlp.Controls.Add(txtObjekt, 1, 1)
        tlp.Controls.Add(New Label With {.Text = "Name", .AutoSize = True}, 0, 2)
        tlp.Controls.Add(txtName, 1, 2)
        tlp.Controls.Add(chkGruppeUebertragen, 1, 3)
        tlp.Controls.Add(btn_OK, 0, 4)
        tlp.Controls.Add(btn_Cancel, 1, 4)
        Controls.Add(tlp)
        Text = "Transfer"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        ClientSize = New Size(320, 150)
        ' Enter clicks btn_OK and so copies the values into the fields, while Esc closes with
        ' Cancel without copying anything.
        AcceptButton = btn_OK
        CancelButton = btn_Cancel
    End Sub

    Private Sub btn_OK_Click(sender As Object, e As EventArgs) Handles btn_OK.Click
        _Modus = CShort(numModus.Value)
        _Objekt = txtObjekt.Text
        _Name = txtName.Text
        _GruppeUebertragen = chkGruppeUebertragen.Checked
    End Sub

End Class
