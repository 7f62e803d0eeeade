Namespace PluginExeMelneTec
''' <summary>
''' Searches the Outlook address list (GAL or PAB) for the text in TextBox1; OK hands the current row of DataGridView1
''' to the caller.
''' </summary>
Public Class dlgRdo
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' When text is placed here before the form loads, the Load handler runs the search at once, so
    ''' the dialog opens with results already listed.
    ''' </summary>
    Friend WithEvents TextBox1 As New TextBox With {.Location = New Point(12, 12), .Size = New Size(480, 23), .Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right}
    Friend WithEvents btn_Search As New Button With {.Location = New Point(498, 11), .Size = New Size(75, 25), .Text = "Suchen", .Anchor = AnchorStyles.Top Or AnchorStyles.Right}
    ''' <summary>
    ''' The grid is read-only and allows full-row selection of at most one row, so the current row
    ''' is the single pick the caller reads after OK.
    ''' </summary>
    Friend WithEvents DataGridView1 As New DataGridView With {.Location = New Point(12, 42), .Size = New Size(561, 280), .Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right,
        .ReadOnly = True, .AllowUserToAddRows = False, .AllowUserToDeleteRows = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect, .MultiSelect = False}
    ''' <summary>
    ''' DialogResult.OK closes the form by itself and there is no click handler, so OK only ends the
    ''' dialog and leaves the grid as it stands.
    ''' </summary>
    Friend WithEvents OK_Button As New Button With {.Location = New Point(417, 330), .Size = New Size(75, 25), .Text = "OK", .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right, .DialogResult = DialogResult.OK}
    Friend WithEvents Cancel_Button As New Button With {.Location = New Point(498, 330), .Size = New Size(75, 25), .Text = "Abbrechen", .Anchor = AnchorStyles.Bottom Or AnchorStyles.Right, .DialogResult = DialogResult.Cancel}
    ''' <summary>
    ''' Fixed when the dialog is built; each search is run against this address list type, and its
    ''' name is shown in the title.
    ''' </summary>
    Private ReadOnly _OALType As clsAllUserSettings.enumOALType

    Public Sub New(oalType As clsAllUserSettings.enumOALType)
        _OALType = oalType
        Name = "dlgRdo"
        ClientSize = New Size(585, 367)
        Controls.AddRange(New Control() {TextBox1, btn_Search, DataGridView1, OK_Button, Cancel_Button})
        ' Enter runs the search instead of closing with OK, so typing a name and pressing Enter
        ' refreshes the grid.
        AcceptButton = btn_Search
        CancelButton = Cancel_Button
        StartPosition = FormStartPosition.CenterParent
    End Sub

    Private Sub dlgRdo_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Text = clsGlobal.Rm.GetString("btn_Rdo_ToolTipText", "Adressbuch durchsuchen") & " - [" & _OALType.ToString & "]"
            MelneNor.MyForm.LayoutLoadSize(Me, clsGlobal.StU)
            If TextBox1.Text.Length > 0 Then DataSearch()
        Catch ex As Exception
            ' The full exception is shown system-modal, and the dialog stays open even if the
            ' first search fails.
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, EvteVik.EvteVik.AsmName())
        End Try
    End Sub

    Private Sub dlgRdo_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' The size is saved on every close, Cancel included.
        MelneNor.MyForm.LayoutSaveSize(Me, clsGlobal.StU, clsGlobal.LayoutSave)
    End Sub

    Private Sub btn_Search_Click(sender As Object, e As EventArgs) Handles btn_Search.Click
        DataSearch()
    End Sub

    Private Sub DataSearch()
        Try
            Cursor = Cursors.WaitCursor
            ' Each search replaces the grid's whole table. Finally restores the cursor even when
            ' the lookup throws, and the exception then passes to the caller, which the Load
            ' handler catches.
            DataGridView1.DataSource = clsGlobal.GetDataTableAddressListFind(TextBox1.Text, _OALType, False)
        Finally
            Cursor = Cursors.Default
        End Try
    End Sub
End Class
End Namespace
