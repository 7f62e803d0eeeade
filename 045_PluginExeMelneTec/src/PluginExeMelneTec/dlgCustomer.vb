' A modal dialog shows every row of the Company table in an editable grid and writes the edits
' back when OK is pressed. Load sets the title, icon, button images and grid editing, and restores
' the saved size. Shown then creates the DataTable, fills it through DataLoad and binds it to the
' grid, so the table only exists once the form is visible. DataLoad keeps the adapter and _dbDc in
' fields, and DataSave reuses both on a new connection. Nothing is written unless the loaded table
' has a primary key.
Imports System.Data.Common
Imports BrariTro.clsDbPf
Imports BrariTro
Imports MelneNorResources
Imports MelneNorSettings
Imports SettingsIface
Imports System.Windows.Forms
Imports System.Data
Imports MelneNor
Imports EvteVik

Namespace PluginExeMelneTec
Public Class dlgCustomer
    Private _DcCnn As String = ""
    Private _objDs As Data.DataTable
    ''' <summary>
    ''' Kept from DataLoad so DataSave can reuse its generated insert, update and delete commands;
    ''' these are only built when the table has a primary key.
    ''' </summary>
    Private _objDa As System.Data.Common.DbDataAdapter = Nothing
    Private _dbDc As BrariTro.BrariTroCls = Nothing


    Public Sub New(DcCnn As String)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        _DcCnn = DcCnn
        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
    End Sub


    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click

        Try

            DataSave()

            ' Reached only if DataSave did not throw; after a failed save the error is shown and
            ' the dialog stays open with the edits still in the grid.
            Me.DialogResult = DialogResult.OK
            Me.Close()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, EvteVik.AsmName)
        End Try
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click

        Try

            ' Closes without calling DataSave, so unsaved grid edits are dropped.
            Me.DialogResult = DialogResult.Cancel
            Me.Close()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, EvteVik.AsmName)
        End Try
    End Sub

    Private Sub dlgCustomer_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        Try
            ' Stores the layout and size that LayoutLoadSize restores in Load.
            MyForm.LayoutSave(Me, StU, LayoutSave)
            MyForm.LayoutSaveSize(Me, StU, LayoutSave)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    Private Sub dlgCustomer_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Dim dgv As DataGridView


        Try

            Me.Text = Rm.GetString("btn_Cnn_ToolTipText", "btn_Cnn")
            Me.Icon = Rm.GetIcon("CamExcel")

            OK_Button.Text = ""
            Cancel_Button.Text = ""

            OK_Button.Image = Rm.GetImage("Button_Accept", Size16)
            Cancel_Button.Image = Rm.GetImage("Button_Cancel", Size16)

            '
            ' DataGridView
            '
            dgv = Me.DataGridView1
            With dgv
                .AllowUserToAddRows = True
                .AllowUserToDeleteRows = True
                .ReadOnly = False
            End With


            ' Laden und speichern
            MyForm.LayoutLoadSize(Me, StU)

            ' Position by mouse
            MyForm.CursorPosition(Me)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, AsmName)
        End Try

    End Sub

    Private Sub dlgCustomer_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown

        Try

            ' A new table is created on each showing; DataLoad starts with _objDs.Clear, so it
            ' must not run before this line.
            _objDs = New DataTable
            DataLoad()
            DataGridView1.DataSource = _objDs

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, EvteVik.AsmName)
        End Try
    End Sub

#Region "Data"

    Private Sub DataLoad()

        Dim strTab As String = "Company"
        Dim cnn As DbConnection = Nothing

        Try

            Me.UseWaitCursor = True

            _objDs.Clear()

            Dim cnnStr As String = _DcCnn


            ' DB
            _dbDc = New BrariTro.BrariTroCls(cnnStr)
            _dbDc.Init()

            cnn = _dbDc.Pf.CreateConnection
            cnn.ConnectionString = _dbDc.CnnStr
            If cnn.State = ConnectionState.Closed Then cnn.Open()

            Dim cmd As DbCommand = _dbDc.Pf.CreateCommand
            cmd = _dbDc.Pf.CreateCommand
            cmd.CommandText = "SELECT * FROM " & strTab
            cmd.Connection = cnn
            CommandFix(cmd)


            _objDa = _dbDc.Pf.CreateDataAdapter
            ' AddWithKey makes Fill also set _objDs.PrimaryKey, and that decides below whether
            ' write commands are built.
            _objDa.MissingSchemaAction = MissingSchemaAction.AddWithKey
            _objDa.SelectCommand = cmd

            _objDa.Fill(_objDs)


            If _objDs.PrimaryKey.Length > 0 Then
                Dim cb As DbCommandBuilder = _dbDc.Pf.CreateCommandBuilder()
                ' OverwriteChanges makes the generated update and delete match rows by primary key
                ' only, so a save overwrites whatever others changed in the same row since
                ' loading.
                cb.ConflictOption = ConflictOption.OverwriteChanges
                cb.DataAdapter = _objDa

                With _objDa
                    .InsertCommand = cb.GetInsertCommand()
                    .UpdateCommand = cb.GetUpdateCommand()
                    .DeleteCommand = cb.GetDeleteCommand()
                End With

            End If

            ' The connection closes after loading; DataSave opens its own and attaches it to each
            ' stored command.
            If cnn.State = ConnectionState.Open Then cnn.Close()

            _objDs.AcceptChanges()

        Catch ex As Exception
            ' Load errors are shown and swallowed, leaving the grid with whatever rows were
            ' filled, possibly none.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)

        Finally
            Me.UseWaitCursor = False
            If cnn IsNot Nothing Then cnn.Dispose()


        End Try

    End Sub

    Private Sub DataSave()

        Dim cnn As DbConnection = Nothing

        Try

            If _objDs Is Nothing Then Exit Sub
            If _objDs.GetChanges() Is Nothing Then Exit Sub


            If _objDs.PrimaryKey.Length = 0 Then Exit Sub

            cnn = _dbDc.Pf.CreateConnection
            cnn.ConnectionString = _dbDc.CnnStr

            If cnn.State = ConnectionState.Closed Then cnn.Open()
            With _objDa
                .InsertCommand.Connection = cnn
                .UpdateCommand.Connection = cnn
                .DeleteCommand.Connection = cnn
            End With

            ' Update runs the matching generated command for each added, changed or deleted row;
            ' AcceptChanges then marks all rows unchanged, so pressing OK again sends nothing.
            _objDa.Update(_objDs.GetChanges)
            _objDs.AcceptChanges()
            If cnn.State = ConnectionState.Open Then cnn.Close()

        Catch ex As Exception
            ' Rethrown so OK_Button_Click reports the error and does not close the dialog.
            Throw
        Finally
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try

    End Sub

#End Region 'Data

End Class
End Namespace
