' Builds the toolbar setup for frmData from three collections: tool definitions keyed by name
' (popup menus list other tool keys), toolbars with a docked position and an ordered list of tool
' keys, and ribbon tab items from UltraTbsMngInitRibbon. All three go to the plugin layer first
' and then to MelneNor.UTbsMng.Init, with a per-user layout file path and a list of tool keys.
' Localization follows, then a restore point is taken. After that come tweaks that look tools up
' by key (dropdown arrow style, an option set), and finally the main toolbar is forced visible
' when no layout file exists.
#Region " Imports "
Option Explicit On

Imports System.IO

Imports MelneNor
Imports GicCommonDef = MelneNor.GicCommonDef
Imports PluginIface

Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.UltraGridExcelExport
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTabbedMdi
Imports Infragistics.Win.UltraWinListView
Imports Infragistics.Win.UltraWinToolbars.MdiControlArea
#End Region ' Imports


Partial Public Class frmData
  Inherits Form
  Implements IFrmData
#Region "Init"
  
  ''' <summary>
  ''' The same dictionary instances d, e and f are passed to clsUTbsMng.PluginInit before
  ''' MelneNor.UTbsMng.Init receives them, so whatever PluginInit leaves in them is what Init works
  ''' with. Keys used inside popup menus and toolbars ("MenuRowColResize" inside
  ''' "MenuPopupProperty", for example) must match keys defined in d, because they are referenced
  ''' only by name.
  ''' </summary>
  Private Sub UltraTbsMngInit()
    ' Every step sits in one Try block, so an exception at any point skips all later steps. If
    ' Init throws, for example, localization, the restore point, the option set and the toolbar
    ' visibility check are never reached.
    Try
      '-Ini ToolBase
      Dim d As New Dictionary(Of String, cUT) From {
  {"ToolCustomize", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus, Shortcut.F4)},
  {"ToolSave", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolDetailView", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolMemoView", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolFiles", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolCamCadLog", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolWebBrowser", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolDnc", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolEdit", New cUT(enumToolType.ToolEdit, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolProgramCall", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolFigInsert", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolFileImport", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolRowAdd", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolRowCopy", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolRowsSelAll", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolRowRefresh", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolRowsRefresh", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus, Shortcut.F5)},
  {"ToolExportFilesToDirNc", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolExportFilesToDir", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolImportFiles", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolExportToZip", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolImportFromZip", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolExportToDb", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolImportFromDb", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolDeleteFromDb", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolRecyclebin", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolImportSelFilesToRow", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolMultiProgramCallFilenamesUpdateRows", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolImportFilesToDirs", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolReport", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolFilterCell", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolFilterCellDlg", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolRowFilter", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolFilterOverColumns", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolFilter", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolPreFilter", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolSortOff", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolRowFilterClear", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolFindReplace", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolClose", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolPropertyColumns", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolPropertyGrid", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolPropertyColumnsDetail", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolPropertyGridDetail", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolResetLayout", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolResetLayoutUg", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolSaveLayoutUg", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolResetLayoutUgDetail", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolSaveLayoutUgDetail", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolfrmDataElcAll", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolfrmDataElcPrt", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolfrmDataElcPrtFam", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolfrmDataElcExp", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolNstAsm", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolNstAsmSel", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolNstOrd", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolNstOrdSel", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolNstPrt", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolNstPrtSel", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolNstRel", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolNstStatus", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolNstOrdUpt", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolNstAsmUpt", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolNstPrgUpt", New cUT(enumToolType.ToolBase, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolRowColResize01", New cUT(enumToolType.ToolEdit, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolRowColResize02", New cUT(enumToolType.ToolEdit, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolRowColResize04", New cUT(enumToolType.ToolEdit, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"ToolRowColResize08", New cUT(enumToolType.ToolEdit, ToolDisplayStyle.ImageOnlyOnMenus)},
  {"MenuRowColResize", New cUT(enumToolType.PopupMenuTool, ToolDisplayStyle.ImageOnlyOnMenus, ID:=New List(Of cUTP) From {
    New cUTP("ToolRowColResize01"),
    New cUTP("ToolRowColResize02"),
    New cUTP("ToolRowColResize04"),
    New cUTP("ToolRowColResize08")})},
  {"MenuPopupRows", New cUT(enumToolType.PopupMenuTool, ToolDisplayStyle.ImageOnlyOnMenus, ID:=New List(Of cUTP) From {
    New cUTP("ToolSave"),
    New cUTP("ToolEdit"),
    New cUTP("ToolRowAdd", DefaultableBoolean.True),
    New cUTP("ToolRowCopy"),
    New cUTP("ToolImportSelFilesToRow"),
    New cUTP("ToolProgramCall", DefaultableBoolean.True),
    New cUTP("ToolRowRefresh", DefaultableBoolean.True)})},
  {"MenuPopupColumn", New cUT(enumToolType.PopupMenuTool, ToolDisplayStyle.ImageOnlyOnMenus, ID:=New List(Of cUTP) From {
    New cUTP("ToolPreFilter"),
    New cUTP("ToolFilterOverColumns"),
    New cUTP("ToolSortOff", DefaultableBoolean.True),
    New cUTP("ToolRowFilterClear")})},
  {"MenuPopupProperty", New cUT(enumToolType.PopupMenuTool, ToolDisplayStyle.ImageOnlyOnMenus, ID:=New List(Of cUTP) From {
    New cUTP("ToolPreFilter"),
    New cUTP("ToolFilterOverColumns"),
    New cUTP("ToolSortOff", DefaultableBoolean.True),
    New cUTP("ToolRowFilterClear"),
    New cUTP("ToolPropertyColumns", DefaultableBoolean.True),
    New cUTP("ToolPropertyGrid"),
    New cUTP("ToolResetLayoutUg", DefaultableBoolean.True),
    New cUTP("ToolSaveLayoutUg"),
    New cUTP("ToolResetLayout", DefaultableBoolean.True),
    New cUTP("MenuRowColResize", DefaultableBoolean.True)})},
  {"MenuPopupPropertyDetail", New cUT(enumToolType.PopupMenuTool, ToolDisplayStyle.ImageOnlyOnMenus, ID:=New List(Of cUTP) From {
    New cUTP("ToolPropertyColumnsDetail"),
    New cUTP("ToolPropertyGridDetail"),
    New cUTP("ToolResetLayoutUgDetail", DefaultableBoolean.True),
    New cUTP("ToolSaveLayoutUgDetail")})}
}

      ' Toolbar definitions keyed by toolbar name. Four toolbars dock on the left and only "TbBar"
      ' docks at the top. "TbPlugIns" starts with an empty tool list. Each entry refers to a tool
      ' key from d, and some entries pass DefaultableBoolean.True as a second argument.
      ' "ToolImportSelFilesToRow", "ToolProgramCall", "ToolRowAdd", "ToolRowCopy" and "ToolSave"
      ' appear both here and in "MenuPopupRows", so the same tool key is placed in more than one
      ' container.
      Dim e As New Dictionary(Of String, cUB) From {
  {"TbBarNst", New cUB(DockedPosition.Left, ID:=New List(Of cUTP) From {
   New cUTP("ToolNstAsm"),
   New cUTP("ToolNstAsmSel"),
   New cUTP("ToolNstOrd"),
   New cUTP("ToolNstOrdSel"),
   New cUTP("ToolNstPrt"),
   New cUTP("ToolNstPrtSel"),
   New cUTP("ToolNstRel"),
   New cUTP("ToolNstStatus"),
   New cUTP("ToolNstOrdUpt"),
   New cUTP("ToolNstAsmUpt"),
   New cUTP("ToolNstPrgUpt")})},
  {"TbBarElc", New cUB(DockedPosition.Left, ID:=New List(Of cUTP) From {
   New cUTP("ToolfrmDataElcAll"),
   New cUTP("ToolfrmDataElcPrt"),
   New cUTP("ToolfrmDataElcPrtFam"),
   New cUTP("ToolfrmDataElcExp")})},
  {"TbPlugIns", New cUB(DockedPosition.Left, ID:=New List(Of cUTP))},
  {"TbBarDataExchange", New cUB(DockedPosition.Left, ID:=New List(Of cUTP) From {
   New cUTP("ToolExportFilesToDirNc"),
   New cUTP("ToolExportFilesToDir"),
   New cUTP("ToolExportToZip"),
   New cUTP("ToolImportFromZip"),
   New cUTP("ToolExportToDb"),
   New cUTP("ToolImportFromDb"),
   New cUTP("ToolDeleteFromDb"),
   New cUTP("ToolRecyclebin"),
   New cUTP("ToolImportFiles"),
   New cUTP("ToolImportSelFilesToRow"),
   New cUTP("ToolMultiProgramCallFilenamesUpdateRows", DefaultableBoolean.True),
   New cUTP("ToolImportFilesToDirs", DefaultableBoolean.True)})},
  {"TbBar", New cUB(DockedPosition.Top, ID:=New List(Of cUTP) From {
   New cUTP("ToolSave", DefaultableBoolean.True),
   New cUTP("ToolDetailView", DefaultableBoolean.True),
   New cUTP("ToolMemoView"),
   New cUTP("ToolFiles"),
   New cUTP("ToolCamCadLog"),
   New cUTP("ToolWebBrowser"),
   New cUTP("ToolDnc"),
   New cUTP("ToolProgramCall", DefaultableBoolean.True),
   New cUTP("ToolFigInsert"),
   New cUTP("ToolFileImport"),
   New cUTP("ToolRowsSelAll", DefaultableBoolean.True),
   New cUTP("ToolReport", DefaultableBoolean.True),
   New cUTP("ToolRowAdd", DefaultableBoolean.True),
   New cUTP("ToolRowCopy"),
   New cUTP("ToolRowsRefresh", DefaultableBoolean.True),
   New cUTP("ToolFilterCell", DefaultableBoolean.True),
   New cUTP("ToolFilterCellDlg"),
   New cUTP("ToolRowFilterClear"),
   New cUTP("ToolRowFilter", DefaultableBoolean.True),
   New cUTP("ToolFilterOverColumns", DefaultableBoolean.True),
   New cUTP("ToolFilter", DefaultableBoolean.True),
   New cUTP("ToolFindReplace"),
   New cUTP("ToolCustomize"),
   New cUTP("ToolClose", DefaultableBoolean.True)})}
}

      '-Ini RibbonTabItem
      Dim f As Dictionary(Of String, cURT) = UltraTbsMngInitRibbon()

      '-PluginInit
      clsUTbsMng.PluginInit(d, e, f, _pluginCtlServices, _pluginDllServices, _pluginExeServices, 1, Nothing, Nothing, Nothing)

      '-UTbsMngInit
      Dim idsDoNotShowTools As New List(Of String) From {
  "ToolProgramCall",
  "ToolRowAdd",
  "ToolRowCopy",
  "ToolReport",
  "ToolRowsRefresh"
}
      ' Per-user layout file path built from the form's runtime Name and the field name
      ' "UltraToolbarsManager1" that NameOf produces. A form named "frmData" gives
      ' "frmData_UltraToolbarsManager1.xml" inside the directory returned by ComDocsAppUserDir.
      ' The same path is checked again at the end of the method to decide whether "TbBar" is
      ' forced visible.
      Dim f1 As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), $"{Me.Name}_{NameOf(UltraToolbarsManager1)}.xml")
      ' Init receives the manager, the tool, toolbar and ribbon dictionaries, the layout file path
      ' and the five keys in idsDoNotShowTools (ProgramCall, RowAdd, RowCopy, Report,
      ' RowsRefresh). It must run before Localize and before the Tools.Item lookup of
      ' "MenuRowColResize" below, because that indexer expects the tool to be present in the
      ' manager by then.
      MelneNor.UTbsMng.Init(UltraToolbarsManager1, d, e, f, f1, idsDoNotShowTools)
      '-UTbsMngLocalize
      MelneNor.UTbsMng.Localize(UltraToolbarsManager1, clsGlobal.Rm, "Camman")

      '-PluginLocalize
      clsUTbsMng.PluginLocalize(UltraToolbarsManager1, _pluginCtlServices, _pluginDllServices, _pluginExeServices)

      ' The restore point captures the manager's state after both the application's and the
      ' plugins' localization have run, so the snapshot holds the localized captions. The dropdown
      ' style and option set changes below come after it and are not part of it.
      UltraToolbarsManager1.CreateRestorePoint()

      '-Ini UTbsMngEvent
      _UTbsMngEvent = New UTbsMngEvent(UltraToolbarsManager1)

      '-Ini PopupMenuTool
      CType(UltraToolbarsManager1.Tools.Item("MenuRowColResize"), PopupMenuTool).DropDownArrowStyle = DropDownArrowStyle.ComboBox

      '-Ini Optionset
      If Not UltraToolbarsManager1.OptionSets.Exists("RowColResizeSet") Then
        ' The Exists guard keeps a second option set with the same key from being added when
        ' "RowColResizeSet" is already present in the manager. Add returns the index of the new
        ' set, which the next line uses to reach it.
        Dim oksRowColResize As Integer = UltraToolbarsManager1.OptionSets.Add(True, "RowColResizeSet")
        ' Only "ToolRowColResize04" and "ToolRowColResize08" join the option set.
        ' "ToolRowColResize01" and "ToolRowColResize02" stay outside it, even though all four
        ' appear together in "MenuRowColResize".
        UltraToolbarsManager1.OptionSets.Item(oksRowColResize).Tools.AddToolRange(New String() {"ToolRowColResize04",
        "ToolRowColResize08"
})
      End If

      '-Show Toolbars
      If Not File.Exists(f1) Then
        ' This branch runs only when no layout file exists at f1. When the file does exist, the
        ' toolbar visibility that results from Init is left as it is. The Exists check avoids an
        ' exception from the Toolbars indexer if "TbBar" was not created.
        If UltraToolbarsManager1.Toolbars.Exists("TbBar") Then
          ' The visibility is compared before it is set, so the property is assigned only when
          ' "TbBar" is actually hidden.
          If Not UltraToolbarsManager1.Toolbars("TbBar").Visible Then
            ' "TbBar" is the only toolbar forced visible here. The four left-docked toolbars keep
            ' whatever visibility they already have.
            UltraToolbarsManager1.Toolbars("TbBar").Visible = True
          End If
        End If
      End If
    Catch ex As Exception
      ' ex.ToString shows the exception type, message and stack trace in a critical message box.
      ' The exception is not rethrown, so the method returns normally and form loading continues
      ' with the toolbars only partly set up.
      MsgBox(ex.ToString, vbCritical)
    End Try
  End Sub  'UltraTbsMngInit
#End Region ' Init
End Class  'frmData
