' Loads pending rows from the transfer table into a grid, lets the user pick a machine per row,
' and imports the chosen rows into the DATA, Electrode, Extra and Nest tables. Each import also
' writes a .cmd job file and copies or moves the referenced source files into the job directory.
' Loading runs settings, toolbars, status strip, grid binding, DataLoad and column setup, in that
' order. _objDs (bound to the grid) and _objDtM (machines) are shared by loading, machine editing,
' deletion and import. ErpImport refreshes the import fields and seeds _FilenameMaxNumber before
' ErpImportRecord runs for each row.
Imports MelneNor
Imports EvteVik
Imports JalleLia
Imports BrariTro
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinGrid
Imports System.IO
Imports System.Text
Imports System.Numerics

Public Class frmMain
    '◆Constructor()
    Public Sub New()
        '◆Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Host reference handed in through PluginHost; it is only stored and returned here.
    ''' </summary>
    Private myHost As PluginIface.PluginDllIface.IPluginHost = Nothing                  'GiC Tool
    ''' <summary>
    ''' Must be set before the form loads: DataLoad, RecordRemove and the import read Parent.DbCnn,
    ''' Parent.objCamData and Parent.DataRowsRefresh through it.
    ''' </summary>
    Private myPlugin As PluginIface.PluginDllIface.IPlugin = Nothing                    'Plugin Dll
    ''' <summary>
    ''' Held in a field so the toolbar event helper built in UltraTbsMngInit lives as long as the
    ''' form.
    ''' </summary>
    Private _UTbsMngEvent As UTbsMngEvent
    '----- Grid Properties
    Private _RowVisibleIndexAfterRowsDeleted As Int32 = 0                               'Index Aktualisierte Zeilen
    '----- Data Properties
    Private _intRecords As Integer = 0
    ''' <summary>
    ''' Dataset whose "transfer" table is bound to UltraGrid1; DataLoad clears and refills that
    ''' table, and RecordRemove and ErpImport delete from it.
    ''' </summary>
    Private _objDs As clsDsT
    ''' <summary>
    ''' Machine table filled by DataLoad with "Machine" as primary key, so ErpImportRecord can use
    ''' Rows.Find; the value list, MachineEdit and machine defaults all read it and need DataLoad to
    ''' have run first.
    ''' </summary>
    Private _objDtM As DataTable
    ''' <summary>
    ''' Source folder with placeholders replaced, set at the start of ErpImport; relative file names
    ''' from the transfer rows are combined with it.
    ''' </summary>
    Private _DirSrc As String = ""
    ''' <summary>
    ''' When non-empty, imported file names are generated as sequential numbers in this format
    ''' instead of coming from the Filename column.
    ''' </summary>
    Private _NumberFormat As String = ""
    ''' <summary>
    ''' True when the FileMode setting is non-zero: source files are copied; otherwise they are
    ''' moved.
    ''' </summary>
    Private _Copy As Boolean = False
    ''' <summary>
    ''' Casing applied to both file name and machine name before they are written to the database.
    ''' </summary>
    Private _PrimaryKeyCharacterCasing As CharacterCasing = CharacterCasing.Normal
    ''' <summary>
    ''' Passed to CamData when job directories are built; ErpImport overwrites it from the cam
    ''' settings on each run.
    ''' </summary>
    Private _Country As String = "044"
    ''' <summary>
    ''' Running number counter: GetFilenameMaxNumber seeds it once per import and ErpImportRecord
    ''' adds one per record.
    ''' </summary>
    Private _FilenameMaxNumber As BigInteger


#Region "Properties"

    ''' <summary>
    ''' Plugin host as assigned by the caller; no other logic is attached.
    ''' </summary>
    Public Property PluginHost() As PluginIface.PluginDllIface.IPluginHost
        Get
            Return myHost
        End Get
        Set(ByVal value As PluginIface.PluginDllIface.IPluginHost)
            myHost = value
        End Set
    End Property

    ''' <summary>
    ''' Gives access to the parent object that owns the shared database connection.
    ''' </summary>
    Public Property Plugin() As PluginIface.PluginDllIface.IPlugin
        Get
            Return myPlugin
        End Get
        Set(ByVal value As PluginIface.PluginDllIface.IPlugin)
            myPlugin = value
        End Set
    End Property


#End Region 'Properties

#Region "Events Form"

    ''' <summary>
    ''' Runs after the form is gone, so when the layout-remove flag was set by Ctrl+Alt+F4 the files
    ''' in the user folder picked by the xml/dat pattern are deleted after FormClosing has skipped
    ''' saving them.
    ''' </summary>
    Private Sub frmMain_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        Try
            If clsGlobal.bolLayoutRemove Then
                'All Layout Files löschen
                Dim strFiles As List(Of String) = EvteVik.GetFileListSearchPatternLike(ComDocsAppUserDir, 0, 0, "*.*", "*.xml|*.dat")
                Call FilesDelete(strFiles, False, False, False, Nothing)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' All-user settings, the window size and the missing-resource list are always saved. User
    ''' settings and the toolbar and grid XML layouts are saved only when layout removal was not
    ''' requested, so a reset is not undone on the same close.
    ''' </summary>
    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            clsGlobal.StA.Save()
            Call MelneNor.MyForm.LayoutSaveSize(Me, clsGlobal.StU, clsGlobal.LayoutSave)
            With clsGlobal.StU
                ' Stores the active row index under "<form name>_ActiveRow_Index" in the user
                ' settings; it is skipped when no row is active.
                If UltraGrid1.ActiveRow IsNot Nothing Then .Item(Me.Name & "_ActiveRow_Index", Nothing) = UltraGrid1.ActiveRow.Index
            End With
            If Not clsGlobal.bolLayoutRemove Then
                clsGlobal.StU.Save()
                If clsGlobal.LayoutSave Then
                    ' Same file name pattern as UltraTbsMngInit and UltraGridInit use to read
                    ' layouts back, e.g. "<assembly>_frmMain_UltraToolbarsManager1.xml"; changing
                    ' one place without the others breaks restoring.
                    Dim strPathMenue As String = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", AsmName, Me.Name, "UltraToolbarsManager1"))
                    UltraToolbarsManager1.SaveAsXml(strPathMenue, True)
                    strPathMenue = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", AsmName, Me.Name, UltraGrid1.Name))
                    UltraGrid1.DisplayLayout.SaveAsXml(strPathMenue)
                End If
            End If
            clsGlobal.RmI.SaveMissingStrResources()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub frmMain_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Try
            ' Needs all three keys at once: the flag is set before Close so FormClosing skips
            ' saving and Disposed deletes the layout files.
            If e.KeyCode = Keys.F4 And e.Alt And e.Control Then
                clsGlobal.bolLayoutRemove = True
                Me.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            ' The three settings objects must exist before anything reads clsGlobal.StA, StU or
            ' StACam; defaults go into the all-user settings before any value is read.
            clsGlobal.StA = New MelneNorSettings.MelneNorSettings(AllUserSettingsFile)
            clsAllUserSettings.SettingsDefault(clsGlobal.StA)
            clsGlobal.StU = New MelneNorSettings.MelneNorSettings(UserSettingsFile)
            clsGlobal.StACam = New MelneNorSettings.MelneNorSettings(AllUserSettingsFileCam)
            ' Caption comes from the resource manager with a fallback text when the key is
            ' missing.
            Me.Text = clsGlobal.RmI.GetString(Me.Name & "_Text", "Model Manager Transfer")
            Me.Icon = My.Resources.icPlugin
            ' Captions are cleared so the OK and Cancel buttons show only their 16-pixel images.
            Me.btn_Ok.Text = ""
            Me.btn_Cancel.Text = ""
            Me.btn_Ok.Image = clsGlobal.RmI.GetImage("Button_Accept", clsGlobal.Size16)
            Me.btn_Cancel.Image = clsGlobal.RmI.GetImage("Button_Cancel", clsGlobal.Size16)
            ' Restores the saved form size and position from the user settings.
            Call MyForm.LayoutLoad(Me, clsGlobal.StU)

            ' The dataset has to exist before UltraGridInit binds the grid to its "transfer"
            ' table.
            _objDs = New clsDsT
            _objDs.Localize()

            ' Order matters: StatusStripInit creates the "Progress", "Status", "Select", "Filter"
            ' and "Sort" items that later code looks up by name, and ErpRecordsLoad needs the grid
            ' already bound.
            Call UltraTbsMngInit()
            Call StatusStripInit()
            Call UltraGridInit()
            Call ErpRecordsLoad()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region 'Events Form

#Region "UltraTbsMng"

    ''' <summary>
    ''' Describes every tool by key, builds the row popup, the right-docked toolbar and the ribbon,
    ''' then lets UTbsMng create them from the saved XML path. The keys used here must match the
    ''' cases in UltraToolbarsManager1_ToolClick.
    ''' </summary>
    Private Sub UltraTbsMngInit()
        Try
            'UltraToolbar Dictionary
            Dim dicMenuItem As New Dictionary(Of String, cUT)
            ' Customize is the only tool with a keyboard shortcut (F4).
            dicMenuItem.Add("ToolCustomize", New cUT(enumToolType.eTButton, ToolDisplayStyle.ImageOnlyOnToolbars, Shortcut.F4, False, Nothing))
            dicMenuItem.Add("ToolErpConfig", New cUT(enumToolType.eTButton, ToolDisplayStyle.ImageOnlyOnToolbars, Shortcut.None, False, Nothing))
            dicMenuItem.Add("ToolErpLoad", New cUT(enumToolType.eTButton, ToolDisplayStyle.ImageOnlyOnToolbars, Shortcut.None, False, Nothing))
            dicMenuItem.Add("ToolErpMachine", New cUT(enumToolType.eTButton, ToolDisplayStyle.ImageOnlyOnToolbars, Shortcut.None, False, Nothing))
            dicMenuItem.Add("ToolRecordSave", New cUT(enumToolType.eTButton, ToolDisplayStyle.ImageOnlyOnToolbars, Shortcut.None, False, Nothing))
            dicMenuItem.Add("ToolRecordSelect", New cUT(enumToolType.eTButton, ToolDisplayStyle.ImageOnlyOnToolbars, Shortcut.None, False, Nothing))
            dicMenuItem.Add("ToolRecordRemove", New cUT(enumToolType.eTButton, ToolDisplayStyle.ImageOnlyOnToolbars, Shortcut.None, False, Nothing))
            dicMenuItem.Add("ToolErpImport", New cUT(enumToolType.eTButton, ToolDisplayStyle.ImageOnlyOnToolbars, Shortcut.None, False, Nothing))
            dicMenuItem.Add("ToolExit", New cUT(enumToolType.eTButton, ToolDisplayStyle.ImageOnlyOnToolbars, Shortcut.None, False, Nothing))
            'Popup Menu
            Dim dicTPs As New List(Of cUTP)
            dicTPs.Add(New cUTP("ToolErpMachine", DefaultableBoolean.Default))
            dicTPs.Add(New cUTP("ToolRecordRemove", DefaultableBoolean.Default))
            dicTPs.Add(New cUTP("ToolErpImport", DefaultableBoolean.Default))
            ' Popup shown by UltraGrid1_MouseUp on a right click over a row selector; it offers
            ' machine edit, remove and import for the active rows.
            dicMenuItem.Add("MenuPopupRows", New cUT(enumToolType.ePopupMenu, ToolDisplayStyle.TextOnlyOnDemand, Shortcut.None, False, dicTPs))

            'UltraToolbarBase Dictionary
            Dim dicUTB As New Dictionary(Of String, cUB)
            dicTPs = New List(Of cUTP)
            dicTPs.Add(New cUTP("ToolErpConfig", DefaultableBoolean.Default))
            dicTPs.Add(New cUTP("ToolErpLoad", DefaultableBoolean.Default))
            dicTPs.Add(New cUTP("ToolErpMachine", DefaultableBoolean.Default))
            dicTPs.Add(New cUTP("ToolRecordSave", DefaultableBoolean.Default))
            dicTPs.Add(New cUTP("ToolRecordSelect", DefaultableBoolean.Default))
            dicTPs.Add(New cUTP("ToolRecordRemove", DefaultableBoolean.Default))
            dicTPs.Add(New cUTP("ToolErpImport", DefaultableBoolean.Default))
            dicTPs.Add(New cUTP("ToolCustomize", DefaultableBoolean.Default))
            dicTPs.Add(New cUTP("ToolExit", DefaultableBoolean.Default))
            ' The "TbBar" toolbar lists all nine tools in the order added above.
            dicUTB.Add("TbBar", New cUB(DockedPosition.Right, -1, -1, False, False, dicTPs))

            'UltraToolbarRibbonTabs Dictionary
            Dim dicRTR As Dictionary(Of String, cURT) = UltraTbsMngInitRibbon()

            'Visible Tool at start
            Dim dicVisibleTool As New List(Of String)({"ToolErpImport"})

            'Init UltraToolbarManager1
            Dim strPathMenue As String = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", AsmName, Me.Name, "UltraToolbarsManager1"))
            ' Same XML path FormClosing writes when layouts are saved.
            UTbsMng.Init(UltraToolbarsManager1, dicMenuItem, dicUTB, dicRTR, strPathMenue, dicVisibleTool)
            'Localize UltraToolbarsManager1
            UTbsMng.Localize(UltraToolbarsManager1, clsGlobal.RmI, "ToolSettings")
            'Backup Settingsfile for restore
            UltraToolbarsManager1.ToolbarSettings.AllowCustomize = DefaultableBoolean.True
            ' Customizing is enabled before the restore point is taken, so the restore point
            ' includes the localized captions and the customizable state.
            UltraToolbarsManager1.CreateRestorePoint()

            '_UTbsMngEvent Init
            _UTbsMngEvent = New UTbsMngEvent(UltraToolbarsManager1)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Builds four ribbon tabs (File, Config, Tool, Layout) keyed by tab name, each holding named
    ''' groups of tool keys; the Tool tab alone has three groups. Every key used must already be
    ''' defined in the tool dictionary of UltraTbsMngInit.
    ''' </summary>
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)
        Dim cURTs As New Dictionary(Of String, cURT)
        'RibbonTab register
        Dim dicRTG As Dictionary(Of String, cURTG)
        Dim dicTPs As List(Of cUTP)
        '--- File
        dicRTG = New Dictionary(Of String, cURTG)
        'RibbonTabFile / RibbonTabFile_Common
        dicTPs = New List(Of cUTP)
        dicTPs.Add(New cUTP("ToolErpLoad", DefaultableBoolean.False)) 'ResStrToolInit
        dicTPs.Add(New cUTP("ToolExit", DefaultableBoolean.False)) 'ResStrToolInit
        dicRTG.Add("RibbonTabFile_Common", New cURTG(False, dicTPs))
        cURTs.Add("RibbonTabFile", New cURT(False, dicRTG))

        '--- Config
        dicRTG = New Dictionary(Of String, cURTG)
        'RibbonTabConfig / RibbonTabConfig_Settings
        dicTPs = New List(Of cUTP)
        dicTPs.Add(New cUTP("ToolErpConfig", DefaultableBoolean.False)) 'ResStrToolInit
        dicRTG.Add("RibbonTabConfig_Settings", New cURTG(False, dicTPs))
        cURTs.Add("RibbonTabConfig", New cURT(False, dicRTG))

        '--- Tool
        dicRTG = New Dictionary(Of String, cURTG)
        'RibbonTabTool / RibbonTabTool_Edit
        dicTPs = New List(Of cUTP)
        dicTPs.Add(New cUTP("ToolRecordSave", DefaultableBoolean.False)) 'ResStrToolInit
        dicTPs.Add(New cUTP("ToolErpMachine", DefaultableBoolean.False)) 'ResStrToolInit
        dicTPs.Add(New cUTP("ToolRecordSelect", DefaultableBoolean.False)) 'ResStrToolInit
        dicRTG.Add("RibbonTabTool_Edit", New cURTG(False, dicTPs))
        'RibbonTabTool / RibbonTabTool_Export
        dicTPs = New List(Of cUTP)
        dicTPs.Add(New cUTP("ToolRecordRemove", DefaultableBoolean.False)) 'ResStrToolInit
        dicRTG.Add("RibbonTabTool_Export", New cURTG(False, dicTPs))
        'RibbonTabTool / RibbonTabTool_Import
        dicTPs = New List(Of cUTP)
        dicTPs.Add(New cUTP("ToolErpImport", DefaultableBoolean.False)) 'ResStrToolInit
        dicRTG.Add("RibbonTabTool_Import", New cURTG(False, dicTPs))
        cURTs.Add("RibbonTabTool", New cURT(False, dicRTG))

        '--- Layout
        dicRTG = New Dictionary(Of String, cURTG)
        'RibbonTabLayout / RibbonTabLayout_Menu
        dicTPs = New List(Of cUTP)
        dicTPs.Add(New cUTP("ToolCustomize", DefaultableBoolean.False)) 'ResStrToolInit
        dicRTG.Add("RibbonTabLayout_Menu", New cURTG(False, dicTPs))
        cURTs.Add("RibbonTabLayout", New cURT(False, dicRTG))

        Return cURTs

    End Function

#End Region 'UltraTbsMng

#Region "UltraGrid"

    ''' <summary>
    ''' Two paths: with a saved layout file the grid is bound first and the XML then restores
    ''' columns, filters and sizes; without one, every display option is set by hand and binding
    ''' comes last. Both paths end with add allowed, delete blocked and update allowed.
    ''' </summary>
    Private Sub UltraGridInit()
        Try
            Dim strPathGridLayout As String = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", AsmName, Me.Name, UltraGrid1.Name))
            If IO.File.Exists(strPathGridLayout) Then
                With UltraGrid1
                    .Dock = DockStyle.Fill
                    .Text = ""
                    ' Binding comes before LoadFromXml so the loaded layout is applied to the
                    ' columns of the bound "transfer" band.
                    .SetDataBinding(_objDs, "transfer")
                    .DisplayLayout.LoadFromXml(strPathGridLayout)

                    ' Row height from the user settings; the default 0 leaves the height from the
                    ' XML untouched.
                    Dim intRowHeight As Integer = clsGlobal.StU(Me.Name & ".UltraGrid1.RowHeight", 0)
                    If intRowHeight > 0 Then
                        .DisplayLayout.Rows.FilterRow.Height = intRowHeight
                    End If
                    Call MelneNor.UGrid.DefaultRowAppearanceGeneral(UltraGrid1, clsGlobal.StACam)
                    Call MelneNor.UGrid.UseFixedHeaders(UltraGrid1)

                    ' Set again after the XML load so these permissions win over whatever the
                    ' saved layout contains.
                    .DisplayLayout.Override.AllowAddNew = AllowAddNew.Yes
                    .DisplayLayout.Override.AllowDelete = DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.True
                End With
            Else
                With UltraGrid1
                    .Dock = DockStyle.Fill
                    .Text = ""
                    .DisplayLayout.ViewStyle = ViewStyle.SingleBand
                    .DisplayLayout.ViewStyleBand = ViewStyleBand.Vertical

                    'Grid Settings
                    .DisplayLayout.Override.SupportDataErrorInfo = SupportDataErrorInfo.RowsAndCells
                    ' These error appearances make the markers set through SetUgError in
                    ' UltraGrid1_Error visible in red.
                    .DisplayLayout.Override.DataErrorCellAppearance.ForeColor = Color.Red
                    .DisplayLayout.Override.DataErrorRowSelectorAppearance.BackColor = Color.Red
                    .DisplayLayout.Override.AllowAddNew = AllowAddNew.Yes
                    .DisplayLayout.Override.AllowDelete = DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.True
                    ' Multi-cell copy, paste and undo are allowed even though row deletion through
                    ' the grid is blocked.
                    .DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.Copy Or AllowMultiCellOperation.Paste Or AllowMultiCellOperation.Undo
                    .DisplayLayout.Override.RowAlternateAppearance.BackColor = SystemColors.Control
                    .DisplayLayout.Override.RowAlternateAppearance.ForeColor = Color.Black
                    .DisplayLayout.Override.RowSelectors = DefaultableBoolean.True
                    .DisplayLayout.Override.RowSelectorHeaderStyle = RowSelectorHeaderStyle.ColumnChooserButton
                    .DisplayLayout.Override.SelectTypeCol = SelectType.Extended
                    .DisplayLayout.Override.AllowColMoving = AllowColMoving.WithinGroup
                    .DisplayLayout.Override.AllowColSizing = AllowColSizing.Free
                    .DisplayLayout.Override.AllowColSwapping = AllowColSwapping.WithinGroup
                    .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Cell
                    .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.WithinGroup
                    .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Cell
                    .DisplayLayout.Override.HeaderClickAction = HeaderClickAction.SortMulti
                    .DisplayLayout.Override.HeaderStyle = HeaderStyle.Standard
                    .DisplayLayout.Override.FilterUIType = FilterUIType.FilterRow

                    'Default right filteroperator
                    .DisplayLayout.Override.FilterOperandStyle = FilterOperandStyle.FilterUITypeDefault
                    ' Filter row cells default to a "contains" match, and that is the only
                    ' operator offered in the drop-down.
                    .DisplayLayout.Override.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Contains
                    .DisplayLayout.Override.FilterOperatorDropDownItems = FilterOperatorDropDownItems.Contains
                    'Evalutaion only trigger filter override
                    .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                    ' Rows are created on demand instead of all at bind time.
                    .DisplayLayout.LoadStyle = LoadStyle.LoadOnDemand
                    Call MelneNor.UGrid.UseFixedHeaders(UltraGrid1)
                    Call MelneNor.UGrid.DefaultRowAppearance(UltraGrid1, clsGlobal.StACam)

                    .DisplayLayout.MaxColScrollRegions = 1
                    .DisplayLayout.MaxRowScrollRegions = 1

                    ' Each cell change is written straight into the bound DataRow, so imports and
                    ' machine edits see the edited value without leaving the row.
                    .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnCellChange
                    .RowUpdateCancelAction = RowUpdateCancelAction.RetainDataAndActivation
                    ' Binding after all settings means the band columns are created with the
                    ' options above already in place.
                    .SetDataBinding(_objDs, "transfer")
                End With

            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Needs DataLoad to have filled _objDtM; if it is still Nothing the loop throws and the
    ''' message box shows the error. Key columns become activate-only (selectable, not editable),
    ''' GruppeID and PDMID are hidden, and Machine only accepts entries from the value list.
    ''' </summary>
    Private Sub UltraGridColInit()
        With UltraGrid1
            Try
                'ValueList Machine
                .DisplayLayout.ValueLists.Clear()
                .DisplayLayout.ValueLists.Add("Machine")
                For Each drTM As DataRow In _objDtM.Rows
                    ' One list item per machine row, in the order the MACHINE query returned them.
                    .DisplayLayout.ValueLists("Machine").ValueListItems.Add(drTM("Machine"))
                Next

                '◆Test Spalte GruppeID nicht editierbar
                .DisplayLayout.Bands(0).Columns("GruppeID").CellActivation = Activation.ActivateOnly
                .DisplayLayout.Bands(0).Columns("GruppeID").Hidden = True
                .DisplayLayout.Bands(0).Columns("PDMID").CellActivation = Activation.ActivateOnly
                .DisplayLayout.Bands(0).Columns("PDMID").Hidden = True
                .DisplayLayout.Bands(0).Columns("Objekt").CellActivation = Activation.ActivateOnly
                .DisplayLayout.Bands(0).Columns("Version").CellActivation = Activation.ActivateOnly
                .DisplayLayout.Bands(0).Columns("Modus").CellActivation = Activation.ActivateOnly
                .DisplayLayout.Bands(0).Columns("Name").CellActivation = Activation.ActivateOnly
                ' DropDownValidate rejects typed text that is not in the "Machine" value list.
                .DisplayLayout.Bands(0).Columns("Machine").Style = ColumnStyle.DropDownValidate
                .DisplayLayout.Bands(0).Columns("Machine").ValueList = .DisplayLayout.ValueLists("Machine")
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Critical)
            End Try
        End With
    End Sub

    ''' <summary>
    ''' Reads machines and pending transfer rows over the parent's connection, then fills a default
    ''' Filename and Machine for each transfer row. Only rows whose CammanID is null and whose
    ''' GruppeUebertragen is 1 are loaded, optionally limited to the Modus values listed in the
    ''' "Filter" setting.
    ''' </summary>
    Public Sub DataLoad()
        Try
            Dim strFilter As String = CStr(clsGlobal.StA.Item("Filter", Nothing))

            Dim dbConn As IDbConnection = myPlugin.Parent.DbCnn
            Dim dbMCmd As IDbCommand = dbConn.CreateCommand
            dbMCmd.CommandType = CommandType.Text
            dbMCmd.CommandText = "SELECT * FROM MACHINE"
            _objDtM = New DataTable("MACHINE")

            '--- Loading Filters for Transfer Data ---
            Dim dicFilterValues As New Dictionary(Of String, Int32)
            ' Example: "1, 2,x" gives 1 and 2 (leading blanks parse), "x" is dropped, and the
            ' parameters become @Modus_1 and @Modus_2. A string with no parsable number leaves the
            ' dictionary empty and the Modus restriction out.
            Dim strFilterValues As String() = strFilter.Split(CChar(","))
            Dim intFilterValue As Int32 = 0
            For Each strFilterValue As String In strFilterValues
                intFilterValue = 0
                If Int32.TryParse(strFilterValue, intFilterValue) Then
                    ' Names come from the running count, so they stay consecutive even when
                    ' entries are skipped and never collide, even for repeated values like "1,1".
                    dicFilterValues.Add("@Modus_" & CStr(dicFilterValues.Count + 1), intFilterValue)
                End If
            Next
            Dim dbTCmd As System.Data.Common.DbCommand = dbConn.CreateCommand()
            dbTCmd.CommandType = CommandType.Text
            ' Without filter values the IN clause is left out entirely, so an empty list never
            ' produces "IN()".
            If dicFilterValues.Count = 0 Then
                dbTCmd.CommandText = "SELECT DISTINCT GruppeID, PDMID, Objekt, Version, Modus, Name " &
                                     "FROM transfer WHERE CammanID Is Null AND GruppeUebertragen = @GruppeUebertragen " &
                                     "ORDER BY Objekt, Version"
                ' GruppeUebertragen is always bound to 1 in both query variants.
                dbTCmd.Parameters.Add(clsDbPf.CreateParameter(dbTCmd, "@GruppeUebertragen", DbType.Int16, 1))
            Else
                dbTCmd.CommandText = "SELECT DISTINCT GruppeID, PDMID, Objekt, Version, Modus, Name " &
                                     "FROM transfer WHERE CammanID Is Null AND GruppeUebertragen = @GruppeUebertragen " &
                                     "AND Modus IN(" & String.Join(", ", dicFilterValues.Keys.ToArray) & ") " &
                                     "ORDER BY Objekt, Version"
                dbTCmd.Parameters.Add(clsDbPf.CreateParameter(dbTCmd, "@GruppeUebertragen", DbType.Int16, 1))
                For Each ValueKVPair As KeyValuePair(Of String, Int32) In dicFilterValues
                    dbTCmd.Parameters.Add(clsDbPf.CreateParameter(dbTCmd, ValueKVPair.Key, DbType.Int16, ValueKVPair.Value))
                Next
            End If
            ' Opened only when closed and closed again after both readers, leaving the shared
            ' connection as it was found.
            If dbConn.State = ConnectionState.Closed Then dbConn.Open()
            ' Each command goes through CommandFix just before it runs, as everywhere in this
            ' form.
            clsDbPf.CommandFix(dbMCmd)
            _objDtM.Load(dbMCmd.ExecuteReader)
            ' Loaded rows are accepted so the machine table starts with no pending changes.
            _objDtM.AcceptChanges()
            ' Primary key on Machine is what makes Rows.Find in ErpImportRecord work.
            _objDtM.PrimaryKey = New DataColumn() {_objDtM.Columns("Machine")}
            clsDbPf.CommandFix(dbTCmd)
            ' Cleared first so a reload replaces the rows instead of adding to them.
            _objDs.Tables("transfer").Clear()
            _objDs.Tables("transfer").Load(dbTCmd.ExecuteReader)
            If dbConn.State = ConnectionState.Open Then dbConn.Close()

            'Gruppe und Modus bestimmen
            For Each drT As DataRow In _objDs.Tables("transfer").Rows
                '◆Als Vorgabe die PDMID inkl. Modus verwenden...
                drT("Filename") = NZ(drT("Objekt"), "") & "_" & NZ(drT("Version"), "") & "_" & NZ(drT("Modus"), "")
                '◆Machine Default
                ErpItemMachineDefault(drT)
            Next

            ' Accepting after the defaults are filled makes Filename and Machine count as loaded
            ' values, not as user edits.
            _objDs.Tables("transfer").AcceptChanges()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Picks the machine in this order: the machine whose MachineExtra01 equals the row's Modus;
    ''' else the Machine value of the parent's cam data; else the machine with MachineExtra01 = 0;
    ''' else the first machine row. With no machine rows and no cam data the row keeps its current
    ''' value. Example: machines (M1, 0) and (M2, 3): Modus 3 gives M2; Modus 5 without cam data
    ''' gives M1.
    ''' </summary>
    Private Sub ErpItemMachineDefault(ByRef dr As DataRow)
        'Machine Default
        Dim intMachineExtra01 As Int32 = 0
        ' Val reads the leading number of the value's text and CInt turns it into the integer used
        ' in the filter.
        intMachineExtra01 = CInt(Val(dr("Modus")))
        ' The filter text is built from an integer, so no quoting is needed; several matches take
        ' the first one returned.
        Dim drMs As DataRow() = _objDtM.Select("MachineExtra01=" & intMachineExtra01.ToString)
        If drMs.Count > 0 Then
            'Modus nach Machine suchen
            dr("Machine") = drMs(0)("Machine")
        ElseIf Not myPlugin.Parent.objCamData Is Nothing Then
            'Cammam Machinewert nehmen
            dr("Machine") = myPlugin.Parent.objCamData.GetValStr("Machine")
        Else
            'Machine_0 nach Modus 0 suchen...
            drMs = _objDtM.Select("MachineExtra01=0")
            ' Guards the first-row fallback so an empty machine table leaves Machine untouched.
            If _objDtM.Rows.Count > 0 Then
                'Modus nach Machine suchen
                If drMs.Count > 0 Then
                    'Falls Modus 0 vorhanden ist, wird der Modus 0 verwendet...
                    dr("Machine") = drMs(0)("Machine")
                Else
                    'Ansonsten den erst besten Wert nehmen aus Tabelle Machine...
                    dr("Machine") = _objDtM.Rows(0)("Machine")
                End If
            End If
        End If
    End Sub

#End Region

#Region "Toolbar Haupt (Toolbar) Menu Events"

    ''' <summary>
    ''' Commits the active grid row before any action so pending cell edits are in the DataRow when
    ''' import, removal or machine edit read it. Dispatches on the tool key; import closes the form
    ''' only when ErpImport returns True, and any unhandled key is shown in a message box.
    ''' </summary>
    Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            UltraGrid1.PerformAction(UltraGridAction.CommitRow)
            If e.Tool.Key = "" Then
            ElseIf e.Tool.Key = "ToolCustomize" Then
                UltraToolbarsManager1.Customize()
            ElseIf e.Tool.Key = "ToolErpConfig" Then
                ErpConfigShow()
            ElseIf e.Tool.Key = "ToolErpLoad" Then
                ErpRecordsLoad()
            ElseIf e.Tool.Key = "ToolErpMachine" Then
                MachineEdit()
            ElseIf e.Tool.Key = "ToolRecordSave" Then
                ' Saving only commits the grid row into the dataset; nothing is written to the
                ' database here.
                UltraGrid1.PerformAction(UltraGridAction.CommitRow)
            ElseIf e.Tool.Key = "ToolRecordSelect" Then
                'markierte Row(s) selektieren
                Call MelneNor.UGrid.SelectAll(UltraGrid1)
            ElseIf e.Tool.Key = "ToolRecordRemove" Then
                'Record(s) löschen
                RecordRemove()
            ElseIf e.Tool.Key = "ToolErpImport" Then
                If ErpImport() Then
                    Me.Close()
                End If
            ElseIf e.Tool.Key = "ToolExit" Then
                Me.Close()
            Else
                MsgBox(e.Tool.Key)
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region 'Menu Events

#Region "Toolbar Other Buttons"

    ''' <summary>
    ''' Same path as the import tool: the form closes only when the import reports success.
    ''' </summary>
    Private Sub btn_Ok_Click(sender As Object, e As EventArgs) Handles btn_Ok.Click
        Try
            If ErpImport() Then Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub btn_Cancel_Click(sender As Object, e As EventArgs) Handles btn_Cancel.Click
        Try
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region 'Other Button Events

#Region "Statusleist Haupt (Statusbar) Menu Events"

    ''' <summary>
    ''' Returns DefaultValue for Nothing or DBNull and the value itself otherwise; used when
    ''' building default file names and the .cmd lines.
    ''' </summary>
    Public Function NZ(Value As Object, DefaultValue As Object) As Object
        If IsNothing(Value) Then
            NZ = DefaultValue
        ElseIf IsDBNull(Value) Then
            NZ = DefaultValue
        Else
            NZ = Value
        End If
    End Function

    ''' <summary>
    ''' Adds the status items in display order; their names are the keys that StatusStripText,
    ''' RecordRemove and ErpImport use to find them again. The progress bar stays hidden until
    ''' removal or import shows it.
    ''' </summary>
    Private Sub StatusStripInit()
        Try
            Dim tsl As ToolStripStatusLabel = Nothing

            tsl = New ToolStripStatusLabel
            tsl.Name = "Status"
            ' Spring makes the status label take all width the other items leave.
            tsl.Spring = True
            tsl.TextAlign = ContentAlignment.MiddleLeft
            tsl.Text = ""
            StatusStrip1.Items.Add(tsl)

            'ToolStrip Progressbar...
            Dim tspb As New ToolStripProgressBar
            tspb.Name = "Progress"
            tspb.Visible = False
            StatusStrip1.Items.Add(tspb)

            tsl = New ToolStripStatusLabel
            tsl.Name = "Select"
            tsl.TextAlign = ContentAlignment.MiddleLeft
            tsl.Text = ""
            tsl.BorderSides = ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(tsl)

            tsl = New ToolStripStatusLabel
            tsl.Name = "Filter"
            tsl.TextAlign = ContentAlignment.MiddleLeft
            tsl.Text = ""
            tsl.BorderSides = ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(tsl)

            tsl = New ToolStripStatusLabel
            tsl.Name = "Sort"
            tsl.TextAlign = ContentAlignment.MiddleLeft
            tsl.Text = ""
            tsl.BorderSides = ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(tsl)

            tsl = New ToolStripStatusLabel
            tsl.Name = "Space"
            tsl.TextAlign = ContentAlignment.MiddleLeft
            tsl.Text = ""
            tsl.BorderSides = ToolStripStatusLabelBorderSides.Left
            ' AutoSize is turned off so the fixed width of 155 takes effect for the spacer at the
            ' right end.
            tsl.AutoSize = False
            tsl.Width = 155
            StatusStrip1.Items.Add(tsl)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the four status labels from the grid: the 1-based position of the active row, the
    ''' filtered-in row count, the number of selected rows, whether any filter hides rows, and the
    ''' number of sorted columns in band 0.
    ''' </summary>
    Private Sub StatusStripText()
        Try
            Dim intRowVisibleIndex As Integer = 0
            'Error Cursor Activerow
            If UltraGrid1.ActiveRow IsNot Nothing Then
                ' VisibleIndex is zero-based, so the first visible row shows as 1; with no active
                ' row the position stays 0.
                intRowVisibleIndex = UltraGrid1.ActiveRow.VisibleIndex + 1
            End If
            With Me.StatusStrip1
                'Status Text
                If UltraGrid1.Rows.FilteredInRowCount < _intRecords Then
                    .Items("Status").ForeColor = Color.Tomato
                    .Items("Status").Text = clsGlobal.RmI.GetString("Status_Status_FillCancel", "Datensatz: {0} von {1} abgerufenen von {2}!", {intRowVisibleIndex, UltraGrid1.Rows.FilteredInRowCount, _intRecords})
                Else
                    .Items("Status").ForeColor = SystemColors.ControlText
                    .Items("Status").Text = clsGlobal.RmI.GetString("Status_Status", "Datensatz: {0} von {1}", {intRowVisibleIndex, UltraGrid1.Rows.FilteredInRowCount})
                End If

                'Select Text
                .Items("Select").Text = clsGlobal.RmI.GetString("Status_Select", "Markiert: {0}", {UltraGrid1.Selected.Rows.Count})

                'Filter Text
                .Items("Filter").Text = clsGlobal.RmI.GetString("Status_Filter", "Gefilter: {0}", {UltraGrid1.Rows.Count - UltraGrid1.Rows.FilteredInRowCount <> 0})

                'Sort Text
                .Items("Sort").Text = clsGlobal.RmI.GetString("Status_Sort", "Sortiert: {0}", {UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Count})
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region 'Statusbar Menu Events

#Region "UltraGrid Events"

    ''' <summary>
    ''' An edit the user cancelled leaves no stale error marker on the cell.
    ''' </summary>
    Private Sub UltraGrid1_AfterCellCancelUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellCancelUpdate
        Try
            MelneNor.UGrid.SetUgError(e.Cell, Nothing)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' A successful cell update clears the marker a previous error may have set.
    ''' </summary>
    Private Sub UltraGrid1_AfterCellUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellUpdate
        Try
            MelneNor.UGrid.SetUgError(e.Cell, Nothing)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Cancelling a row update clears the row-level marker.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowCancelUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles UltraGrid1.AfterRowCancelUpdate
        Try
            MelneNor.UGrid.SetUgError(e.Row, Nothing)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_BeforeRowUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableRowEventArgs) Handles UltraGrid1.BeforeRowUpdate

    End Sub

    ''' <summary>
    ''' When a changed cell is back at its original value, its error text is reset to an empty
    ''' string; exceptions in this handler are swallowed without a message.
    ''' </summary>
    Private Sub UltraGrid1_CellChange(sender As Object, e As CellEventArgs) Handles UltraGrid1.CellChange
        Try
            If Not e.Cell.IsDataCell Then Return
            If e.Cell.DataChanged AndAlso e.Cell.Value.Equals(e.Cell.OriginalValue) Then
                MelneNor.UGrid.SetUgError(e.Cell, "")
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Shows the grid's data error as a marker on the cell, or on the row if no cell is given;
    ''' e.Cancel then suppresses the grid's own error handling, so only the red marker remains.
    ''' </summary>
    Private Sub UltraGrid1_Error(sender As Object, e As Infragistics.Win.UltraWinGrid.ErrorEventArgs) Handles UltraGrid1.Error
        Try
            If Not e.DataErrorInfo Is Nothing Then
                '--- Error Text anzeigen
                If Not e.DataErrorInfo.Cell Is Nothing Then
                    Call MelneNor.UGrid.SetUgError(e.DataErrorInfo.Cell, e.DataErrorInfo.ErrorText)
                ElseIf Not e.DataErrorInfo.Row Is Nothing Then
                    Call MelneNor.UGrid.SetUgError(e.DataErrorInfo.Row, e.DataErrorInfo.ErrorText)
                End If
            End If
            'Blockout error.....
            e.Cancel = True

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Updates the active-row highlight and the status text each time another row becomes active.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.AfterRowActivate
        Try
            Call MelneNor.UGrid.ChangeActiveRowAppearance(sender, clsGlobal.StA)
            '--- Status Text
            Call StatusStripText()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_AfterRowsDeleted(sender As Object, e As System.EventArgs) Handles UltraGrid1.AfterRowsDeleted
    End Sub

    ''' <summary>
    ''' Selection changes update the "Select" count through StatusStripText.
    ''' </summary>
    Private Sub UltraGrid1_AfterSelectChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles UltraGrid1.AfterSelectChange
        Try
            Call MelneNor.UGrid.ChangeActiveRowAppearance(sender, clsGlobal.StA)
            '--- Status Text
            Call StatusStripText()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_BeforeRowsDeleted(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeRowsDeletedEventArgs) Handles UltraGrid1.BeforeRowsDeleted
    End Sub

    ''' <summary>
    ''' Ctrl+A selects all rows through the shared helper, as the select tool does.
    ''' </summary>
    Private Sub UltraGrid1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UltraGrid1.KeyDown
        Try
            '--- Select All Rows
            If e.Control And e.KeyCode = Keys.A Then
                Call MelneNor.UGrid.SelectAll(UltraGrid1)
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Works on the UI element last entered by the mouse. A release outside any cell commits the
    ''' active row; a right click on a row selector opens the row popup for band 0, and a left click
    ''' there writes pending edits to the data source. The header and text branches do nothing.
    ''' </summary>
    Private Sub UltraGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseUp
        Try
            Dim ug As UltraGrid = CType(sender, UltraGrid)
            Dim elemMouseCursor As UIElement = ug.DisplayLayout.UIElement.LastElementEntered
            If elemMouseCursor Is Nothing Then Exit Sub

            Dim headerMouseCursor As Infragistics.Win.UltraWinGrid.ColumnHeader = elemMouseCursor.GetContext(GetType(Infragistics.Win.UltraWinGrid.ColumnHeader))
            Dim cellMouseCursor As UltraGridCell = elemMouseCursor.GetContext(GetType(UltraGridCell))

            If cellMouseCursor Is Nothing Then
                ' Ending a click outside a cell is treated as leaving the row, so its edits are
                ' committed.
                ug.PerformAction(UltraGridAction.CommitRow)
            End If

            If TypeOf elemMouseCursor Is RowSelectorHeaderUIElement Or TypeOf elemMouseCursor Is RowColRegionIntersectionUIElement Then
                If e.Button = MouseButtons.Right Then
                End If
            ElseIf TypeOf elemMouseCursor Is RowSelectorUIElement Then
                If e.Button = MouseButtons.Right Then
                    Dim ugr As UltraGridRow
                    ugr = ug.ActiveRow
                    If ugr Is Nothing Then
                        Exit Sub
                    End If
                    ' Only band-0 rows get the popup; the grid is set up as a single band.
                    If ugr.Band.Index = 0 Then
                        '--- Popup Menu Rows
                        UltraToolbarsManager1.ShowPopup("MenuPopupRows")
                    End If
                Else
                    '--- DataUpdate auf BDs. Rows
                    UltraGrid1.UpdateData()
                End If
            ElseIf TypeOf elemMouseCursor Is TextUIElement And headerMouseCursor IsNot Nothing Then
                If e.Button = MouseButtons.Right Then
                Else
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Filter changes update the "Filter" and "Status" texts.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowFilterChanged(sender As Object, e As AfterRowFilterChangedEventArgs) Handles UltraGrid1.AfterRowFilterChanged
        Try
            Call StatusStripText()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' DataLoad must come first because UltraGridColInit builds the machine value list from the
    ''' table DataLoad fills.
    ''' </summary>
    Private Sub ErpRecordsLoad()
        Try
            Call DataLoad()
            Call UltraGridColInit()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the settings dialog owned by the form's owner; when ShowDialog's result converts to
    ''' True the records are reloaded so changed settings such as the filter take effect.
    ''' </summary>
    Public Sub ErpConfigShow()
        Try
            Dim dlgS As New dlgSettings
            If dlgS.ShowDialog(Me.Owner) Then
                ErpRecordsLoad()
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the dialog's combo box with all machines, preselecting the first. On OK the chosen
    ''' machine goes to every filtered-in row when the checkbox is set, otherwise to the selected
    ''' rows, or to the active data row when nothing is selected.
    ''' </summary>
    Private Sub MachineEdit()
        Try
            Dim dlgM As New dlgM
            Dim cbo As ComboBox = dlgM.ComboBox1
            cbo.Items.Clear()
            'ValueList Machine
            For Each drTM As DataRow In _objDtM.Rows
                cbo.Items.Add(drTM("Machine"))
            Next
            If cbo.Items.Count > 0 Then cbo.SelectedIndex = 0

            If dlgM.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                ' CStr of the selected item; with an empty machine list nothing is selected and
                ' the value is Nothing.
                Dim strMachine As String = CStr(dlgM.ComboBox1.SelectedItem)
                Dim blnAllRows As Boolean = dlgM.CheckBox1.Checked
                With UltraGrid1
                    If blnAllRows Then
                        'Alle gefilterten
                        For Each uRow As Infragistics.Win.UltraWinGrid.UltraGridRow In .Rows().GetFilteredInNonGroupByRows()
                            Dim dr As DataRow = CType(uRow.ListObject, DataRowView).Row
                            dr("Machine") = strMachine
                            ' The new machine is accepted right away, so it counts as a loaded
                            ' value and later accept or reject calls keep it.
                            dr.AcceptChanges()
                        Next
                    Else
                        If .Selected.Rows.Count = 0 Then
                            'Aktive Zeile
                            If .ActiveRow IsNot Nothing AndAlso .ActiveRow.IsDataRow Then
                                Dim dr As DataRow = CType(.ActiveRow.ListObject, DataRowView).Row
                                dr("Machine") = strMachine
                                dr.AcceptChanges()
                            End If
                        Else
                            'markierte Zeilen
                            For Each ur As Infragistics.Win.UltraWinGrid.UltraGridRow In .Selected.Rows
                                Dim dr As DataRow = CType(ur.ListObject, DataRowView).Row
                                dr("Machine") = strMachine
                                dr.AcceptChanges()
                            Next
                        End If
                    End If
                End With
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the selected transfer rows from the database, each in its own transaction, and
    ''' deletes the matching grid rows that succeeded. Grid events are switched off while rows are
    ''' deleted; the Finally block always turns them back on, resets the cursor and refreshes the
    ''' status, also after the early Exit Sub on "No".
    ''' </summary>
    Private Sub RecordRemove()
        Try
            Dim drT As DataRow

            If UltraGrid1.Rows.FilteredInRowCount = 0 Then Exit Sub
            ' With nothing selected, the active row is selected so a single right-clicked row can
            ' be removed.
            If UltraGrid1.Selected.Rows.Count = 0 Then Call MelneNor.UGrid.SelectActiveRow(UltraGrid1)

            If UltraGrid1.Selected.Rows.Count = 0 Then Exit Sub
            Me.UseWaitCursor = True

            Dim strMsg As String = Nothing
            If UltraGrid1.Selected.Rows.Count = 1 Then
                strMsg = clsGlobal.RmI.GetString("msg_DataRowDelete", "Wollen Sie {0} Datensatz löschen?", UltraGrid1.Selected.Rows.Count)
            Else
                strMsg = clsGlobal.RmI.GetString("msg_DataRowsDelete", "Wollen Sie {0} Datensätze löschen?", UltraGrid1.Selected.Rows.Count)
            End If
            If MyMsgBox.Show(strMsg, MsgBoxStyle.Question + MsgBoxStyle.YesNo, clsGlobal.RmI.GetString("msg_Question", "Question")) = MsgBoxResult.No Then Exit Sub
            'ToolStrip Progressbar...
            Dim tsp As ToolStripProgressBar = StatusStrip1.Items("Progress")
            'EventManagerBase.AllEventsEnabled with help...
            UltraGrid1.EventManager.AllEventsEnabled = False
            tsp.Value = 0
            tsp.Minimum = 0
            ' One step per row plus a final step after the loop; e.g. 3 rows give a maximum of 4.
            tsp.Maximum = UltraGrid1.Selected.Rows.Count + 1
            tsp.Visible = True
            Me.StatusStrip1.Refresh()

            Dim dbConn As System.Data.Common.DbConnection = myPlugin.Parent.DbCnn
            ' Opened once for all rows and closed after the loop.
            If dbConn.State = ConnectionState.Closed Then dbConn.Open()
            Dim dbCmd As System.Data.Common.DbCommand = dbConn.CreateCommand

            ' Sorted, then copied to an array, so deleting rows inside the loop cannot change the
            ' collection being enumerated.
            UltraGrid1.Selected.Rows.Sort()
            Dim ugRows(UltraGrid1.Selected.Rows.Count - 1) As UltraGridRow
            UltraGrid1.Selected.Rows.CopyTo(ugRows, 0)
            For Each uRow As UltraGridRow In ugRows
                ' Rows that are no longer selected when the loop reaches them are skipped.
                If uRow.Selected Then
                    'Scroll To ActiveRow
                    uRow.Activate()
                    'ToolStrip Progressbar...
                    tsp.Value += 1
                    drT = CType(uRow.ListObject, DataRowView).Row

                    dbCmd = dbConn.CreateCommand
                    dbCmd.CommandType = CommandType.Text
                    ' Deletes every transfer row of the group and mode, not only the single
                    ' distinct row shown in the grid.
                    dbCmd.CommandText = "DELETE FROM Transfer WHERE " &
                                        "GruppeID = @GruppeID AND " &
                                        "Modus = @Modus"
                    dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@GruppeID", DbType.Guid, drT("GruppeID")))
                    dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Modus", DbType.Int16, drT("Modus")))
                    clsDbPf.CommandFix(dbCmd)
                    Dim dbTran As System.Data.Common.DbTransaction = Nothing
                    dbTran = dbConn.BeginTransaction
                    dbCmd.Transaction = dbTran

                    Try
                        dbCmd.ExecuteNonQuery()
                        dbTran.Commit()
                        ' Deletes the grid row without a confirmation prompt, only after the
                        ' database commit has succeeded.
                        uRow.Delete(False)
                    Catch ex As Exception
                        ' On failure the delete is rolled back and the message is kept as the
                        ' row's error, so the row stays in the grid.
                        dbTran.Rollback()
                        drT.RowError = ex.Message
                    End Try
                End If
            Next
            If dbConn.State = ConnectionState.Open Then dbConn.Close()

            ' Accepting finalizes the deleted rows so they leave the dataset instead of staying in
            ' Deleted state.
            _objDs.AcceptChanges()

            'ToolStrip Progressbar...
            tsp.Value += 1
            tsp.Visible = False

            'Objekt Row Events
            UltraGrid1.EventManager.AllEventsEnabled = True

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            'Objekt Row Events
            UltraGrid1.EventManager.AllEventsEnabled = True
            Me.UseWaitCursor = False
            Call StatusStripText()
        End Try
    End Sub

    ''' <summary>
    ''' Reloads the import settings, checks the source folder, asks whether only selected rows are
    ''' imported, then runs ErpImportRecord for each row with a progress bar. If any dataset row
    ''' then has an error, the rows that went through cleanly are removed from the grid and False
    ''' keeps the form open to show the errors; otherwise the parent refreshes and True lets the
    ''' caller close the form.
    ''' </summary>
    Private Function ErpImport() As Boolean
        Try
            _DirSrc = CStr(clsGlobal.StA.Item("Folder", ""))
            ' Placeholders in the folder setting are replaced before the existence check, so the
            ' check sees the real path.
            _DirSrc = PathReplacePlaceholder(_DirSrc)
            _NumberFormat = CStr(clsGlobal.StA.Item("NumberFormat", ""))
            ' FileMode "0" or missing gives move, any non-zero number gives copy; e.g. "1" gives
            ' copy.
            _Copy = Not Val(clsGlobal.StA.Item("FileMode", "0")) = 0
            _PrimaryKeyCharacterCasing = CType(clsGlobal.StACam("PrimaryKeyCharacterCasing", CharacterCasing.Normal), CharacterCasing)
            _Country = CStr(clsGlobal.StACam("PepsCountry", "049"))

            ' A missing source folder stops the import before any database work.
            If Not Directory.Exists(_DirSrc) Then
                MyMsgBox.Show(clsGlobal.RmI.GetString("msg_DirIsMissing", "Hauptverzeichnis '{0}' existiert nicht!", _DirSrc), MsgBoxStyle.Information, clsGlobal.RmI.GetString("msg_Info", "Information"))
                Return False
            End If

            '--- Auswahl über markierte Datensätze?
            Dim blnImpSel As Boolean = False
            Dim lstDone As New List(Of DataRow)
            With UltraGrid1
                Dim msgResult As MsgBoxResult
                ' The question is only asked when rows are selected: Cancel aborts, Yes imports
                ' only the selected rows, and any other answer imports all filtered-in rows.
                If .Selected.Rows.Count > 0 Then
                    msgResult = MyMsgBox.Show(clsGlobal.RmI.GetString("msg_ImportMode", "Sollen nur die markierten Datensätze importiert werden?"),
                                    MsgBoxStyle.Question + MsgBoxStyle.OkCancel + MsgBoxStyle.AbortRetryIgnore,
                                    clsGlobal.RmI.GetString("msg_Question", "Frage"))
                    If msgResult = MsgBoxResult.Cancel Then
                        Return False
                    ElseIf msgResult = MsgBoxResult.Yes Then
                        blnImpSel = True
                    End If
                End If
                Me.UseWaitCursor = True
                'ToolStrip Progressbar...
                Dim tsp As ToolStripProgressBar = StatusStrip1.Items("Progress")
                tsp.Value = 0
                tsp.Minimum = 0
                If blnImpSel Then
                    tsp.Maximum = .Selected.Rows.Count() + 1
                Else
                    ' Group-by rows are excluded, so the maximum counts only data rows that pass
                    ' the filter.
                    tsp.Maximum = .Rows.GetFilteredInNonGroupByRows().Count() + 1
                End If
                tsp.Visible = True
                Me.StatusStrip1.Refresh()

                Dim dbConn As IDbConnection = myPlugin.Parent.DbCnn
                If dbConn.State = ConnectionState.Closed Then dbConn.Open()
                ' Seeded once before the loop so consecutive records get consecutive numbers.
                If _NumberFormat.Length > 0 Then
                    _FilenameMaxNumber = GetFilenameMaxNumber(dbConn)
                End If

                Dim drT As DataRow
                If blnImpSel Then
                    For Each uRow As UltraGridRow In .Selected.Rows
                        tsp.Value += 1

                        drT = CType(uRow.ListObject, DataRowView).Row
                        ' A row counts as done only when the record returns True and has no error;
                        ' a failure in the file stage returns True but sets RowError, so that row
                        ' stays in the grid.
                        If ErpImportRecord(drT, dbConn) AndAlso Not drT.HasErrors Then lstDone.Add(drT)
                    Next

                Else
                    For Each ug_Row As UltraGridRow In .Rows().GetFilteredInNonGroupByRows()
                        'ToolStrip Progressbar...
                        tsp.Value += 1

                        Dim drRow As DataRow = CType(ug_Row.ListObject, DataRowView).Row
                        If ErpImportRecord(drRow, dbConn) AndAlso Not drRow.HasErrors Then lstDone.Add(drRow)
                    Next
                End If
                ' The shared connection is closed again once every record has been processed.
                If dbConn.State = ConnectionState.Open Then dbConn.Close()

                'ToolStrip Progressbar...
                tsp.Value += 1
                tsp.Visible = False
            End With

            ' HasErrors looks at every row of the dataset, including rows not processed in this
            ' run that still carry an earlier RowError.
            If _objDs.HasErrors Then
                'Rows imported without error leave the grid
                For Each drDone As DataRow In lstDone
                    ' Delete followed by AcceptChanges removes the row from the table at once; its
                    ' database transfer row has already been given a CammanID.
                    drDone.Delete()
                    drDone.AcceptChanges()
                Next
                Return False
            Else
                '--- Data Refresh
                Me.Plugin.Parent.DataRowsRefresh()
                Return True
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        Finally
            Me.UseWaitCursor = False
        End Try
    End Function

    ''' <summary>
    ''' Imports one transfer row: applies casing, optionally assigns the next number as file name,
    ''' rejects names already in DATA, then inserts into DATA, Electrode, Extra and Nest and marks
    ''' the transfer row imported in one transaction. After the commit it writes the .cmd job file
    ''' and copies or moves the source files; a failure there is recorded but still returns True.
    ''' Duplicates, database failures and unexpected exceptions return False with RowError set.
    ''' </summary>
    Public Function ErpImportRecord(ByRef drT As DataRow, ByRef dbCnn As IDbConnection) As Boolean
        Try
            ' Old errors are cleared first, so HasErrors afterwards reflects only this attempt.
            drT.ClearErrors()
            Dim strFilename As String
            Dim strMachine As String

            '--- FILENAME und Machinename ermittlen von der Transfer Tabelle
            strFilename = GetKeyValueUpperAndLowerCase(CStr(MelneNor.Common.NZ(drT("Filename"), "")), _PrimaryKeyCharacterCasing)
            strMachine = GetKeyValueUpperAndLowerCase(CStr(MelneNor.Common.NZ(drT("Machine"), "")), _PrimaryKeyCharacterCasing)

            '--- Filename Increment
            If _NumberFormat.Length > 0 Then
                ' Incremented before the duplicate check, so a rejected record still uses up its
                ' number; e.g. max 41 with format "D5" gives "00042".
                _FilenameMaxNumber += 1
                strFilename = _FilenameMaxNumber.ToString(_NumberFormat)
            End If

            '--- Check DataTable - Check Filename
            Dim dbCmd As System.Data.Common.DbCommand = Nothing
            Dim dtData As DataTable = Nothing
            Dim drData As DataRow = Nothing
            Dim drMachine As DataRow = Nothing

            '--- Filename check fro doubles...
            dbCmd = dbCnn.CreateCommand
            dbCmd.CommandType = CommandType.Text
            ' COUNT returns a single row, so only the first row's value is read.
            dbCmd.CommandText = "SELECT COUNT(*) FROM DATA WHERE FILENAME=@FILENAME"
            dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@FILENAME", DbType.String, 225, strFilename))
            clsDbPf.CommandFix(dbCmd)
            dtData = New DataTable
            dtData.Load(dbCmd.ExecuteReader)
            Dim lngFind As Integer = 0
            For Each drData In dtData.Rows
                lngFind = CInt(drData.Item(0))
                Exit For
            Next
            ' An existing file name stops the record before anything is written.
            If lngFind > 0 Then
                drT.RowError = clsGlobal.RmI.GetString("msg_DsExists", "Der Datensatz '{0}' existiert bereits in der CAMMAN Datenbank!", strFilename)
                Return False
            End If

            '--- SQL Command aufbereiten
            Dim dbCmdD As System.Data.Common.DbCommand = dbCnn.CreateCommand
            Dim strSqlD As String

            dbCmdD.CommandType = CommandType.Text
            strSqlD = "Insert into Data " &
                      "(Filename, ProgramNumber, Machine, DataType, " &
                      "Author, CreateDate, Programmer, LastEditDate, Name, OrderNumber, PartNumber) " &
                      "Values " &
                      "(@Filename, @ProgramNumber, @Machine, @DataType, " &
                      "@Author, @CreateDate, @Programmer, @LastEditDate, @Name, @OrderNumber, @PartNumber)"
            dbCmdD.CommandText = strSqlD
            dbCmdD.Parameters.Add(clsDbPf.CreateParameter(dbCmdD, "@FILENAME", DbType.String, 225, strFilename))
            ' ProgramNumber receives the same value as Filename, which is why GetFilenameMaxNumber
            ' scans both columns.
            dbCmdD.Parameters.Add(clsDbPf.CreateParameter(dbCmdD, "@ProgramNumber", DbType.String, 225, strFilename))
            dbCmdD.Parameters.Add(clsDbPf.CreateParameter(dbCmdD, "@Machine", DbType.String, 100, strMachine))
            ' DataType is always 0; Author and Programmer both take the transfer row's Name.
            dbCmdD.Parameters.Add(clsDbPf.CreateParameter(dbCmdD, "@DataType", DbType.Int16, 0))
            dbCmdD.Parameters.Add(clsDbPf.CreateParameter(dbCmdD, "@Author", DbType.String, 50, drT.Item("Name")))
            dbCmdD.Parameters.Add(clsDbPf.CreateParameter(dbCmdD, "@CreateDate", DbType.DateTime, clsDbPf.GetDateTime(Now)))
            dbCmdD.Parameters.Add(clsDbPf.CreateParameter(dbCmdD, "@Programmer", DbType.String, 50, drT.Item("Name")))
            dbCmdD.Parameters.Add(clsDbPf.CreateParameter(dbCmdD, "@LastEditDate", DbType.DateTime, clsDbPf.GetDateTime(Now)))
            dbCmdD.Parameters.Add(clsDbPf.CreateParameter(dbCmdD, "@Name", DbType.String, 100, drT.Item("Objekt")))
            dbCmdD.Parameters.Add(clsDbPf.CreateParameter(dbCmdD, "@OrderNumber", DbType.String, 50, drT.Item("PDMID")))
            ' PartNumber stores the group GUID upper-cased inside "{guid {...}}".
            dbCmdD.Parameters.Add(clsDbPf.CreateParameter(dbCmdD, "@PartNumber", DbType.String, 50, "{guid {" & drT.Item("GruppeID").ToString.ToUpper & "}}"))

            Dim dbCmdE As System.Data.Common.DbCommand = dbCnn.CreateCommand
            dbCmdE.CommandType = CommandType.Text
            dbCmdE.CommandText = "Insert into Electrode " &
                                 "(Filename) " &
                                 "Values " &
                                 "(@Filename)"
            dbCmdE.Parameters.Add(clsDbPf.CreateParameter(dbCmdE, "@FILENAME", DbType.String, 225, strFilename))

            Dim dbCmdX As System.Data.Common.DbCommand = dbCnn.CreateCommand
            dbCmdX.CommandType = CommandType.Text
            dbCmdX.CommandText = "Insert into Extra " &
                                 "(Filename, Text01, Integer01, Integer02) " &
                                 "Values " &
                                 "(@Filename, @Text01, @Integer01, @Integer02)"
            dbCmdX.Parameters.Add(clsDbPf.CreateParameter(dbCmdX, "@FILENAME", DbType.String, 225, strFilename))
            'Version
            dbCmdX.Parameters.Add(clsDbPf.CreateParameter(dbCmdX, "@Text01", DbType.String, 50, drT.Item("Version")))
            dbCmdX.Parameters.Add(clsDbPf.CreateParameter(dbCmdX, "@Integer01", DbType.Int16, drT.Item("Modus")))
            ' New records start with status edsNone; the file stage sets edsError in NCDATA when
            ' it fails.
            dbCmdX.Parameters.Add(clsDbPf.CreateParameter(dbCmdX, "@Integer02", DbType.Int16, clsGlobalPlugin.enumDataStatus.edsNone))

            Dim dbCmdN As System.Data.Common.DbCommand = dbCnn.CreateCommand
            dbCmdN.CommandType = CommandType.Text
            dbCmdN.CommandText = "Insert into Nest " &
                                 "(Filename) " &
                                 "Values " &
                                 "(@Filename)"
            dbCmdN.Parameters.Add(clsDbPf.CreateParameter(dbCmdN, "@FILENAME", DbType.String, 225, strFilename))

            '------------------------------------
            '--- Transfer Update CammanID Update
            '------------------------------------
            Dim dbCmdU As System.Data.Common.DbCommand = dbCnn.CreateCommand
            dbCmdU.CommandType = CommandType.Text
            ' Setting CammanID takes every transfer row of this group and mode out of DataLoad's
            ' "CammanID Is Null" result on the next load.
            dbCmdU.CommandText = "UPDATE Transfer " &
                                 "SET " &
                                 "CammanID=@CammanID, " &
                                 "DatumImport=@DatumImport " &
                                 "WHERE " &
                                 "GruppeID=@GruppeID AND Modus=@Modus"
            dbCmdU.Parameters.Add(clsDbPf.CreateParameter(dbCmdU, "@CammanID", DbType.String, 10, strFilename))
            dbCmdU.Parameters.Add(clsDbPf.CreateParameter(dbCmdU, "@DatumImport", DbType.DateTime, clsDbPf.GetDateTime(Now)))
            dbCmdU.Parameters.Add(clsDbPf.CreateParameter(dbCmdU, "@GruppeID", DbType.Guid, drT("GruppeID")))
            dbCmdU.Parameters.Add(clsDbPf.CreateParameter(dbCmdU, "@Modus", DbType.Int16, drT.Item("Modus")))

            '------------------------------------
            '--- Transaction Insert / Update
            '------------------------------------
            Dim dbTrans As System.Data.Common.DbTransaction = Nothing
            '--- Begin Transaction
            dbTrans = dbCnn.BeginTransaction
            dbCmdD.Transaction = dbTrans
            dbCmdE.Transaction = dbTrans
            dbCmdX.Transaction = dbTrans
            dbCmdN.Transaction = dbTrans
            dbCmdU.Transaction = dbTrans
            '--- Try/Catch Daten update und Commit else Rollback...
            Try
                dbCmdD.ExecuteNonQuery()
                dbCmdE.ExecuteNonQuery()
                dbCmdX.ExecuteNonQuery()
                dbCmdN.ExecuteNonQuery()
                dbCmdU.ExecuteNonQuery()
                dbTrans.Commit()
            Catch ex As Exception
                ' On any failure everything is rolled back, the message goes to RowError and no
                ' files are touched.
                dbTrans.Rollback()
                drT.RowError = ex.Message
                Return False
            End Try

            ' Declared outside the inner Try so its Catch can add the failing source path to the
            ' stored comment.
            Dim strSource As String = ""
            Dim strPathSource As String = ""
            Dim strPathDestination As String = ""
            Try
                '--- Cammam Datensatz für Datenfelder
                dbCmd = dbCnn.CreateCommand
                dbCmd.CommandType = CommandType.Text
                dbCmd.CommandText = "SELECT * FROM DATA WHERE FILENAME=@FILENAME"
                dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@FILENAME", DbType.String, 225, strFilename))
                clsDbPf.CommandFix(dbCmd)
                dtData = New DataTable
                dtData.Load(dbCmd.ExecuteReader)
                ' This reads the DATA row just inserted. The transaction above has committed at
                ' this point.
                drData = dtData.Rows(0)
                ' Find uses the machine table's primary key and gives Nothing when no machine
                ' matches; that value goes to CamData unchanged.
                drMachine = _objDtM.Rows.Find(strMachine)
                Dim CamDat As New CamData(_Country, drData, drMachine)
                Dim DirJob As String = CamDat.DirJob
                Dim DirNc As String = CamDat.DirNc
                ' Without its own NC directory the job directory is used, and both are created
                ' when missing.
                If DirNc.Length = 0 Then DirNc = DirJob
                If Not Directory.Exists(DirJob) Then Call Directory.CreateDirectory(DirJob)
                If Not Directory.Exists(DirNc) Then Call Directory.CreateDirectory(DirNc)

                '--- Open File Six Data...
                Dim intModus As Int32 = CInt(Val(drT("Modus")))
                Dim pathFile As String = Path.Combine(DirJob, strFilename & ".cmd")
                Dim strLine As StringBuilder = New StringBuilder
                strLine.AppendLine("[Parameter]")
                strLine.AppendLine("cmd=" & intModus.ToString)
                strLine.AppendLine("DirNc=" & DirNc)

                Dim dbCmdTN As System.Data.Common.DbCommand = dbCnn.CreateCommand
                dbCmdTN.CommandType = CommandType.Text
                ' Reads all transfer detail rows of the group and mode, not the distinct grid row,
                ' ordered by PepsKonturNummer.
                dbCmdTN.CommandText = "SELECT * FROM transfer WHERE GruppeID=@GruppeID AND Modus=@Modus ORDER BY PepsKonturNummer"
                dbCmdTN.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@GruppeID", DbType.Guid, drT("GruppeID")))
                dbCmdTN.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Modus", DbType.Int16, intModus))
                clsDbPf.CommandFix(dbCmdTN)
                Dim dtTN As New DataTable
                dtTN.Load(dbCmdTN.ExecuteReader)
                For Each drTN As DataRow In dtTN.Rows
                    Select Case intModus
                        ' Mode 1 line: contour number, then top, bottom and parameter file names
                        ' separated by semicolons, each file keeping its own name in the job
                        ' directory. Example: number 3 with an empty bottom entry gives
                        ' "3;top.x;;par.y"; an empty source leaves its field empty.
                        Case 1
                            strLine.Append(NZ(drTN.Item("PepsKonturNummer"), 0))
                            strSource = CStr(NZ(drTN.Item("PepsKonturOben"), ""))
                            If strSource.Length = 0 Then
                                strPathSource = ""
                                strPathDestination = ""
                                strLine.Append(";" & strPathDestination)
                            Else
                                strPathSource = Path.Combine(_DirSrc, strSource)
                                strPathDestination = Path.Combine(DirJob, Path.GetFileName(strPathSource))
                                Dim lstFiles As List(Of String) = New List(Of String)
                                lstFiles.Add(strPathSource)
                                lstFiles.Add(strPathDestination)
                                ' The helper gets a two-item list of source and destination; _Copy
                                ' decides between copy and move.
                                If _Copy Then
                                    Call FileCopy(lstFiles, True, True)
                                Else
                                    Call FileMove(lstFiles, True, True)
                                End If
                                strLine.Append(";" & Path.GetFileName(strPathDestination))
                            End If
                            strSource = CStr(NZ(drTN.Item("PepsKonturUnten"), ""))
                            If strSource.Length = 0 Then
                                strPathSource = ""
                                strPathDestination = ""
                                strLine.Append(";" & strPathDestination)
                            Else
                                strPathSource = Path.Combine(_DirSrc, strSource)
                                strPathDestination = Path.Combine(DirJob, Path.GetFileName(strPathSource))
                                Dim lstFiles As List(Of String) = New List(Of String)
                                lstFiles.Add(strPathSource)
                                lstFiles.Add(strPathDestination)
                                If _Copy Then
                                    Call FileCopy(lstFiles, True, True)
                                Else
                                    Call FileMove(lstFiles, True, True)
                                End If
                                strLine.Append(";" & Path.GetFileName(strPathDestination))
                            End If
                            strSource = CStr(NZ(drTN.Item("PepsParameter"), ""))
                            If strSource.Length = 0 Then
                                strPathSource = ""
                                strPathDestination = ""
                                strLine.AppendLine(";" & strPathDestination)
                            Else
                                strPathSource = Path.Combine(_DirSrc, strSource)
                                strPathDestination = Path.Combine(DirJob, Path.GetFileName(strPathSource))
                                Dim lstFiles As List(Of String) = New List(Of String)
                                lstFiles.Add(strPathSource)
                                lstFiles.Add(strPathDestination)
                                If _Copy Then
                                    Call FileCopy(lstFiles, True, True)
                                Else
                                    Call FileMove(lstFiles, True, True)
                                End If
                                strLine.AppendLine(";" & Path.GetFileName(strPathDestination))
                            End If
                        ' Mode 2 line: only the step file, renamed to the record's file name plus
                        ' the source extension, e.g. "part.stp" with file name "00042" becomes
                        ' "00042.stp"; an empty source writes an empty line.
                        Case 2
                            'Kontur_Step
                            strSource = CStr(NZ(drTN.Item("Stepdatei"), ""))
                            If strSource.Length = 0 Then
                                strPathSource = ""
                                strPathDestination = ""
                                strLine.AppendLine(strPathDestination)
                            Else
                                strPathSource = Path.Combine(_DirSrc, strSource)
                                strPathDestination = Path.Combine(DirJob, strFilename & Path.GetExtension(strPathSource))
                                Dim lstFiles As List(Of String) = New List(Of String)
                                lstFiles.Add(strPathSource)
                                lstFiles.Add(strPathDestination)
                                If _Copy Then
                                    Call FileCopy(lstFiles, True, True)
                                Else
                                    Call FileMove(lstFiles, True, True)
                                End If
                                strLine.AppendLine(Path.GetFileName(strPathDestination))
                            End If
                        ' Modes 3 and 4 are handled exactly like mode 2; any other mode writes
                        ' only the three header lines.
                        Case 3, 4
                            'Kontur_Step, Kleinaufträge
                            strSource = CStr(NZ(drTN.Item("Stepdatei"), ""))
                            If strSource.Length = 0 Then
                                strPathSource = ""
                                strPathDestination = ""
                                strLine.AppendLine(strPathDestination)
                            Else
                                strPathSource = Path.Combine(_DirSrc, strSource)
                                strPathDestination = Path.Combine(DirJob, strFilename & Path.GetExtension(strPathSource))
                                Dim lstFiles As List(Of String) = New List(Of String)
                                lstFiles.Add(strPathSource)
                                lstFiles.Add(strPathDestination)
                                If _Copy Then
                                    Call FileCopy(lstFiles, True, True)
                                Else
                                    Call FileMove(lstFiles, True, True)
                                End If
                                strLine.AppendLine(Path.GetFileName(strPathDestination))
                            End If
                    End Select
                Next
                ' Written as ASCII, so characters outside ASCII in directory or file names come
                ' out as '?'.
                File.WriteAllText(pathFile, strLine.ToString, System.Text.Encoding.ASCII)

            Catch ex As Exception
                ' File-stage errors keep the committed database rows: the message goes to RowError
                ' and the NCDATA row of this file name is marked archived with the message, path
                ' and error status in its own transaction. If that update fails too, its message
                ' is appended on a new line.
                drT.RowError = ex.Message
                '--- Set Data Error
                dbCmd = dbCnn.CreateCommand
                dbCmd.CommandType = CommandType.Text
                dbCmd.CommandText = "UPDATE NCDATA SET DATAARCHIVE=@DATAARCHIVE, DATACOMMENT=@DATACOMMENT, INTEGER02=@INTEGER02 WHERE FILENAME=@FILENAME"
                dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@DATAARCHIVE", DbType.Int16, 1))
                dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@DATACOMMENT", DbType.String, ex.Message & " " & strPathSource))
                dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@INTEGER02", DbType.Int16, clsGlobalPlugin.enumDataStatus.edsError))
                dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@FILENAME", DbType.String, 225, strFilename))
                clsDbPf.CommandFix(dbCmd)
                '--- Begin Transaction
                dbTrans = dbCnn.BeginTransaction
                dbCmd.Transaction = dbTrans
                '--- Try/Catch Daten update und Commit else Rollback...
                Try
                    dbCmd.ExecuteNonQuery()
                    dbTrans.Commit()
                Catch ex2 As Exception
                    dbTrans.Rollback()
                    drT.RowError = drT.RowError & vbNewLine & ex2.Message
                End Try
            End Try

            ' ErpImport reads this return value only to remove finished rows. Only
            ' _objDs.HasErrors decides whether the import counts as successful.
            Return True

        Catch ex As Exception
            drT.RowError = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Applies the configured casing: Lower and Upper convert the text, any other value returns it
    ''' unchanged.
    ''' </summary>
    Public Function GetKeyValueUpperAndLowerCase(ByVal sValue As String, ByVal intPrimaryKeyCharacterCasing As CharacterCasing) As String
        If intPrimaryKeyCharacterCasing = CharacterCasing.Lower Then
            Return sValue.ToLower
        ElseIf intPrimaryKeyCharacterCasing = CharacterCasing.Upper Then
            Return sValue.ToUpper
        Else
            Return sValue
        End If
    End Function

    ''' <summary>
    ''' Returns the largest purely numeric value found in the Filename or ProgramNumber columns of
    ''' DATA, or 0 when there is none. The SQL dialect is chosen from the connection's type name;
    ''' every returned value is then parsed as a BigInteger, which has no size limit. Example:
    ''' values "00041", "17" and "A1" give 41, so the next record gets 42.
    ''' </summary>
    Public Function GetFilenameMaxNumber(ByRef dbCnn As IDbConnection) As BigInteger
        Dim Tablename As String = "DATA"
        '--- OleDb / SqlClient / OracleClient / OracleDataAccess
        Dim strDbCnn As String = dbCnn.GetType.ToString
        Dim dbCmd As IDbCommand = dbCnn.CreateCommand
        dbCmd.CommandType = CommandType.Text
        ' SQL Server keeps values where PATINDEX finds no non-digit; an empty string also passes
        ' here but fails to parse later and is ignored.
        If strDbCnn.StartsWith("System.Data.SqlClient.", StringComparison.CurrentCultureIgnoreCase) Then
            dbCmd.CommandText = "SELECT DISTINCT T.V FROM " &
                                "(SELECT Filename as V FROM " & Tablename &
                                " UNION " &
                                "SELECT ProgramNumber as V FROM " & Tablename & ") T " &
                                "WHERE PATINDEX('%[^0-9]%', T.V) = 0"
        ElseIf strDbCnn.StartsWith("System.Data.OracleClient.", StringComparison.CurrentCultureIgnoreCase) Then
            ' Oracle: TRANSLATE drops every digit, so an all-digit value leaves an empty string,
            ' which Oracle treats as null.
            dbCmd.CommandText = "SELECT DISTINCT T.V FROM " &
                                "(SELECT Filename as V FROM " & Tablename &
                                " UNION " &
                                "SELECT ProgramNumber as V FROM " & Tablename & ") T " &
                                "WHERE LENGTH(TRIM(TRANSLATE(T.V, ' 0123456789', ' '))) Is Null"
        ElseIf strDbCnn.StartsWith("Oracle.ManagedDataAccess.Client.", StringComparison.CurrentCultureIgnoreCase) Then
            dbCmd.CommandText = "SELECT DISTINCT T.V FROM " &
                                "(SELECT Filename as V FROM " & Tablename &
                                " UNION " &
                                "SELECT ProgramNumber as V FROM " & Tablename & ") T " &
                                "WHERE LENGTH(TRIM(TRANSLATE(T.V, ' 0123456789', ' '))) Is Null"
        Else
            ' Any other provider gets OleDb-style SQL that already returns a single maximum from
            ' IsNumeric values converted with CDbl.
            dbCmd.CommandText = "SELECT DISTINCT Max(CDbl(T.V)) FROM " &
                                "(SELECT Filename as V FROM " & Tablename &
                                " UNION " &
                                "SELECT ProgramNumber as V FROM " & Tablename & ") T " &
                                "WHERE IsNumeric(T.V)"
        End If
        clsDbPf.CommandFix(dbCmd)

        Dim lngMaxNumber As BigInteger = 0
        Dim dbReader As System.Data.Common.DbDataReader = Nothing
        dbReader = dbCmd.ExecuteReader
        ' Values that do not parse as integers are skipped; no rows, or no parsable value, give 0.
        If dbReader.HasRows Then
            'Each Filname, find all numbers and get the biggest....
            Dim hashNumbers As New HashSet(Of BigInteger)
            While dbReader.Read
                Dim intNumber As BigInteger = 0
                If BigInteger.TryParse(dbReader.GetValue(0).ToString, intNumber) AndAlso Not hashNumbers.Contains(intNumber) Then hashNumbers.Add(intNumber)
            End While
            If hashNumbers.Count = 0 Then
                lngMaxNumber = 0
            Else
                lngMaxNumber = hashNumbers.Max
            End If
        Else
            lngMaxNumber = 0
        End If
        ' Only the reader is closed; the connection stays open for the import loop that follows.
        dbReader.Close()

        Return lngMaxNumber
    End Function

End Class
