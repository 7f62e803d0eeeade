' Sets up the form's toolbar manager with buttons, popup menus, one docked toolbar and ribbon
' tabs, builds a four-label status strip and fills it from the grid's active row, and initialises
' the main grid from a saved XML layout when one exists. Tool definitions live in string-keyed
' dictionaries, and the popup menus, toolbar, ribbon groups and visible-tool list all name their
' tools by those same keys. Layout files for the toolbar manager and the grid are named after the
' form and the control and placed in the folder given by ComDocsAppUserDir. StatusStripInit has to
' run before StatusStripText, because the text routine finds its labels by the names the init
' routine gives them. Each routine except the ribbon builder catches its own exceptions and shows
' them in a critical message box.
Imports MelneNor
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports System.IO

Partial Public Class frmNstCfg
    Inherits System.Windows.Forms.Form
    Implements PluginIface.IFrmData

    '' ---------------------------------------------------------------------------------------------------------------
    '' ---------------------------------------------------------------------------------------------------------------
    '' ---------------------------------------------------------------------------------------------------------------
    '' ---------------------------------------------------------------------------------------------------------------

#Region "Private Sub"
    '' ---------------------------------------------------------------------------------------------------------------
    Private Sub UltraTbsMngInit()
        ' Builds the whole toolbar description as data, then hands it over in a fixed order:
        ' plugin hook, manager setup with the layout file and visible-tool list, localisation of
        ' the built-in tools, localisation of plugin tools, a restore point, and finally the event
        ' wrapper. Any exception jumps to the Catch and leaves every later step undone. That
        ' includes an ArgumentException from adding a duplicate key to one of the dictionaries, or
        ' one raised in the ribbon builder. The manager may then be only partly set up.
        Try
            ' -----------------------------------------------------------------------------------------------------------
            Dim cUTs As New Dictionary(Of String, cUT)      'ToolItem
            ' The key is how menus, TbBar, ribbon groups and visCUTs refer to a tool, so renaming
            ' a key means renaming it in every one of those lists. Only ToolCustomize (F4) and
            ' ToolRowsRefresh (F5) get a keyboard shortcut; every other button passes
            ' Shortcut.None. All sixteen buttons use ImageAndText and False as the fourth
            ' argument.
            cUTs.Add("ToolCustomize", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.F4, False, Nothing))
            cUTs.Add("ToolFiles", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            cUTs.Add("ToolSave", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            cUTs.Add("ToolRowsRefresh", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.F5, False, Nothing))
            cUTs.Add("ToolProgramCall", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            cUTs.Add("TooldlgNstCut", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            cUTs.Add("TooldlgNstCfgOrdSelNew", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            cUTs.Add("TooldlgNstCfgOrdSel", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            cUTs.Add("TooldlgNstCfgShtSelNew", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            cUTs.Add("TooldlgNstCfgShtSel", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            cUTs.Add("ToolClose", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            ' ToolSortOff, ToolPropertyColumns, ToolPropertyGrid, ToolResetLayoutUg and
            ' ToolSaveLayoutUg are not placed on TbBar; they appear only in popup menus and ribbon
            ' groups.
            cUTs.Add("ToolSortOff", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            cUTs.Add("ToolPropertyColumns", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            cUTs.Add("ToolPropertyGrid", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            cUTs.Add("ToolResetLayoutUg", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            cUTs.Add("ToolSaveLayoutUg", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            '----------------------------------------------------------------------------------------------
            cUTs.Add("MenuPopupColumn", New cUT(enumToolType.PopupMenuTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False,
                                                      New List(Of cUTP)({New cUTP("ToolSortOff", DefaultableBoolean.Default)})))

            ' Popup menus are added to the same dictionary as the buttons, after them. Their last
            ' argument is a list of cUTP entries, each pairing a tool key with a
            ' DefaultableBoolean flag. MenuPopupColumn, just above, holds only ToolSortOff.
            ' MenuPopupRows starts with ToolProgramCall and TooldlgNstCut, then the Ord and Sht
            ' pairs. In each pair the ...New entry carries True and the entry after it Default.
            cUTs.Add("MenuPopupRows", New cUT(enumToolType.PopupMenuTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False,
                                                     New List(Of cUTP)({New cUTP("ToolProgramCall", DefaultableBoolean.True),
                                                                     New cUTP("TooldlgNstCut", DefaultableBoolean.True),
                                                                     New cUTP("TooldlgNstCfgOrdSelNew", DefaultableBoolean.True),
                                                                     New cUTP("TooldlgNstCfgOrdSel", DefaultableBoolean.Default),
                                                                     New cUTP("TooldlgNstCfgShtSelNew", DefaultableBoolean.True),
                                                                     New cUTP("TooldlgNstCfgShtSel", DefaultableBoolean.Default)})))

            ' MenuPopupRowsOrd drops TooldlgNstCut and moves ToolProgramCall to the end. The three
            ' row menus differ only in which dialog tools they offer and where ToolProgramCall
            ' sits.
            cUTs.Add("MenuPopupRowsOrd", New cUT(enumToolType.PopupMenuTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False,
                                                     New List(Of cUTP)({New cUTP("TooldlgNstCfgOrdSelNew", DefaultableBoolean.True),
                                                                     New cUTP("TooldlgNstCfgOrdSel", DefaultableBoolean.Default),
                                                                     New cUTP("TooldlgNstCfgShtSelNew", DefaultableBoolean.True),
                                                                     New cUTP("TooldlgNstCfgShtSel", DefaultableBoolean.Default),
                                                                     New cUTP("ToolProgramCall", DefaultableBoolean.True)})))

            ' MenuPopupRowsSht keeps only the Sht pair followed by ToolProgramCall.
            cUTs.Add("MenuPopupRowsSht", New cUT(enumToolType.PopupMenuTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False,
                                                     New List(Of cUTP)({New cUTP("TooldlgNstCfgShtSelNew", DefaultableBoolean.True),
                                                                     New cUTP("TooldlgNstCfgShtSel", DefaultableBoolean.Default),
                                                                     New cUTP("ToolProgramCall", DefaultableBoolean.True)})))

            ' Each of the three property menus is the same five leading entries, from ToolSortOff
            ' through ToolSaveLayoutUg. These are followed by exactly the entries of the matching
            ' row menu. MenuPopupProperty therefore ends like MenuPopupRows, MenuPopupPropertyOrd
            ' like MenuPopupRowsOrd and MenuPopupPropertySht like MenuPopupRowsSht.
            cUTs.Add("MenuPopupProperty", New cUT(enumToolType.PopupMenuTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False,
                                                     New List(Of cUTP)({New cUTP("ToolSortOff", DefaultableBoolean.Default),
                                                                     New cUTP("ToolPropertyColumns", DefaultableBoolean.True),
                                                                     New cUTP("ToolPropertyGrid", DefaultableBoolean.Default),
                                                                     New cUTP("ToolResetLayoutUg", DefaultableBoolean.True),
                                                                     New cUTP("ToolSaveLayoutUg", DefaultableBoolean.Default),
                                                                     New cUTP("ToolProgramCall", DefaultableBoolean.True),
                                                                     New cUTP("TooldlgNstCut", DefaultableBoolean.True),
                                                                     New cUTP("TooldlgNstCfgOrdSelNew", DefaultableBoolean.True),
                                                                     New cUTP("TooldlgNstCfgOrdSel", DefaultableBoolean.Default),
                                                                     New cUTP("TooldlgNstCfgShtSelNew", DefaultableBoolean.True),
                                                                     New cUTP("TooldlgNstCfgShtSel", DefaultableBoolean.Default)})))

            ' The tail after ToolSaveLayoutUg is identical to MenuPopupRowsOrd, so a dialog tool
            ' added to one of these two lists is missing from the other unless added there as
            ' well.
            cUTs.Add("MenuPopupPropertyOrd", New cUT(enumToolType.PopupMenuTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False,
                                                     New List(Of cUTP)({New cUTP("ToolSortOff", DefaultableBoolean.Default),
                                                                     New cUTP("ToolPropertyColumns", DefaultableBoolean.True),
                                                                     New cUTP("ToolPropertyGrid", DefaultableBoolean.Default),
                                                                     New cUTP("ToolResetLayoutUg", DefaultableBoolean.True),
                                                                     New cUTP("ToolSaveLayoutUg", DefaultableBoolean.Default),
                                                                     New cUTP("TooldlgNstCfgOrdSelNew", DefaultableBoolean.True),
                                                                     New cUTP("TooldlgNstCfgOrdSel", DefaultableBoolean.Default),
                                                                     New cUTP("TooldlgNstCfgShtSelNew", DefaultableBoolean.True),
                                                                     New cUTP("TooldlgNstCfgShtSel", DefaultableBoolean.Default),
                                                                     New cUTP("ToolProgramCall", DefaultableBoolean.True)})))

            cUTs.Add("MenuPopupPropertySht", New cUT(enumToolType.PopupMenuTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False,
                                                     New List(Of cUTP)({New cUTP("ToolSortOff", DefaultableBoolean.Default),
                                                                     New cUTP("ToolPropertyColumns", DefaultableBoolean.True),
                                                                     New cUTP("ToolPropertyGrid", DefaultableBoolean.Default),
                                                                     New cUTP("ToolResetLayoutUg", DefaultableBoolean.True),
                                                                     New cUTP("ToolSaveLayoutUg", DefaultableBoolean.Default),
                                                                     New cUTP("TooldlgNstCfgShtSelNew", DefaultableBoolean.True),
                                                                     New cUTP("TooldlgNstCfgShtSel", DefaultableBoolean.Default),
                                                                     New cUTP("ToolProgramCall", DefaultableBoolean.True)})))

            ' -----------------------------------------------------------------------------------------------------------
            Dim cUBs As New Dictionary(Of String, cUB)      'ToolBar
            ' TbBar is the only toolbar defined and is docked at the top. It carries eleven tools,
            ' from ToolSave to ToolClose. The two -1 and two False arguments pass unchanged to
            ' PluginInit and UTbsMng.Init along with the tool list.
            cUBs.Add("TbBar", New cUB(DockedPosition.Top, -1, -1, False, False,
                                                     New List(Of cUTP)({New cUTP("ToolSave", DefaultableBoolean.True),
                                                                     New cUTP("ToolFiles", DefaultableBoolean.True),
                                                                     New cUTP("ToolRowsRefresh", DefaultableBoolean.True),
                                                                     New cUTP("ToolProgramCall", DefaultableBoolean.True),
                                                                     New cUTP("TooldlgNstCut", DefaultableBoolean.True),
                                                                     New cUTP("TooldlgNstCfgOrdSelNew", DefaultableBoolean.True),
                                                                     New cUTP("TooldlgNstCfgOrdSel", DefaultableBoolean.Default),
                                                                     New cUTP("TooldlgNstCfgShtSelNew", DefaultableBoolean.True),
                                                                     New cUTP("TooldlgNstCfgShtSel", DefaultableBoolean.Default),
                                                                     New cUTP("ToolCustomize", DefaultableBoolean.Default),
                                                                     New cUTP("ToolClose", DefaultableBoolean.True)})))

            'Ribbon
            Dim cURTs As Dictionary(Of String, cURT) = UltraTbsMngInitRibbon()

            ' -----------------------------------------------------------------------------------------------------------
            Call clsUTbsMng.PluginInit(cUTs, cUBs, cURTs, _pluginCtlServices, Nothing, _pluginExeServices, 1, Nothing, Nothing, Nothing)

            ' -----------------------------------------------------------------------------------------------------------
            Dim visCUTs As New List(Of String)({"TooldlgNstCut",
                                                "TooldlgNstCfgOrdSelNew",
                                                "TooldlgNstCfgOrdSel",
                                                "TooldlgNstCfgShtSel",
                                                "ToolProgramCall"})
            ' PluginInit has already received the three dictionaries, the plugin services and the
            ' literal 1, so it sees them before UTbsMng.Init builds the manager from them. The
            ' toolbar layout file joins the form's Name and the NameOf text with an underscore,
            ' inside ComDocsAppUserDir. A form named frmNstCfg, for example, gives
            ' frmNstCfg_UltraToolbarsManager1.xml. Init receives this path together with visCUTs,
            ' the five tool keys listed just above.
            Dim lyoutDat As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Name, NameOf(UltraToolbarsManager1)))
            ' -----------------------------------------------------------------------------------------------------------
            UTbsMng.Init(UltraToolbarsManager1, cUTs, cUBs, cURTs, lyoutDat, visCUTs)
            ' Localize and PluginLocalize run only after Init has received every definition, using
            ' clsGlobal.Rm and the literal Camman. CreateRestorePoint follows both localisation
            ' steps, so the state it records already includes their results. The UTbsMngEvent
            ' wrapper is created last, once the manager is complete.
            UTbsMng.Localize(UltraToolbarsManager1, clsGlobal.Rm, "Camman")

            ' -----------------------------------------------------------------------------------------------------------
            Call clsUTbsMng.PluginLocalize(UltraToolbarsManager1, _pluginCtlServices, Nothing, _pluginExeServices)

            ' -----------------------------------------------------------------------------------------------------------
            UltraToolbarsManager1.CreateRestorePoint()
            ' -----------------------------------------------------------------------------------------------------------
            _UTbsMngEvent = New UTbsMngEvent(UltraToolbarsManager1)
            ' -----------------------------------------------------------------------------------------------------------

        Catch ex As Exception
            ' ex.ToString shows the message and stack trace to the user. Nothing is rethrown, so
            ' the method returns normally with whatever toolbar state had been reached.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    '* -----------------------------------------------------------------------------------------------------------'----------------------------------
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)
        ' -------------------------------------------------------------------------------------------------------------------------------------
        Dim uRts As New Dictionary(Of String, cURT)     'RibbonTab
        ' -------------------------------------------------------------------------------------------------------------------------------------
        Dim uRtGs As New Dictionary(Of String, cURTG)   'RibbonTabGroup
        ' Builds the ribbon as a dictionary of tabs, each tab holding its own dictionary of
        ' groups, and each group listing tool keys from the dictionary built in UltraTbsMngInit.
        ' Every group and tab is created with False. Every tool entry in a group carries
        ' DefaultableBoolean.False, unlike the True/Default mix in the menus and on TbBar. There
        ' is no Try here, so a duplicate key throws back into UltraTbsMngInit and is reported by
        ' its Catch.
        uRtGs.Add("RibbonTabTool_Edit", New cURTG(False,
                                                      New List(Of cUTP)({New cUTP("ToolSave", DefaultableBoolean.False),
                                                                         New cUTP("ToolRowsRefresh", DefaultableBoolean.False),
                                                                         New cUTP("ToolProgramCall", DefaultableBoolean.False)})))
        ' RibbonTabTool has two groups: Edit with ToolSave, ToolRowsRefresh and ToolProgramCall,
        ' and Filter with ToolSortOff alone.
        uRtGs.Add("RibbonTabTool_Filter", New cURTG(False,
                                                      New List(Of cUTP)({New cUTP("ToolSortOff", DefaultableBoolean.False)})))
        '' ---------------------------------------------------------------------------------------------------------------
        uRts.Add("RibbonTabTool", New cURT(False, uRtGs))
        '' ---------------------------------------------------------------------------------------------------------------
        Dim uRtTg As New Dictionary(Of String, cURTG)   'RibbonTabGroup
        ' RibbonTabNst gets its own group dictionary, with one group holding all five dialog tools
        ' in the same order as on TbBar.
        uRtTg.Add("RibbonTabNst_Common", New cURTG(False,
                                                      New List(Of cUTP)({New cUTP("TooldlgNstCut", DefaultableBoolean.False),
                                                                         New cUTP("TooldlgNstCfgOrdSelNew", DefaultableBoolean.False),
                                                                         New cUTP("TooldlgNstCfgOrdSel", DefaultableBoolean.False),
                                                                         New cUTP("TooldlgNstCfgShtSelNew", DefaultableBoolean.False),
                                                                         New cUTP("TooldlgNstCfgShtSel", DefaultableBoolean.False)})))
        '' ---------------------------------------------------------------------------------------------------------------
        uRts.Add("RibbonTabNst", New cURT(False, uRtTg))
        ' -------------------------------------------------------------------------------------------------------------------------------------
        Dim uRtFg As New Dictionary(Of String, cURTG)   'RibbonTabGroup
        ' RibbonTabFile and RibbonTabView each hold one group with a single tool, ToolClose and
        ' ToolFiles respectively.
        uRtFg.Add("RibbonTabFile_Common", New cURTG(False,
                                                      New List(Of cUTP)({New cUTP("ToolClose", DefaultableBoolean.False)})))
        '' ---------------------------------------------------------------------------------------------------------------
        uRts.Add("RibbonTabFile", New cURT(False, uRtFg))
        ' -------------------------------------------------------------------------------------------------------------------------------------
        Dim uRtVg As New Dictionary(Of String, cURTG)   'RibbonTabGroup
        uRtVg.Add("RibbonTabView_Ctl", New cURTG(False,
                                                      New List(Of cUTP)({New cUTP("ToolFiles", DefaultableBoolean.False)})))
        '' ---------------------------------------------------------------------------------------------------------------
        uRts.Add("RibbonTabView", New cURT(False, uRtVg))
        ' -------------------------------------------------------------------------------------------------------------------------------------
        Dim uRtMg As New Dictionary(Of String, cURTG)   'RibbonTabGroup
        ' RibbonTabLayout is the only tab with four groups. ToolPropertyColumns and
        ' ToolPropertyGrid share RibbonTabLayout_Common. ToolResetLayoutUg, ToolSaveLayoutUg and
        ' ToolCustomize each sit alone in a group of their own.
        uRtMg.Add("RibbonTabLayout_Common", New cURTG(False,
                                                      New List(Of cUTP)({New cUTP("ToolPropertyColumns", DefaultableBoolean.False),
                                                                         New cUTP("ToolPropertyGrid", DefaultableBoolean.False)})))
        uRtMg.Add("RibbonTabLayout_Reset", New cURTG(False,
                                                      New List(Of cUTP)({New cUTP("ToolResetLayoutUg", DefaultableBoolean.False)})))
        uRtMg.Add("RibbonTabLayout_Save", New cURTG(False,
                                                      New List(Of cUTP)({New cUTP("ToolSaveLayoutUg", DefaultableBoolean.False)})))
        uRtMg.Add("RibbonTabLayout_Menu", New cURTG(False,
                                                      New List(Of cUTP)({New cUTP("ToolCustomize", DefaultableBoolean.False)})))
        '' ---------------------------------------------------------------------------------------------------------------
        uRts.Add("RibbonTabLayout", New cURT(False, uRtMg))

        ' -------------------------------------------------------------------------------------------------------------------------------------
        Return uRts
    End Function

    '* -----------------------------------------------------------------------------------------------------------'----------------------------------
    Private Sub StatusStripInit()
        ' Adds four labels to StatusStrip1 from left to right: Status, Select, Filter, Sort. Their
        ' Name values are the exact keys StatusStripText looks up with Items(...). A label renamed
        ' here makes that lookup return Nothing, and the text update then fails into its Catch.
        ' Each label starts with empty text until StatusStripText fills it, and a second call
        ' would add a second set of labels with the same names.
        Try
            ' One variable is reused for all four labels. Each label is already held by the
            ' strip's Items collection before the variable is pointed at a new one.
            Dim stripPanel As ToolStripStatusLabel = Nothing
            '' ---------------------------------------------------------------------------------------------------------------
            stripPanel = New ToolStripStatusLabel
            stripPanel.Name = "Status"
            ' Spring makes the Status label take whatever width the other three leave, which
            ' pushes them to the right edge.
            stripPanel.Spring = True
            stripPanel.TextAlign = ContentAlignment.MiddleLeft
            stripPanel.Text = ""
            StatusStrip1.Items.Add(stripPanel)
            '' ---------------------------------------------------------------------------------------------------------------
            stripPanel = New ToolStripStatusLabel
            stripPanel.Name = "Select"
            stripPanel.TextAlign = ContentAlignment.MiddleLeft
            stripPanel.Text = ""
            ' The three right-hand labels get a left border as a divider; Status, being first, has
            ' none.
            stripPanel.BorderSides = ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(stripPanel)
            '' ---------------------------------------------------------------------------------------------------------------
            stripPanel = New ToolStripStatusLabel
            stripPanel.Name = "Filter"
            stripPanel.TextAlign = ContentAlignment.MiddleLeft
            stripPanel.Text = ""
            stripPanel.BorderSides = ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(stripPanel)
            '' ---------------------------------------------------------------------------------------------------------------
            stripPanel = New ToolStripStatusLabel
            stripPanel.Name = "Sort"
            stripPanel.TextAlign = ContentAlignment.MiddleLeft
            stripPanel.Text = ""
            stripPanel.BorderSides = ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(stripPanel)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    '* -----------------------------------------------------------------------------------------------------------'----------------------------------
    Private Sub StatusStripText()
        ' Writes four texts from the grid's active row: its 1-based position, and the filtered-in
        ' count beside it. The other three are the number of selected rows, whether any rows are
        ' hidden by a filter, and how many columns of its band are sorted. Band 0 rows are counted
        ' against the grid's top-level Rows. Child-band rows are counted against their parent
        ' row's rows for that band. Each text comes from clsGlobal.Rm.GetString with a resource
        ' key, a German pattern and its values.
        Try
            ' Stays 0 when there is no active row, so the last branch normally shows position 0.
            Dim actualRow As Integer = 0
            Dim actualGridRow As UltraGridRow = UltraGrid1.ActiveRow
            ' ---------------------------------------------------------------------------------------- Grid --
            If Not actualGridRow Is Nothing Then
                Dim actualGridBand As UltraGridBand = actualGridRow.Band
                ' This reads ActiveRow again rather than actualGridRow, which was taken from the
                ' same property just above.
                If UltraGrid1.ActiveRow.Band.Index = 0 Then
                    ' VisibleIndex counts from zero, hence the +1. The third visible row, with
                    ' index 2, among 40 rows passing the filter shows as Datensatz: 3 von 40.
                    actualRow = actualGridRow.VisibleIndex + 1
                    With StatusStrip1
                        .Items("Status").Text = clsGlobal.Rm.GetString("Status_Status", "Datensatz: {0} von {1}", actualRow, UltraGrid1.Rows.FilteredInRowCount)
                        .Items("Select").Text = clsGlobal.Rm.GetString("Status_Select", "Markiert: {0}", UltraGrid1.Selected.Rows.Count)
                        ' Total rows minus filtered-in rows is the number hidden by a filter, and
                        ' CBool turns any non-zero difference into True. 50 rows with 12 passing
                        ' shows True; 50 with 50 passing shows False. Selected.Rows.Count counts
                        ' selected rows across the whole grid, not only this band.
                        .Items("Filter").Text = clsGlobal.Rm.GetString("Status_Filter", "Gefilter: {0}", CBool(UltraGrid1.Rows.Count - UltraGrid1.Rows.FilteredInRowCount))
                        ' The sort count belongs to the active row's band; here that is band 0.
                        .Items("Sort").Text = clsGlobal.Rm.GetString("Status_Sort", "Sortiert: {0}", actualGridBand.SortedColumns.Count)
                    End With
                Else
                    ' For a child band the position is VisibleIndex with the same +1 used for
                    ' band 0.
                    actualRow = actualGridRow.VisibleIndex + 1
                    ' ChildBands(actualGridBand) on the parent row selects only the rows of this
                    ' band under that parent, i.e. the active row's siblings.
                    Dim parentUltraGridRow As UltraGridRow = actualGridRow.ParentRow
                    With StatusStrip1
                        ' The total is the filtered-in count of the sibling rows, not of the whole
                        ' grid.
                        .Items("Status").Text = clsGlobal.Rm.GetString("Status_Status", "Datensatz: {0} von {1}", actualRow, parentUltraGridRow.ChildBands(actualGridBand).Rows.FilteredInRowCount)
                        .Items("Select").Text = clsGlobal.Rm.GetString("Status_Select", "Markiert: {0}", UltraGrid1.Selected.Rows.Count)
                        ' The filter flag compares the same sibling collection. A filter that
                        ' hides rows only under other parent rows leaves it False.
                        .Items("Filter").Text = clsGlobal.Rm.GetString("Status_Filter", "Gefilter: {0}", CBool(parentUltraGridRow.ChildBands(actualGridBand).Rows.Count - parentUltraGridRow.ChildBands(actualGridBand).Rows.FilteredInRowCount))
                        ' The sorted-column count is read from the child band itself, so it can
                        ' differ from band 0.
                        .Items("Sort").Text = clsGlobal.Rm.GetString("Status_Sort", "Sortiert: {0}", actualGridBand.SortedColumns.Count)
                    End With
                End If
            Else
                ' -------------------------------------------------------------------------------------- Undefined --
                If Not UltraGrid1.ActiveRow Is Nothing Then actualRow = UltraGrid1.ActiveRow.VisibleIndex + 1
                With StatusStrip1
                    ' With no active row there is no active band to read, so every count uses the
                    ' top-level rows and the sort count comes from band 0 of the layout.
                    .Items("Status").Text = clsGlobal.Rm.GetString("Status_Status", "Datensatz: {0} von {1}", actualRow, UltraGrid1.Rows.FilteredInRowCount)
                    .Items("Select").Text = clsGlobal.Rm.GetString("Status_Select", "Markiert: {0}", UltraGrid1.Selected.Rows.Count)
                    .Items("Filter").Text = clsGlobal.Rm.GetString("Status_Filter", "Gefilter: {0}", CBool(UltraGrid1.Rows.Count - UltraGrid1.Rows.FilteredInRowCount))
                    .Items("Sort").Text = clsGlobal.Rm.GetString("Status_Sort", "Sortiert: {0}", UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Count)
                End With
            End If

        Catch ex As Exception
            ' Labels assigned before the failing line keep their new text; only the remaining ones
            ' stay unchanged.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    '* -----------------------------------------------------------------------------------------------------------'----------------------------------
    Private Function UltraGridInit() As Boolean
        ' Returns True only when a saved grid layout file exists and every step after loading it
        ' completed. When the file is missing it calls UltraGridInit2 and returns False. An
        ' exception also returns False after the message box, so the caller cannot tell the two
        ' False cases apart from the result alone.
        Try
            ' Same naming scheme as the toolbar layout, using the grid's Name. A form and grid
            ' named frmNstCfg and UltraGrid1 give frmNstCfg_UltraGrid1.xml.
            Dim strLayFilPat As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Name, UltraGrid1.Name))
            '' ---------------------------------------------------------------------------------------------------------------
            If File.Exists(strLayFilPat) Then
                With UltraGrid1
                    .Dock = DockStyle.Fill
                    .Text = ""
                    '' -----------------------------------------------------------------------------------------------------------
                    .SetDataBinding(_objDs, "NestCfg")
                    .DisplayLayout.LoadFromXml(strLayFilPat)
                    ' -----------------------------------------------------------------------------------------------------------
                    Dim intRowHeight As Integer = CInt(clsGlobal.StU(Name & ".UltraGrid1.RowHeight", 0))
                    If intRowHeight > 0 Then .DisplayLayout.Rows.FilterRow.Height = intRowHeight
                    ' -----------------------------------------------------------------------------------------------------------
                    UGrid.DefaultRowAppearanceGeneral(UltraGrid1, clsGlobal.StA)
                    UGrid.UseFixedHeaders(UltraGrid1)
                    .DisplayLayout.Override.CellMultiLine = DefaultableBoolean.True
                    Return True
                End With
            Else
                ' Without a saved file the grid is set up entirely by UltraGridInit2; none of the
                ' docking, binding or appearance steps above run on this path.
                UltraGridInit2()
                Return False
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

#End Region


End Class
