' Sets up the data lake dialog and then fills it with data. The Load handler styles the buttons,
' tooltip and tree, then reads every data lake setting into form fields. It also builds the data
' set, status bitmaps, dock panes, a filtered DataView and the editable Outlook contact grid. The
' Shown handler, which WinForms raises after Load, then calls DataLoad and DataLoadOutlook, which
' rely on that prepared state. Button1 opens the settings dialog behind an admin password. Each
' handler catches its own exceptions and shows them in a critical, system-modal message box.
Imports System.Windows.Forms
Imports Newtonsoft.Json

Partial Public Class dlgDataLake
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Everything assigned to fields here is what the later data loading works on. An exception
    ''' stops at the first failing step, and the form still opens with the fields that follow left
    ''' unset.
    ''' </summary>
    Private Sub dlgDataLake_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' The same title and icon are assigned again in the Shown handler.
            Me.Text = "CAMMAN -> Data Lake -[" & _Filename & "]"
            Me.Icon = clsGlobal.Rm.GetIcon("CamExcel_DataLake")

            ' Clearing the captions leaves the buttons showing only their 16-pixel resource
            ' images.
            OK_Button.Text = ""
            Cancel_Button.Text = ""
            OK_Button.Image = clsGlobal.Rm.GetImage("Button_Accept", clsGlobal.Size16)
            Cancel_Button.Image = clsGlobal.Rm.GetImage("Button_Cancel", clsGlobal.Size16)

            Button1.Text = ""
            Button1.Image = clsGlobal.Rm.GetImage("ToolSettings", clsGlobal.Size16)
            Button2.Text = ""
            Button2.Image = clsGlobal.Rm.GetImage("ToolRowsRefresh", clsGlobal.Size16)
            Button3.Text = ""
            Button3.Image = clsGlobal.Rm.GetImage("Button_Outlook", clsGlobal.Size16)

            MelneNor.MyForm.LayoutLoadSize(Me, clsGlobal.StU)
            MelneNor.MyForm.CursorPosition(Me)

            ' A single tooltip info object is kept in a field and registered once for UltraGrid2,
            ' so its content can be changed later without registering it again. Consolas is
            ' monospaced, so aligned text in the tooltip keeps its columns.
            _Utti = New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo
            With UltraToolTipManager1
                .DisplayStyle = Infragistics.Win.ToolTipDisplayStyle.Default
                .InitialDelay = 0
                .AutoPopDelay = 0
                .Appearance.FontData.SizeInPoints = 12
                .Appearance.FontData.Name = "Consolas"
                .SetUltraToolTip(UltraGrid2, _Utti)
            End With

            With UltraTree1
                .Appearance.FontData.SizeInPoints = 12
                .FullRowSelect = True
                .ShowLines = False
                .ShowRootLines = False
                .SelectionBehavior = Infragistics.Win.UltraWinTree.SelectionBehavior.SelectAll
            End With

            ' Each setting is fetched by key from clsGlobal.StA and then converted. A stored value
            ' that cannot be converted throws, and the Catch then skips all remaining setup in
            ' this method.
            _DataLakeDir = CStr(clsGlobal.StA("DataLakeDir", Nothing))
            _DataLakeSearchPatternDirs = CStr(clsGlobal.StA("DataLakeSearchPatternDirs", Nothing))
            _DataLakeSearchPatternExtensions = CStr(clsGlobal.StA("DataLakeSearchPatternExtensions", Nothing))
            _DataLakeSearchPatternExclusions = CStr(clsGlobal.StA("DataLakeSearchPatternExclusions", Nothing))

            ' CType from Object to Color is an unboxing, so these six entries must hold boxed
            ' Color values. A Nothing entry gives the default, empty Color.
            _DataLakeUtNodeAppearanceBackColor_00 = CType(clsGlobal.StA("DataLakeUtNodeAppearanceBackColor_00", Nothing), Color)
            _DataLakeUtNodeAppearanceBackColor_01 = CType(clsGlobal.StA("DataLakeUtNodeAppearanceBackColor_01", Nothing), Color)
            _DataLakeUtNodeAppearanceBackColor_02 = CType(clsGlobal.StA("DataLakeUtNodeAppearanceBackColor_02", Nothing), Color)
            _DataLakeUtNodeAppearanceBackColor_03 = CType(clsGlobal.StA("DataLakeUtNodeAppearanceBackColor_03", Nothing), Color)
            _DataLakeUtNodeAppearanceBackColor2_01 = CType(clsGlobal.StA("DataLakeUtNodeAppearanceBackColor2_01", Nothing), Color)
            _DataLakeUtNodeAppearanceBackColor2_02 = CType(clsGlobal.StA("DataLakeUtNodeAppearanceBackColor2_02", Nothing), Color)

            _DataLakeColChooserFile = CStr(clsGlobal.StA("DataLakeColChooserFile", Nothing))
            _PdfExtractionFile = CStr(clsGlobal.StA("DataLakePdfExtractionFile", Nothing))

            _DataLakeUniqueIDCheck = CInt(clsGlobal.StA("DataLakeUniqueIDCheck", Nothing))
            _DataLakeInfoFileFormat = CInt(clsGlobal.StA("DataLakeInfoFileFormat", Nothing))
            ' The stored value is converted to the Newtonsoft.Json Formatting enum, which selects
            ' indented or compact JSON output.
            _DataLakeJsonFormatting = CType(clsGlobal.StA("DataLakeJsonFormatting", Nothing), Formatting)
            _DataLakeInfoFileContentFormat = CBool(clsGlobal.StA("DataLakeInfoFileContentFormat", Nothing))
            _DataLakeExportFilenameMode = CInt(clsGlobal.StA("DataLakeExportFilenameMode", Nothing))

            ' The data set is localized before the DataView is built on its NcFile table further
            ' down.
            _DsDataLakeUt = New clsDsDataLakeUt()
            _DsDataLakeUt.Localize()

            ' Keys are compared case-insensitively. Because Add throws on a duplicate key, each of
            ' the six keys must be distinct.
            _dicBmp = New Dictionary(Of String, Drawing.Bitmap)(StringComparer.OrdinalIgnoreCase)
            ' GetMissingBitmap is given a path of the matching kind: the drive root of the
            ' application directory, the local machine's UNC name, and the system directory.
            _dicBmp.Add("RootMissing", GetMissingBitmap(System.IO.Directory.GetDirectoryRoot(EvteVik.EvteVik.AppDir())))
            _dicBmp.Add("DriveMissing", GetMissingBitmap("\\" & System.Environment.MachineName))
            _dicBmp.Add("DirMissing", GetMissingBitmap(Environment.SystemDirectory))
            ' If the shell icon lookup returns Nothing, a blank 16x16 bitmap is stored instead, so
            ' the "Dir" entry always exists.
            _dicBmp.Add("Dir", If(MelneNor.MyIcon.GetSmallIconToBitmap(Environment.SystemDirectory), New Bitmap(16, 16)))
            _dicBmp.Add("DirError", GetBitmapDirError())
            _dicBmp.Add("FileError", GetBitmapFileError())

            'General: UltraDockManager
            UltraDockManagerInit()
            ' DirectCast needs the grid to already sit in a dockable pane, so UltraDockManagerInit
            ' must run first. The pane titles come from resources, with German text as the
            ' fallback.
            DirectCast(UltraDockManager1.PaneFromControl(UltraGrid1), Infragistics.Win.UltraWinDock.DockablePaneBase).Text =
                clsGlobal.Rm.GetString("UltraGrid1_Text", "Dateieigenschaften")
            DirectCast(UltraDockManager1.PaneFromControl(UltraGrid2), Infragistics.Win.UltraWinDock.DockablePaneBase).Text =
                clsGlobal.Rm.GetString("UltraGrid2_Text", "Besteller und Techn. Anspr.")

            'UltraGrid1: DataView filtern
            _Dv = New DataView(_DsDataLakeUt.Tables("NcFile"))
            ' Only rows whose FullFile column is DBNull pass this filter.
            _Dv.RowFilter = "FullFile Is Null"

            'UltraGrid1 Layout
            UltraGrid1Init()

            'UltraGrid2: Outlook
            _dtOutlook = clsGlobal.GetDataTableOutlook()
            ' The status table becomes the source of the drop-down that is attached to the Status
            ' column below.
            _dtOutlookStatus = clsGlobal.GetDataTableOutlookStatus()

            Dim mySettingsPath As String = String.Empty
            ' The layout file is named per assembly, form and grid. For example, assembly X gives
            ' X_dlgDataLake_UltraGrid2.xml in the user's application documents directory.
            mySettingsPath = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), $"{EvteVik.EvteVik.AsmName()}_{Me.Name}_{UltraGrid2.Name}.xml")

            ' The column keys addressed below must exist in band 0 after this call.
            clsGlobal.UltraGridLayoutLoad(UltraGrid2, _dtOutlook, mySettingsPath)

            With UltraGrid2
                ' Users can add rows through a fixed row at the top, and can edit and delete rows,
                ' but they cannot filter rows.
                .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.FixedAddRowOnTop
                .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.False
                .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.Select
                .DisplayLayout.Override.DataErrorRowSelectorAppearance.ResetBackColor()
                .DisplayLayout.Override.DataErrorCellAppearance.ResetForeColor()
                .DisplayLayout.Appearance.FontData.SizeInPoints = 12
                ' ID is kept as a hidden, read-only key column.
                With .DisplayLayout.Bands(0).Columns("ID")
                    .CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
                    .Hidden = True
                End With

                ' The drop-down stores the Status value and displays StatusDesc. Only its
                ' description column is visible, with at most three items listed.
                Me._UddOutlookStatus = New Infragistics.Win.UltraWinGrid.UltraDropDown
                With _UddOutlookStatus
                    .DataSource = _dtOutlookStatus
                    .ValueMember = "Status"
                    .DisplayMember = "StatusDesc"
                    .DisplayLayout.Bands(0).ColHeadersVisible = False
                    .DisplayLayout.Bands(0).Columns("Status").Hidden = True
                    .DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn
                    .MaxDropDownItems = 3
                End With
                ' The DropDownList style limits the cell to values that exist in _dtOutlookStatus.
                With .DisplayLayout.Bands(0).Columns("Status")
                    .ValueList = _UddOutlookStatus
                    .Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList
                End With

                ' Caption stays read-only, while Value is editable and gets an edit button.
                .DisplayLayout.Bands(0).Columns("Caption").CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
                With .DisplayLayout.Bands(0).Columns("Value")
                    .CellActivation = Infragistics.Win.UltraWinGrid.Activation.AllowEdit
                    .Style = Infragistics.Win.UltraWinGrid.ColumnStyle.EditButton
                End With

                ' The contact detail columns are display-only.
                .DisplayLayout.Bands(0).Columns("Department").CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
                .DisplayLayout.Bands(0).Columns("Firstname").CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
                .DisplayLayout.Bands(0).Columns("Lastname").CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
                .DisplayLayout.Bands(0).Columns("BusinessTelephoneNumber").CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
                .DisplayLayout.Bands(0).Columns("MobileTelephoneNumber").CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
                With .DisplayLayout.Bands(0).Columns("SMTPAddress")
                    .CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
                    .Style = Infragistics.Win.UltraWinGrid.ColumnStyle.EditButton
                End With

                ' The Org_ columns are hidden and excluded from the column chooser, so the user
                ' cannot bring them into view.
                With .DisplayLayout.Bands(0).Columns("Org_Value")
                    .CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
                    .Hidden = True
                    .ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True
                End With
                With .DisplayLayout.Bands(0).Columns("Org_SMTPAddress")
                    .CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
                    .Hidden = True
                    .ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True
                End With
                With .DisplayLayout.Bands(0).Columns("Org_Rdo_Filter")
                    .CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
                    .Hidden = True
                    .ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True
                End With
                With .DisplayLayout.Bands(0).Columns("Org_Rdo_Count")
                    .CellActivation = Infragistics.Win.UltraWinGrid.Activation.NoEdit
                    .Hidden = True
                    .ExcludeFromColumnChooser = Infragistics.Win.UltraWinGrid.ExcludeFromColumnChooser.True
                End With
            End With
        Catch ex As Exception
            ' Any setup failure is reported here instead of propagating out of the Load event.
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    ''' <summary>
    ''' Button1 carries the settings image.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            SettingsShow()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub SettingsShow()
        Try
            ' Wrong or cancelled password input returns silently, without any message.
            If clsGlobal.MyInputBoxPassword() <> clsGlobal.AdminPassword() Then
                Exit Sub
            End If

            Dim _Dlg As New dlgSettings

            ' clsGlobal.Settings.LoadSettings runs only when the dialog closes with OK.
            Select Case _Dlg.ShowDialog(Me)
                Case Windows.Forms.DialogResult.OK
                    clsGlobal.Settings.LoadSettings()
            End Select
            ' A form shown with ShowDialog is not disposed when it closes, so it is disposed
            ' explicitly here.
            _Dlg.Dispose()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    ''' <summary>
    ''' Shown fires once, after Load, when the window first becomes visible, so the form appears
    ''' before the data loading starts.
    ''' </summary>
    Private Sub dlgDataLake_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            Me.Text = "CAMMAN -> Data Lake -[" & _Filename & "]"
            Me.Icon = clsGlobal.Rm.GetIcon("CamExcel_DataLake")

            ' Focus goes to the refresh button. DataLoad then runs before DataLoadOutlook, and if
            ' DataLoad throws, the Outlook data is not loaded.
            Button2.Focus()

            'Daten Laden
            DataLoad()
            'Daten Laden Outlook
            DataLoadOutlook()
        Catch ex As Exception
            ' Failures in either load step end up here and are shown in a message box.
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

End Class
