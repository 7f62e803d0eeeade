''' <summary>
''' Presents a caller-supplied DataTable of old and new job-list values in a grid where only newName
''' is editable, and commits edits into that same table. Load binds the grid, sets captions and
''' read-only styling, restores saved column widths and the show-all flag, then applies visibility
''' through ShowAllColumns, which the check box also drives. Each finished cell edit hands its row
''' to JoblistRenameDr, and the row is accepted when that returns True. OK commits any pending edit
''' and accepts all changes; FormClosing stores size, check box state and, when LayoutSave is set,
''' column widths.
''' </summary>
Public Class dlgJoblistRename
    ''' <summary>
    ''' Holds a reference to the caller's table rather than a copy, so grid edits and AcceptChanges
    ''' calls land in the caller's object.
    ''' </summary>
    Private _dt As DataTable = Nothing
    ''' <summary>
    ''' Read by ShowAllColumns to set the visibility of the six ProjectDir, JLPof and NcDir columns.
    ''' </summary>
    Private _ShowAllColumns As Boolean = False

    Public Sub New(ByVal dt As DataTable)

        ' Dieser Aufruf ist für Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        _dt = dt

    End Sub

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Button.Click
        Try
            ' EndEdit pushes the value still being typed into the bound row, and clearing
            ' CurrentCell leaves the cell, so the edit is committed before AcceptChanges marks
            ' every row unchanged; without this the last typed value could stay pending. On an
            ' exception the message is shown and the dialog stays open.
            DataGridView1.EndEdit()
            DataGridView1.CurrentCell = Nothing
            _dt.AcceptChanges()

            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub dlgJoblistRename_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Runs for both OK and Cancel, since both close the form.
            clsFrm.LayoutSaveSize(Me)

            With StU

                .Item(Me.Name & "." & cb_ShowAllColumns.Name) = cb_ShowAllColumns.Checked

                If LayoutSave Then
                    For Each column As DataGridViewColumn In DataGridView1.Columns
                        ' Key example: a column named newName is stored under Me.Name &
                        ' ".DataGridView1.newName.Width", the same key Load reads back.
                        StU.Item(Me.Name & "." & DataGridView1.Name & "." & column.Name & ".Width") = column.Width
                    Next
                End If
            End With

        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, My.Application.Info.AssemblyName)
        End Try
    End Sub
    Private Sub dlgJoblistRename_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim iWidth As Integer

        Try
            OK_Button.Image = Rm.GetImage("Button_Accept", Size16)
            Cancel_Button.Image = Rm.GetImage("Button_Cancel", Size16)
            cb_ShowAllColumns.Text = Rm.GetString(Me.Name & "_" & cb_ShowAllColumns.Name & "_Text", "Alle Spalten anzeigen")

            clsFrm.LayoutLoadSize(Me)

            clsFrm.CursorPosition(Me)

            With StU
                ' False is passed as the default, and the key matches the one FormClosing writes.
                _ShowAllColumns = .Item(Me.Name & "." & cb_ShowAllColumns.Name, False)
            End With

            With DataGridView1
                .DataSource = _dt

                ' Columns are fetched by name, so the table must contain all eight; a missing one
                ' throws, and the catch skips the remaining setup, including width restore.
                ' Old-value columns get the Control back colour to mark them as source values.
                With .Columns("oldName") : .ReadOnly = True : .DefaultCellStyle.BackColor = SystemColors.Control : .HeaderText = Rm.GetString("Table_Joblist_Column_oldName", "Alter Name") : End With
                With .Columns("newName") : .HeaderText = Rm.GetString("Table_Joblist_Column_newName", "Neuer Name") : End With
                With .Columns("oldProjectDir") : .ReadOnly = True : .DefaultCellStyle.BackColor = SystemColors.Control : .HeaderText = Rm.GetString("Table_Joblist_Column_oldProjectDir", "Alter ProjectDir") : End With
                With .Columns("newProjectDir") : .ReadOnly = True : .HeaderText = Rm.GetString("Table_Joblist_Column_newProjectDir", "Neuer ProjectDir") : End With
                With .Columns("oldJLPof") : .ReadOnly = True : .DefaultCellStyle.BackColor = SystemColors.Control : .HeaderText = Rm.GetString("Table_Joblist_Column_oldJLPof", "Alter JLPof") : End With
                With .Columns("newJLPof") : .ReadOnly = True : .HeaderText = Rm.GetString("Table_Joblist_Column_newJLPof", "Neuer JLPof") : End With
                With .Columns("oldNcDir") : .ReadOnly = True : .DefaultCellStyle.BackColor = SystemColors.Control : .HeaderText = Rm.GetString("Table_Joblist_Column_oldNcDir", "Alter NcDir") : End With
                With .Columns("newNcDir") : .ReadOnly = True : .HeaderText = Rm.GetString("Table_Joblist_Column_newNcDir", "Neuer NcDir") : End With
            End With

            With StU
                For Each column As DataGridViewColumn In DataGridView1.Columns
                    ' A missing entry yields the default 0, so the designer width is kept; a
                    ' stored 150 sets the column to 150 pixels.
                    iWidth = .Item(Me.Name & "." & DataGridView1.Name & "." & column.Name & ".Width", 0)
                    If iWidth > 0 Then column.Width = iWidth
                Next
            End With

            If _ShowAllColumns Then
                cb_ShowAllColumns.CheckState = CheckState.Checked
            Else
                cb_ShowAllColumns.CheckState = CheckState.Unchecked
            End If
            ' Called explicitly because setting CheckState raises CheckedChanged only when the
            ' state actually changes.
            ShowAllColumns()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub DataGridView1_CellEndEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellEndEdit
        Try
            Dim DataGridView As DataGridView = DirectCast(sender, DataGridView)
            ' The bound DataRowView leads back to the DataRow in _dt.
            Dim drV As DataRowView = DirectCast(DataGridView.Rows(e.RowIndex).DataBoundItem, DataRowView)
            Dim dr As DataRow = drV.Row
            ' When JoblistRenameDr returns False the row keeps its modified state until OK accepts
            ' the whole table.
            If JoblistRenameDr(dr) Then
                dr.AcceptChanges()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub DataGridView1_CellMouseDown(sender As System.Object, e As System.Windows.Forms.DataGridViewCellMouseEventArgs) Handles DataGridView1.CellMouseDown
        Try
            If e.Button = MouseButtons.Left Then
                Dim sender_datagridview As DataGridView = DirectCast(sender, DataGridView)
                Dim P As Point = sender_datagridview.PointToClient(MousePosition)
                ' Index -1 marks a header: both -1 is the top-left corner, a row index with column
                ' -1 is a row header, and row -1 is a column header.
                If e.RowIndex = -1 And e.ColumnIndex = -1 Then
                    ' click between cells

                ElseIf e.RowIndex > -1 And e.ColumnIndex = -1 Then
                    ' click beside row
                    sender_datagridview.EndEdit()
                    ' Same commit-and-leave sequence as OK, so clicking a row header finishes the
                    ' current edit.
                    sender_datagridview.CurrentCell = Nothing

                ElseIf e.RowIndex = -1 And e.ColumnIndex > -1 Then
                    ' click above column

                End If
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub DataGridView1_CellValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellValidated
    End Sub

    Private Sub DataGridView1_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles DataGridView1.CellValidating
        Dim sVal As String
        Try
            Dim DataGridView As DataGridView = DirectCast(sender, DataGridView)
            sVal = e.FormattedValue.ToString.Trim

            ' Trimming means an entry of only spaces counts as blank, and cancelling restores the
            ' previous value instead of writing an empty name.
            If String.IsNullOrEmpty(sVal) Then
                DataGridView.CancelEdit()
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub cb_ShowAllColumns_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cb_ShowAllColumns.CheckedChanged
        ' The field is set first because ShowAllColumns reads it rather than the check box.
        _ShowAllColumns = DirectCast(sender, CheckBox).Checked
        ShowAllColumns()
    End Sub

    ''' <summary>
    ''' oldName and newName always stay visible; an exception ends the remaining assignments without
    ''' a message.
    ''' </summary>
    Private Sub ShowAllColumns()
        Try
            With DataGridView1
                With .Columns("oldProjectDir") : .Visible = _ShowAllColumns : End With
                With .Columns("newProjectDir") : .Visible = _ShowAllColumns : End With
                With .Columns("oldJLPof") : .Visible = _ShowAllColumns : End With
                With .Columns("newJLPof") : .Visible = _ShowAllColumns : End With
                With .Columns("oldNcDir") : .Visible = _ShowAllColumns : End With
                With .Columns("newNcDir") : .Visible = _ShowAllColumns : End With
            End With
        Catch ex As Exception
        End Try
    End Sub
End Class
