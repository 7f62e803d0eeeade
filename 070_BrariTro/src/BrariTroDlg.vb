Imports System.Data.Common

''' <summary>
''' Edits the data source, the provider (one of the registered ADO.NET providers) and the connection
''' string of one connection.
''' </summary>
Public Class BrariTroDlg
    Inherits Form

    ''' <summary>
    ''' GetDataSource is in the same class, so it reads and writes these controls directly.
    ''' </summary>
    Private ReadOnly _txtDataSource As New TextBox With {.Dock = DockStyle.Top}
    ''' <summary>
    ''' The combo is not limited to its list: its Text is set and read, so a provider name that is
    ''' not registered is kept and returned.
    ''' </summary>
    Private ReadOnly _cboDataProvider As New ComboBox With {.Dock = DockStyle.Top}
    Private ReadOnly _txtCnnStr As New TextBox With {.Dock = DockStyle.Fill, .Multiline = True, .ScrollBars = ScrollBars.Vertical}

    ''' <summary>
    ''' With a private constructor the dialog can only be shown through GetDataSource.
    ''' </summary>
    Private Sub New()
        Text = BrariTroGlobal.RmI.GetString("BrariTroDlg_Text", "Datenverbindung")
        Size = New Size(520, 300)
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False
        MaximizeBox = False
        ShowInTaskbar = False
        ' GetFactoryClasses returns a table of the registered providers, and its InvariantName
        ' column fills the list.
        For Each dr As DataRow In DbProviderFactories.GetFactoryClasses().Rows
            _cboDataProvider.Items.Add(dr("InvariantName"))
        Next
        Dim pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .AutoSize = True}
        Dim btnCancel As New Button With {.Text = BrariTroGlobal.RmI.GetString("Cmd_Cancel", "Abbrechen"), .DialogResult = DialogResult.Cancel}
        Dim btnOk As New Button With {.Text = BrariTroGlobal.RmI.GetString("Cmd_OK", "OK"), .DialogResult = DialogResult.OK}
        pnlButtons.Controls.AddRange(New Control() {btnCancel, btnOk})
        AcceptButton = btnOk
        CancelButton = btnCancel
        ' The last control added is docked first. The button panel takes the bottom, then each
        ' top-docked label lands above the field added before it, with DataSource at the very top,
        ' and the connection-string box fills the rest.
        Controls.Add(_txtCnnStr)
        Controls.Add(New Label With {.Text = BrariTroGlobal.RmI.GetString("Dc203", "ConnectionString"), .Dock = DockStyle.Top, .AutoSize = True})
        Controls.Add(_cboDataProvider)
        Controls.Add(New Label With {.Text = BrariTroGlobal.RmI.GetString("Dc202", "DataProvider"), .Dock = DockStyle.Top, .AutoSize = True})
        Controls.Add(_txtDataSource)
        Controls.Add(New Label With {.Text = BrariTroGlobal.RmI.GetString("Dc201", "DataSource"), .Dock = DockStyle.Top, .AutoSize = True})
        Controls.Add(pnlButtons)
    End Sub

    ''' <summary>
    ''' Shows the three values for editing; True and the edited values on OK.
    ''' </summary>
    Public Shared Function GetDataSource(ByRef DataSource As String, ByRef DataProvider As String, ByRef CnnStr As String) As Boolean
        Using dlg As New BrariTroDlg
            dlg._txtDataSource.Text = DataSource
            dlg._cboDataProvider.Text = DataProvider
            dlg._txtCnnStr.Text = CnnStr
            ' On Cancel or close the ByRef values are left unchanged.
            If dlg.ShowDialog() <> DialogResult.OK Then Return False
            ' The values are read before Using disposes the dialog; each one is trimmed, so an
            ' empty field returns an empty string.
            DataSource = dlg._txtDataSource.Text.Trim
            DataProvider = dlg._cboDataProvider.Text.Trim
            CnnStr = dlg._txtCnnStr.Text.Trim
            Return True
        End Using
    End Function
End Class
