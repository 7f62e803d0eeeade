' Shows the rows of a DataTable loaded from an XML file in an editable grid, and writes them back
' to that file when the user confirms. The constructor resolves the file path. Shown loads the
' table and the saved grid layout, then allows adding, deleting and updating rows. OK commits any
' open cell edit and saves only when the table has changes. Load and FormClosing restore and store
' the window size and position, and each handler shows exceptions in a message box.
Imports MelneNor
Public Class dlgGarage

    ''' <summary>
    ''' Placeholders are already replaced in the constructor, and both loading in Shown and saving
    ''' on OK use this path.
    ''' </summary>
    Private _xmlFile As String
    ''' <summary>
    ''' Filled in Shown; the OK handler reads its pending changes.
    ''' </summary>
    Private _dt As DataTable

    Public Sub New(ByVal xmlFile As String)
        InitializeComponent()
        _xmlFile = EvteVik.EvteVik.PathReplacePlaceholder(xmlFile)
    End Sub

    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click

        Try
            With UltraGrid1
                ' Leaving edit mode and calling UpdateData pushes the cell value still being typed
                ' into the DataTable, so it shows up in GetChanges and gets written to the file.
                .PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
                .UpdateData()
                ' Speichern
                If Not IsNothing(_dt.GetChanges) Then
                    _dt.WriteXml(_xmlFile)
                    ' Resets the row states after writing, so a later GetChanges starts empty.
                    _dt.AcceptChanges()
                End If

                DialogResult = DialogResult.OK
                Me.Close()
            End With

        Catch ex As System.Exception
            ' When saving throws, Close is skipped and the dialog stays open with the edits
            ' intact.
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try

    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Try
            DialogResult = DialogResult.Cancel
            Me.Close()

        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    '
    ' Form wird geschlossen
    ' -> EXIT
    '
    Private Sub dlgGarage_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Größe und Position des Formulars speichern
            MyForm.LayoutSaveSize(Me, clsGlobal.StU, clsGlobal.LayoutSave)

            Dim xmlGrid As String = String.Empty
            xmlGrid = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}_{2}.xml", EvteVik.EvteVik.AsmName(), Me.Name, UltraGrid1.Name))

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub dlgGarage_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Me.Text = "DAS-Werkstätten"
            Me.Icon = clsGlobal.Rm.GetIcon("Image_Das")

            ' The buttons show only the icons set below.
            OK_Button.Text = String.Empty
            Cancel_Button.Text = String.Empty

            OK_Button.Image = clsGlobal.Rm.GetImage("Button_Accept", clsGlobal.Size16)
            Cancel_Button.Image = clsGlobal.Rm.GetImage("Button_Cancel", clsGlobal.Size16)

            ' Größe und Position des Formulars wiederherstellen
            MyForm.LayoutLoadSize(Me, clsGlobal.StU)

            ' Mauszeigerposition merken
            MyForm.CursorPosition(Me)

        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    ' Wird für das Darstellen des Formulars benötigt
    Private Sub dlgGarage_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            _dt = clsGlobal.GetDataTableDas(_xmlFile)

            Dim xmlGrid As String = String.Empty

            ' Layout des Grid holen
            xmlGrid = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}_{2}.xml", EvteVik.EvteVik.AsmName(), Me.Name, UltraGrid1.Name))

            clsGlobal.UltraGridLayoutLoad(UltraGrid1, _dt, xmlGrid)
            With UltraGrid1
                ' Keeps an empty row fixed at the top for entering new rows.
                .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.FixedAddRowOnTop
                .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub UltraGrid1_MouseDown(sender As Object, e As MouseEventArgs) Handles UltraGrid1.MouseDown
        Try
            Dim mouseInfo As Infragistics.Win.UIElement = DirectCast(UltraGrid1.DisplayLayout.UIElement, Infragistics.Win.UIElement).ElementFromPoint(New Point(e.X, e.Y))
            ' Only a click on a row selector commits the pending cell edit first, so selecting or
            ' deleting a row does not drop a typed value.
            If TypeOf mouseInfo Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement Then
                Me.UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
                UltraGrid1.UpdateData()
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
