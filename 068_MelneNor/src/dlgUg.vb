''' <summary>
''' Chooses a stored grid layout by name (the Grid table keys of objDs). With UgSaveAs a new name
''' may be typed; otherwise only a stored layout can be chosen. OK gives the name in UgKey.
''' </summary>
Public Class dlgUg
    Inherits Form

    Public StU As MelneNorSettings.MelneNorSettings = Nothing
    Public LayoutSave As Boolean = True
    Public objDs As DsUg = Nothing
    Public UgKeyDefault As String = ""
    Public UgSaveAs As Boolean = False
    ''' <summary>
    ''' The NCDATA band's columns of the grid, when it shows that band.
    ''' </summary>
    Public LstNcDataCols As List(Of String) = Nothing

    Private WithEvents lstKeys As New ListBox With {.Dock = DockStyle.Fill, .IntegralHeight = False}
    Private txtKey As New TextBox With {.Dock = DockStyle.Top}
    Private WithEvents btnOK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Dock = DockStyle.Right}
    Private btnCancel As New Button With {.Text = "Cancel", .DialogResult = DialogResult.Cancel, .Dock = DockStyle.Right}

    Public Sub New()
        Name = "dlgUg"
        Size = New Size(320, 360)
        FormBorderStyle = FormBorderStyle.SizableToolWindow
        StartPosition = FormStartPosition.CenterParent
        ShowInTaskbar = False
        Dim pnl As New Panel With {.Dock = DockStyle.Bottom, .Height = 28}
        pnl.Controls.AddRange(New Control() {btnOK, btnCancel})
        Controls.AddRange(New Control() {lstKeys, txtKey, pnl})
        AcceptButton = btnOK
        CancelButton = btnCancel
    End Sub

    ''' <summary>
    ''' The chosen or typed layout name.
    ''' </summary>
    Public ReadOnly Property UgKey As String
        Get
            Return txtKey.Text.Trim()
        End Get
    End Property

    Protected Overrides Sub OnLoad(e As EventArgs)
        Text = RmI.GetString(Name & If(UgSaveAs, "_TextSaveAs", "_Text"), If(UgSaveAs, "Save layout as", "Load layout"))
        If StU IsNot Nothing Then LayoutLoad(Me, StU)
        If objDs IsNot Nothing Then
            For Each r As DataRow In objDs.Tables("Grid").Rows
                If r.RowState <> DataRowState.Deleted Then lstKeys.Items.Add(CStr(r("Key")))
            Next
        End If
        txtKey.ReadOnly = Not UgSaveAs
        txtKey.Text = UgKeyDefault
        lstKeys.SelectedItem = UgKeyDefault
        MyBase.OnLoad(e)
    End Sub

    Private Sub lstKeys_SelectedIndexChanged(sender As Object, e As EventArgs) Handles lstKeys.SelectedIndexChanged
        If lstKeys.SelectedItem IsNot Nothing Then txtKey.Text = CStr(lstKeys.SelectedItem)
    End Sub

    Private Sub lstKeys_DoubleClick(sender As Object, e As EventArgs) Handles lstKeys.DoubleClick
        If lstKeys.SelectedItem IsNot Nothing Then btnOK.PerformClick()
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        If StU IsNot Nothing Then MyForm.LayoutSave(Me, StU, LayoutSave)
        MyBase.OnFormClosing(e)
    End Sub

End Class
