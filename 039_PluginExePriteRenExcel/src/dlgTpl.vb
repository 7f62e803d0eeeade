' Shows the template list from an XML file in a grid, lets the user edit it, and writes it back to
' the same file on OK. The constructor resolves both paths. Load sets the icon and buttons and
' restores the window size. Shown reads the DataTable, localizes it, restores the saved grid
' layout and then sets up each column's dropdown, style and admin-only visibility. FormClosing
' saves the size and the grid layout under the same per-user file name that Shown reads. Admins
' can double-click a row to open its template file in Word or Excel, reusing a running instance.
' The Hidden column stays editable for every user.
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid

Public Class dlgTpl
    ''' <summary>
    ''' Target of both the read in Shown and the write in OK_Button_Click.
    ''' </summary>
    Private _xmlFile As String
    ''' <summary>
    ''' Folder against which the Name column is resolved, both when loading the table and when
    ''' opening a file on double-click.
    ''' </summary>
    Private _tplDir As String
    ''' <summary>
    ''' Stays Nothing until Shown has loaded it. If OK is pressed before that, the exception is
    ''' reported by the message box and the dialog stays open.
    ''' </summary>
    Private _dt As DataTable
    ''' <summary>
    ''' Decides which columns are visible and editable, and whether double-clicking a row opens its
    ''' file.
    ''' </summary>
    Private _IsAdmin As Boolean

    ''' <summary>
    ''' Created in Shown and attached as value lists to their grid columns. The grid resolves them
    ''' again in BeforeCellListDropDown.
    ''' </summary>
    Private _UddAddressMode As UltraDropDown = Nothing
    Private _UddPrinter As UltraDropDown = Nothing
    Private _UddExcelMode As UltraDropDown = Nothing

    Public Sub New(ByVal xmlFile As String, ByVal tplDir As String, ByVal isAdmin As Boolean)

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        _xmlFile = EvteVik.EvteVik.PathReplacePlaceholder(xmlFile)
        _tplDir = EvteVik.EvteVik.PathReplacePlaceholder(tplDir)
        _IsAdmin = isAdmin

    End Sub


    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            With UltraGrid1
                ' CommitRow and UpdateData push a pending cell edit into _dt. Without them, a
                ' value still being typed would not show up in GetChanges and would not be saved.
                UltraGrid1.PerformAction(UltraGridAction.CommitRow)
                UltraGrid1.UpdateData()

                ' If nothing changed, no file is written, but the dialog still closes with OK.
                If IsNothing(_dt.GetChanges) Then
                Else
                    ' Creates any missing parent folders of the XML file. It does nothing if they
                    ' already exist.
                    IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(_xmlFile))
                    _dt.WriteXml(_xmlFile)
                    ' Resets all row states after a successful write, so the table no longer
                    ' reports changes.
                    _dt.AcceptChanges()
                End If
            End With

            DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            ' Close is never reached on failure, so the user stays in the dialog with the edits
            ' intact.
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Try
            DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    ''' <summary>
    ''' Runs for OK, Cancel and the window's close box alike, so size and grid layout are saved
    ''' whether or not the data was saved.
    ''' </summary>
    Private Sub dlgTpl_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            '   Save Layout
            MelneNor.MyForm.LayoutSaveSize(Me, clsGlobal.StU, clsGlobal.LayoutSave)

            Dim layoutFile As String = String.Empty
            ' Builds AsmName_FormName_GridName.xml in the per-user folder. For AsmName "X" this
            ' gives "X_dlgTpl_UltraGrid1.xml". It must match the name built in Shown, or the saved
            ' layout is never read back.
            layoutFile = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", EvteVik.EvteVik.AsmName, Me.Name, UltraGrid1.Name))
            clsGlobal.UltraGridLayoutSave(UltraGrid1, layoutFile)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub dlgTpl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            '   Form
            Me.Text = "Excel Vorlagendatei"
            Me.Icon = clsGlobal.Rm.GetIcon("Image_TplFile")

            '   Buttons
            OK_Button.Text = ""
            Cancel_Button.Text = ""
            OK_Button.Image = clsGlobal.Rm.GetImage("Button_Accept", clsGlobal.Size16)
            Cancel_Button.Image = clsGlobal.Rm.GetImage("Button_Cancel", clsGlobal.Size16)

            '   Layout
            MelneNor.MyForm.LayoutLoadSize(Me, clsGlobal.StU)

            MelneNor.MyForm.CursorPosition(Me)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    ''' <summary>
    ''' Data is loaded here rather than in Load, so the form is already on screen while the file is
    ''' read. The layout restore needs _dt, so it follows the read.
    ''' </summary>
    Private Sub dlgTpl_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Shown
        Try
            '   Einlesen
            _dt = clsGlobal.GetDataTableTpl(_xmlFile, _tplDir)

            '   DT-Descr
            clsDgv.DtLocalize("Tpl", _dt)

            Dim layoutFile As String = String.Empty
            layoutFile = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", EvteVik.EvteVik.AsmName, Me.Name, UltraGrid1.Name))
            ' Every column setting below runs after the layout restore, so it takes precedence
            ' over whatever the saved layout holds for those properties.
            clsGlobal.UltraGridLayoutLoad(UltraGrid1, _dt, layoutFile)

            With UltraGrid1
                ' Grid-wide updates are allowed, and each column's CellActivation then narrows
                ' this down.
                .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.True

                ' Name is never editable, because the double-click handler uses it as the file
                ' name inside _tplDir.
                .DisplayLayout.Bands.Item(0).Columns.Item("Name").CellActivation = Activation.NoEdit

                '   AddressMode
                '   Begin Editcontrols
                _UddAddressMode = New UltraDropDown
                With _UddAddressMode
                    ' The cell stores the AddressMode value and shows AddressModeDesc. The code
                    ' column is hidden, so the list shows only descriptions.
                    .DataSource = clsGlobal.GetDataTableAddressMode()
                    .ValueMember = "AddressMode"
                    .DisplayMember = "AddressModeDesc"
                    .DisplayLayout.Bands(0).ColHeadersVisible = False
                    .DisplayLayout.Bands(0).Columns.Item("AddressMode").Hidden = True
                    .DisplayLayout.AutoFitStyle = AutoFitStyle.ExtendLastColumn
                End With
                ' End Editcontrols

                '   Begin Column
                With .DisplayLayout.Bands.Item(0).Columns("AddressMode")
                    ' End Column

                    '   Begin Editcontrols
                    .ValueList = _UddAddressMode
                    ' DropDownList limits the cell to entries of the list. Compare
                    ' DropDownValidate on Printer, which allows typing but checks the text against
                    ' the list.
                    .Style = ColumnStyle.DropDownList
                    ' End Editcontrols

                    '   Begin Column
                    If _IsAdmin Then
                        .Hidden = False
                        .CellActivation = Activation.AllowEdit
                    Else
                        .Hidden = True
                        .CellActivation = Activation.NoEdit
                    End If
                    ' End Column
                End With

                '   Printer
                '   Begin Editcontrols
                _UddPrinter = New UltraDropDown
                With _UddPrinter
                    ' Value and display are the same Printer column, so the stored text equals
                    ' what the user picks.
                    .DataSource = clsGlobal.GetDataTablePrinter()
                    .ValueMember = "Printer"
                    .DisplayMember = "Printer"
                    .DisplayLayout.Bands(0).ColHeadersVisible = False
                    .DisplayLayout.AutoFitStyle = AutoFitStyle.ExtendLastColumn
                End With
                ' End Editcontrols

                '   Begin Column
                With .DisplayLayout.Bands.Item(0).Columns("Printer")
                    ' End Column

                    '   Begin Editcontrols
                    .ValueList = _UddPrinter
                    .Style = ColumnStyle.DropDownValidate
                    ' End Editcontrols

                    '   Begin Column
                    If _IsAdmin Then
                        .Hidden = False
                        .CellActivation = Activation.AllowEdit
                    Else
                        .Hidden = True
                        .CellActivation = Activation.NoEdit
                    End If
                    ' End Column
                End With

                '   ExcelMode
                '   Begin Editcontrols
                _UddExcelMode = New UltraDropDown
                With _UddExcelMode
                    ' Same pattern as AddressMode: ExcelMode is stored, ExcelModeDesc is shown,
                    ' and the code column is hidden.
                    .DataSource = clsGlobal.GetDataTableExcelMode()
                    .ValueMember = "ExcelMode"
                    .DisplayMember = "ExcelModeDesc"
                    .DisplayLayout.Bands(0).ColHeadersVisible = False
                    .DisplayLayout.Bands(0).Columns.Item("ExcelMode").Hidden = True
                    .DisplayLayout.AutoFitStyle = AutoFitStyle.ExtendLastColumn
                End With
                ' End Editcontrols

                '   Begin Column
                With .DisplayLayout.Bands.Item(0).Columns("ExcelMode")
                    ' End Column

                    '   Begin Editcontrols
                    .ValueList = _UddExcelMode
                    .Style = ColumnStyle.DropDownList
                    ' End Editcontrols

                    '   Begin Column
                    If _IsAdmin Then
                        .Hidden = False
                        .CellActivation = Activation.AllowEdit
                    Else
                        .Hidden = True
                        .CellActivation = Activation.NoEdit
                    End If
                    ' End Column
                End With

                '   CaqMode
                '   Begin Column
                With .DisplayLayout.Bands.Item(0).Columns("CaqMode")
                    ' End Column

                    '   Begin Editcontrols
                    .Style = ColumnStyle.CheckBox
                    ' End Editcontrols

                    '   Begin Column
                    If _IsAdmin Then
                        ' CaqMode is a checkbox column. Once it is editable, AfterCellActivate
                        ' puts its cells straight into edit mode.
                        .Hidden = False
                        .CellActivation = Activation.AllowEdit
                    Else
                        .Hidden = True
                        .CellActivation = Activation.NoEdit
                    End If
                    ' End Column
                End With

                '   File
                '   Begin Column
                With .DisplayLayout.Bands.Item(0).Columns("File")
                    ' End Column

                    '   Begin Column
                    If _IsAdmin Then
                        ' File is free text with no value list, editable only by admins.
                        .Hidden = False
                        .CellActivation = Activation.AllowEdit
                    Else
                        .Hidden = True
                        .CellActivation = Activation.NoEdit
                    End If
                    ' End Column
                End With

                '   Hidden
                '   Begin Column
                With .DisplayLayout.Bands.Item(0).Columns("Hidden")
                    ' End Column

                    '   Begin Editcontrols
                    .Style = ColumnStyle.CheckBox
                    ' End Editcontrols

                    '   Begin Column
                    .CellActivation = Activation.AllowEdit
                    ' End Column
                End With

                '   Versionsabhängigkeit
                '   Begin Column
                With .DisplayLayout.Bands.Item(0).Columns("Conditions")
                    ' End Column

                    '   Begin Column
                    If _IsAdmin Then
                        ' Conditions and ConditionsToolTip share the same admin-only visibility.
                        .Hidden = False
                        .CellActivation = Activation.AllowEdit
                    Else
                        .Hidden = True
                        .CellActivation = Activation.NoEdit
                    End If
                    ' End Column
                End With

                '   Versionsabhängigkeit
                '   Begin Column
                With .DisplayLayout.Bands.Item(0).Columns("ConditionsToolTip")
                    ' End Column

                    '   Begin Column
                    If _IsAdmin Then
                        .Hidden = False
                        .CellActivation = Activation.AllowEdit
                    Else
                        .Hidden = True
                        .CellActivation = Activation.NoEdit
                    End If
                    ' End Column
                End With
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    ''' <summary>
    ''' Handles DoubleClickRow despite the method name, and only acts on the data area of real data
    ''' rows.
    ''' </summary>
    Private Sub UltraGrid1_RowHeaderMouseDoubleClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickRowEventArgs) Handles UltraGrid1.DoubleClickRow
        Try
            If _IsAdmin = False Then Exit Sub

            If Not e.RowArea = UltraWinGrid.RowArea.DataArea Then Exit Sub
            If Not e.Row.IsDataRow Then Exit Sub

            Dim s1 As String = e.Row.Cells("Name").Value.ToString
            ' If Name holds an absolute path, Path.Combine returns it unchanged and _tplDir is
            ' ignored.
            Dim s2 As String = IO.Path.Combine(_tplDir, s1)
            ' Missing files are ignored silently.
            If Not IO.File.Exists(s2) Then Exit Sub

            '   Word
            If IO.Path.GetExtension(s2).StartsWith(".do", StringComparison.CurrentCultureIgnoreCase) Then
                Dim AppWord As Object

                Try
                    ' GetObject without a path attaches to a running instance and throws if none
                    ' exists. The Catch then starts a new one.
                    AppWord = GetObject(, "Word.Application")
                Catch ex As Exception
                    AppWord = CreateObject("Word.Application")
                End Try
                AppWord.Visible = True
                clsGlobal.WordAppActivate2(AppWord)

                '   Open
                Dim wDocW As Object = Nothing

                ' If the document is already open (full paths compared in lower case), it is
                ' activated instead of being opened a second time.
                For Each wDocW In AppWord.Documents
                    If wDocW.FullName.ToString.ToLower = s2.ToLower Then
                        clsGlobal.WordDocActivate2(wDocW)
                        Exit Sub
                    End If
                Next

                wDocW = AppWord.Documents.Open(s2)
                clsGlobal.WordDocActivate2(wDocW)
            Else
                '  Excel
                Dim AppExcel As Object

                Try
                    AppExcel = GetObject(, "Excel.Application")
                Catch ex As Exception
                    AppExcel = CreateObject("Excel.Application")
                End Try
                AppExcel.Visible = True
                clsGlobal.ExcelAppActivate2(AppExcel)

                '   Open
                Dim WkbW As Object = Nothing

                ' Same reuse check as for Word, applied to the open workbooks.
                For Each WkbW In AppExcel.Workbooks
                    If WkbW.FullName.ToString.ToLower = s2.ToLower Then
                        clsGlobal.ExcelDocActivate2(WkbW)
                        Exit Sub
                    End If
                Next

                ' The tenth positional argument is Editable. True makes a template file open
                ' itself for editing instead of creating a new workbook from it.
                WkbW = AppExcel.Workbooks.Open(s2, , , , , , , , , True)
                clsGlobal.ExcelDocActivate2(WkbW)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub UltraGrid1_BeforeCellListDropDown(sender As Object, e As CancelableCellEventArgs) Handles UltraGrid1.BeforeCellListDropDown
        Try
            ' DirectCast throws when the column's value list is not an UltraDropDown. The empty
            ' Catch ignores this, and the list then opens at its default width.
            Dim udd As UltraDropDown = DirectCast(e.Cell.ValueListResolved, UltraDropDown)
            ' Example: a Printer column 240 pixels wide opens a 240-pixel list.
            If Not udd Is Nothing Then udd.DropDownWidth = e.Cell.Column.CellSizeResolved.Width
        Catch ex As Exception
        End Try
    End Sub

    Private Sub UltraGrid1_AfterCellActivate(sender As Object, e As EventArgs) Handles UltraGrid1.AfterCellActivate
        Try
            With DirectCast(sender, UltraWinGrid.UltraGrid)
                If .ActiveCell Is Nothing Then Exit Sub
                If Not .ActiveCell.Row.IsDataRow Then Exit Sub

                ' Editable checkbox cells (CaqMode for admins, Hidden for everyone) enter edit
                ' mode as soon as they become active. Read-only checkbox cells are left alone.
                If .ActiveCell.Column.Style = ColumnStyle.CheckBox AndAlso .ActiveCell.Column.CellActivation = Activation.AllowEdit Then
                    .PerformAction(UltraWinGrid.UltraGridAction.EnterEditMode)
                End If
            End With
        Catch ex As Exception
        End Try
    End Sub

End Class
