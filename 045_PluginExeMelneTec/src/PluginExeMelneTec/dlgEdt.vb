' Shows a dialog for editing a table that is loaded from an XML file and saved back to it. Two
' side grids list column names in square brackets: internal ones from the address list schema and
' external ones from the schema read through the connection passed in. The tables are filled in
' Shown, after Load has restored the form size. On OK, pending changes are written to the file,
' and on close the form size is stored.
Imports System.Windows.Forms
Imports MelneNor

Namespace PluginExeMelneTec
Public Class dlgEdt
    Private _xmlFile As String
    Private _OALType As clsAllUserSettings.enumOALType
    Private _DcCnn As String = ""
    Private _dt As DataTable

    Public Sub New(xmlFile As String, OALType As clsAllUserSettings.enumOALType, DcCnn As String)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Placeholders are resolved once here, so the read in Shown and the write in OK use the
        ' same path.
        _xmlFile = EvteVik.PathReplacePlaceholder(xmlFile)
        _OALType = OALType
        _DcCnn = DcCnn
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Try
            ' Both end-edit calls push a cell that is still being edited into _dt, so the last
            ' typed value counts in GetChanges and gets written.
            DataGridView1.EndEdit()
            Me.BindingContext(_dt).EndCurrentEdit()
            ' GetChanges returns Nothing when no row was added, changed or deleted, so an
            ' unchanged table is not rewritten.
            If Not IsNothing(_dt.GetChanges()) Then
                ' The edits are marked as committed only after the file is written, so a failed
                ' write keeps them pending for the next OK.
                _dt.WriteXml(_xmlFile)
                _dt.AcceptChanges()
            End If
            DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ' A failed write lands here before DialogResult is set, so the dialog stays open.
            MsgBox(ex.ToString(), vbCritical + vbSystemModal, EvteVik.AsmName())
        End Try
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Try
            DialogResult = DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString(), vbCritical + vbSystemModal, EvteVik.AsmName())
        End Try
    End Sub
    Private Sub dlgEdt_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Runs on every close, whether by OK, Cancel or the window frame.
            MyForm.LayoutSaveSize(Me, clsGlobal.StU, clsGlobal.LayoutSave)
        Catch ex As Exception
            MsgBox(ex.ToString(), vbCritical)
        End Try
    End Sub
    Private Sub dlgEdt_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try

            Me.Text = "Excel - Feldzuweisung"
            Me.Icon = clsGlobal.Rm.GetIcon("CamExcel")
            OK_Button.Text = ""
            Cancel_Button.Text = ""
            OK_Button.Image = clsGlobal.Rm.GetImage("Button_Accept", clsGlobal.Size16)
            Cancel_Button.Image = clsGlobal.Rm.GetImage("Button_Cancel", clsGlobal.Size16)
            MyForm.LayoutLoadSize(Me, clsGlobal.StU)
            MyForm.CursorPosition(Me)
        Catch ex As Exception
            MsgBox(ex.ToString(), vbCritical + vbSystemModal, EvteVik.AsmName())
        End Try
    End Sub

    Private Sub dlgEdt_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            ' Loading happens in Shown, so the grid fills only after the form first appears.
            _dt = clsGlobal.GetDataTableEdt(_xmlFile)
            DataGridView1.DataSource = _dt

            Dim dtAddressList As DataTable = clsGlobal.GetDataTableSchemaAddressList()
            Dim dtInt As DataTable = clsGlobal.GetDataTableSchemaCol()


            With dtInt
                ' Each schema column becomes one row holding its name in brackets, for example a
                ' column Name gives "[Name]".
                For Each c As DataColumn In dtAddressList.Columns
                    Dim dr As DataRow = dtInt.NewRow
                    dr.Item(0) = $"[{c.ColumnName}]"
                    .Rows.Add(dr)
                Next
            End With
            ' This marks the generated rows as unchanged, so they start with no pending edits.
            dtInt.AcceptChanges()
            With DataGridView2
                .ReadOnly = False
                .DataSource = dtInt
                .Columns.Item(0).HeaderText = "Intern"
            End With

            ' The external list is built from the connection string given to the constructor, in
            ' the same bracketed form.
            Dim dtExtern As DataTable = clsGlobal.GetDataTableSchemaCnn(_DcCnn)
            Dim dtExt As DataTable = clsGlobal.GetDataTableSchemaCol()

            With dtExt
                For Each c As DataColumn In dtExtern.Columns
                    Dim dr As DataRow = dtExt.NewRow
                    dr.Item(0) = $"[{c.ColumnName}]"
                    .Rows.Add(dr)
                Next
            End With
            dtExt.AcceptChanges()
            With DataGridView3
                .ReadOnly = False
                .DataSource = dtExt
                .Columns.Item(0).HeaderText = "Extern"
            End With

        Catch ex As Exception
            MsgBox(ex.ToString(), vbCritical + vbSystemModal, EvteVik.AsmName())
        End Try
    End Sub
End Class
End Namespace
