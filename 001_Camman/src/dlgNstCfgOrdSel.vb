' Shows the order parts whose material and thickness match the owner form's single nesting
' configuration row, and lets the user copy the chosen rows into the owner's NestCfgOrd table.
' Load restores saved layouts, builds the toolbar and ribbon definitions, binds UltraGrid1 to the
' NcDataOrd table of a new clsDsNstCfg and reads the selection settings. Shown then calls
' DataLoad, which runs DataLoadAction inside a SolmeFen.MyTask between DataLoad_Before and
' DataLoad_After, so grid events and painting stay suspended while a COUNT query and a data query
' refill the table. OK, double-click and the ToolNstOrdSel tool all go through NstCfgOrdAdd, which
' appends rows to the owner and calls its DataUpdate. The _InAction flag keeps TimerUpdate from
' restarting during a load, and each timer tick sends the active row to the owner's detail
' controls.
Option Explicit On

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid

Public Class dlgNstCfgOrdSel
    ''' <summary>
    ''' Created at the end of UltraTbsMngInit for UltraToolbarsManager1 and kept in a field, so the
    ''' object stays referenced for as long as the form exists.
    ''' </summary>
    Private _UTbsMngEvent As MelneNor.UTbsMngEvent
    ''' <summary>
    ''' Set only while DataLoad_Task runs and cleared after Run returns, or in DataLoad's inner
    ''' catch when the task throws. DataLoad_Before shows a "TASK" message if the field is still
    ''' set, which points to a second load starting before the first one finished.
    ''' </summary>
    Private _objTask As SolmeFen.MyTask = Nothing
    ''' <summary>
    ''' Row count returned by the COUNT query in DataLoadAction. It becomes the progress maximum,
    ''' and StatusStripText compares it with the grid's FilteredInRowCount to show a
    ''' warning-coloured "x of y of z" status when fewer rows are visible than the database
    ''' reported.
    ''' </summary>
    Private _intRecords As Integer = 0

    ''' <summary>
    ''' Dataset the grid is bound to (table NcDataOrd, plus MACHINE merged from the global data). It
    ''' is created in Load before any grid binding and disposed in FormClosing after the grid layout
    ''' has been saved.
    ''' </summary>
    Private _objDs As clsDsNstCfg = Nothing
    ''' <summary>
    ''' Workstation and user ids are upper-cased in Load. NstCfgOrdAdd writes them as the first two
    ''' parts of every NestCfgOrd key, so the same order part picked on another machine or by
    ''' another user gives a separate row.
    ''' </summary>
    Private _WsId As String = ""
    Private _UserId As String = ""

    ''' <summary>
    ''' Selection settings read once in Load. DataLoadAction only tests them for zero or non-zero to
    ''' pick one of eight SQL variants, so a changed setting takes effect the next time the dialog
    ''' opens.
    ''' </summary>
    Private _NstSelFlagCfgPrt As Integer = 0
    Private _NstSelFlagCfgOrd As Integer = 0
    Private _NstCfgPrtSelMachine As Integer = 0
    ''' <summary>
    ''' Filled in Load from the NstPrgName setting, and falls back to "PyyMMddHH" when the setting
    ''' is empty.
    ''' </summary>
    Private _NstPrgName As String = 0
    ''' <summary>
    ''' Copied in DataLoadAction from the owner's NestCfg row. Material, thickness and machine
    ''' become the query parameters. When the owner does not hold exactly one NestCfg row, these
    ''' fields keep their previous values, which are the empty string and 0 on the first load.
    ''' </summary>
    Private _NstFileName As String = ""
    Private _NstMachine As String = ""
    Private _NstMaterial As String = ""
    Private _NstMaterialthickness As Double = 0

    ''' <summary>
    ''' File name and key passed to MelneNor.UGrid.DefaultLayoutLoad and DefaultLayoutSave for the
    ''' stored default grid layout. This is separate from the per-user XML file written in
    ''' FormClosing.
    ''' </summary>
    Private _UgFilenameT As String = "Ug_NstCfgOrdSel"
    Private _UgKeyT As String = "Standard"

    ''' <summary>
    ''' True from DataLoad_Before until DataLoad_After or DataLoad's outer catch. While it is set,
    ''' DataRefresh leaves TimerUpdate stopped, so the owner's detail controls are not refreshed in
    ''' the middle of a load.
    ''' </summary>
    Private _InAction As Boolean = False

#Region "Core"
    ''' <summary>
    ''' Only DataLoad's outer catch goes through this property; DataLoad_Before and DataLoad_After
    ''' set the backing field directly.
    ''' </summary>
    Private Property InAction As Boolean
        Get
            Return _InAction
        End Get
        Set(value As Boolean)
            _InAction = value
        End Set
    End Property

    ''' <summary>
    ''' Saves the form layout first, then optionally writes toolbar and grid layouts to the same
    ''' file paths that UltraTbsMngInit and UltraGridInit read on the next open. Any exception is
    ''' shown in a message box and the form still closes.
    ''' </summary>
    Private Sub dlgNstCfgOrdSel_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try

            'FormLayoutSave
            MelneNor.MyForm.LayoutSave(Me, clsGlobal.StU, clsGlobal.LayoutSave)

            ' The XML files are written only when layout saving is on and layout removal is off.
            ' Otherwise the files from an earlier session stay in place and are loaded again next
            ' time.
            If Not clsGlobal.bolLayoutRemove AndAlso clsGlobal.LayoutSave Then

                'UltraToolbarsManager
                Dim strFile As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, $"{ Me.Name}_{ "UltraToolbarsManager1"}.xml")
                UltraToolbarsManager1.SaveAsXml(strFile, True)

                'UltraGrid
                strFile = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, $"{ Me.Name}_{ Me.UltraGrid1.Name}.xml")
                Me.UltraGrid1.DisplayLayout.SaveAsXml(strFile)

                'Save UltraGrid1 RowHeight
                clsGlobal.StU($"{ Me.Name}.UltraGrid1.RowHeight") = Me.UltraGrid1.DisplayLayout.Rows.FilterRow.Height

            End If

            ' Disposed only after the grid layout above has been saved, because the grid is still
            ' bound to this dataset until then.
            If _objDs IsNot Nothing Then
                _objDs.Dispose()
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' The order of steps matters. The timer is stopped before anything can start it, the dataset
    ''' must exist before UltraGridInit binds to it, and the settings are in place before the Shown
    ''' event triggers DataLoad.
    ''' </summary>
    Private Sub dlgNstCfgOrdSel_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Try

            'Icon, Caption, Buttons
            Icon = clsGlobal.Rm.GetIcon("ToolNstOrdSel")
            Text = clsGlobal.Rm.GetString($"{ Me.Name}_Text", "Auftragsteile mit gleichem Material wählen")
            OK_Button.Image = clsGlobal.Rm.GetImage("Button_Accept", clsGlobal.Size16)
            Cancel_Button.Image = clsGlobal.Rm.GetImage("Button_Cancel", clsGlobal.Size16)

            'Ws and User
            _WsId = Environment.MachineName.ToUpper
            _UserId = EvteVik.EvteVik.Username.ToUpper

            'FormLayoutLoad
            MelneNor.MyForm.LayoutLoad(Me, clsGlobal.StU)

            'Timer für Update Controls
            With TimerUpdate
                ' Stopped here; the only place that starts it is DataRefresh, after a row has been
                ' activated.
                .Stop()
                ' Interval comes from the DataTimerUpdateInterval setting, with 500 ms as the
                ' default. A Windows Forms Timer rejects intervals below 1, so 0 or a negative
                ' value such as -5 is raised to 1.
                Dim iVal As Integer = clsGlobal.StA("DataTimerUpdateInterval", 500)
                If iVal <= 0 Then iVal = 1
                .Interval = iVal
            End With

            'Ds with Localization
            _objDs = New clsDsNstCfg
            ' _objDs must be localized and present before UltraGridInit binds the grid to its
            ' NcDataOrd table. If UltraGridInit returns False (no saved layout file, or an error),
            ' Load falls back to ResetLayoutUg2(False), which loads the stored default layout
            ' without showing a dialog.
            _objDs.Localize()

            'UltraTbsMng1
            UltraTbsMngInit()

            'UltraGrid1
            If UltraGridInit() = False Then

                'Default Layout
                ResetLayoutUg2(False)

            End If

            'StatusStrip1
            StatusStripInit()

            'Settings
            _NstSelFlagCfgPrt = clsGlobal.StA("NstSelFlagCfgPrt", 0)
            ' These flags add archive filters in DataLoadAction: a non-zero part flag adds
            ' "dp.DataArchive <> 0", and a non-zero order flag adds "do.XODataArchive <> 0".
            _NstSelFlagCfgOrd = clsGlobal.StA("NstSelFlagCfgOrd", 0)
            _NstCfgPrtSelMachine = clsGlobal.StA("NstCfgPrtSelMachine", 0)
            ' An empty NstPrgName setting is replaced by "PyyMMddHH" on the next line, so the
            ' field is never left empty after Load.
            _NstPrgName = clsGlobal.StA("NstPrgName", "PyyMMddHH")
            If _NstPrgName.Length = 0 Then _NstPrgName = "PyyMMddHH"

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Builds dictionaries of tool definitions, popup menus, one docked bar and the ribbon tabs,
    ''' then hands them to MelneNor.UTbsMng.Init together with the saved XML path. After that it
    ''' localizes the tools, allows customizing and creates the UTbsMngEvent. Every key added here
    ''' has to match a branch in UltraToolbarsManager1_ToolClick or a ShowPopup call in
    ''' UltraGrid1_MouseUp.
    ''' </summary>
    Private Sub UltraTbsMngInit()
        Try

            '##########
            '## Tools
            Dim Tools As New Dictionary(Of String, MelneNor.cUT)
            ' ToolCustomize has the F4 shortcut and ToolRowsRefresh has F5. All the other tools
            ' have no shortcut key.
            Tools.Add("ToolCustomize", New MelneNor.cUT(MelneNor.enumToolType.tt_Base, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageOnlyOnToolbars, Shortcut.F4, False))
            Tools.Add("ToolSortOff", New MelneNor.cUT(MelneNor.enumToolType.tt_Base, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageOnlyOnToolbars, Shortcut.None, False))
            Tools.Add("ToolPropertyColumns", New MelneNor.cUT(MelneNor.enumToolType.tt_Base, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageOnlyOnToolbars, Shortcut.None, False))
            Tools.Add("ToolPropertyGrid", New MelneNor.cUT(MelneNor.enumToolType.tt_Base, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageOnlyOnToolbars, Shortcut.None, False))
            Tools.Add("ToolResetLayoutUg", New MelneNor.cUT(MelneNor.enumToolType.tt_Base, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageOnlyOnToolbars, Shortcut.None, False))
            Tools.Add("ToolSaveLayoutUg", New MelneNor.cUT(MelneNor.enumToolType.tt_Base, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageOnlyOnToolbars, Shortcut.None, False))
            Tools.Add("ToolNstOrdSel", New MelneNor.cUT(MelneNor.enumToolType.tt_Base, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageOnlyOnToolbars, Shortcut.None, False))

            Tools.Add("ToolRowsRefresh", New MelneNor.cUT(MelneNor.enumToolType.tt_Base, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageOnlyOnToolbars, Shortcut.F5, False))

            '##########
            '## MenuPopups
            Tools.Add("MenuPopupRows",
                      New MelneNor.cUT(MelneNor.enumToolType.tt_Menu, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageOnlyOnToolbars, Shortcut.None, False,
                                     New List(Of MelneNor.cUTP)(New MelneNor.cUTP() {
                                                    New MelneNor.cUTP("ToolNstOrdSel", Infragistics.Win.DefaultableBoolean.True)
                                     })))
            ' MenuPopupRows is shown by a right click on a band-0 row selector, and
            ' MenuPopupColumn by a right click on a column header's text. Both dispatches are in
            ' UltraGrid1_MouseUp.
            Tools.Add("MenuPopupColumn",
                      New MelneNor.cUT(MelneNor.enumToolType.tt_Menu, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageOnlyOnToolbars, Shortcut.None, False,
                                     New List(Of MelneNor.cUTP)(New MelneNor.cUTP() {
                                                    New MelneNor.cUTP("ToolSortOff", Infragistics.Win.DefaultableBoolean.Default)
                                     })))
            ' Shown by a right click on the row selector header or on the row/column region
            ' intersection. It gathers all layout tools plus refresh and customize.
            Tools.Add("MenuPopupProperty",
                      New MelneNor.cUT(MelneNor.enumToolType.tt_Menu, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageOnlyOnToolbars, Shortcut.None, False,
                                     New List(Of MelneNor.cUTP)(New MelneNor.cUTP() {
                                                    New MelneNor.cUTP("ToolSortOff", Infragistics.Win.DefaultableBoolean.Default),
                                               New MelneNor.cUTP("ToolPropertyColumns", Infragistics.Win.DefaultableBoolean.True),
                                               New MelneNor.cUTP("ToolPropertyGrid", Infragistics.Win.DefaultableBoolean.Default),
                                               New MelneNor.cUTP("ToolResetLayoutUg", Infragistics.Win.DefaultableBoolean.True),
                                                    New MelneNor.cUTP("ToolSaveLayoutUg", Infragistics.Win.DefaultableBoolean.Default),
                                                    New MelneNor.cUTP("ToolRowsRefresh", Infragistics.Win.DefaultableBoolean.True),
                                               New MelneNor.cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.True)
                                     })))

            '##########
            '## Bars
            Dim TbsBars As New Dictionary(Of String, MelneNor.cUB)
            ' Every dictionary key that starts with "Tool" becomes a bar entry, so the Menu* popup
            ' definitions are left out. With the eight tools defined above, TbBar gets eight
            ' entries.
            Dim lstToolsTbs As New List(Of MelneNor.cUTP)
            For Each tool In Tools
                If tool.Key.StartsWith("Tool") Then
                    lstToolsTbs.Add(New MelneNor.cUTP(tool.Key, Infragistics.Win.DefaultableBoolean.False))
                End If
            Next

            ' The single toolbar is docked on the right edge of the form.
            TbsBars.Add("TbBar",
                        New MelneNor.cUB(Infragistics.Win.UltraWinToolbars.DockedPosition.Right, 0, 0, False, False, lstToolsTbs))

            '##########
            '## Ribbon
            Dim Ribbon As Dictionary(Of String, MelneNor.cURT) = UltraTbsMngInitRibbon()

            '##########
            '## EventsOff
            Dim EventsOff As New List(Of String)({})

            '##########
            '## Init
            Dim strFile As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, $"{ Me.Name}_{ "UltraToolbarsManager1"}.xml")
            ' Receives the same XML path that FormClosing writes with SaveAsXml, so a toolbar
            ' customized in one session is handed to the next Init.
            MelneNor.UTbsMng.Init(Me.UltraToolbarsManager1, Tools, TbsBars, Ribbon, strFile, EventsOff)

            '##########
            '## Localize
            MelneNor.UTbsMng.Localize(Me.UltraToolbarsManager1, clsGlobal.Rm, "Camman")

            '##########
            '## Settings
            Me.UltraToolbarsManager1.ToolbarSettings.AllowCustomize = DefaultableBoolean.True
            ' Customizing is switched on before the restore point is created, after Init and
            ' Localize have run.
            Me.UltraToolbarsManager1.CreateRestorePoint()

            '##########
            '## UTbsMngEvent
            _UTbsMngEvent = New MelneNor.UTbsMngEvent(Me.UltraToolbarsManager1)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Returns three ribbon tabs: RibbonTabTool with Edit and Filter groups, RibbonTabNst, and
    ''' RibbonTabLayout with four groups. Together the groups place each of the eight Tool* keys
    ''' from UltraTbsMngInit exactly once.
    ''' </summary>
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, MelneNor.cURT)
        Dim Ribbon As New Dictionary(Of String, MelneNor.cURT)

        'Ribbon_Tab
        Dim Tab_Tool As New Dictionary(Of String, MelneNor.cURTG)
        Tab_Tool.Add("RibbonTabTool_Edit",
                     New MelneNor.cURTG(False,
                                      New List(Of MelneNor.cUTP)(New MelneNor.cUTP() {
                                                        New MelneNor.cUTP("ToolRowsRefresh", Infragistics.Win.DefaultableBoolean.False)
                                                      })))

        Tab_Tool.Add("RibbonTabTool_Filter",
                     New MelneNor.cURTG(False,
                                      New List(Of MelneNor.cUTP)(New MelneNor.cUTP() {
                                                        New MelneNor.cUTP("ToolSortOff", Infragistics.Win.DefaultableBoolean.False)
                                                      })))

        Ribbon.Add("RibbonTabTool", New MelneNor.cURT(False, Tab_Tool))

        Dim Tab_Nst As New Dictionary(Of String, MelneNor.cURTG)
        Tab_Nst.Add("RibbonTabNst_Common",
                          New MelneNor.cURTG(False,
                                           New List(Of MelneNor.cUTP)(New MelneNor.cUTP() {
                                                             New MelneNor.cUTP("ToolNstOrdSel", Infragistics.Win.DefaultableBoolean.False)
                                                           })))

        Ribbon.Add("RibbonTabNst", New MelneNor.cURT(False, Tab_Nst))

        Dim Tab_Layout As New Dictionary(Of String, MelneNor.cURTG)
        Tab_Layout.Add("RibbonTabLayout_Common",
                          New MelneNor.cURTG(False,
                                           New List(Of MelneNor.cUTP)(New MelneNor.cUTP() {
                                                             New MelneNor.cUTP("ToolPropertyColumns", Infragistics.Win.DefaultableBoolean.False),
                                                       New MelneNor.cUTP("ToolPropertyGrid", Infragistics.Win.DefaultableBoolean.False)
                                                           })))
        Tab_Layout.Add("RibbonTabLayout_Reset",
                          New MelneNor.cURTG(False,
                                           New List(Of MelneNor.cUTP)(New MelneNor.cUTP() {
                                                             New MelneNor.cUTP("ToolResetLayoutUg", Infragistics.Win.DefaultableBoolean.False)
                                                           })))
        Tab_Layout.Add("RibbonTabLayout_Save",
                          New MelneNor.cURTG(False,
                                           New List(Of MelneNor.cUTP)(New MelneNor.cUTP() {
                                                             New MelneNor.cUTP("ToolSaveLayoutUg", Infragistics.Win.DefaultableBoolean.False)
                                                           })))
        Tab_Layout.Add("RibbonTabLayout_Menu",
                          New MelneNor.cURTG(False,
                                           New List(Of MelneNor.cUTP)(New MelneNor.cUTP() {
                                                             New MelneNor.cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.False)
                                                           })))

        Ribbon.Add("RibbonTabLayout", New MelneNor.cURT(False, Tab_Layout))

        Return Ribbon
    End Function

    ''' <summary>
    ''' Returns True only when the saved grid layout file exists and was applied. When the file is
    ''' missing, it builds the default grid with UltraGridInit2 and returns False; on an exception
    ''' it also returns False. Both False cases make Load call ResetLayoutUg2(False).
    ''' </summary>
    Private Function UltraGridInit() As Boolean
        Try

            Dim strFile As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), $"{ Me.Name}_{ UltraGrid1.Name}.xml")
            ' Saved-layout path. The grid is bound first, then the XML layout is loaded. The edit
            ' and filter settings below are set after loading, so a saved file cannot turn adding,
            ' deleting or updating back on.
            If System.IO.File.Exists(strFile) Then

                With UltraGrid1
                    'Init Default
                    .Dock = DockStyle.Fill
                    .Text = ""

                    'DataBinding
                    .SetDataBinding(_objDs, "NcDataOrd")

                    'LoadLayout
                    .DisplayLayout.LoadFromXml(strFile)

                    'Set RowHeight
                    Dim iHeight As Integer = clsGlobal.StU($"{ Me.Name}.UltraGrid1.RowHeight", 0)
                    ' A stored height of 0 or less means no value was saved, and the height from
                    ' the XML layout is kept.
                    If iHeight > 0 Then
                        .DisplayLayout.Rows.FilterRow.Height = iHeight
                    End If

                    'Allow
                    .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnCellChange
                    .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation

                    .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                    .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False

                    'Filter
                    .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                    ' Filter row operands default to Contains, and filters are evaluated on every
                    ' cell value change, the same as in the default setup.
                    .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains

                    'StG
                    MelneNor.UGrid.DefaultRowAppearanceGeneral(Me.UltraGrid1, clsGlobal.StA)

                    'UseFixedHeaders
                    MelneNor.UGrid.UseFixedHeaders(Me.UltraGrid1)

                End With

                Return True

            Else
                ' No saved file: build the full default layout instead; returning False lets Load
                ' also try the stored default layout.
                UltraGridInit2()
                Return False
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            ' An exception also returns False, which sends Load down the same default-layout path
            ' as a missing file.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds the grid from scratch: single band, read-only, row selectors, multi-column header
    ''' sorting, a filter row, load-on-demand and single scroll regions. It binds at the end.
    ''' Besides the missing-file case in UltraGridInit, ResetLayoutUg calls it after a default
    ''' layout has been chosen.
    ''' </summary>
    Private Sub UltraGridInit2()
        Try

            With UltraGrid1

                'Init Default
                .Dock = DockStyle.Fill
                .Text = ""

                'Layout
                .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
                .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical

                'Allow
                .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False

                'CellSelect
                .DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.All

                'Row
                .DisplayLayout.Override.RowSelectors = DefaultableBoolean.True
                .DisplayLayout.Override.RowSelectorHeaderStyle = RowSelectorHeaderStyle.SeparateElement
                .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.SingleAutoDrag

                'Column
                .DisplayLayout.Override.AllowColMoving = AllowColMoving.WithinBand
                .DisplayLayout.Override.AllowColSizing = AllowColSizing.Free
                .DisplayLayout.Override.AllowColSwapping = AllowColSwapping.NotAllowed

                .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Free
                .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.WithinBand
                .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Free

                'Header
                .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
                .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard
                .DisplayLayout.Override.AllowRowFiltering = DefaultableBoolean.True

                ' The filter row is what limits FilteredInRowCount. StatusStripText and
                ' NstCfgOrdAdd both rely on that count.
                .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
                .DisplayLayout.Override.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.FilterCellAndColumnText
                .DisplayLayout.Override.RowFilterAction = Infragistics.Win.UltraWinGrid.RowFilterAction.Default
                .DisplayLayout.Override.FilterClearButtonLocation = Infragistics.Win.UltraWinGrid.FilterClearButtonLocation.RowAndColumn
                .DisplayLayout.Override.FilterOperatorLocation = Infragistics.Win.UltraWinGrid.FilterOperatorLocation.WithOperand
                .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains

                'Data
                .DisplayLayout.LoadStyle = Infragistics.Win.UltraWinGrid.LoadStyle.LoadOnDemand

                'Appearance
                MelneNor.UGrid.DefaultRowAppearance(Me.UltraGrid1, clsGlobal.StA)

                .DisplayLayout.UseScrollWindow = UseScrollWindow.None
                .DisplayLayout.MaxColScrollRegions = 1
                .DisplayLayout.MaxRowScrollRegions = 1

                'UpdateMode
                .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnCellChange
                .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation

                'UseFixedHeaders
                .DisplayLayout.UseFixedHeaders = True

                'DataBinding
                .SetDataBinding(_objDs, "NcDataOrd")

                'UseFixedHeaders
                MelneNor.UGrid.UseFixedHeaders(Me.UltraGrid1)

            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region '"Core"

#Region "Data"
    ''' <summary>
    ''' Runs Before, Task and After in that order under a wait cursor. The inner catch keeps
    ''' DataLoad_After running even when the task fails, so row synchronization and painting are
    ''' resumed. The outer Finally turns grid events back on even if Before or After throws.
    ''' </summary>
    Public Sub DataLoad()
        Try
            Using New MelneNor.WaitCursor
                DataLoad_Before()
                Try
                    DataLoad_Task()
                Catch ex As Exception
                    ' Clears the task field after a failed load, so the next DataLoad_Before does
                    ' not show the "TASK" warning.
                    _objTask = Nothing
                    MsgBox(ex.ToString, MsgBoxStyle.Critical)
                End Try
                DataLoad_After()
            End Using
        Catch ex As Exception
            ' Only reached when Before or After throws. Resetting the flag lets DataRefresh start
            ' TimerUpdate again.
            InAction = False
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            UltraGrid1.EventManager.AllEventsEnabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Has to be paired with DataLoad_After. It disables grid events, calls BeginUpdate and
    ''' suspends row synchronization, and DataLoad_After undoes these in reverse order.
    ''' </summary>
    Public Sub DataLoad_Before()
        If _objTask IsNot Nothing Then MsgBox("DataLoad", MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, "TASK")

        'InAction
        _InAction = True

        UltraGrid1.EventManager.AllEventsEnabled = False
        UltraGrid1.BeginUpdate()
        UltraGrid1.SuspendRowSynchronization()               'Update disablen
    End Sub

    ''' <summary>
    ''' Creates a form-bound MyTask with the "msg_DataLoad" caption, adds one Task that runs
    ''' DataLoadAction, and runs it with the TaskTimeoutDataLoad limit. The field is cleared as soon
    ''' as Run returns.
    ''' </summary>
    Public Sub DataLoad_Task()

        '##########
        '## Task
        _objTask = New SolmeFen.MyTask(Me, SolmeFen.MyTask.enumMyTask.mtForm, clsGlobal.Rm.GetString("msg_DataLoad", "Daten laden"))
        ' The lambda passes _objTask, so DataLoadAction can look up its own progress entry by
        ' Task.CurrentId.
        _objTask.TaskAdd(New Task(Function() DataLoadAction(_objTask)))

        '######
        '## Run
        _objTask.Run(Me, clsGlobal.TaskTimeoutDataLoad)
        _objTask = Nothing

    End Sub

    ''' <summary>
    ''' Reverses DataLoad_Before and clears _InAction before activating the first visible row.
    ''' Because events are already back on, that activation raises AfterRowActivate. That handler
    ''' calls DataRefresh, which updates the status bar and starts TimerUpdate to fill the owner's
    ''' detail controls.
    ''' </summary>
    Public Sub DataLoad_After()
        UltraGrid1.ResumeRowSynchronization()               'Update enable again
        UltraGrid1.EndUpdate()
        UltraGrid1.EventManager.AllEventsEnabled = True

        'InAction
        _InAction = False

        'FirstVisibleRowActivate
        MelneNor.UGrid.FirstVisibleRowActivate(UltraGrid1)

    End Sub

    ''' <summary>
    ''' Clears the dataset, reads the filter values from the owner, runs the COUNT query and then
    ''' the data query on a new connection from the owner's provider factory, fills NcDataOrd and
    ''' relabels the columns. It returns the fill result from SolmeFen.MyTask.DataAdapterFill.
    ''' </summary>
    Public Function DataLoadAction(ByVal objMyTask As SolmeFen.MyTask) As Boolean

        'ProgressBar
        Dim intTaskId As Integer = Task.CurrentId
        Dim objPci As SolmeFen.LorvotroProgressChangedEventArgs = Nothing
        If objMyTask IsNot Nothing Then
            objPci = objMyTask(intTaskId)
            objPci.ProgressState = SolmeFen.LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText
            objPci.ProgressText = $"DataLoadAction_{ Me.Name}"
            objPci.ProgressValue = 0
        End If

        '######
        '## Clear
        _objDs.Clear()

        '######
        '## Data Nst
        Dim frmNstCfg As frmNstCfg = DirectCast(Me.Owner, Camman.frmNstCfg) 'ObjDs, DataUpdate
        ' Values are taken only when NestCfg holds exactly one row. With zero or several rows, the
        ' material, thickness and machine from the previous load (empty string and 0 at first) are
        ' used as parameters.
        If frmNstCfg.ObjDs.Tables("NestCfg").Rows.Count = 1 Then
            _NstFileName = CStr(clsGlobal.NZ(frmNstCfg.ObjDs.Tables("NestCfg").Rows(0)("CfgFilename"), ""))
            _NstMachine = CStr(clsGlobal.NZ(frmNstCfg.ObjDs.Tables("NestCfg").Rows(0)("CfgMachine"), ""))
            _NstMaterial = CStr(clsGlobal.NZ(frmNstCfg.ObjDs.Tables("NestCfg").Rows(0)("CfgMaterial"), ""))
            _NstMaterialthickness = CDbl(clsGlobal.NZ(frmNstCfg.ObjDs.Tables("NestCfg").Rows(0)("CfgMaterialThickness"), 0))
        End If

        '######
        '## Connect
        Dim dbDcFactory As Common.DbProviderFactory = frmNstCfg.dbDc.Pf
        ' The connection comes from the owner's provider factory and is disposed in the Finally
        ' below, whether or not the queries succeed.
        Dim dbCnn As Common.DbConnection = dbDcFactory.CreateConnection
        Try
            dbCnn.ConnectionString = frmNstCfg.dbDc.CnnStr
            If dbCnn.State = ConnectionState.Closed Then
                dbCnn.Open()
            End If
            Dim dbCmdCount As Common.DbCommand = Nothing
            Dim strSqlCount As String = ""
            Dim dbCmd As Common.DbCommand = Nothing
            Dim strSql As String = ""

            '######
            '## Machine
            _objDs.Tables("MACHINE").Merge(clsGlobal.DsNcDataMachine.Tables("MACHINE"))
            _objDs.Tables("MACHINE").AcceptChanges()

            '########
            '## SQL Ord
            Dim strSqlCols As String = GetSqlCols()
            ' Fixed list for the COUNT subquery. It must provide XOFilename, XONestStatus and the
            ' order archive flag, because the join and the WHERE clause refer to them through
            ' alias "do".
            Dim strSqlCxCols As String = "do2.Filename as XOFilename, do2.DataArchive as XoDataArchive, do2.NestStatus as XONestStatus"
            Dim strSqlCxCols2 As String = GetSqlCols2()

            ' Column list for NestOrd under alias "o", supplied by the global dataset. GetSqlCols
            ' leaves out the Ord* columns, so they are not selected twice.
            Dim strDataColumns As String = clsGlobal.DsNcData.GetStrDataColumns("NESTORD", "o")

            ' Both queries join NestOrd (o) to the order's NcData row (do) and to the part's
            ' NcData row (dp). They keep rows whose order nest status is 0, that have more parts
            ' ordered than programmed, that match the @OrdPrtMaterial and @MaterialThickness
            ' parameters, and that have no NestCfgOrd row with the same order, part and assembly
            ' filenames. The branches differ only in the extra machine and archive conditions.
            If _NstCfgPrtSelMachine = 0 Then
                ' Both flags zero: no archive filter. For example, part flag 1 and order flag 0
                ' would take the next branch instead.
                If _NstSelFlagCfgPrt = 0 And _NstSelFlagCfgOrd = 0 Then

                    'SQL
                    strSqlCount = $"SELECT COUNT(*) FROM (NestOrd AS o INNER JOIN (SELECT { strSqlCxCols } FROM NcData AS do2) AS do ON o.OrdFilename = do.XOFilename) INNER JOIN NcData AS dp ON o.OrdPrtFilename = dp.Filename WHERE do.XONestStatus=0 AND o.OrdPrtCount>o.OrdPrtPrgCount AND o.OrdPrtMaterial=@OrdPrtMaterial AND dp.MaterialThickness=@MaterialThickness AND NOT(Exists (select CfgOrdFilename, CfgOrdPrtFilename, CfgOrdAsmFilename From NestCfgOrd WHERE CfgOrdFilename = o.OrdFilename AND CfgOrdPrtFilename = o.OrdPrtFilename AND CfgOrdAsmFilename = o.OrdAsmFilename))"
                    ' OrdPrtDiff is OrdPrtPrgCount minus OrdPrtCount. Since the WHERE clause keeps
                    ' only rows with OrdPrtCount > OrdPrtPrgCount, the value is always negative:
                    ' 10 ordered and 4 programmed gives -6.
                    strSql = $"SELECT (o.OrdPrtPrgCount - o.OrdPrtCount) as OrdPrtDiff, { strDataColumns }, { strSqlCols } FROM (NestOrd AS o INNER JOIN (SELECT { strSqlCxCols2 } FROM NcData AS do2) AS do ON o.OrdFilename = do.XOFilename) INNER JOIN NcData AS dp ON o.OrdPrtFilename = dp.Filename WHERE do.XONestStatus=0 AND o.OrdPrtCount>o.OrdPrtPrgCount AND o.OrdPrtMaterial=@OrdPrtMaterial AND dp.MaterialThickness=@MaterialThickness AND NOT(Exists (select CfgOrdFilename, CfgOrdPrtFilename, CfgOrdAsmFilename From NestCfgOrd WHERE CfgOrdFilename = o.OrdFilename AND CfgOrdPrtFilename = o.OrdPrtFilename AND CfgOrdAsmFilename = o.OrdAsmFilename))"

                ElseIf _NstSelFlagCfgPrt <> 0 And _NstSelFlagCfgOrd = 0 Then
                    'SQL
                    strSqlCount = $"SELECT COUNT(*) FROM (NestOrd AS o INNER JOIN (SELECT { strSqlCxCols } FROM NcData AS do2) AS do ON o.OrdFilename = do.XOFilename) INNER JOIN NcData AS dp ON o.OrdPrtFilename = dp.Filename WHERE do.XONestStatus=0 AND o.OrdPrtCount>o.OrdPrtPrgCount AND o.OrdPrtMaterial=@OrdPrtMaterial AND dp.MaterialThickness=@MaterialThickness AND dp.DataArchive <> 0 AND NOT(Exists (select CfgOrdFilename, CfgOrdPrtFilename, CfgOrdAsmFilename From NestCfgOrd WHERE CfgOrdFilename = o.OrdFilename AND CfgOrdPrtFilename = o.OrdPrtFilename AND CfgOrdAsmFilename = o.OrdAsmFilename))"
                    ' Part flag only: the part's NcData row must have DataArchive <> 0.
                    strSql = $"SELECT (o.OrdPrtPrgCount - o.OrdPrtCount) as OrdPrtDiff, { strDataColumns }, { strSqlCols } FROM (NestOrd AS o INNER JOIN (SELECT { strSqlCxCols2 } FROM NcData AS do2) AS do ON o.OrdFilename = do.XOFilename) INNER JOIN NcData AS dp ON o.OrdPrtFilename = dp.Filename WHERE do.XONestStatus=0 AND o.OrdPrtCount>o.OrdPrtPrgCount AND o.OrdPrtMaterial=@OrdPrtMaterial AND dp.MaterialThickness=@MaterialThickness AND dp.DataArchive <> 0 AND NOT(Exists (select CfgOrdFilename, CfgOrdPrtFilename, CfgOrdAsmFilename From NestCfgOrd WHERE CfgOrdFilename = o.OrdFilename AND CfgOrdPrtFilename = o.OrdPrtFilename AND CfgOrdAsmFilename = o.OrdAsmFilename))"

                ElseIf _NstSelFlagCfgPrt = 0 And _NstSelFlagCfgOrd <> 0 Then

                    'SQL
                    strSqlCount = $"SELECT COUNT(*) FROM (NestOrd AS o INNER JOIN (SELECT { strSqlCxCols } FROM NcData AS do2) AS do ON o.OrdFilename = do.XOFilename) INNER JOIN NcData AS dp ON o.OrdPrtFilename = dp.Filename WHERE do.XONestStatus=0 AND o.OrdPrtCount>o.OrdPrtPrgCount AND o.OrdPrtMaterial=@OrdPrtMaterial AND dp.MaterialThickness=@MaterialThickness AND do.XODataArchive <> 0 AND NOT(Exists (select CfgOrdFilename, CfgOrdPrtFilename, CfgOrdAsmFilename From NestCfgOrd WHERE CfgOrdFilename = o.OrdFilename AND CfgOrdPrtFilename = o.OrdPrtFilename AND CfgOrdAsmFilename = o.OrdAsmFilename))"
                    ' Order flag only: the order's NcData row must have XODataArchive <> 0.
                    strSql = $"SELECT (o.OrdPrtPrgCount - o.OrdPrtCount) as OrdPrtDiff, { strDataColumns }, { strSqlCols } FROM (NestOrd AS o INNER JOIN (SELECT { strSqlCxCols2 } FROM NcData AS do2) AS do ON o.OrdFilename = do.XOFilename) INNER JOIN NcData AS dp ON o.OrdPrtFilename = dp.Filename WHERE do.XONestStatus=0 AND o.OrdPrtCount>o.OrdPrtPrgCount AND o.OrdPrtMaterial=@OrdPrtMaterial AND dp.MaterialThickness=@MaterialThickness AND do.XODataArchive <> 0 AND NOT(Exists (select CfgOrdFilename, CfgOrdPrtFilename, CfgOrdAsmFilename From NestCfgOrd WHERE CfgOrdFilename = o.OrdFilename AND CfgOrdPrtFilename = o.OrdPrtFilename AND CfgOrdAsmFilename = o.OrdAsmFilename))"

                Else

                    'SQL
                    strSqlCount = $"SELECT COUNT(*) FROM (NestOrd AS o INNER JOIN (SELECT { strSqlCxCols } FROM NcData AS do2) AS do ON o.OrdFilename = do.XOFilename) INNER JOIN NcData AS dp ON o.OrdPrtFilename = dp.Filename WHERE do.XONestStatus=0 AND o.OrdPrtCount>o.OrdPrtPrgCount AND o.OrdPrtMaterial=@OrdPrtMaterial AND dp.MaterialThickness=@MaterialThickness AND dp.DataArchive <> 0 AND do.XODataArchive <> 0 AND NOT(Exists (select CfgOrdFilename, CfgOrdPrtFilename, CfgOrdAsmFilename From NestCfgOrd WHERE CfgOrdFilename = o.OrdFilename AND CfgOrdPrtFilename = o.OrdPrtFilename AND CfgOrdAsmFilename = o.OrdAsmFilename))"
                    ' Both flags non-zero: both archive conditions apply.
                    strSql = $"SELECT (o.OrdPrtPrgCount - o.OrdPrtCount) as OrdPrtDiff, { strDataColumns }, { strSqlCols } FROM (NestOrd AS o INNER JOIN (SELECT { strSqlCxCols2 } FROM NcData AS do2) AS do ON o.OrdFilename = do.XOFilename) INNER JOIN NcData AS dp ON o.OrdPrtFilename = dp.Filename WHERE do.XONestStatus=0 AND o.OrdPrtCount>o.OrdPrtPrgCount AND o.OrdPrtMaterial=@OrdPrtMaterial AND dp.MaterialThickness=@MaterialThickness AND dp.DataArchive <> 0 AND do.XODataArchive <> 0 AND NOT(Exists (select CfgOrdFilename, CfgOrdPrtFilename, CfgOrdAsmFilename From NestCfgOrd WHERE CfgOrdFilename = o.OrdFilename AND CfgOrdPrtFilename = o.OrdPrtFilename AND CfgOrdAsmFilename = o.OrdAsmFilename))"

                End If
            Else

                'Selected Machine
                If _NstSelFlagCfgPrt = 0 And _NstSelFlagCfgOrd = 0 Then

                    'SQL
                    strSqlCount = $"SELECT COUNT(*) FROM (NestOrd AS o INNER JOIN (SELECT { strSqlCxCols } FROM NcData AS do2) AS do ON o.OrdFilename = do.XOFilename) INNER JOIN NcData AS dp ON o.OrdPrtFilename = dp.Filename WHERE do.XONestStatus=0 AND o.OrdPrtCount>o.OrdPrtPrgCount AND o.OrdPrtMaterial=@OrdPrtMaterial AND dp.MaterialThickness=@MaterialThickness AND dp.Machine=@Machine AND NOT(Exists (select CfgOrdFilename, CfgOrdPrtFilename, CfgOrdAsmFilename From NestCfgOrd WHERE CfgOrdFilename = o.OrdFilename AND CfgOrdPrtFilename = o.OrdPrtFilename AND CfgOrdAsmFilename = o.OrdAsmFilename))"
                    ' Machine selection on: the four variants below repeat the ones above with
                    ' "dp.Machine=@Machine" added, comparing against the CfgMachine value from the
                    ' owner.
                    strSql = $"SELECT (o.OrdPrtPrgCount - o.OrdPrtCount) as OrdPrtDiff, { strDataColumns }, { strSqlCols } FROM (NestOrd AS o INNER JOIN (SELECT { strSqlCxCols2 } FROM NcData AS do2) AS do ON o.OrdFilename = do.XOFilename) INNER JOIN NcData AS dp ON o.OrdPrtFilename = dp.Filename WHERE do.XONestStatus=0 AND o.OrdPrtCount>o.OrdPrtPrgCount AND o.OrdPrtMaterial=@OrdPrtMaterial AND dp.MaterialThickness=@MaterialThickness AND dp.Machine=@Machine AND NOT(Exists (select CfgOrdFilename, CfgOrdPrtFilename, CfgOrdAsmFilename From NestCfgOrd WHERE CfgOrdFilename = o.OrdFilename AND CfgOrdPrtFilename = o.OrdPrtFilename AND CfgOrdAsmFilename = o.OrdAsmFilename))"

                ElseIf _NstSelFlagCfgPrt <> 0 And _NstSelFlagCfgOrd = 0 Then

                    'SQL
                    strSqlCount = $"SELECT COUNT(*) FROM (NestOrd AS o INNER JOIN (SELECT { strSqlCxCols } FROM NcData AS do2) AS do ON o.OrdFilename = do.XOFilename) INNER JOIN NcData AS dp ON o.OrdPrtFilename = dp.Filename WHERE do.XONestStatus=0 AND o.OrdPrtCount>o.OrdPrtPrgCount AND o.OrdPrtMaterial=@OrdPrtMaterial AND dp.MaterialThickness=@MaterialThickness AND dp.Machine=@Machine AND dp.DataArchive <> 0 AND NOT(Exists (select CfgOrdFilename, CfgOrdPrtFilename, CfgOrdAsmFilename From NestCfgOrd WHERE CfgOrdFilename = o.OrdFilename AND CfgOrdPrtFilename = o.OrdPrtFilename AND CfgOrdAsmFilename = o.OrdAsmFilename))"
                    strSql = $"SELECT (o.OrdPrtPrgCount - o.OrdPrtCount) as OrdPrtDiff, { strDataColumns }, { strSqlCols } FROM (NestOrd AS o INNER JOIN (SELECT { strSqlCxCols2 } FROM NcData AS do2) AS do ON o.OrdFilename = do.XOFilename) INNER JOIN NcData AS dp ON o.OrdPrtFilename = dp.Filename WHERE do.XONestStatus=0 AND o.OrdPrtCount>o.OrdPrtPrgCount AND o.OrdPrtMaterial=@OrdPrtMaterial AND dp.MaterialThickness=@MaterialThickness AND dp.Machine=@Machine AND dp.DataArchive <> 0 AND NOT(Exists (select CfgOrdFilename, CfgOrdPrtFilename, CfgOrdAsmFilename From NestCfgOrd WHERE CfgOrdFilename = o.OrdFilename AND CfgOrdPrtFilename = o.OrdPrtFilename AND CfgOrdAsmFilename = o.OrdAsmFilename))"

                ElseIf _NstSelFlagCfgPrt = 0 And _NstSelFlagCfgOrd <> 0 Then

                    'SQL
                    strSqlCount = $"SELECT COUNT(*) FROM (NestOrd AS o INNER JOIN (SELECT { strSqlCxCols } FROM NcData AS do2) AS do ON o.OrdFilename = do.XOFilename) INNER JOIN NcData AS dp ON o.OrdPrtFilename = dp.Filename WHERE do.XONestStatus=0 AND o.OrdPrtCount>o.OrdPrtPrgCount AND o.OrdPrtMaterial=@OrdPrtMaterial AND dp.MaterialThickness=@MaterialThickness AND dp.Machine=@Machine AND do.XODataArchive <> 0 AND NOT(Exists (select CfgOrdFilename, CfgOrdPrtFilename, CfgOrdAsmFilename From NestCfgOrd WHERE CfgOrdFilename = o.OrdFilename AND CfgOrdPrtFilename = o.OrdPrtFilename AND CfgOrdAsmFilename = o.OrdAsmFilename))"
                    strSql = $"SELECT (o.OrdPrtPrgCount - o.OrdPrtCount) as OrdPrtDiff, { strDataColumns }, { strSqlCols } FROM (NestOrd AS o INNER JOIN (SELECT { strSqlCxCols2 } FROM NcData AS do2) AS do ON o.OrdFilename = do.XOFilename) INNER JOIN NcData AS dp ON o.OrdPrtFilename = dp.Filename WHERE do.XONestStatus=0 AND o.OrdPrtCount>o.OrdPrtPrgCount AND o.OrdPrtMaterial=@OrdPrtMaterial AND dp.MaterialThickness=@MaterialThickness AND dp.Machine=@Machine AND do.XODataArchive <> 0 AND NOT(Exists (select CfgOrdFilename, CfgOrdPrtFilename, CfgOrdAsmFilename From NestCfgOrd WHERE CfgOrdFilename = o.OrdFilename AND CfgOrdPrtFilename = o.OrdPrtFilename AND CfgOrdAsmFilename = o.OrdAsmFilename))"

                Else

                    'SQL
                    strSqlCount = $"SELECT COUNT(*) FROM (NestOrd AS o INNER JOIN (SELECT { strSqlCxCols } FROM NcData AS do2) AS do ON o.OrdFilename = do.XOFilename) INNER JOIN NcData AS dp ON o.OrdPrtFilename = dp.Filename WHERE do.XONestStatus=0 AND o.OrdPrtCount>o.OrdPrtPrgCount AND o.OrdPrtMaterial=@OrdPrtMaterial AND dp.MaterialThickness=@MaterialThickness AND dp.Machine=@Machine AND dp.DataArchive <> 0 AND do.XODataArchive <> 0 AND NOT(Exists (select CfgOrdFilename, CfgOrdPrtFilename, CfgOrdAsmFilename From NestCfgOrd WHERE CfgOrdFilename = o.OrdFilename AND CfgOrdPrtFilename = o.OrdPrtFilename AND CfgOrdAsmFilename = o.OrdAsmFilename))"
                    strSql = $"SELECT (o.OrdPrtPrgCount - o.OrdPrtCount) as OrdPrtDiff, { strDataColumns }, { strSqlCols } FROM (NestOrd AS o INNER JOIN (SELECT { strSqlCxCols2 } FROM NcData AS do2) AS do ON o.OrdFilename = do.XOFilename) INNER JOIN NcData AS dp ON o.OrdPrtFilename = dp.Filename WHERE do.XONestStatus=0 AND o.OrdPrtCount>o.OrdPrtPrgCount AND o.OrdPrtMaterial=@OrdPrtMaterial AND dp.MaterialThickness=@MaterialThickness AND dp.Machine=@Machine AND dp.DataArchive <> 0 AND do.XODataArchive <> 0 AND NOT(Exists (select CfgOrdFilename, CfgOrdPrtFilename, CfgOrdAsmFilename From NestCfgOrd WHERE CfgOrdFilename = o.OrdFilename AND CfgOrdPrtFilename = o.OrdPrtFilename AND CfgOrdAsmFilename = o.OrdAsmFilename))"

                End If
            End If

            '##########
            '## Data Count Ord
            dbCmdCount = dbDcFactory.CreateCommand
            ' The COUNT and data commands use the same WHERE clause, so _intRecords matches the
            ' number of rows the fill should return.
            dbCmdCount.CommandText = strSqlCount

            '########
            '## Parameter
            dbCmdCount.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbCmdCount, "@OrdPrtMaterial", DbType.String, 50, _NstMaterial))
            ' Parameters are added in the order their placeholders appear in the WHERE clause
            ' (material, thickness, then machine), so a provider that binds by position still gets
            ' the right values.
            dbCmdCount.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbCmdCount, "@MaterialThickness", DbType.Double, _NstMaterialthickness))
            ' The same condition that adds the "dp.Machine=@Machine" text decides whether the
            ' parameter is added, keeping placeholders and parameters in step.
            If _NstCfgPrtSelMachine > 0 Then
                dbCmdCount.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbCmdCount, "@Machine", DbType.String, 100, _NstMachine))
            End If
            dbCmdCount.Connection = dbCnn
            BrariTro.clsDbPf.CommandFix(dbCmdCount)

            '##########
            '## ExecuteScalar
            _intRecords = Val(dbCmdCount.ExecuteScalar)
            If objPci IsNot Nothing Then
                ' The progress entry's maximum is the row count just queried.
                objPci.ProgressMax = _intRecords
            End If

            '##########
            '## Data NcData Ord
            dbCmd = dbDcFactory.CreateCommand
            ' Sorting is pushed to the database only when the SqlOrderBy setting is true and at
            ' least one column is sorted. Otherwise the rows arrive in database order and only the
            ' grid's own sorting applies.
            If CBool(clsGlobal.StA("SqlOrderBy", False)) Then
                ' The provider type comes from the command's type name, and GetSqlOrderBy uses it
                ' to decide whether to add NULLS FIRST or NULLS LAST.
                Dim strSqlOrderBy As String = GetSqlOrderBy(BrariTro.clsDbPf.GetPfType(dbCmd.GetType.ToString))
                If strSqlOrderBy.Length > 0 Then
                    strSql = $"{ strSql} ORDER BY { strSqlOrderBy}"
                End If
            End If
            dbCmd.CommandText = strSql

            '########
            '## Parameter
            dbCmd.Connection = dbCnn
            dbCmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbCmd, "@OrdPrtMaterial", DbType.String, 50, _NstMaterial))
            dbCmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbCmd, "@MaterialThickness", DbType.Double, _NstMaterialthickness))
            If _NstCfgPrtSelMachine > 0 Then
                dbCmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbCmd, "@Machine", DbType.String, 100, _NstMachine))
            End If
            BrariTro.clsDbPf.CommandFix(dbCmd)
            Dim dbDap As Common.DbDataAdapter = dbDcFactory.CreateDataAdapter
            dbDap.SelectCommand = dbCmd
            ' Fills NcDataOrd through the task helper, which also receives the task for progress
            ' reporting. Its Boolean result is what this function returns.
            Dim blRc As Boolean = SolmeFen.MyTask.DataAdapterFill(objMyTask, dbDap, _objDs.Tables("NcDataOrd"))

            '######
            '## Disconnect
            If dbCnn.State <> ConnectionState.Closed Then
                dbCnn.Close()
            End If

            '######
            '## Accept
            _objDs.AcceptChanges()

            '######
            '## UltraGridCol / Cols
            UltraGridColInit()

            Return blRc
        Finally
            dbCnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' For each LayCol row and each visible band, it sets the DataTable column caption and the grid
    ''' column's input mask. For example, LayCol key "Machine" with caption "Maschine" labels column
    ''' Machine "Maschine" and column XOMachine "Auftrag.Maschine" (using the default order word).
    ''' </summary>
    Private Sub UltraGridColInit()
        Try

            'Ord
            Dim strOrder As String = clsGlobal.Rm.GetString("enumCamDataType_Ord", "Auftrag")
            'LayCol
            With UltraGrid1

                For Each rowLayCol As DataRow In clsGlobal.DsLayCols.Tables("LayCol").Rows
                    For Each ug_band As Infragistics.Win.UltraWinGrid.UltraGridBand In .DisplayLayout.Bands
                        'Not Hidden
                        If Not ug_band.Hidden Then
                            'TargetTable
                            Dim tblTarget As DataTable = Nothing
                            ' A band key is either a table name in _objDs or the name of a
                            ' relation whose child table holds the band's columns.
                            If _objDs.Tables.Contains(ug_band.Key) Then
                                tblTarget = _objDs.Tables(ug_band.Key)
                            Else
                                tblTarget = _objDs.Relations(ug_band.Key).ChildTable
                            End If
                            'LayCol Key
                            If ug_band.Columns.Exists(CStr(rowLayCol("Key"))) Then
                                Dim ugCol As Infragistics.Win.UltraWinGrid.UltraGridColumn = ug_band.Columns.Item(rowLayCol("Key"))
                                tblTarget.Columns(ugCol.Key).Caption = CStr(rowLayCol("Caption"))
                                MelneNor.UGrid.SetColMaskInput(rowLayCol, ugCol)
                            End If
                            'LayCol Key + xo
                            If ug_band.Columns.Exists(CStr("XO" & rowLayCol("Key"))) Then
                                Dim ugCol As Infragistics.Win.UltraWinGrid.UltraGridColumn = ug_band.Columns.Item("XO" & rowLayCol("Key"))
                                tblTarget.Columns(ugCol.Key).Caption = CStr(strOrder & "." & rowLayCol("Caption"))
                                MelneNor.UGrid.SetColMaskInput(rowLayCol, ugCol)
                            End If
                        End If
                    Next
                Next
            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Turns the sort state of band 0 into an ORDER BY list that uses the same aliases as the data
    ''' query. An ascending Machine column on SQLite or Postgres gives "dp.Machine ASC NULLS FIRST".
    ''' Several sorted columns are joined with ", " in SortedColumns order.
    ''' </summary>
    Private Function GetSqlOrderBy(ByVal intPfType As BrariTro.EnumPfType) As String

        Dim lst As New List(Of String)

        'ColHead und ColFilter mit entsprechender Param.....
        For Each col As Infragistics.Win.UltraWinGrid.UltraGridColumn In UltraGrid1.DisplayLayout.Bands(0).SortedColumns

            Dim strColName As String = col.Key
            ' OrdPrtDiff is a computed alias, so its expression is repeated rather than referring
            ' to the column name.
            If col.Key.ToLower = "ordprtdiff" Then
                strColName = "(o.OrdPrtPrgCount - o.OrdPrtCount)"
            ElseIf col.Key.ToLower.StartsWith("ord") And col.Key.ToLower <> "ordernumber" Then
                strColName = col.Key
            ElseIf col.Key.ToLower = "filename" Then
                strColName = "dp." & col.Key
            ElseIf col.Key.ToLower = "machine" Then
                strColName = "dp." & col.Key
            ElseIf col.Key.ToLower = "datatype" Then
                strColName = "dp." & col.Key
            ElseIf col.Key.ToLower = "nestrotation" Then
                strColName = "dp." & col.Key
            ElseIf col.Key.ToLower = "nestmode" Then
                strColName = "dp." & col.Key
            ElseIf col.Key.ToLower = "materialthickness" Then
                strColName = "dp." & col.Key
            ElseIf col.Key.ToLower.StartsWith("xo") Then
                strColName = "do." & col.Key
            Else
                strColName = "dp." & col.Key
            End If

            If col.SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Ascending Then 'ASC(up)
                ' SQLite and Postgres get explicit NULLS FIRST on ascending and NULLS LAST on
                ' descending sorts, so both engines put empty values in the same place; other
                ' providers get plain ASC or DESC.
                If intPfType = BrariTro.EnumPfType.Sqlite Or intPfType = BrariTro.EnumPfType.Postgres Then 'Postgres, SQLite
                    lst.Add($"{strColName} {"ASC NULLS FIRST"}")
                Else
                    lst.Add($"{strColName} {"ASC"}")
                End If
            ElseIf col.SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Descending Then 'DESC(down)
                If intPfType = BrariTro.EnumPfType.Sqlite Or intPfType = BrariTro.EnumPfType.Postgres Then 'Postgres, SQLite
                    lst.Add($"{strColName} {"DESC NULLS LAST"}")
                Else
                    lst.Add($"{strColName} {"DESC"}")
                End If
            Else 'None

            End If
        Next

        If lst.Count = 0 Then
            Return ""
        Else
            Return Join(lst.ToArray, ", ")
        End If

    End Function

    ''' <summary>
    ''' Builds the dp/do part of the SELECT list from band 0's columns. Ord* columns (except
    ''' OrderNumber) are skipped because strDataColumns supplies them, and OrdPrtDiff is skipped
    ''' too. The listed key columns are always included even when hidden; any other column only when
    ''' visible. Example: Filename, hidden Machine, hidden Remark and XODate01 give "dp.Filename,
    ''' dp.Machine, do.XODate01".
    ''' </summary>
    Private Function GetSqlCols() As String

        Dim lst As New List(Of String)

        For Each col As Infragistics.Win.UltraWinGrid.UltraGridColumn In
            UltraGrid1.DisplayLayout.Bands(0).Columns

            If Not (col.Key.ToLower.StartsWith("ord") And col.Key.ToLower <> "ordernumber") Then
                If col.Key.ToLower = "filename" Then
                    lst.Add("dp." & col.Key)
                ElseIf col.Key.ToLower = "machine" Then
                    lst.Add("dp." & col.Key)
                ElseIf col.Key.ToLower = "datatype" Then
                    lst.Add("dp." & col.Key)
                ElseIf col.Key.ToLower = "nestrotation" Then
                    lst.Add("dp." & col.Key)
                ElseIf col.Key.ToLower = "nestmode" Then
                    lst.Add("dp." & col.Key)
                ElseIf col.Key.ToLower = "materialthickness" Then
                    lst.Add("dp." & col.Key)
                ElseIf col.Key.ToLower = "xodataarchive" Then
                    lst.Add("do." & col.Key)
                ElseIf col.Key.ToLower = "xodate01" Then
                    lst.Add("do." & col.Key)
                Else
                    ' Hidden columns that are not in the explicit list above are not fetched, so
                    ' showing a column takes effect only on the next refresh.
                    If Not col.Hidden Then
                        If Not col.Key.ToLower.StartsWith("xo") Then
                            lst.Add("dp." & col.Key)
                        Else
                            lst.Add("do." & col.Key)
                        End If
                    End If
                End If
            End If
        Next

        ' When no column qualifies, for example when the band has no columns yet, "*" is returned
        ' in place of a list.
        If lst.Count = 0 Then
            Return "*"
        Else
            Return Join(lst.ToArray, ", ")
        End If

    End Function

    ''' <summary>
    ''' Builds the column list of the "do" derived table from band 0's XO* columns. The
    ''' two-character prefix is stripped for the source name and kept as the alias: visible
    ''' "XOMachine" gives "do2.Machine as XOMachine". XOFilename, XODataArchive, XONestStatus and
    ''' XODate01 are included even when hidden.
    ''' </summary>
    Private Function GetSqlCols2() As String

        Dim lst As New List(Of String)
        Dim lstCx As New List(Of String)

        For Each col As Infragistics.Win.UltraWinGrid.UltraGridColumn In
            UltraGrid1.DisplayLayout.Bands(0).Columns

            If col.Key.ToLower.StartsWith("xo") Then
                If col.Key.ToLower = "xofilename" Then
                    lstCx.Add("do2." & col.Key.Substring(2) & " as " & col.Key)
                ElseIf col.Key.ToLower = "xodataarchive" Then
                    lstCx.Add("do2." & col.Key.Substring(2) & " as " & col.Key)
                ElseIf col.Key.ToLower = "xoneststatus" Then
                    lstCx.Add("do2." & col.Key.Substring(2) & " as " & col.Key)
                ElseIf col.Key.ToLower = "xodate01" Then
                    lstCx.Add("do2." & col.Key.Substring(2) & " as " & col.Key)
                Else
                    If Not col.Hidden Then
                        lstCx.Add("do2." & col.Key.Substring(2) & " as " & col.Key)
                    End If
                End If
            End If
        Next

        ' Without any XO* columns the derived table selects "*" from NcData.
        If lstCx.Count = 0 Then
            Return "*"
        Else
            Return Join(lstCx.ToArray, ", ")
        End If

    End Function
#End Region 'Data

#Region "Layout"
    ''' <summary>
    ''' Code von aussen aufrufen!
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Clear()


    End Sub

    ''' <summary>
    ''' SaveLayout
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SaveLayout()
        Try
            If Not clsGlobal.bolLayoutRemove AndAlso clsGlobal.LayoutSave Then

                'UltraDocking
                Dim strFile As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, $"{ Me.Name}_{ "UltraDockManager1"}.xml")

            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "UltraGrid1"
    ''' <summary>
    ''' Bearbeitung von Eingaben der Zellen
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub UltraGrid1_AfterCellUpdate(sender As Object, e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellUpdate
        ' Does nothing while no character casing is configured. Otherwise it applies the casing
        ' stored on the cell's LayCol row. Errors here are swallowed silently, unlike the other
        ' handlers, which show a message box.
        Try
            If clsGlobal.CharacterCasingCount = 0 Then Exit Sub

            ' The column key is first mapped by clsNst.GetLayColName. Rows.Find needs a primary
            ' key on the LayCol table and returns Nothing when the key is absent, in which case
            ' the cell is left unchanged.
            Dim strLayColKey As String = clsNst.GetLayColName(e.Cell.Column.Key)
            Dim rowLayCol As DataRow = clsGlobal.DsLayCols.Tables("LayCol").Rows.Find(strLayColKey)
            If Not IsNothing(rowLayCol) Then
                Dim CharacterCasing As System.Windows.Forms.CharacterCasing = CInt(rowLayCol("CharacterCasing"))
                MelneNor.UGrid.CellValueCharacterCasing(e.Cell, CharacterCasing)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub UltraGrid1_AfterSelectChange(sender As Object, e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles UltraGrid1.AfterSelectChange
        Try
            ' Called on every selection change, the same as on row activation, so the row
            ' appearance follows both.
            MelneNor.UGrid.ChangeActiveRowAppearance(sender, clsGlobal.StA)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Enabled, Disabled, MouseDown
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub UltraGrid1_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles UltraGrid1.KeyUp
        Try

            ' Ctrl+A selects all rows and F3 calls FilterRowF3. Both are handled on KeyUp, after
            ' the grid has processed the key.
            If e.Control And e.KeyCode = System.Windows.Forms.Keys.A Then
                MelneNor.UGrid.SelectAll(UltraGrid1)
            ElseIf e.KeyCode = System.Windows.Forms.Keys.F3 Then
                MelneNor.UGrid.FilterRowF3(UltraGrid1)
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' LastElementEntered is taken as the element under the mouse. A right click shows one of three
    ''' popups, depending on whether it landed on the row selector header or region intersection, a
    ''' band-0 row selector, or a column header's text. Left clicks open nothing.
    ''' </summary>
    Private Sub UltraGrid1_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseUp
        Try
            Dim ugGrid As Infragistics.Win.UltraWinGrid.UltraGrid = DirectCast(sender, Infragistics.Win.UltraWinGrid.UltraGrid)

            Dim objUiElement As Infragistics.Win.UIElement = ugGrid.DisplayLayout.UIElement.LastElementEntered
            If objUiElement Is Nothing Then Exit Sub
            '------------------------------------------------------------------------------------------------------------------
            Dim ugCol As Infragistics.Win.UltraWinGrid.ColumnHeader = DirectCast(objUiElement.GetContext(GetType(Infragistics.Win.UltraWinGrid.ColumnHeader)), Infragistics.Win.UltraWinGrid.ColumnHeader)
            Dim ugCell As Infragistics.Win.UltraWinGrid.UltraGridCell = DirectCast(objUiElement.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridCell)), Infragistics.Win.UltraWinGrid.UltraGridCell)

            'RowSelectorUIElement  is in RowColRegionIntersectionUIElement

            '------------------------------------------------------------------------------------------------------------------
            If ugCell Is Nothing Then
                ' Clicking anywhere other than a cell ends any cell edit first.
                ugGrid.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
            End If

            '------------------------------------------------------------------------------------------------------------------
            If Not IsNothing(ugGrid.ActiveCell) AndAlso ugGrid.ActiveCell.IsDataCell AndAlso ugGrid.ActiveCell.IsInEditMode Then
                ' While a data cell is still in edit mode, no popup is shown.
                Exit Sub
            End If

            '------------------------------------------------------------------------------------------------------------------
            If TypeOf objUiElement Is Infragistics.Win.UltraWinGrid.RowSelectorHeaderUIElement OrElse
                    TypeOf objUiElement Is Infragistics.Win.UltraWinGrid.RowColRegionIntersectionUIElement Then
                ' Only the right button opens MenuPopupProperty here; the left and other buttons
                ' do nothing.
                If e.Button = Windows.Forms.MouseButtons.Right Then

                    '#########################################
                    Me.UltraToolbarsManager1.ShowPopup("MenuPopupProperty")

                ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
                Else
                End If

                '------------------------------------------------------------------------------------------------------------------
                '------------------------------------------------------------------------------------------------------------------
            ElseIf TypeOf objUiElement Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement Then
                If e.Button = Windows.Forms.MouseButtons.Right Then

                    Dim ugRow As Infragistics.Win.UltraWinGrid.UltraGridRow = ugGrid.ActiveRow
                    ' The popup acts on the active row, so without one there is nothing to show.
                    If ugRow Is Nothing Then Exit Sub

                    ' Only rows of band 0 get MenuPopupRows; rows of any child band show no menu.
                    If Not ugRow.Band.Index = 0 Then
                    Else

                        '#########################################
                        Me.UltraToolbarsManager1.ShowPopup("MenuPopupRows")
                    End If

                ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
                    'Nothing

                Else
                End If
                '------------------------------------------------------------------------------------------------------------------
            ElseIf TypeOf objUiElement Is Infragistics.Win.TextUIElement And Not ugCol Is Nothing Then
                ' The column popup needs a header context; plain cell text resolves ugCol to
                ' Nothing and is skipped.
                If e.Button = Windows.Forms.MouseButtons.Right Then

                    '#########################################
                    Me.UltraToolbarsManager1.ShowPopup("MenuPopupColumn")

                Else
                End If
            Else
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "UltraToolbarsManager1"
    ''' <summary>
    ''' Dispatches on the tool key. ToolNstOrdSel adds the selection without closing the dialog, and
    ''' ToolRowsRefresh reloads from the database. An empty key is ignored, and any key without a
    ''' branch is shown in a message box.
    ''' </summary>
    Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            If e.Tool.Key = "" Then

            ElseIf e.Tool.Key = "ToolCustomize" Then
                Me.UltraToolbarsManager1.Customize()
            ElseIf e.Tool.Key = "ToolEdit" Then

            ElseIf e.Tool.Key = "ToolSave" Then

            ElseIf e.Tool.Key = "ToolSortOff" Then

                ' Clearing band 0's sort also empties the ORDER BY that GetSqlOrderBy builds for
                ' the next refresh.
                Me.UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Clear()

            ElseIf e.Tool.Key = "ToolPropertyColumns" Then
                MelneNor.UGrid.ShowPropertyColumns(UltraGrid1, MelneNor.UGrid.enumGridLayoutMode.Table, 0)
            ElseIf e.Tool.Key = "ToolPropertyGrid" Then
                MelneNor.UGrid.ShowPropertyGrid(UltraGrid1, MelneNor.UGrid.enumGridLayoutMode.Table, False, -1, clsGlobal.StU, clsGlobal.LayoutSave)

            ElseIf e.Tool.Key = "ToolResetLayoutUg" Then
                ResetLayoutUg()
            ElseIf e.Tool.Key = "ToolSaveLayoutUg" Then
                SaveLayoutUg()

            ElseIf e.Tool.Key = "ToolNstOrdSel" Then
                ' Unlike OK_Button_Click, the result is ignored and the dialog stays open after
                ' adding.
                If NstCfgOrdAdd() Then
                End If
            ElseIf e.Tool.Key = "ToolRowsRefresh" Then
                ' Same path as the initial load in Shown, including the task, progress and
                ' first-row activation.
                DataLoad()

            Else
                MsgBox(e.Tool.Key)
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "StatusStrip"
    ''' <summary>
    ''' Adds the status items in display order. StatusStripText looks them up by the names Status,
    ''' Select, Filter and Sort, and NstCfgOrdAdd uses the hidden Progress bar. Status springs to
    ''' fill the free width, and Space has a fixed width of 155.
    ''' </summary>
    Private Sub StatusStripInit()
        Try

            Dim sseStatus As ToolStripStatusLabel = Nothing
            'Status
            sseStatus = New ToolStripStatusLabel
            sseStatus.Name = "Status"
            sseStatus.Spring = True
            sseStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            sseStatus.Text = ""
            Me.StatusStrip1.Items.Add(sseStatus)

            'Progress
            Dim ssePro As New ToolStripProgressBar
            ssePro.Name = "Progress"
            ssePro.Visible = False
            Me.StatusStrip1.Items.Add(ssePro)

            'Select
            sseStatus = New ToolStripStatusLabel
            sseStatus.Name = "Select"
            sseStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            sseStatus.Text = ""
            sseStatus.BorderSides = Windows.Forms.ToolStripStatusLabelBorderSides.Left
            Me.StatusStrip1.Items.Add(sseStatus)

            'Filter
            sseStatus = New ToolStripStatusLabel
            sseStatus.Name = "Filter"
            sseStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            sseStatus.Text = ""
            sseStatus.BorderSides = Windows.Forms.ToolStripStatusLabelBorderSides.Left
            Me.StatusStrip1.Items.Add(sseStatus)

            'Sort
            sseStatus = New ToolStripStatusLabel
            sseStatus.Name = "Sort"
            sseStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            sseStatus.Text = ""
            sseStatus.BorderSides = Windows.Forms.ToolStripStatusLabelBorderSides.Left
            Me.StatusStrip1.Items.Add(sseStatus)

            'Space
            sseStatus = New ToolStripStatusLabel
            sseStatus.Name = "Space"
            sseStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            sseStatus.Text = ""
            sseStatus.BorderSides = Windows.Forms.ToolStripStatusLabelBorderSides.Left
            sseStatus.AutoSize = False
            sseStatus.Width = 155
            Me.StatusStrip1.Items.Add(sseStatus)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the status items from the grid: the 1-based position of the active row, visible and
    ''' fetched row counts, the number of selected rows, True or False for whether a filter hides
    ''' rows, and the number of sorted columns.
    ''' </summary>
    Private Sub StatusStripText()
        Try

            Dim intPos As Integer = 0
            If Not (Me.UltraGrid1.ActiveRow Is Nothing) Then
                ' A VisibleIndex of 0 is shown as position 1. With no active row the position is
                ' 0.
                intPos = Me.UltraGrid1.ActiveRow.VisibleIndex + 1
            End If

            With StatusStrip1

                'Status
                If UltraGrid1.Rows.FilteredInRowCount < _intRecords Then 'Datensätze Filter
                    .Items("Status").ForeColor = Color.Tomato
                    .Items("Status").Text = clsGlobal.Rm.GetString("Status_Status_FillCancel", "Datensatz: {0} von {1} abgerufenen von {2}!", intPos, UltraGrid1.Rows.FilteredInRowCount, _intRecords)
                Else
                    .Items("Status").ForeColor = System.Drawing.SystemColors.ControlText
                    .Items("Status").Text = clsGlobal.Rm.GetString("Status_Status", "Datensatz: {0} von {1}", intPos, UltraGrid1.Rows.FilteredInRowCount)
                End If

                'Select
                .Items("Select").Text = clsGlobal.Rm.GetString("Status_Select", "Markiert: {0}", UltraGrid1.Selected.Rows.Count)

                'Filter
                .Items("Filter").Text = clsGlobal.Rm.GetString("Status_Filter", "Gefilter: {0}", UltraGrid1.Rows.Count - UltraGrid1.Rows.FilteredInRowCount <> 0)

                'Sort
                .Items("Sort").Text = clsGlobal.Rm.GetString("Status_Sort", "Sortiert: {0}", UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Count)


            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Refreshes the status bar, then restarts TimerUpdate. Rapid row changes keep restarting it,
    ''' so the owner's detail controls are updated only once the active row has stayed put for one
    ''' interval. It does nothing to the timer while a load is running.
    ''' </summary>
    Private Sub DataRefresh()
        Try
            'StatusStripText
            StatusStripText()

            'TimerUpdate
            With Me.TimerUpdate
                .Stop()
                If Not _InAction Then .Start()
            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Runs again after each load, when DataLoad_After activates the first visible row.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowActivate(sender As Object, e As System.EventArgs) Handles UltraGrid1.AfterRowActivate
        Try
            MelneNor.UGrid.ChangeActiveRowAppearance(sender, clsGlobal.StA)
            DataRefresh()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub dlgNstCfgOrdSel_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            ' Paints the form before DataLoad, which blocks the UI thread until the query
            ' finishes.
            Me.Update()
            '### DataLoad
            DataLoad()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region 'StatusStrip

    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
        Try
            '### Cancel
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
        Try
            ' Closes with OK only when NstCfgOrdAdd returns True. That includes the cases where
            ' nothing was selected; False comes only from an exception, and then the dialog stays
            ' open.
            If NstCfgOrdAdd() Then
                '### OK
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Appends one NestCfgOrd row to the owner for each selected grid row, shows progress in the
    ''' status bar, then calls the owner's DataUpdate and refreshes its grid. It returns True when
    ''' it finishes, including when nothing was added, and False only on an exception.
    ''' </summary>
    Private Function NstCfgOrdAdd() As Boolean
        Try

            '#############
            '## Dimension
            If Me.UltraGrid1.Rows.FilteredInRowCount = 0 Then
                ' An empty or fully filtered grid counts as success with nothing to add.
                Return True
            End If

            If UltraGrid1.Selected.Rows.Count = 0 Then
                ' Without a selection, the active row is selected instead. If that still selects
                ' nothing, the method returns True without adding anything.
                MelneNor.UGrid.SelectActiveRow(UltraGrid1)
            End If
            If UltraGrid1.Selected.Rows.Count = 0 Then
                Return True
            End If

            Me.UseWaitCursor = True

            ' The owner must be a frmNstCfg; otherwise the cast throws and the method returns
            ' False.
            Dim frmNstCfg As frmNstCfg = DirectCast(Me.Owner, frmNstCfg)
            '#############
            '## Init
            Dim tsPro As ToolStripProgressBar = DirectCast(StatusStrip1.Items("Progress"), ToolStripProgressBar)
            UltraGrid1.EventManager.AllEventsEnabled = False
            With tsPro
                .Value = 0
                .Minimum = 0
                ' The maximum is one more than the row count because of the extra increment after
                ' the loop. For 3 rows it is 4: the loop moves the bar to 1, 2 and 3, and the end
                ' step moves it to 4.
                .Maximum = UltraGrid1.Selected.Rows.Count + 1
                .Visible = True
                StatusStrip1.Refresh()
            End With
            Me.UltraGrid1.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False

            '#############
            '## RowEdit
            UltraGrid1.Selected.Rows.Sort()
            Dim arrUgr(UltraGrid1.Selected.Rows.Count - 1) As Infragistics.Win.UltraWinGrid.UltraGridRow    'erg als array
            UltraGrid1.Selected.Rows.CopyTo(arrUgr, 0)
            Dim intFstPrtCount As Integer = 0

            For Each ugr As Infragistics.Win.UltraWinGrid.UltraGridRow In arrUgr
                If ugr.Selected Then
                    ugr.Activate()
                    ' Each row's count is OrdPrtCount minus OrdPrtPrgCount, for example 10 - 4 =
                    ' 6. That value is written to both CfgOrdPrtCount and CfgOrdPrtPrgCount.
                    tsPro.Value += 1

                    '##########################
                    intFstPrtCount = CInt(clsGlobal.NZ(ugr.Cells("OrdPrtCount").Value, 0) - clsGlobal.NZ(ugr.Cells("OrdPrtPrgCount").Value, 0))

                    '#########################
                    '## NstCfgOrd
                    With frmNstCfg
                        Dim dtNstCfgOrd As DataTable = frmNstCfg.ObjDs.Tables("NestCfgOrd")
                        ' The new row is not attached to the table until the duplicate check below
                        ' finds no row with the same key.
                        Dim row As DataRow = frmNstCfg.ObjDs.Tables("NestCfgOrd").NewRow()
                        row("CfgOrdWsId") = _WsId
                        row("CfgOrdUserId") = _UserId
                        row("CfgOrdFilename") = ugr.Cells("OrdFilename").Value
                        row("CfgOrdPrtFilename") = ugr.Cells("OrdPrtFilename").Value
                        ' Workstation, user and the order, part and assembly filenames form the
                        ' five-value key passed to Rows.Find below, which needs a primary key with
                        ' the same five columns. A key already present is not added again, so
                        ' repeated clicks or double-clicks on the same row add nothing.
                        row("CfgOrdAsmFilename") = ugr.Cells("OrdAsmFilename").Value
                        row("CfgOrdDataType") = ugr.Cells("OrdDataType").Value
                        row("CfgOrdPrtMaterial") = ugr.Cells("OrdPrtMaterial").Value
                        row("CfgOrdPrtPriority") = ugr.Cells("OrdPrtPriority").Value
                        row("CfgOrdPrtCount") = intFstPrtCount
                        row("CfgOrdPrtPrgCount") = intFstPrtCount

                        ' Every NestCfgOrd column outside the CfgOrd* prefix is copied from the
                        ' grid cell of the same name. A column the grid band lacks produces a
                        ' message box with its name, once for each selected row.
                        For Each col As System.Data.DataColumn In row.Table.Columns
                            If Not col.ColumnName.StartsWith("CfgOrd", StringComparison.CurrentCultureIgnoreCase) Then 'nicht CfgOrd...
                                If ugr.Band.Columns.Exists(col.ColumnName) Then
                                    row(col.ColumnName) = ugr.Cells(col.ColumnName).Value
                                Else
                                    MelneNor.MyMsgBox.Show(col.ColumnName, MsgBoxStyle.OkOnly, Nothing)
                                End If
                            End If
                        Next

                        '#########################################################
                        '## CheckExists, because SW loads data more as 1 X Check
                        If dtNstCfgOrd.Rows.Find(New Object() {row("CfgOrdWsId"), row("CfgOrdUserId"), row("CfgOrdFilename"), row("CfgOrdPrtFilename"), row("CfgOrdAsmFilename")}) Is Nothing Then
                            'Add Row
                            dtNstCfgOrd.Rows.Add(row)
                        End If

                    End With
                End If
            Next
            '#############
            '## End
            tsPro.Value += 1
            ' The progress bar is hidden only on this success path; the Finally below restores
            ' grid events and the cursor in every case.
            tsPro.Visible = False
            UltraGrid1.EventManager.AllEventsEnabled = True
            '#################################
            '## Update Ds from Local Db
            frmNstCfg.DataUpdate()
            ' DataUpdate runs once after all rows are added, and only then is the owner's grid
            ' repainted.
            frmNstCfg.UltraGrid1.Refresh()
            Return True

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        Finally
            UltraGrid1.EventManager.AllEventsEnabled = True
            Me.UseWaitCursor = False
        End Try
    End Function

    Private Sub ResetLayoutUg()
        Try
            ' Loads a stored default layout, showing its dialog. Only when that returns True is
            ' the grid rebuilt with UltraGridInit2's defaults and binding.
            If ResetLayoutUg2(True) Then
                '##################################
                '## UltraGrid1
                UltraGridInit2()
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Function ResetLayoutUg2(ByVal showDlg As Boolean) As Boolean

        ' Passes the NcDataOrd table name so the stored layout is matched to the band bound to
        ' that table. Load calls this with showDlg False as the fallback when no per-user layout
        ' file exists.
        Return MelneNor.UGrid.DefaultLayoutLoad(_UgFilenameT, clsGlobal.StU, clsGlobal.LayoutSave, clsGlobal.StL, UltraGrid1,
                                              _UgKeyT, New List(Of String)({_objDs.Tables("NcDataOrd").TableName}), showDlg)

    End Function

    Private Sub SaveLayoutUg()
        Try
            ' Stores the current grid layout as the default under _UgFilenameT and _UgKeyT, where
            ' ResetLayoutUg2 later finds it.
            MelneNor.UGrid.DefaultLayoutSave(_UgFilenameT, clsGlobal.StU, clsGlobal.LayoutSave, clsGlobal.StL, UltraGrid1,
                                           _UgKeyT, New List(Of String)({_objDs.Tables("NcDataOrd").TableName}))

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub TimerUpdate_Tick(sender As System.Object, e As System.EventArgs) Handles TimerUpdate.Tick
        Try

            '###############
            '## Init
            TimerUpdate.Stop()

            'Current DataRow
            '===============
            Dim dr As DataRow = GetActiveDataRow()

            ' Assumes the owner is a frmNstCfg, as DataLoadAction and NstCfgOrdAdd do. The owner's
            ' detail controls are cleared when no data row is active and filled from the active
            ' row otherwise, both under the "NstOrdSelPrt" label.
            Dim frmNstCfg As frmNstCfg = DirectCast(Me.Owner, frmNstCfg)
            If dr Is Nothing Then
                frmNstCfg.NstCtrlsClear(clsGlobal.Rm.GetString("NstOrdSelPrt", "Teil"))
            Else
                'Update GrpBox
                frmNstCfg.NstCtrlsUpdate(clsGlobal.Rm.GetString("NstOrdSelPrt", "Teil"), dr)
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Function GetActiveDataRow() As DataRow
        With Me.UltraGrid1
            ' Only real data rows count; filter and other non-data rows return Nothing. Because
            ' the grid is bound to a DataTable, ListObject is a DataRowView whose Row is the
            ' source row.
            If Not (.ActiveRow Is Nothing) AndAlso .ActiveRow.IsDataRow Then
                Return DirectCast(.ActiveRow.ListObject, System.Data.DataRowView).Row
            End If
        End With
        Return Nothing
    End Function

    Private Sub UltraGrid1_DoubleClickRow(sender As Object, e As Infragistics.Win.UltraWinGrid.DoubleClickRowEventArgs) Handles UltraGrid1.DoubleClickRow
        Try
            ' A double-click adds the current selection through the same path as OK, but the
            ' dialog stays open and the result is ignored.
            NstCfgOrdAdd()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
