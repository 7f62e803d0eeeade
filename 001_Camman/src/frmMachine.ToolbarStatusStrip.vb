' Builds the form's toolbar and ribbon configuration and its status strip, and refreshes the
' status texts from the grid's active row. UltraTbsMngInit describes every tool, the bottom bar
' and a drop-down list as keyed dictionaries. It takes the ribbon tabs from UltraTbsMngInitRibbon
' and hands everything to MelneNor.UTbsMng.Init, then adjusts tools that must already exist.
' StatusStripInit creates four named labels that StatusStripText later looks up by name, so the
' init method has to run before any text update. Each method catches its own exceptions and shows
' them in a critical message box.
Imports System.Resources
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports MelneNor
Imports EvteVik
Imports MelneNorResources
Imports QuadaVo
Imports PrilaTix

Partial Public Class frmMachine
  Inherits Form


#Region "UltraToolbarsManager"

  ''' <summary>
  ''' The tool keys are the shared vocabulary of this method: bars, popup menus, ribbon groups, the
  ''' drop-down list and the OptionSets code all refer to tools only by these strings. Renaming a
  ''' key here means renaming it in every list below and in UltraTbsMngInitRibbon. If any step
  ''' throws, the message box appears and the later steps are skipped, leaving the manager partly
  ''' set up.
  ''' </summary>
  Private Sub UltraTbsMngInit()
    Try
      '-------------------------
      ' Tools: Init
      Dim tools As New Dictionary(Of String, cUT)

      ' Only ToolCustomize gets a keyboard shortcut (F4); every other tool passes Nothing there,
      ' and the fourth argument is False for every tool in this method.
      tools.Add("ToolCustomize", New cUT(enumToolType.UtButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.F4, False, Nothing))

      ' ToolTableView and the four ToolRowColResize tools are the only state buttons, so they hold
      ' a pressed or released state instead of acting as plain buttons.
      tools.Add("ToolTableView", New cUT(enumToolType.UtStateButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Nothing, False, Nothing))

      tools.Add("ToolOpen", New cUT(enumToolType.UtButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Nothing, False, Nothing))
      tools.Add("ToolSave", New cUT(enumToolType.UtButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Nothing, False, Nothing))
      tools.Add("ToolRefresh", New cUT(enumToolType.UtButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Nothing, False, Nothing))

      tools.Add("ToolRowCopy", New cUT(enumToolType.UtButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Nothing, False, Nothing))
      tools.Add("ToolRowsCopy", New cUT(enumToolType.UtButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Nothing, False, Nothing))

      tools.Add("ToolImportReg", New cUT(enumToolType.UtButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Nothing, False, Nothing))
      tools.Add("ToolImport", New cUT(enumToolType.UtButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Nothing, False, Nothing))
      tools.Add("ToolExport", New cUT(enumToolType.UtButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Nothing, False, Nothing))
      tools.Add("ToolDataCheck", New cUT(enumToolType.UtButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Nothing, False, Nothing))

      tools.Add("ToolFilterOff", New cUT(enumToolType.UtButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Nothing, False, Nothing))
      tools.Add("ToolSortOff", New cUT(enumToolType.UtButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Nothing, False, Nothing))
      tools.Add("ToolFindReplace", New cUT(enumToolType.UtButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Nothing, False, Nothing))

      tools.Add("ToolClose", New cUT(enumToolType.UtButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Nothing, False, Nothing))

      tools.Add("ToolPropertyColumns", New cUT(enumToolType.UtButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Nothing, False, Nothing))
      tools.Add("ToolPropertyGrid", New cUT(enumToolType.UtButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Nothing, False, Nothing))

      tools.Add("ToolPluginProps", New cUT(enumToolType.UtButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Nothing, False, Nothing))

      ' These four state buttons are not placed on TbBar or in any ribbon group; they are
      ' reachable only through MenuRowColResize and the menus that nest it.
      tools.Add("ToolRowColResize01", New cUT(enumToolType.UtStateButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Nothing, False, Nothing))
      tools.Add("ToolRowColResize02", New cUT(enumToolType.UtStateButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Nothing, False, Nothing))
      tools.Add("ToolRowColResize04", New cUT(enumToolType.UtStateButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Nothing, False, Nothing))
      tools.Add("ToolRowColResize08", New cUT(enumToolType.UtStateButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Nothing, False, Nothing))

      ' A popup menu carries a list of cUTP entries whose first value is a key from this same
      ' dictionary, so the four resize buttons listed here must be added above under exactly these
      ' names.
      tools.Add("MenuRowColResize", New cUT(enumToolType.UtPopupMenuTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Nothing, False,
                                            New List(Of cUTP)({
                                                         New cUTP("ToolRowColResize01", Infragistics.Win.DefaultableBoolean.False),
                                                         New cUTP("ToolRowColResize02", Infragistics.Win.DefaultableBoolean.False),
                                                         New cUTP("ToolRowColResize04", Infragistics.Win.DefaultableBoolean.False),
                                                         New cUTP("ToolRowColResize08", Infragistics.Win.DefaultableBoolean.False)})))
      tools.Add("MenuPopupColumn", New cUT(enumToolType.UtPopupMenuTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Nothing, False,
                                           New List(Of cUTP)({
                                                        New cUTP("ToolSortOff", Infragistics.Win.DefaultableBoolean.Default)})))
      ' MenuPopupProperty nests MenuRowColResize, so the resize menu shows up as a submenu here as
      ' well as in the Layout ribbon group. ToolSortOff also appears in MenuPopupColumn, so one
      ' tool can sit in several menus.
      tools.Add("MenuPopupProperty", New cUT(enumToolType.UtPopupMenuTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Nothing, False,
                                             New List(Of cUTP)({
                                                          New cUTP("ToolSortOff", Infragistics.Win.DefaultableBoolean.Default),
                                                          New cUTP("ToolPropertyColumns", Infragistics.Win.DefaultableBoolean.True),
                                                          New cUTP("ToolPropertyGrid", Infragistics.Win.DefaultableBoolean.Default),
                                                          New cUTP("MenuRowColResize", Infragistics.Win.DefaultableBoolean.True)})))
      tools.Add("MenuPopupRows", New cUT(enumToolType.UtPopupMenuTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Nothing, False,
                                         New List(Of cUTP)({
                                                      New cUTP("ToolPluginProps", Infragistics.Win.DefaultableBoolean.True)})))
      '-------------------------
      ' Bars: Init
      Dim bars As New Dictionary(Of String, cUB)

      ' The bottom-docked bar lists fifteen tools by key. ToolSortOff, ToolPropertyColumns,
      ' ToolPropertyGrid and the resize tools are left off it and appear only in menus or ribbon
      ' groups. The second cUTP value is True for most entries and Default for ToolSave and
      ' ToolExport.
      bars.Add("TbBar", New cUB(DockedPosition.Bottom, -1, -1, False, False,
                                        New List(Of cUTP)({
                                             New cUTP("ToolTableView", Infragistics.Win.DefaultableBoolean.True),
                                             New cUTP("ToolOpen", Infragistics.Win.DefaultableBoolean.True),
                                             New cUTP("ToolSave", Infragistics.Win.DefaultableBoolean.Default),
                                             New cUTP("ToolRefresh", Infragistics.Win.DefaultableBoolean.True),
                                             New cUTP("ToolPluginProps", Infragistics.Win.DefaultableBoolean.True),
                                             New cUTP("ToolRowCopy", Infragistics.Win.DefaultableBoolean.True),
                                             New cUTP("ToolRowsCopy", Infragistics.Win.DefaultableBoolean.True),
                                             New cUTP("ToolImportReg", Infragistics.Win.DefaultableBoolean.True),
                                             New cUTP("ToolImport", Infragistics.Win.DefaultableBoolean.True),
                                             New cUTP("ToolExport", Infragistics.Win.DefaultableBoolean.Default),
                                             New cUTP("ToolDataCheck", Infragistics.Win.DefaultableBoolean.True),
                                             New cUTP("ToolFilterOff", Infragistics.Win.DefaultableBoolean.True),
                                             New cUTP("ToolFindReplace", Infragistics.Win.DefaultableBoolean.True),
                                             New cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.True),
                                             New cUTP("ToolClose", Infragistics.Win.DefaultableBoolean.True)})))
      '-------------------------
      ' RibbonTabs: Init
      Dim ribbonTabs As Dictionary(Of String, cURT) = UltraTbsMngInitRibbon()
      '-------------------------
      ' DropDownTools: Init
      Dim dropDownTools As New List(Of String)(New String() {
                                               "ToolPluginProps",
                                               "ToolDataCheck",
                                               "ToolSave"})

      'StartupDirectory
      Dim filePathStartUp As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir,
                                                                    String.Format("{0}_{1}.xml", Name, "UltraToolbarsManager1"))

      ' The path combines ComDocsAppUserDir with the form's Name and the manager's name, so for a
      ' form named frmMachine it ends in frmMachine_UltraToolbarsManager1.xml and each form gets
      ' its own file. Init receives the tools, bars, ribbon tabs, this path and the drop-down keys
      ' ToolPluginProps, ToolDataCheck and ToolSave.
      MelneNor.UTbsMng.Init(UltraToolbarsManager1, tools, bars, ribbonTabs, filePathStartUp, dropDownTools)
      ' The PopupMenuTool cast and the OptionSets code below look tools up by key and depend on
      ' those tools existing, so they stay after the Init call.
      MelneNor.UTbsMng.Localize(UltraToolbarsManager1, Rm, "Camman")

      'Menu-Pfeil rechts auf Button
      CType(UltraToolbarsManager1.Tools.Item("MenuRowColResize"), PopupMenuTool).DropDownArrowStyle = DropDownArrowStyle.Segmented
      'RowColResizeSet
      If Not UltraToolbarsManager1.OptionSets.Exists("RowColResizeSet") Then
        ' The Exists check keeps a repeated run, or a manager that already holds this key, from
        ' adding RowColResizeSet twice. Passing True lets every button in the set be up at once,
        ' while pressing one releases the other.
        Dim index As Integer = UltraToolbarsManager1.OptionSets.Add(True, "RowColResizeSet")
        ' Only ToolRowColResize04 and 08 join the set, so 01 and 02 toggle independently of them
        ' and of each other; the strings must match the tool keys from the dictionary.
        UltraToolbarsManager1.OptionSets(index).Tools.AddToolRange(New String() {"ToolRowColResize04",
                                                                                 "ToolRowColResize08"})
      End If

    Catch ex As Exception
      ' Shows the whole exception text, stack trace included, and returns without rethrowing.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Builds three ribbon tabs, File, Tool and Layout, each holding a dictionary of group keys
  ''' mapped to cURTG lists of tool keys. Every group and tab passes False as its first argument,
  ''' and every cUTP passes DefaultableBoolean.False. Group keys follow the pattern
  ''' RibbonTab&lt;Tab&gt;_&lt;Group&gt;, and the same tool can sit both here and on TbBar, e.g.
  ''' ToolOpen.
  ''' </summary>
  Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, MelneNor.cURT)
    Dim ribbonTabs As New Dictionary(Of String, MelneNor.cURT)
    '1. File
    Dim ribbonGroupsFile As New Dictionary(Of String, cURTG)
    ribbonGroupsFile.Add("RibbonTabFile_Common", New cURTG(False,
                                                           New List(Of cUTP)({
                                                                        New cUTP("ToolOpen", Infragistics.Win.DefaultableBoolean.False),
                                                                        New cUTP("ToolClose", Infragistics.Win.DefaultableBoolean.False)})))
    ribbonGroupsFile.Add("RibbonTabFile_Export", New cURTG(False,
                                                           New List(Of cUTP)({
                                                                        New cUTP("ToolExport", Infragistics.Win.DefaultableBoolean.False)})))
    ribbonGroupsFile.Add("RibbonTabFile_Import", New cURTG(False,
                                                           New List(Of cUTP)({
                                                                        New cUTP("ToolImportReg", Infragistics.Win.DefaultableBoolean.False),
                                                                        New cUTP("ToolImport", Infragistics.Win.DefaultableBoolean.False)})))
    ribbonTabs.Add("RibbonTabFile", New cURT(False, ribbonGroupsFile))
    '2. Tool
    Dim ribbonGroupsTool As New Dictionary(Of String, cURTG)
    ' The Edit group collects six tools, including ToolSave and ToolRefresh, in an order different
    ' from TbBar.
    ribbonGroupsTool.Add("RibbonTabTool_Edit", New cURTG(False,
                                                         New List(Of cUTP)({
                                                                      New cUTP("ToolRowCopy", Infragistics.Win.DefaultableBoolean.False),
                                                                      New cUTP("ToolSave", Infragistics.Win.DefaultableBoolean.False),
                                                                      New cUTP("ToolRefresh", Infragistics.Win.DefaultableBoolean.False),
                                                                      New cUTP("ToolRowsCopy", Infragistics.Win.DefaultableBoolean.False),
                                                                      New cUTP("ToolDataCheck", Infragistics.Win.DefaultableBoolean.False),
                                                                      New cUTP("ToolPluginProps", Infragistics.Win.DefaultableBoolean.False)})))
    ribbonGroupsTool.Add("RibbonTabTool_Filter", New cURTG(False,
                                                           New List(Of cUTP)({
                                                                        New cUTP("ToolSortOff", Infragistics.Win.DefaultableBoolean.False),
                                                                        New cUTP("ToolFilterOff", Infragistics.Win.DefaultableBoolean.False)})))
    ribbonGroupsTool.Add("RibbonTabTool_Find", New cURTG(False,
                                                         New List(Of cUTP)({
                                                                      New cUTP("ToolFindReplace", Infragistics.Win.DefaultableBoolean.False)})))
    ribbonTabs.Add("RibbonTabTool", New cURT(False, ribbonGroupsTool))
    '3.Layout
    Dim ribbonGroupsLayout As New Dictionary(Of String, cURTG)
    ribbonGroupsLayout.Add("RibbonTabLayout_Common", New cURTG(False,
                                                               New List(Of cUTP)({
                                                                            New cUTP("ToolPropertyColumns", Infragistics.Win.DefaultableBoolean.False),
                                                                            New cUTP("ToolPropertyGrid", Infragistics.Win.DefaultableBoolean.False)})))
    ' MenuRowColResize is placed in a ribbon group as a whole menu, next to the ToolTableView
    ' state button.
    ribbonGroupsLayout.Add("RibbonTabLayout_Table", New cURTG(False,
                                                              New List(Of cUTP)({
                                                                           New cUTP("MenuRowColResize", Infragistics.Win.DefaultableBoolean.False),
                                                                           New cUTP("ToolTableView", Infragistics.Win.DefaultableBoolean.False)})))
    ribbonGroupsLayout.Add("RibbonTabLayout_Menu", New cURTG(False,
                                                             New List(Of cUTP)({
                                                                          New cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.False)})))
    ribbonTabs.Add("RibbonTabLayout", New cURT(False, ribbonGroupsLayout))

    ' The caller passes this dictionary straight into UTbsMng.Init without further changes.
    Return ribbonTabs
  End Function

#End Region


#Region "StatusStrip"
  ''' <summary>
  ''' Creates four labels named Status, Select, Filter and Sort in that order. StatusStripText finds
  ''' them only by these names, so renaming one here means changing it there too. Each call appends
  ''' another four labels to StatusStrip1.
  ''' </summary>
  Private Sub StatusStripInit()
    Try
      Dim StatusItem As ToolStripStatusLabel = Nothing

      StatusItem = New ToolStripStatusLabel()
      StatusItem.Name = "Status"
      ' Spring makes this label take up the strip's leftover width, which pushes the other three
      ' labels to the right edge.
      StatusItem.Spring = True
      StatusItem.TextAlign = ContentAlignment.MiddleLeft
      StatusItem.Text = ""
      StatusStrip1.Items.Add(StatusItem)

      StatusItem = New ToolStripStatusLabel()
      StatusItem.Name = "Select"
      StatusItem.TextAlign = ContentAlignment.MiddleLeft
      StatusItem.Text = ""
      ' A left border on Select, Filter and Sort draws a divider between neighbouring labels;
      ' Status has none because it comes first.
      StatusItem.BorderSides = ToolStripStatusLabelBorderSides.Left
      StatusStrip1.Items.Add(StatusItem)

      StatusItem = New ToolStripStatusLabel()
      StatusItem.Name = "Filter"
      StatusItem.TextAlign = ContentAlignment.MiddleLeft
      StatusItem.Text = ""
      StatusItem.BorderSides = ToolStripStatusLabelBorderSides.Left
      StatusStrip1.Items.Add(StatusItem)

      StatusItem = New ToolStripStatusLabel()
      StatusItem.Name = "Sort"
      StatusItem.TextAlign = ContentAlignment.MiddleLeft
      StatusItem.Text = ""
      StatusItem.BorderSides = ToolStripStatusLabelBorderSides.Left
      StatusStrip1.Items.Add(StatusItem)

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Fills the four labels from the grid's active row. A row in band 0 is counted against the
  ''' grid's root rows. A row in a child band is counted against the rows its parent holds in that
  ''' band, so "Datensatz: 3 von 7" means the third of seven filtered-in siblings. With no active
  ''' row the text falls back to the root rows and band 0, and the selection count always comes from
  ''' UltraGrid1.Selected.Rows.
  ''' </summary>
  Private Sub StatusStripText()
    Try
      Dim Row As UltraGridRow = Nothing
      Dim Band As UltraGridBand = Nothing
      Dim index As Integer = 0
      Dim row0 As UltraGridRow = Nothing

      Row = UltraGrid1.ActiveRow
      If Row Is Nothing = False Then
        Band = Row.Band
        If UltraGrid1.ActiveRow.Band.Index = 0 Then
          ' VisibleIndex is zero-based, so adding 1 gives the number shown: a row at VisibleIndex
          ' 0 appears as record 1.
          index = Row.VisibleIndex + 1
          With StatusStrip1
            .Items("Status").Text = Rm.GetString("Status_Status", "Datensatz: {0} von {1}", index, UltraGrid1.Rows.FilteredInRowCount)
            .Items("Select").Text = Rm.GetString("Status_Select", "Markiert: {0}", UltraGrid1.Selected.Rows.Count)
            ' The filter label shows a Boolean, not a count. With 50 rows of which 42 pass the
            ' filter, 50 - 42 = 8 differs from 0 and the text reads True; with no row filtered out
            ' it reads False.
            .Items("Filter").Text = Rm.GetString("Status_Filter", "Gefilter: {0}", (UltraGrid1.Rows.Count - UltraGrid1.Rows.FilteredInRowCount) <> 0)
            ' Only the sorted columns of the active row's band are counted, not those of other
            ' bands.
            .Items("Sort").Text = Rm.GetString("Status_Sort", "Sortiert: {0}", Band.SortedColumns.Count)
          End With
        Else
          index = Row.VisibleIndex + 1
          ' ParentRow is the row that owns this child row. ChildBands.Item(Band) picks that
          ' parent's rows in the active row's band, so the total and the filter flag cover only
          ' siblings under the same parent, not every row of the band in the grid.
          row0 = Row.ParentRow
          With StatusStrip1
            .Items("Status").Text = Rm.GetString("Status_Status", "Datensatz: {0} von {1}", index, row0.ChildBands.Item(Band).Rows.FilteredInRowCount)
            .Items("Select").Text = Rm.GetString("Status_Select", "Markiert: {0}", UltraGrid1.Selected.Rows.Count)
            .Items("Filter").Text = Rm.GetString("Status_Filter", "Gefilter: {0}", (row0.ChildBands.Item(Band).Rows.Count - row0.ChildBands.Item(Band).Rows.FilteredInRowCount) <> 0)
            .Items("Sort").Text = Rm.GetString("Status_Sort", "Sortiert: {0}", Band.SortedColumns.Count)
          End With
        End If
      Else
        ' This branch runs when no row is active, so index keeps its initial 0 and the text reads,
        ' for example, record 0 of 42.
        If UltraGrid1.ActiveRow Is Nothing = False Then
          index = UltraGrid1.ActiveRow.VisibleIndex + 1
        End If
        With StatusStrip1
          .Items("Status").Text = Rm.GetString("Status_Status", "Datensatz: {0} von {1}", index, UltraGrid1.Rows.FilteredInRowCount)
          .Items("Select").Text = Rm.GetString("Status_Select", "Markiert: {0}", UltraGrid1.Selected.Rows.Count)
          .Items("Filter").Text = Rm.GetString("Status_Filter", "Gefilter: {0}", (UltraGrid1.Rows.Count - UltraGrid1.Rows.FilteredInRowCount) <> 0)
          ' Without an active row there is no band to ask, so the sort count comes from band 0.
          .Items("Sort").Text = Rm.GetString("Status_Sort", "Sortiert: {0}", UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Count)
        End With
      End If
    Catch ex As Exception
      ' If StatusStripInit has not run, Items(name) returns Nothing and setting its Text throws
      ' into this handler, which reports it like any other error.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region

End Class
