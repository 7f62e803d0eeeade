''' <summary>
''' Chooses a connection from the Dc XML (key|source|provider|connection string) and edits the list.
''' The standard and the demo database are always in it (BrariTroGlobal.SetDcDefaults).
''' </summary>
Public Class dlgDc
    Inherits Form

    ''' <summary>
    ''' The row whose Key equals this value, ignoring case, becomes the current row when the form
    ''' loads.
    ''' </summary>
    Public Property DcKeyDefault As String = ""
    ''' <summary>
    ''' Path of the connections file; while it is empty, nothing is loaded from it or saved to it.
    ''' </summary>
    Public Property DcXml As String = ""
    Public Property DbDemo As String = ""
    Public Property DbStd As String = ""
    ''' <summary>
    ''' Applied on load only when both width and height are positive, and written back on close so
    ''' the caller can reuse it.
    ''' </summary>
    Public Property frmSize As Size = Size.Empty

    ''' <summary>
    ''' Set only in OK_Click, so it stays empty after Cancel or closing the window.
    ''' </summary>
    Private _DcKey As String = ""
    Private ReadOnly _DsDc As New clsDsDc
    Private ReadOnly _Grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False,
        .AllowUserToDeleteRows = False, .MultiSelect = False, .SelectionMode = DataGridViewSelectionMode.FullRowSelect,
        .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}

    ''' <summary>
    ''' The key of the chosen connection; empty until OK.
    ''' </summary>
    Public ReadOnly Property DcKey As String
        Get
            Return _DcKey
        End Get
    End Property

    Public Sub New()
        Text = BrariTroGlobal.RmI.GetString("dlgDc_Text", "Datenverbindungen")
        Size = New Size(700, 400)
        StartPosition = FormStartPosition.CenterParent
        ShowInTaskbar = False
        Dim pnlButtons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .FlowDirection = FlowDirection.RightToLeft, .AutoSize = True}
        Dim btnCancel As New Button With {.Text = BrariTroGlobal.RmI.GetString("Cmd_Cancel", "Abbrechen"), .DialogResult = DialogResult.Cancel}
        Dim btnOk As New Button With {.Text = BrariTroGlobal.RmI.GetString("Cmd_OK", "OK")}
        Dim btnDelete As New Button With {.Text = BrariTroGlobal.RmI.GetString("Cmd_Delete", "Löschen")}
        Dim btnEdit As New Button With {.Text = BrariTroGlobal.RmI.GetString("Cmd_Edit", "Bearbeiten...")}
        Dim btnNew As New Button With {.Text = BrariTroGlobal.RmI.GetString("Cmd_New", "Neu...")}
        pnlButtons.Controls.AddRange(New Control() {btnCancel, btnOk, btnDelete, btnEdit, btnNew})
        CancelButton = btnCancel
        Controls.Add(_Grid)
        Controls.Add(pnlButtons)
        AddHandler btnOk.Click, AddressOf OK_Click
        AddHandler btnNew.Click, Sub() EditRow(Nothing)
        AddHandler btnEdit.Click, Sub() If _Grid.CurrentRow IsNot Nothing Then EditRow(CType(_Grid.CurrentRow.DataBoundItem, DataRowView).Row)
        ' Delete only marks the row; it reaches the file only when OK saves the changes, and
        ' Cancel drops it.
        AddHandler btnDelete.Click, Sub() If _Grid.CurrentRow IsNot Nothing Then CType(_Grid.CurrentRow.DataBoundItem, DataRowView).Row.Delete()
        ' A header double-click has RowIndex -1 and is ignored; a data row is accepted as with OK.
        AddHandler _Grid.CellDoubleClick, Sub(s, e) If e.RowIndex >= 0 Then OK_Click(s, e)
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        If frmSize.Width > 0 AndAlso frmSize.Height > 0 Then Size = frmSize
        If DcXml.Length > 0 Then
            ' Called before DataLoad, so the standard and demo entries are included in what is
            ' loaded.
            BrariTroGlobal.SetDcDefaults(DcXml, DbStd, DbDemo)
            _DsDc.DataLoad(DcXml)
        End If
        _DsDc.Localize()
        _Grid.DataSource = _DsDc.Tables("Item")
        For Each col As DataGridViewColumn In _Grid.Columns
            ' Captions come from the table after Localize, so the headers follow the localized
            ' column captions.
            col.HeaderText = _DsDc.Tables("Item").Columns(col.DataPropertyName).Caption
        Next
        ' The loop does not stop at a match, so when several keys match, the last matching row
        ' becomes current.
        For Each row As DataGridViewRow In _Grid.Rows
            If String.Equals(CStr(row.Cells("Key").Value), DcKeyDefault, StringComparison.OrdinalIgnoreCase) Then
                _Grid.CurrentCell = row.Cells(0)
            End If
        Next
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        frmSize = Size
        MyBase.OnFormClosed(e)
    End Sub

    Private Sub EditRow(ByVal dr As DataRow)
        Dim strSource As String = "", strProvider As String = "", strCnnStr As String = ""
        If dr IsNot Nothing Then
            strSource = dr("DataSource").ToString
            strProvider = dr("DataProvider").ToString
            strCnnStr = dr("ConnectionString").ToString
        End If
        ' The row is added or changed only when the data source dialog returns True.
        If Not BrariTroDlg.GetDataSource(strSource, strProvider, strCnnStr) Then Return
        Try
            If dr Is Nothing Then
                ' The new row's key comes from a BrariTroCls built from the chosen values; any
                ' exception here or in Rows.Add is shown, and no row is added.
                Dim dc As New BrariTroCls(strSource, strProvider, strCnnStr)
                ' The values must be in the table's column order: key, provider, source,
                ' connection string.
                _DsDc.Tables("Item").Rows.Add(dc.DataCnnKey, strProvider, strSource, strCnnStr)
            Else
                dr("DataSource") = strSource
                dr("DataProvider") = strProvider
                dr("ConnectionString") = strCnnStr
            End If
        Catch ex As Exception
            MelneNor.MyMsgBox.Show(ex.Message, MsgBoxStyle.Critical, Nothing)
        End Try
    End Sub

    Private Sub OK_Click(sender As Object, e As EventArgs)
        ' Without a current row, OK does nothing and the dialog stays open.
        If _Grid.CurrentRow Is Nothing Then Return
        _DcKey = CStr(_Grid.CurrentRow.Cells("Key").Value)
        ' Changes are written only when a file path is set and the data set has changes.
        If DcXml.Length > 0 AndAlso _DsDc.HasChanges Then _DsDc.DataSave(DcXml)
        ' Setting DialogResult closes the modal dialog with OK.
        DialogResult = DialogResult.OK
    End Sub
End Class
