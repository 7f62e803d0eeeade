' Shows a modal dialog with a read-only grid of rows fetched from one of three data sources,
' chosen by the mode passed to the constructor. The Load handler sets the title, icon and button
' images and restores the saved layout. The Shown handler fetches the table and binds it to the
' grid. Closing saves the size, and the OK and Cancel buttons set DialogResult.
Imports MelneNor

Namespace PluginExeMelneTec
Public Class dlgCnn

#Region "Declarations"
    ''' <summary>
    ''' The mode decides both the table names shown in the title and which loader fills the grid,
    ''' with one branch per member in Load and in Shown.
    ''' </summary>
    Enum enumDataSource
        [extern]
        caq
        ord
    End Enum

    Private _CnnDataSourceMode As enumDataSource
    Private _DcCnn As String
    Private _CnnColumnsAppend As String
    ''' <summary>
    ''' Holds the table loaded in Shown; the grid is bound to this object.
    ''' </summary>
    Private _dt As DataTable
#End Region ' Declarations


#Region "Init Dialog"
    ''' <summary>
    ''' Only stores the arguments, so no data is fetched until the form is loaded and shown;
    ''' cnnColumnsAppend is used only in caq mode.
    ''' </summary>
    Public Sub New(cnnDataSourceMode As enumDataSource, DcCnn As String, cnnColumnsAppend As String)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        _CnnDataSourceMode = cnnDataSourceMode
        _DcCnn = DcCnn
        _CnnColumnsAppend = cnnColumnsAppend
    End Sub
#End Region ' Init Dialog
#Region "Button Click"
    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
        Try
            ' Setting DialogResult before Close lets the caller of ShowDialog tell which button
            ' ended the dialog.
            DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, EvteVik.EvteVik.AsmName())
        End Try
    End Sub

    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
        Try
            DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, EvteVik.EvteVik.AsmName())
        End Try
    End Sub
#End Region ' Button Click
#Region "Form Events"
    ''' <summary>
    ''' Runs on every close path, including the title-bar close button, so the size is saved even
    ''' without OK or Cancel.
    ''' </summary>
    Private Sub dlgCnn_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            Call MyForm.LayoutSaveSize(Me, clsGlobal.StU, clsGlobal.LayoutSave)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub dlgCnn_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        Try
            ' Built from the constructor's connection string only to read DataCnnKey for the
            ' title; Init runs before the key is read.
            Dim dc As New BrariTro.BrariTroCls(_DcCnn)
            dc.Init()
            If _CnnDataSourceMode = enumDataSource.extern Then
                Text = String.Format("Datenbank: {0} | Tabelle: {1}", dc.DataCnnKey, "Company")
            ElseIf _CnnDataSourceMode = enumDataSource.caq Then
                Text = String.Format("Datenbank: {0} | Tabelle: {1}", dc.DataCnnKey, "MACHINE, DATA")
            ElseIf _CnnDataSourceMode = enumDataSource.ord Then
                Text = String.Format("Datenbank: {0} | Tabelle: {1}", dc.DataCnnKey, "NcData")
            End If

            Icon = clsGlobal.Rm.GetIcon("CamExcel")

            ' Clearing the text leaves the buttons showing only the images set below.
            OK_Button.Text = ""
            Cancel_Button.Text = ""

            OK_Button.Image = clsGlobal.Rm.GetImage("Button_Accept", clsGlobal.Size16)
            Cancel_Button.Image = clsGlobal.Rm.GetImage("Button_Cancel", clsGlobal.Size16)

            ' *** Restore Pos and Size ***
            Call MyForm.LayoutLoadSize(Me, clsGlobal.StU)

            Call MyForm.CursorPosition(Me)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, EvteVik.EvteVik.AsmName())
        End Try
    End Sub


    Private Sub dlgCnn_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            If _CnnDataSourceMode = enumDataSource.extern Then
                ' Fetching in Shown rather than Load lets the window appear before the query runs;
                ' if it throws, the message box appears and the grid stays empty.
                _dt = clsGlobal.GetDataTableCnn(clsGlobal.Settings.DcCnnExtern, Nothing, Nothing)

            ElseIf _CnnDataSourceMode = enumDataSource.caq Then


                _dt = clsGlobal.GetDataTableCaq(clsGlobal.Settings.DcCnn, _CnnColumnsAppend, Nothing)

            ElseIf _CnnDataSourceMode = enumDataSource.ord Then
                _dt = clsGlobal.GetDataTableOrd(clsGlobal.Settings.DcCnn)

            End If

            With DataGridView1
                .AllowUserToAddRows = False
                .AllowUserToDeleteRows = False
                .ReadOnly = True
                .DataSource = _dt
            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, EvteVik.EvteVik.AsmName())
        End Try
    End Sub
#End Region ' Form Events
End Class
End Namespace
