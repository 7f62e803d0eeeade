' A dialog for editing a table that pairs internal and external field names, loaded from and saved
' to an XML file. On Shown, the table goes into UltraGrid1, while UltraGrid2 and UltraGrid3 list
' bracketed column names from the address-list schema and from the schema read with the connection
' settings given to the constructor. OK commits any pending cell edit and writes the file only
' when the table has changes. On closing, the form size and all three grid layouts are saved under
' the same file names that Shown loads them from.
Imports MelneNor.EvteVik
Imports EvteVik
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports MelneNor
Imports JalleLia

Public Class dlgEdt
    ''' <summary>
    ''' Path after placeholder replacement; it is both the source in Shown and the target in OK.
    ''' </summary>
    Private _xmlFile As String
    Private _OALType As clsAllUserSettings.enumOALType
    ''' <summary>
    ''' These four connection settings are only used in Shown, to read the external schema.
    ''' </summary>
    Private _CnnDataSource As String
    Private _CnnInitialCatalog As String
    Private _CnnUserId As String
    Private _CnnPassword As String
    ''' <summary>
    ''' Set in Shown and read in OK, so OK depends on Shown having run first.
    ''' </summary>
    Private _dt As DataTable

    Public Sub New(ByVal xmlFile As String, ByVal OALType As clsAllUserSettings.enumOALType, ByVal cnnDataSource As String, ByVal cnnInitialCatalog As String, ByVal cnnUserId As String, ByVal cnnPassword As String)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        _xmlFile = PathReplacePlaceholder(xmlFile)
        _OALType = OALType
        _CnnDataSource = cnnDataSource
        _CnnInitialCatalog = cnnInitialCatalog
        _CnnUserId = cnnUserId
        _CnnPassword = cnnPassword
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            With UltraGrid1
                ' Leaving edit mode and calling UpdateData pushes the cell being typed into _dt;
                ' without this, the last edit would be missing from GetChanges.
                .PerformAction(UltraGridAction.ExitEditMode)
                .UpdateData()
            End With

            ' GetChanges returns Nothing when no row was added, modified or deleted, so an
            ' unchanged table does not rewrite the file.
            If Not IsNothing(_dt.GetChanges) Then
                ' CreateDirectory does nothing for an existing folder and keeps WriteXml from
                ' failing on a missing one.
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(_xmlFile))
                _dt.WriteXml(_xmlFile)
                ' Accepting after writing means a later GetChanges reports only newer edits.
                _dt.AcceptChanges()
            End If

            ' Dialog mit OK quittieren und schließen
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As System.Exception
            ' DialogResult is only set after saving, so an exception leaves the dialog open.
            MsgBox(ex.ToString, Constants.vbCritical + Constants.vbSystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Try
            ' Dialog mit Cancel quittieren und schließen
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As System.Exception
            MsgBox(ex.ToString, Constants.vbCritical + Constants.vbSystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub dlgEdt_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim layoutFullName As String

        Try
            ' Size is saved first, so a failure in a grid layout save below does not lose it.
            LayoutSaveSize(Me, StU, clsGlobal.LayoutSave)

            layoutFullName = String.Empty
            ' File name pattern is {assembly}_{form name}_{grid name}.xml in the user directory;
            ' Shown builds the same names to load the layouts.
            layoutFullName = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", AsmName, Me.Name, UltraGrid1.Name))
            UltraGridLayoutSave(UltraGrid1, layoutFullName)

            layoutFullName = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", AsmName, Me.Name, UltraGrid2.Name))
            UltraGridLayoutSave(UltraGrid2, layoutFullName)

            layoutFullName = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", AsmName, Me.Name, UltraGrid3.Name))
            UltraGridLayoutSave(UltraGrid3, layoutFullName)
        Catch ex As System.Exception
            ' The error is only reported; the form still closes.
            MsgBox(ex.ToString, Constants.vbCritical, Nothing)
        End Try
    End Sub

    Private Sub dlgEdt_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            Me.Text = "Excel - Feldzuweisung"
            Me.Icon = Rm.GetIcon("Image_Edt")
            ' Empty text makes the buttons show only their icons.
            OK_Button.Text = ""
            Cancel_Button.Text = ""
            OK_Button.Image = Rm.GetImage("Button_Accept", Size16)
            Cancel_Button.Image = Rm.GetImage("Button_Cancel", Size16)
            LayoutLoadSize(Me, StU)
            CursorPosition(Me)
        Catch ex As System.Exception
            MsgBox(ex.ToString, Constants.vbCritical + Constants.vbSystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub dlgEdt_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Dim layoutFullName As String
        Dim dtSchemaAddressList As DataTable
        Dim dtSchemaFelder As DataTable
        Dim dtSchemaCnn As DataTable
        Dim dtSchemaExcel As DataTable

        Try
            ' The table is loaded in Shown rather than Load, after the form is visible.
            _dt = GetDataTableEdt(_xmlFile)

            layoutFullName = String.Empty
            layoutFullName = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", AsmName, Me.Name, UltraGrid1.Name))
            UltraGridLayoutLoad(UltraGrid1, _dt, layoutFullName)
            With UltraGrid1
                .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.True
                ' Id can be selected but not edited; only Internal and External take input.
                .DisplayLayout.Bands(0).Columns("Id").CellActivation = Activation.ActivateOnly
                .DisplayLayout.Bands(0).Columns("Internal").CellActivation = Activation.AllowEdit
                .DisplayLayout.Bands(0).Columns("External").CellActivation = Activation.AllowEdit
            End With

            dtSchemaAddressList = GetDataTableSchemaAddressList()
            dtSchemaFelder = GetDataTableSchemaCol()
            With dtSchemaFelder
                ' Each column name is wrapped in brackets, e.g. a column Name becomes the row
                ' "[Name]".
                For Each column As DataColumn In dtSchemaAddressList.Columns
                    Dim dr As DataRow

                    dr = dtSchemaFelder.NewRow
                    dr(0) = String.Format("[{0}]", column.ColumnName)
                    .Rows.Add(dr)
                Next
            End With
            ' Accepting the generated rows marks them as unchanged.
            dtSchemaFelder.AcceptChanges()

            layoutFullName = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", AsmName, Me.Name, UltraGrid2.Name))
            UltraGridLayoutLoad(UltraGrid2, dtSchemaFelder, layoutFullName)
            With UltraGrid2
                .DataSource = dtSchemaFelder
                ' Caption matches the Internal column in UltraGrid1, which this list supplies
                ' names for.
                .DisplayLayout.Bands(0).Columns(0).Header.Caption = "Intern"
            End With

            dtSchemaCnn = GetDataTableSchemaCnn(_CnnDataSource, _CnnInitialCatalog, _CnnUserId, _CnnPassword)
            dtSchemaExcel = GetDataTableSchemaCol()
            With dtSchemaExcel
                ' Same bracketing as above, applied to the columns from the connection schema.
                For Each column As DataColumn In dtSchemaCnn.Columns
                    Dim dr As DataRow

                    dr = dtSchemaExcel.NewRow
                    dr(0) = String.Format("[{0}]", column.ColumnName)
                    .Rows.Add(dr)
                Next
            End With
            dtSchemaExcel.AcceptChanges()

            layoutFullName = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", AsmName, Me.Name, UltraGrid3.Name))
            UltraGridLayoutLoad(UltraGrid3, dtSchemaExcel, layoutFullName)
            With UltraGrid3
                .DataSource = dtSchemaExcel
                ' Caption matches the External column in UltraGrid1.
                .DisplayLayout.Bands(0).Columns(0).Header.Caption = "Extern"
            End With
        Catch ex As System.Exception
            MsgBox(ex.ToString, Constants.vbCritical + Constants.vbSystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub UltraGrid1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseDown
        Try
            Dim element As UIElement

            element = UltraGrid1.DisplayLayout.UIElement.ElementFromPoint(New Point(e.X, e.Y))
            ' Clicking a row selector commits the current cell first, so the edit reaches _dt
            ' before the row changes.
            If TypeOf element Is RowSelectorUIElement Then
                UltraGrid1.PerformAction(UltraGridAction.ExitEditMode)
                UltraGrid1.UpdateData()
            End If
        Catch ex As System.Exception
            MsgBox(ex.ToString, Constants.vbCritical, Nothing)
        End Try
    End Sub
End Class
