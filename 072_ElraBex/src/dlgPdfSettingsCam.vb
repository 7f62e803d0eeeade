''' <summary>
''' Picks one of the available parameters (Dt, built by ElraBex.GetDataTableCam) for a PDF field's
''' parameter text. OK or a double click returns its CamKey in Key.
''' </summary>
Public Class dlgPdfSettingsCam
    Inherits Form

    ''' <summary>
    ''' The caller must set Dt before the dialog is shown, because Load binds it to the grid, and it
    ''' needs a CamKey column for ChooseRow to read.
    ''' </summary>
    Public Dt As DataTable = Nothing
    ''' <summary>
    ''' Key stays empty unless a row is chosen, so it is only meaningful when the dialog returns OK.
    ''' </summary>
    Public Key As String = String.Empty

    Private WithEvents Grid As New DataGridView
    Private WithEvents BtnOk As New Button
    Private ReadOnly BtnCancel As New Button

    Public Sub New()
        Me.Text = clsGlobal.RmI.GetString("dlgPdfSettingsCam_Text", "Parameter")
        Me.Size = New Size(600, 400)
        Me.StartPosition = FormStartPosition.CenterParent
        With Grid
            .Dock = DockStyle.Fill
            .ReadOnly = True
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .SelectionMode = DataGridViewSelectionMode.FullRowSelect
            .MultiSelect = False
            .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill
        End With
        Dim pnl As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .Height = 35}
        BtnOk.Text = clsGlobal.Rm.GetString("btn_OK", "OK")
        BtnCancel.Text = clsGlobal.Rm.GetString("btn_Cancel", "Abbrechen")
        BtnCancel.DialogResult = DialogResult.Cancel
        pnl.Controls.AddRange({BtnCancel, BtnOk})
        Me.Controls.Add(Grid)
        Me.Controls.Add(pnl)
        Me.AcceptButton = BtnOk
        Me.CancelButton = BtnCancel
    End Sub

    Private Sub dlgPdfSettingsCam_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' With Dt Nothing the grid stays empty and no headers are set.
        Grid.DataSource = Dt
        If Dt Is Nothing Then Exit Sub
        ' The grid generates its columns named after the DataColumns, so each one is found by that
        ' name and given the column's Caption as header.
        For Each col As DataColumn In Dt.Columns
            Grid.Columns(col.ColumnName).HeaderText = col.Caption
        Next
    End Sub

    Private Sub BtnOk_Click(sender As Object, e As EventArgs) Handles BtnOk.Click
        ChooseRow()
    End Sub

    Private Sub Grid_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles Grid.CellDoubleClick
        ' RowIndex is -1 on the header row, so double-clicking a column header chooses nothing.
        If e.RowIndex >= 0 Then ChooseRow()
    End Sub

    ''' <summary>
    ''' Without a selected row the dialog stays open.
    ''' </summary>
    Private Sub ChooseRow()
        If Grid.CurrentRow Is Nothing Then Exit Sub
        ' BtnOk has no DialogResult of its own; only this assignment closes the dialog, which is
        ' why it stays open without a current row.
        Key = Grid.CurrentRow.Cells("CamKey").Value.ToString
        Me.DialogResult = DialogResult.OK
    End Sub

End Class
