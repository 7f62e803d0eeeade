''' <summary>
''' A modal dialog for editing a table of entries kept in an XML file, which it writes back to the
''' file when OK is pressed. The constructor resolves the file path. Load sets the caption, images,
''' tooltips and the saved window size. Shown builds an empty table from a schema, binds it to the
''' grid with the user's saved grid layout, turns on adding, deleting and editing, and then fills
''' the rows from the file. Because the table is only created in Shown, DataLoad and DataSave cannot
''' run before it. A second dialog can rewrite the same file, after which the rows are reloaded, and
''' closing the dialog saves both the window size and the grid layout.
''' </summary>
Public Class dlgUid
    ''' <summary>
    ''' Path of the data file after placeholder replacement; it appears in the caption, is read by
    ''' DataLoad and written by DataSave, and is handed to the second dialog.
    ''' </summary>
    Dim _xmlFile As String
    ''' <summary>
    ''' Data source of the grid; it is created once in Shown and then refilled in place.
    ''' </summary>
    Dim _dt As DataTable

    Public Sub New(xmlFile As String)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        _xmlFile = EvteVik.EvteVik.PathReplacePlaceholder(xmlFile)
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Try
            DataSave()
            ' The result is set only after saving succeeds; if saving throws, the dialog stays
            ' open and the error is shown.
            DialogResult = DialogResult.OK
            Me.Close()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Try
            DialogResult = DialogResult.Cancel
            Me.Close()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub dlgUid_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Runs on every close, whether by OK, Cancel or the title bar, so the layout is always
            ' stored.
            MelneNor.MyForm.LayoutSaveSize(Me, clsGlobal.StU, clsGlobal.LayoutSave)

            Dim xmlFile As String = String.Empty
            ' Built exactly as in Shown, so the layout is saved to the same per-user file it was
            ' loaded from.
            xmlFile = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, $"{EvteVik.EvteVik.AsmName}_{Me.Name}_{UltraGrid1.Name}.xml")
            clsGlobal.UltraGridLayoutSave(UltraGrid1, xmlFile)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical, Nothing)
        End Try
    End Sub

    Private Sub dlgUid_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Me.Text = clsGlobal.Rm.GetString("btn_UidFile_ToolTipText", "btn_UidFile") & " - [" & _xmlFile & "]"
            Icon = clsGlobal.Rm.GetIcon("Image_UidFile")

            ' Captions are cleared so that only the images show, and the tooltips below carry the
            ' meaning.
            OK_Button.Text = ""
            Cancel_Button.Text = ""

            OK_Button.Image = clsGlobal.Rm.GetImage("Button_Accept", clsGlobal.Size16)
            Cancel_Button.Image = clsGlobal.Rm.GetImage("Button_Cancel", clsGlobal.Size16)

            btn_Update.Text = ""
            btn_Update.Image = clsGlobal.Rm.GetImage("Button_Outlook", clsGlobal.Size16)

            UltraToolTipManager1.SetUltraToolTip(OK_Button, New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Speichern && Schliessen", Infragistics.Win.ToolTipImage.Info, "Befehl", Infragistics.Win.DefaultableBoolean.True))
            UltraToolTipManager1.SetUltraToolTip(Cancel_Button, New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Abbrechen", Infragistics.Win.ToolTipImage.Info, "Befehl", Infragistics.Win.DefaultableBoolean.True))
            UltraToolTipManager1.SetUltraToolTip(btn_Update, New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo($"NT-Benutzer aus Outlook ermitteln", Infragistics.Win.ToolTipImage.Info, "Befehl", Infragistics.Win.DefaultableBoolean.True))

            MelneNor.MyForm.LayoutLoadSize(Me, clsGlobal.StU)
            MelneNor.MyForm.CursorPosition(Me)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub


    Private Sub dlgUid_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            ' The layout is applied to this empty table before DataLoad adds rows to it.
            _dt = clsGlobal.GetDataTableSchemaUid

            Dim xmlFile As String = String.Empty
            xmlFile = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, $"{EvteVik.EvteVik.AsmName}_{Me.Name}_{UltraGrid1.Name}.xml")
            clsGlobal.UltraGridLayoutLoad(UltraGrid1, _dt, xmlFile)
            With UltraGrid1
                .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.FixedAddRowOnTop
                .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
            End With

            DataLoad()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub DataLoad()
        ' Clearing and merging keeps the same object bound to the grid, and AcceptChanges marks
        ' the loaded rows unchanged, so a save only follows the user's own edits.
        _dt.Clear()
        Dim dt As DataTable = clsGlobal.GetDataTableUid(_xmlFile)
        _dt.Merge(dt)
        _dt.AcceptChanges()
    End Sub

    Private Sub DataSave()
        Dim ug As Infragistics.Win.UltraWinGrid.UltraGrid
        ug = Me.UltraGrid1

        ' Commits the cell being edited into _dt; without this, the last typed value would not
        ' count as a change.
        UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
        UltraGrid1.UpdateData()

        ' GetChanges returns Nothing when no row was added, modified or deleted, so pressing OK
        ' without edits leaves the file untouched.
        If Not IsNothing(_dt.GetChanges) Then
            IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(_xmlFile))
            ' Writes the whole table, not only the changes, and then marks everything unchanged.
            _dt.WriteXml(_xmlFile)
            _dt.AcceptChanges()
        End If
    End Sub

    Private Sub btn_Update_Click(sender As Object, e As EventArgs) Handles btn_Update.Click
        Try
            Dim form As New dlgUidOutlook(_xmlFile)
            Dim dgr As DialogResult = form.ShowDialog(Me)

            form.Dispose()
            ' Reloading clears _dt, so any unsaved grid edits are discarded in favour of the
            ' file's current content.
            If dgr = Windows.Forms.DialogResult.OK Then
                DataLoad()
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub UltraGrid1_MouseDown(sender As Object, e As MouseEventArgs) Handles UltraGrid1.MouseDown
        Try
            Dim clickedItem As Object = _
                Me.UltraGrid1.DisplayLayout.UIElement.ElementFromPoint(New Point(e.X, e.Y))
            ' A click on a row selector commits the pending cell, so its value reaches the table
            ' before the row changes.
            If TypeOf clickedItem Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement Then

                UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
                UltraGrid1.UpdateData()
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical, Nothing)
        End Try
    End Sub
End Class
