' Shows a user control with two data-bound grids inside a dock manager. One grid lists the current
' NC and opt files of the row active in the parent form's grid. The other lists the DNC calls
' configured for that row's machine. Init creates the shared dataset first, then sets up the dock
' manager, the toolbar manager and both grids; each restores a per-control XML layout from the
' user directory when one exists and otherwise applies defaults, and SaveLayout writes the same
' files back. DataLoad must run after construction to fill the tables. Toolbar and context-menu
' clicks then dispatch to actions that read the active row of both grids, expand placeholders,
' start external programs and, for transfers, stamp the time into the NCDATA table.
Imports System.ComponentModel
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars

Partial Public Class ctlDnc
    Inherits System.Windows.Forms.UserControl
    'TbsMng ggf. mit Add-In Funktionalitaet
    Private _UTbsMngEvent As MelneNor.UTbsMngEvent

    ''' <summary>
    ''' Dataset with the NcFiles and MachineLocalDnc tables; created in Init before either grid
    ''' binds to it, then cleared and refilled by DataLoad and emptied by Clear.
    ''' </summary>
    Private _objDs As clsDsDnc
    ''' <summary>
    ''' Owning form that supplies the active NC data row, the file collection, the CAM data helper,
    ''' the export routine and the database connection; it stays Nothing until the constructor's
    ''' last step.
    ''' </summary>
    Private _pluginParent As frmData = Nothing

    ''' <summary>
    ''' Init runs before the parent reference is stored, so every setup step works without
    ''' _pluginParent; anything that needs the parent waits for DataLoad or a tool click.
    ''' </summary>
    Public Sub New(ByRef frmData1 As frmData)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        Init()
        _pluginParent = frmData1
    End Sub

    ''' <summary>
    ''' Each helper catches its own exceptions, so this handler only sees failures from dataset
    ''' creation, dataset localization or the pane caption lookup; such a failure skips the
    ''' remaining steps that follow it.
    ''' </summary>
    Private Sub Init()
        Try
            _objDs = New clsDsDnc
            _objDs.Localize()
            ' Dock manager must be initialised before gridresize
            UltraDockManagerInit()
            ' The toolbar manager is set up after the dock manager and before the grids, whose
            ' context menu uses the popup defined there.
            UltraTbsMngInit()
            ' Both grids bind to tables of _objDs inside these calls, so the dataset must already
            ' exist when they run.
            UltraGridInit1()
            UltraGridInit2()
            '
            '  localize
            UltraDockManager1.PaneFromControl(Me.UltraGrid2).Text = clsGlobal.Rm.GetString(Me.Name & "_UltraGrid2_Text", "DNC-Calls")
            '
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Restores the dock layout from a file named after the control plus "UltraDockManager1"; only
    ''' when that file is missing are the drag-window style and the hidden close button applied.
    ''' BeginUpdate and EndUpdate bracket the work, and EndUpdate sits in Finally so painting
    ''' resumes even when loading throws.
    ''' </summary>
    Private Sub UltraDockManagerInit()
        Dim objSize As Size
        Dim strSettingsFile As String

        Try
            ' Warnung deaktivieren, dient nur "Find & Usage"
            MelneNor.UDockMng.SuspendSTAThreadWarning(UltraDockManager1)

            UltraDockManager1.BeginUpdate()
            ' Example: with the control's Name set to ctlDnc this resolves to
            ' ctlDnc_UltraDockManager1.xml in the user directory, the same name SaveLayout writes.
            strSettingsFile = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraDockManager1"))
            If IO.File.Exists(strSettingsFile) Then
                UltraDockManager1.LoadFromXML(strSettingsFile)
            Else
                With UltraDockManager1
                    .DragWindowStyle = Infragistics.Win.UltraWinDock.DragWindowStyle.LayeredWindowWithIndicators
                    .ShowCloseButton = False
                End With
                ' MDI-Client-Dimension
                If clsGlobal.GetParentForm(Me) Is Nothing Then
                    objSize = Me.ClientSize
                Else
                    objSize = clsGlobal.GetParentForm(Me).ClientSize
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            UltraDockManager1.EndUpdate()
        End Try
    End Sub

    ''' <summary>
    ''' Describes every tool, the side bar and the ribbon as plain dictionaries and hands them to
    ''' MelneNor.UTbsMng.Init with the settings file path. Tool keys defined here must match the
    ''' keys tested in UltraToolbarsManager1_ToolClick, and "MenuPopupRows" must match the popup
    ''' shown by the MouseUp handlers.
    ''' </summary>
    Private Sub UltraTbsMngInit()
        Dim dicTools As Generic.Dictionary(Of String, MelneNor.cUT)
        Dim dicPopups As Generic.Dictionary(Of String, MelneNor.cUB)
        Dim lstBarsMain As Generic.List(Of MelneNor.cUTP)
        Dim dicRibbonTabs As Generic.Dictionary(Of String, MelneNor.cURT)
        Dim lstTbsMngExclude As Generic.List(Of String)
        Dim strSettingsFile As String

        Try
            ' Tools definieren
            dicTools = New Generic.Dictionary(Of String, MelneNor.cUT)
            ' ToolCustomize is the only tool given a shortcut key, F4; the other command tools
            ' differ only in their key.
            dicTools.Add("ToolCustomize", New MelneNor.cUT(MelneNor.enumToolType.ctUTB_Cmd, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.F4, False, Nothing))
            '
            dicTools.Add("ToolDncOut", New MelneNor.cUT(MelneNor.enumToolType.ctUTB_Cmd, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            dicTools.Add("ToolDncIn", New MelneNor.cUT(MelneNor.enumToolType.ctUTB_Cmd, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            dicTools.Add("ToolDncOpt", New MelneNor.cUT(MelneNor.enumToolType.ctUTB_Cmd, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            dicTools.Add("ToolDncOptToNc", New MelneNor.cUT(MelneNor.enumToolType.ctUTB_Cmd, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            dicTools.Add("ToolDncNc", New MelneNor.cUT(MelneNor.enumToolType.ctUTB_Cmd, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            dicTools.Add("ToolDncExport", New MelneNor.cUT(MelneNor.enumToolType.ctUTB_Cmd, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            dicTools.Add("ToolDncOut2", New MelneNor.cUT(MelneNor.enumToolType.ctUTB_Cmd, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            dicTools.Add("ToolDncCompare", New MelneNor.cUT(MelneNor.enumToolType.ctUTB_Cmd, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            ' MenuPopupRows is the context menu for right-clicks on a row selector and lists all
            ' nine command tools; the cUTP flag is True for ToolDncOut, ToolDncOpt, ToolDncExport,
            ' ToolDncOut2, ToolDncCompare and ToolCustomize, and Default for the other three.
            dicTools.Add("MenuPopupRows", New MelneNor.cUT(MelneNor.enumToolType.ctUTB_Menu, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, New Generic.List(Of MelneNor.cUTP)(New MelneNor.cUTP() {New MelneNor.cUTP("ToolDncOut", DefaultableBoolean.True), New MelneNor.cUTP("ToolDncIn", DefaultableBoolean.Default), New MelneNor.cUTP("ToolDncOpt", DefaultableBoolean.True), New MelneNor.cUTP("ToolDncOptToNc", DefaultableBoolean.Default), New MelneNor.cUTP("ToolDncNc", DefaultableBoolean.Default), New MelneNor.cUTP("ToolDncExport", DefaultableBoolean.True), New MelneNor.cUTP("ToolDncOut2", DefaultableBoolean.True), New MelneNor.cUTP("ToolDncCompare", DefaultableBoolean.True), New MelneNor.cUTP("ToolCustomize", DefaultableBoolean.True)})))
            ' Popups definieren
            dicPopups = New Generic.Dictionary(Of String, MelneNor.cUB)
            lstBarsMain = New Generic.List(Of MelneNor.cUTP)
            ' Only keys starting with "Tool" go on the side bar, which leaves out the
            ' MenuPopupRows menu; with the entries above that gives nine tools, each passed with
            ' DefaultableBoolean.False.
            For Each objDicEntry As Generic.KeyValuePair(Of String, MelneNor.cUT) In dicTools
                If objDicEntry.Key.StartsWith("Tool") Then
                    lstBarsMain.Add(New MelneNor.cUTP(objDicEntry.Key, DefaultableBoolean.False))
                End If
            Next
            ' A single bar named TbBar is docked on the right and carries the tools collected
            ' above.
            dicPopups.Add("TbBar", New MelneNor.cUB(DockedPosition.Right, 0, 0, False, False, lstBarsMain))
            ' Ribbon-Tabs
            dicRibbonTabs = UltraTbsMngInitRibbon()
            ' No tool is excluded; the list is passed empty.
            lstTbsMngExclude = New Generic.List(Of String)(New String() {})
            ' Same naming scheme as the dock layout file, so SaveLayout and this init refer to one
            ' file, for example ctlDnc_UltraToolbarsManager1.xml.
            strSettingsFile = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraToolbarsManager1"))
            MelneNor.UTbsMng.Init(UltraToolbarsManager1, dicTools, dicPopups, dicRibbonTabs, strSettingsFile, lstTbsMngExclude)
            ' Lokalisieren
            MelneNor.UTbsMng.Localize(UltraToolbarsManager1, clsGlobal.Rm, "Camman")
            ' damit bereits vor Load-Event gefüllt
            UltraToolbarsManager1.ToolbarSettings.AllowCustomize = DefaultableBoolean.True
            ' The restore point is taken after the tools are built, localized and customizing is
            ' enabled, and before the event helper is attached.
            UltraToolbarsManager1.CreateRestorePoint()
            ' Ereignissteuerung
            _UTbsMngEvent = New MelneNor.UTbsMngEvent(UltraToolbarsManager1)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Builds two ribbon tabs, each with a single group. RibbonTabFile holds the eight DNC command
    ''' tools, and RibbonTabLayout holds only ToolCustomize. Every tab, group and tool reference is
    ''' created with False, and the tool keys refer to entries defined in dicTools of
    ''' UltraTbsMngInit.
    ''' </summary>
    Private Function UltraTbsMngInitRibbon() As Generic.Dictionary(Of String, MelneNor.cURT)
        Dim dicRibbonTabs As Generic.Dictionary(Of String, MelneNor.cURT)
        Dim dicRibbonTabFile As Generic.Dictionary(Of String, MelneNor.cURTG)
        Dim dicRibbonTabLayout As Generic.Dictionary(Of String, MelneNor.cURTG)

        dicRibbonTabs = New Generic.Dictionary(Of String, MelneNor.cURT)
        '
        dicRibbonTabFile = New Generic.Dictionary(Of String, MelneNor.cURTG)
        ' Same tools in the same order as the context menu, minus ToolCustomize, which sits on the
        ' layout tab instead.
        dicRibbonTabFile.Add("RibbonTabFile_Export", New MelneNor.cURTG(False, New Generic.List(Of MelneNor.cUTP)(New MelneNor.cUTP() {New MelneNor.cUTP("ToolDncOut", DefaultableBoolean.False), New MelneNor.cUTP("ToolDncIn", DefaultableBoolean.False), New MelneNor.cUTP("ToolDncOpt", DefaultableBoolean.False), New MelneNor.cUTP("ToolDncOptToNc", DefaultableBoolean.False), New MelneNor.cUTP("ToolDncNc", DefaultableBoolean.False), New MelneNor.cUTP("ToolDncExport", DefaultableBoolean.False), New MelneNor.cUTP("ToolDncOut2", DefaultableBoolean.False), New MelneNor.cUTP("ToolDncCompare", DefaultableBoolean.False)})))
        dicRibbonTabs.Add("RibbonTabFile", New MelneNor.cURT(False, dicRibbonTabFile))
        '
        dicRibbonTabLayout = New Generic.Dictionary(Of String, MelneNor.cURTG)
        dicRibbonTabLayout.Add("RibbonTabLayout_Menu", New MelneNor.cURTG(False, New Generic.List(Of MelneNor.cUTP)(New MelneNor.cUTP() {New MelneNor.cUTP("ToolCustomize", DefaultableBoolean.False)})))
        dicRibbonTabs.Add("RibbonTabLayout", New MelneNor.cURT(False, dicRibbonTabLayout))
        '
        Return dicRibbonTabs
    End Function

    ''' <summary>
    ''' Sets up the file grid bound to the NcFiles table. With a saved layout file, the grid is
    ''' bound first and the XML layout is loaded over it. Without one, defaults make the grid
    ''' single-band and read-only, sorting on several columns by header click, and binding comes
    ''' last after all Override settings.
    ''' </summary>
    Private Sub UltraGridInit1()
        Dim strSettingsFile As String
        Dim intRowHeight As Integer

        Try
            ' The file name uses the grid's own Name, so renaming UltraGrid1 orphans the
            ' previously saved layout file.
            strSettingsFile = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, UltraGrid1.Name))
            If IO.File.Exists(strSettingsFile) Then
                With UltraGrid1
                    .Dock = DockStyle.Fill
                    .Text = ""
                    .SetDataBinding(_objDs, "NcFiles")
                    .DisplayLayout.LoadFromXml(strSettingsFile)
                    '
                    ' Rowheight not saved in XML
                    intRowHeight = CInt(clsGlobal.StU(Me.Name & ".UltraGrid1.RowHeight", 0))
                    ' The stored height defaults to 0 when nothing was saved, and 0 keeps whatever
                    ' filter-row height the loaded layout produced; for example, a stored 22 sets
                    ' the filter row to 22.
                    If intRowHeight > 0 Then
                        .DisplayLayout.Rows.FilterRow.Height = intRowHeight
                    End If
                    ' These two settings are applied again after loading, so they hold whatever
                    ' the saved XML contains.
                    .UpdateMode = UpdateMode.OnCellChange
                    .RowUpdateCancelAction = RowUpdateCancelAction.RetainDataAndActivation
                End With
            Else
                With UltraGrid1
                    .Dock = DockStyle.Fill
                    .Text = ""
                    '
                    .DisplayLayout.ViewStyle = ViewStyle.SingleBand
                    .DisplayLayout.ViewStyleBand = ViewStyleBand.Vertical
                    '
                    .DisplayLayout.Override.AllowAddNew = AllowAddNew.No
                    .DisplayLayout.Override.AllowDelete = DefaultableBoolean.False
                    ' Cells are read-only for the user, and rows are written only by DataLoad;
                    ' copy, paste and undo are still enabled as multi-cell operations.
                    .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.False
                    .DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.Copy Or AllowMultiCellOperation.Paste Or AllowMultiCellOperation.Undo
                    .DisplayLayout.Override.RowSelectors = DefaultableBoolean.True
                    .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.SeparateElement
                    .DisplayLayout.Override.SelectTypeCol = SelectType.SingleAutoDrag
                    .DisplayLayout.Override.AllowColMoving = AllowColMoving.WithinGroup
                    .DisplayLayout.Override.AllowColSizing = AllowColSizing.Free
                    .DisplayLayout.Override.AllowColSwapping = AllowColSwapping.NotAllowed
                    .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
                    .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.AllowAll
                    .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
                    '
                    .DisplayLayout.Override.HeaderClickAction = HeaderClickAction.SortMulti
                    .DisplayLayout.Override.HeaderStyle = HeaderStyle.Standard
                    ' LoadOnDemand lets the grid create row objects as they are needed rather than
                    ' all at once.
                    .DisplayLayout.LoadStyle = LoadStyle.LoadOnDemand
                    MelneNor.UGrid.DefaultRowAppearance(UltraGrid1, clsGlobal.StA)
                    .DisplayLayout.UseFixedHeaders = False
                    .DisplayLayout.UseScrollWindow = UseScrollWindow.None
                    .DisplayLayout.MaxColScrollRegions = 1
                    .DisplayLayout.MaxRowScrollRegions = 1
                    '
                    .UpdateMode = UpdateMode.OnCellChange ' UpdateOnCellChange; sonst kein Update bei PropGrid-Anbindung
                    .RowUpdateCancelAction = RowUpdateCancelAction.RetainDataAndActivation
                    ' Binding comes after all layout settings in this branch, whereas the
                    ' saved-layout branch binds before LoadFromXml.
                    .SetDataBinding(_objDs, "NcFiles")
                End With
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors UltraGridInit1 for UltraGrid2, bound to the MachineLocalDnc table, with its own
    ''' layout file and row-height key. A change to one grid's defaults must be repeated in the
    ''' other to keep them alike.
    ''' </summary>
    Private Sub UltraGridInit2()
        Dim strSettingsFile As String
        Dim intRowHeight As Integer

        Try
            strSettingsFile = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, UltraGrid2.Name))
            If IO.File.Exists(strSettingsFile) Then
                With UltraGrid2
                    .Dock = DockStyle.Fill
                    .Text = ""
                    ' As in the file grid, the grid is bound before the saved layout is applied.
                    .SetDataBinding(_objDs, "MachineLocalDnc")
                    .DisplayLayout.LoadFromXml(strSettingsFile)
                    '
                    ' Rowheight not saved in XML
                    intRowHeight = CInt(clsGlobal.StU(Me.Name & ".UltraGrid2.RowHeight", 0))
                    ' Same zero-means-unset rule as the file grid, read from the UltraGrid2 key.
                    If intRowHeight > 0 Then
                        .DisplayLayout.Rows.FilterRow.Height = intRowHeight
                    End If
                    .UpdateMode = UpdateMode.OnCellChange
                    .RowUpdateCancelAction = RowUpdateCancelAction.RetainDataAndActivation
                End With
            Else
                With UltraGrid2
                    .Dock = DockStyle.Fill
                    .Text = ""
                    '
                    .DisplayLayout.ViewStyle = ViewStyle.SingleBand
                    .DisplayLayout.ViewStyleBand = ViewStyleBand.Vertical
                    '
                    .DisplayLayout.Override.AllowAddNew = AllowAddNew.No
                    .DisplayLayout.Override.AllowDelete = DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.False
                    .DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.Copy Or AllowMultiCellOperation.Paste Or AllowMultiCellOperation.Undo
                    .DisplayLayout.Override.RowSelectors = DefaultableBoolean.True
                    .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.SeparateElement
                    .DisplayLayout.Override.SelectTypeCol = SelectType.SingleAutoDrag
                    .DisplayLayout.Override.AllowColMoving = AllowColMoving.WithinGroup
                    .DisplayLayout.Override.AllowColSizing = AllowColSizing.Free
                    .DisplayLayout.Override.AllowColSwapping = AllowColSwapping.NotAllowed
                    .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
                    .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.AllowAll
                    .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
                    '
                    .DisplayLayout.Override.HeaderClickAction = HeaderClickAction.SortMulti
                    .DisplayLayout.Override.HeaderStyle = HeaderStyle.Standard
                    .DisplayLayout.LoadStyle = LoadStyle.LoadOnDemand
                    MelneNor.UGrid.DefaultRowAppearance(UltraGrid2, clsGlobal.StA)
                    .DisplayLayout.UseFixedHeaders = False
                    .DisplayLayout.UseScrollWindow = UseScrollWindow.None
                    .DisplayLayout.MaxColScrollRegions = 1
                    .DisplayLayout.MaxRowScrollRegions = 1
                    '
                    .UpdateMode = UpdateMode.OnCellChange ' UpdateOnCellChange; sonst kein Update bei PropGrid-Anbindung
                    .RowUpdateCancelAction = RowUpdateCancelAction.RetainDataAndActivation
                    .SetDataBinding(_objDs, "MachineLocalDnc")
                End With
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Refills both tables from the parent form's current state. The machine row is reached from
    ''' the NC data row behind the parent grid's active row. NcFiles gets every current file of type
    ''' nc or opt, or the stored FullFileNc path when none qualifies. MachineLocalDnc gets the
    ''' machine's default call followed by each local call of that machine. The first row of each
    ''' grid is then activated, which the toolbar actions need because they exit when either grid
    ''' lacks an active row.
    ''' </summary>
    Public Sub DataLoad()
        Dim objRowNcData As DataRow
        Dim objRowsMachineLocalDnc() As DataRow
        Dim strMachine As String
        Dim strDncCall As String

        Try
            ' Clearing first means repeated calls replace the rows instead of appending to them.
            _objDs.Clear()
            ' existierende Dateien
            objRowNcData = CType(_pluginParent.objUltraGrid.ActiveRow.ListObject, DataRowView).Row.GetParentRow("FK_NcData_Machine")
            ' Local DNC rows are the children of the same machine row through the
            ' FK_MachineLocalDnc_Machine relation.
            objRowsMachineLocalDnc = objRowNcData.GetChildRows("FK_MachineLocalDnc_Machine")
            ' Example: a current nc file, a current opt file and an older nc file produce two
            ' NcFiles rows, because files that are not current and other file types are skipped.
            For Each itemDicFile As KeyValuePair(Of String, JalleLia.CamFile) In _pluginParent.objCamFiles.dicFile
                ' Datei checken
                If ((itemDicFile.Value.FileType = JalleLia.EnumCamFileType.nc) Or (itemDicFile.Value.FileType = JalleLia.EnumCamFileType.opt)) And itemDicFile.Value.IsCurrent Then
                    ' Datei eintragen
                    ' 1st column file name, 2nd column complete file name
                    _objDs.Tables("NcFiles").Rows.Add(New Object() {itemDicFile.Value.Filename, itemDicFile.Value.FullName})
                End If
            Next
            ' Versuch alte Datei aus Datenbank zu lesen, wenn keine Dateien existieren
            If _objDs.Tables("NcFiles").Rows.Count = 0 Then
                ' Used only when no file qualified. A stored path ending in part1.nc becomes a row
                ' with part1.nc as the name and the full path beside it, and an empty stored value
                ' adds no row.
                strDncCall = _pluginParent.objCamData.GetFile("FullFileNc")
                If strDncCall.Length > 0 Then
                    _objDs.Tables("NcFiles").Rows.Add(New Object() {IO.Path.GetFileName(strDncCall), strDncCall})
                End If
            End If
            ' AcceptChanges marks the added rows as unchanged, so the table holds no pending
            ' additions.
            _objDs.Tables("NcFiles").AcceptChanges()
            ' Ersten Eintrag aktivieren
            If UltraGrid1.Rows.Count > 0 Then
                ' Activating the first file row raises AfterRowActivate and gives the actions a
                ' file to work on.
                UltraGrid1.ActiveRow = UltraGrid1.Rows(0)
            End If
            ' DNC-Programme
            strMachine = objRowNcData.Item("machine").ToString
            ' Default-DNC
            strDncCall = EvteVik.EvteVik.PathReplacePlaceholder(objRowNcData.Item("DncCall").ToString)
            ' The machine's own DncCall, after placeholder replacement, becomes the first DNC
            ' entry labelled with the machine name; an empty call adds no entry.
            If strDncCall.Length > 0 Then
                _objDs.Tables("MachineLocalDnc").Rows.Add(New Object() {strMachine, strDncCall})
            End If
            ' Each local row is added in its own Try, so one failing row shows a message and the
            ' loop continues with the next.
            For Each itemRowMachineLocalDnc As DataRow In objRowsMachineLocalDnc
                Try
                    ' Each entry pairs DncName with its placeholder-replaced DncCall, matching the
                    ' two columns used for the default entry.
                    _objDs.Tables("MachineLocalDnc").Rows.Add(New Object() {itemRowMachineLocalDnc.Item("DncName").ToString, EvteVik.EvteVik.PathReplacePlaceholder(itemRowMachineLocalDnc.Item("DncCall").ToString)})
                Catch exCastRestore As Exception
                    MsgBox(exCastRestore.ToString, MsgBoxStyle.Critical)
                End Try
            Next
            _objDs.Tables("MachineLocalDnc").AcceptChanges()

            ' The first row is the machine's default call whenever one was added, since it is
            ' inserted before the local calls.
            If UltraGrid2.Rows.Count > 0 Then
                UltraGrid2.ActiveRow = UltraGrid2.Rows(0)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Empties both tables without touching layouts, grids or the parent form.
    ''' </summary>
    Public Sub Clear()
        Try
            _objDs.Clear()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches by tool key. The three transfer tools share NcComms with a one-letter mode: "o"
    ''' for ToolDncOut, "i" for ToolDncIn and "t" for ToolDncOut2. An empty key is ignored.
    ''' </summary>
    Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            ' Sonderfall
            If e.Tool.Key <> "" Then
                ' Menu: Customize
                If e.Tool.Key = "ToolCustomize" Then
                    UltraToolbarsManager1.Customize()
                ElseIf e.Tool.Key = "ToolDncOut" Then
                    NcComms("o")
                ElseIf e.Tool.Key = "ToolDncIn" Then
                    NcComms("i")
                ElseIf e.Tool.Key = "ToolDncOpt" Then
                    TextEditorCall(False)
                ElseIf e.Tool.Key = "ToolDncOptToNc" Then
                    NcCopyOptToNc()
                ElseIf e.Tool.Key = "ToolDncNc" Then
                    TextEditorCall(True)
                ElseIf e.Tool.Key = "ToolDncExport" Then
                    ExportFilesToDirNc()
                ElseIf e.Tool.Key = "ToolDncOut2" Then
                    NcComms("t")
                ElseIf e.Tool.Key = "ToolDncCompare" Then
                    NcFileCompare()
                Else
                    ' Any other non-empty key is echoed in a message box.
                    MsgBox(e.Tool.Key)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the DNC call of the active UltraGrid2 row for the file of the active UltraGrid1 row,
    ''' then records the time in NCDATA. The call template has $(Parameter) and $(FullFile) replaced
    ''' and is split by clsPeps.GetPrgCallDic into "filename" and "args". It is then started with
    ''' the DncWinStyle window style, which defaults to Normal.
    ''' </summary>
    Private Sub NcComms(ByVal sParameter As String)
        Dim objSdPrgCall As Specialized.StringDictionary
        Dim enmWinStyle As ProcessWindowStyle
        Dim objDbCnn As IDbConnection
        Dim objDbCommand As IDbCommand
        Dim objDbCommandFix As Common.DbCommand
        Dim objDbParameter As IDbDataParameter
        Dim strDncCall As String
        Dim strFullFileNC As String
        Dim strFullFileOpt As String
        Dim strFullFile As String

        Try
            ' aktive Reihe übergeben
            Dim objUgridBand As Infragistics.Win.UltraWinGrid.UltraGridRow
            Dim objUgridDnc As Infragistics.Win.UltraWinGrid.UltraGridRow
            objUgridBand = Me.UltraGrid1.ActiveRow
            objUgridDnc = Me.UltraGrid2.ActiveRow
            ' Both grids need an active row; otherwise nothing is started and no database update
            ' happens.
            If objUgridBand Is Nothing Or objUgridDnc Is Nothing Then Exit Sub
            ' DefaultDnc übertragen
            strDncCall = objUgridDnc.Cells("DncCall").Value.ToString
            ' Datei übertragen
            strFullFileNC = objUgridBand.Cells("FullFile").Value.ToString
            ' The opt path is derived from the NC path by the CAM data helper and is used only in
            ' input mode.
            strFullFileOpt = _pluginParent.objCamData.GetFullFileOpt(strFullFileNC)
            strFullFile = ""
            ' Any mode other than the three cases leaves strFullFile empty, so $(FullFile) is
            ' replaced by nothing.
            Select Case sParameter
                Case "o" ' Ausgabe
                    strFullFile = strFullFileNC
                Case "i" ' Input
                    strFullFile = strFullFileOpt
                Case "t" ' Testausgabe
                    ' Test output sends the NC file like normal output but passes an upper-case
                    ' "O" as the parameter.
                    sParameter = "O"
                    strFullFile = strFullFileNC
            End Select
            ' Example: the template dnc.exe /$(Parameter) "$(FullFile)" with mode "t" and file
            ' part1.nc becomes dnc.exe /O "part1.nc"; with mode "o" it becomes dnc.exe /o
            ' "part1.nc".
            objSdPrgCall = clsPeps.GetPrgCallDic(Replace(Replace(strDncCall, "$(Parameter)", sParameter), "$(FullFile)", strFullFile))
            enmWinStyle = CType(clsGlobal.StA.Item("DncWinStyle", ProcessWindowStyle.Normal), ProcessWindowStyle)
            clsGlobal.Pro.ShellNew(objSdPrgCall.Item("filename"), objSdPrgCall.Item("args"), enmWinStyle)
            ' DB-Update
            objDbCnn = _pluginParent.DbCnn
            objDbCommand = objDbCnn.CreateCommand
            With objDbCommand
                .CommandType = CommandType.Text
                .CommandText = "UPDATE NCDATA SET DNCDATE=@DNCDATE WHERE FILENAME=@FILENAME"
                ' The connection is opened only when it is closed; the Finally block closes it
                ' again.
                If objDbCnn.State = ConnectionState.Closed Then objDbCnn.Open()
            End With
            ' The command is cast to DbCommand so that BrariTro.clsDbPf.CommandFix can process it
            ' before the parameters are added.
            objDbCommandFix = CType(objDbCommand, Common.DbCommand)
            BrariTro.clsDbPf.CommandFix(objDbCommandFix)
            With objDbCommandFix
                ' DNCDATE * DateTime.Now
                objDbParameter = .CreateParameter
                objDbParameter.DbType = DbType.DateTime
                objDbParameter.ParameterName = "@DNCDATE"
                ' Fractions of a second are dropped, so a time of 10:15:30.742 is stored as
                ' 10:15:30.
                objDbParameter.Value = GetDateTime(DateTime.Now)
                .Parameters.Add(objDbParameter)
                ' FILENAME * CamDataHelper.Filename
                objDbParameter = .CreateParameter
                objDbParameter.DbType = DbType.String
                objDbParameter.ParameterName = "@FILENAME"
                ' The WHERE value is the parent CAM data's Filename, not the file chosen in the
                ' grid, so every NCDATA row with that FILENAME gets the same DNCDATE.
                objDbParameter.Value = _pluginParent.objCamData.Filename
                .Parameters.Add(objDbParameter)
                .ExecuteNonQuery()
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            ' This runs on success and on error, disposing the command and closing the connection
            ' whenever it is open.
            If objDbCommand IsNot Nothing Then objDbCommand.Dispose()
            If objDbCnn IsNot Nothing AndAlso objDbCnn.State = ConnectionState.Open Then objDbCnn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the date from its year down to its second, so milliseconds and smaller ticks become
    ''' zero; the result's Kind is Unspecified.
    ''' </summary>
    Private Function GetDateTime(ByVal val As Date) As Date
        GetDateTime = New Date(val.Year, val.Month, val.Day, val.Hour, val.Minute, val.Second)
    End Function

    ''' <summary>
    ''' Opens the NC file when bolNc is True, otherwise the derived opt file. The editor path has
    ''' $(Dir) replaced by the CAM data helper, and the arguments have $(FullFile) replaced. When
    ''' the editor setting is empty or names no existing file, the file is passed to the shell to
    ''' open with its associated program instead.
    ''' </summary>
    Private Sub TextEditorCall(ByVal bolNc As Boolean)
        Dim strFullFileNC As String
        Dim strFullFileOpt As String

        Dim strFullFile As String
        Dim strTextEditor As String
        Dim strTextEditorArgs As String
        Dim enmWinStyle As ProcessWindowStyle

        Try
            ' aktive Reihe übergeben
            Dim objUgridBand As Infragistics.Win.UltraWinGrid.UltraGridRow
            Dim objUgridDnc As Infragistics.Win.UltraWinGrid.UltraGridRow
            objUgridBand = Me.UltraGrid1.ActiveRow
            objUgridDnc = Me.UltraGrid2.ActiveRow
            If objUgridBand Is Nothing Or objUgridDnc Is Nothing Then Exit Sub
            '' FullFileOpt*
            strFullFileNC = objUgridBand.Cells("FullFile").Value.ToString
            strFullFileOpt = _pluginParent.objCamData.GetFullFileOpt(strFullFileNC)
            ' Datei
            If bolNc Then
                strFullFile = strFullFileNC
            Else
                strFullFile = strFullFileOpt
            End If
            ' An empty chosen path ends the call without opening anything.
            If strFullFile.Length = 0 Then Exit Sub
            ' Texteditor
            strTextEditor = CType(clsGlobal.StA.Item("DncTextEditor", ""), String)
            ' Replace $(Dir)
            strTextEditor = _pluginParent.objCamData.ReplaceParamsDir(strTextEditor)
            strTextEditorArgs = CType(clsGlobal.StA.Item("DncTextEditorArgs", ""), String)
            enmWinStyle = CType(clsGlobal.StA.Item("DncTextEditorWinStyle", ProcessWindowStyle.Normal), ProcessWindowStyle)
            ' Replace $(FullFile)
            strTextEditorArgs = Replace(strTextEditorArgs, "$(FullFile)", strFullFile)
            ' With the shell fallback, DncTextEditorArgs and the window style are not used.
            If strTextEditor.Length = 0 OrElse Not IO.File.Exists(strTextEditor) Then
                clsGlobal.Pro.ShellExecute(strFullFile)
            Else
                clsGlobal.Pro.ShellOpen(strTextEditor, strTextEditorArgs, enmWinStyle)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Copies between the two files of the active row when the opt file exists. The list is ordered
    ''' opt path first, NC path second, and is passed to EvteVik.EvteVik.FileCopy with the flags
    ''' False and True.
    ''' </summary>
    Public Sub NcCopyOptToNc()
        Dim strFullFileNC As String
        Dim strFullFileOpt As String
        Dim lstFiles As Generic.List(Of String)

        Try
            ' aktive Reihe übergeben
            Dim objUgridBand As Infragistics.Win.UltraWinGrid.UltraGridRow
            Dim objUgridDnc As Infragistics.Win.UltraWinGrid.UltraGridRow
            objUgridBand = Me.UltraGrid1.ActiveRow
            objUgridDnc = Me.UltraGrid2.ActiveRow
            ' Like the other actions, this requires an active row in both grids, even though only
            ' the file grid's row is read.
            If objUgridBand Is Nothing Or objUgridDnc Is Nothing Then Exit Sub
            '' FullFileOpt*
            strFullFileNC = objUgridBand.Cells("FullFile").Value.ToString
            strFullFileOpt = _pluginParent.objCamData.GetFullFileOpt(strFullFileNC)
            ' Only the opt file's existence is checked; the NC path is passed on whether or not
            ' that file exists.
            If Not IO.File.Exists(strFullFileOpt) Then Exit Sub
            ' Export
            lstFiles = New Generic.List(Of String)
            lstFiles.Add(strFullFileOpt)
            lstFiles.Add(strFullFileNC)
            EvteVik.EvteVik.FileCopy(lstFiles, False, True)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Starts the compare program from DncCompareEditor with $(FullFileNc) and $(FullFileOpt)
    ''' replaced in DncCompareEditorArgs, and uses the DncCompareEditorWinStyle window style,
    ''' defaulting to Normal.
    ''' </summary>
    Private Sub NcFileCompare()
        Dim strFullFileNC As String
        Dim strFullFileOpt As String
        Dim strTextEditor As String
        Dim strTextEditorArgs As String
        Dim enmWinStyle As ProcessWindowStyle

        Try
            ' aktive Reihe übergeben
            Dim objUgridBand As Infragistics.Win.UltraWinGrid.UltraGridRow
            Dim objUgridDnc As Infragistics.Win.UltraWinGrid.UltraGridRow
            objUgridBand = Me.UltraGrid1.ActiveRow
            objUgridDnc = Me.UltraGrid2.ActiveRow
            If objUgridBand Is Nothing Or objUgridDnc Is Nothing Then Exit Sub
            '' FullFileOpt*
            strFullFileNC = objUgridBand.Cells("FullFile").Value.ToString
            strFullFileOpt = _pluginParent.objCamData.GetFullFileOpt(strFullFileNC)
            ' Both files must exist or the compare is skipped without a message.
            If Not IO.File.Exists(strFullFileNC) Then Exit Sub
            If Not IO.File.Exists(strFullFileOpt) Then Exit Sub
            ' DefaultFc-Editor übertragen
            strTextEditor = CType(clsGlobal.StA.Item("DncCompareEditor", ""), String)
            ' Replace $(Dir)
            strTextEditor = _pluginParent.objCamData.ReplaceParamsDir(strTextEditor)
            strTextEditorArgs = CType(clsGlobal.StA.Item("DncCompareEditorArgs", ""), String)
            strTextEditorArgs = Replace(strTextEditorArgs, "$(FullFileNc)", strFullFileNC)
            strTextEditorArgs = Replace(strTextEditorArgs, "$(FullFileOpt)", strFullFileOpt)
            enmWinStyle = CType(clsGlobal.StA.Item("DncCompareEditorWinStyle", ProcessWindowStyle.Normal), ProcessWindowStyle)
            ' Unlike TextEditorCall, there is no shell fallback, so the program is started even
            ' when its configured path is empty or missing.
            clsGlobal.Pro.ShellOpen(strTextEditor, strTextEditorArgs, enmWinStyle)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Delegates to the parent form and adds only the error message box.
    ''' </summary>
    Private Sub ExportFilesToDirNc()
        Try
            _pluginParent.ExportFilesToDirNc()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Repaints the active-row appearance through MelneNor.UGrid.ChangeActiveRowAppearance with
    ''' clsGlobal.StA; AfterSelectChange repeats the call, so both activation and selection changes
    ''' refresh it.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.AfterRowActivate
        Dim objUgridBase As Infragistics.Win.UltraWinGrid.UltraGrid

        Try
            objUgridBase = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            MelneNor.UGrid.ChangeActiveRowAppearance(objUgridBase, clsGlobal.StA)
            sender = objUgridBase
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Same appearance refresh as on row activation, triggered by a selection change.
    ''' </summary>
    Private Sub UltraGrid1_AfterSelectChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles UltraGrid1.AfterSelectChange
        Dim objUgridBase As Infragistics.Win.UltraWinGrid.UltraGrid

        Try
            objUgridBase = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            MelneNor.UGrid.ChangeActiveRowAppearance(objUgridBase, clsGlobal.StA)
            sender = objUgridBase
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Acts on the last UI element the mouse entered. A click outside any cell ends edit mode. A
    ''' right-click on a row selector opens MenuPopupRows when the active row belongs to band 0,
    ''' while clicks on the row selector header or the row/column region intersection open nothing.
    ''' </summary>
    Private Sub UltraGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseUp
        Dim objUgridBase As Infragistics.Win.UltraWinGrid.UltraGrid
        Dim objUElement As Infragistics.Win.UIElement
        Dim objUgridRow As Infragistics.Win.UltraWinGrid.UltraGridRow

        Try
            objUgridBase = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            objUElement = objUgridBase.DisplayLayout.UIElement.LastElementEntered
            ' With no element entered there is nothing to classify, so the click is ignored.
            If objUElement Is Nothing Then Exit Sub
            If TypeOf objUElement.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridCell)) Is Infragistics.Win.UltraWinGrid.UltraGridCell Then
            Else
                ' wegen Mouse-klick in leere Gridbereiche
                objUgridBase.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
            End If
            ' clicked on row header?
            ' RowSelectorHeaderUIElement: At ColumnHeader-Cell
            If Not (TypeOf objUElement Is Infragistics.Win.UltraWinGrid.RowSelectorHeaderUIElement Or TypeOf objUElement Is Infragistics.Win.UltraWinGrid.RowColRegionIntersectionUIElement) Then
                ' The menu then acts on the grid's active row, which the actions read, not on
                ' whatever row the selector itself belongs to.
                If TypeOf objUElement Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement AndAlso (e.Button = MouseButtons.Right) Then
                    ' Hauptband vorhanden, oder nur nächste Bänder?
                    objUgridRow = objUgridBase.ActiveRow
                    If objUgridRow Is Nothing Then Exit Sub
                    ' In the default single-band layout every row is in band 0, so this check only
                    ' filters rows from other bands a loaded layout may show.
                    If objUgridRow.Band.Index = 0 Then
                        ' Kontextmenu für Hauptband zeigen
                        UltraToolbarsManager1.ShowPopup("MenuPopupRows")
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Same appearance refresh as the file grid, applied to the DNC grid.
    ''' </summary>
    Private Sub UltraGrid2_AfterRowActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid2.AfterRowActivate
        Dim objUgridBase As Infragistics.Win.UltraWinGrid.UltraGrid

        Try
            objUgridBase = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            MelneNor.UGrid.ChangeActiveRowAppearance(objUgridBase, clsGlobal.StA)
            sender = objUgridBase
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Selection changes in the DNC grid refresh the active-row appearance as well.
    ''' </summary>
    Private Sub UltraGrid2_AfterSelectChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles UltraGrid2.AfterSelectChange
        Dim objUgridBase As Infragistics.Win.UltraWinGrid.UltraGrid

        Try
            objUgridBase = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            MelneNor.UGrid.ChangeActiveRowAppearance(objUgridBase, clsGlobal.StA)
            sender = objUgridBase
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Same logic as UltraGrid1_MouseUp, opening the same MenuPopupRows menu from the DNC grid.
    ''' </summary>
    Private Sub UltraGrid2_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid2.MouseUp
        Dim objUgridBase As Infragistics.Win.UltraWinGrid.UltraGrid
        Dim objUElement As Infragistics.Win.UIElement
        Dim objUgridRow As Infragistics.Win.UltraWinGrid.UltraGridRow

        Try
            objUgridBase = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            objUElement = objUgridBase.DisplayLayout.UIElement.LastElementEntered
            If objUElement Is Nothing Then Exit Sub
            If TypeOf objUElement.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridCell)) Is Infragistics.Win.UltraWinGrid.UltraGridCell Then
            Else
                ' wegen Mouse-klick in leere Gridbereiche
                objUgridBase.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
            End If
            ' clicked on row header?
            ' RowSelectorHeaderUIElement: At ColumnHeader-Cell
            If Not (TypeOf objUElement Is Infragistics.Win.UltraWinGrid.RowSelectorHeaderUIElement Or TypeOf objUElement Is Infragistics.Win.UltraWinGrid.RowColRegionIntersectionUIElement) Then
                If TypeOf objUElement Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement AndAlso (e.Button = MouseButtons.Right) Then
                    ' Hauptband vorhanden, oder nur nächste Bänder?
                    objUgridRow = objUgridBase.ActiveRow
                    If objUgridRow Is Nothing Then Exit Sub
                    If objUgridRow.Band.Index = 0 Then
                        ' Kontextmenu für Hauptband zeigen
                        UltraToolbarsManager1.ShowPopup("MenuPopupRows")
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the dock, toolbar and both grid layouts to the file names the init methods read, but
    ''' only when clsGlobal.bolLayoutRemove is False and clsGlobal.LayoutSave is True. Filter-row
    ''' heights are not part of the XML, so they are assigned to clsGlobal.StU under keys such as
    ''' "&lt;Name&gt;.UltraGrid1.RowHeight". The grid init methods read them back under the same
    ''' keys.
    ''' </summary>
    Public Sub SaveLayout()
        Dim strSettingsFile As String

        Try
            If Not clsGlobal.bolLayoutRemove Then
                If clsGlobal.LayoutSave Then
                    strSettingsFile = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraDockManager1"))
                    UltraDockManager1.SaveAsXML(strSettingsFile)

                    strSettingsFile = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraToolbarsManager1"))
                    UltraToolbarsManager1.SaveAsXml(strSettingsFile, True)

                    strSettingsFile = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, UltraGrid1.Name))
                    ' The grid layout file name follows the grid's Name, matching the path built
                    ' in UltraGridInit1.
                    UltraGrid1.DisplayLayout.SaveAsXml(strSettingsFile)
                    ' RowHeight not saved in xml
                    clsGlobal.StU(Me.Name & ".UltraGrid1.RowHeight", Nothing) = UltraGrid1.DisplayLayout.Rows.FilterRow.Height

                    strSettingsFile = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, UltraGrid2.Name))
                    ' The same pair of steps, file then row height, is repeated for the DNC grid,
                    ' using the key that UltraGridInit2 reads.
                    UltraGrid2.DisplayLayout.SaveAsXml(strSettingsFile)
                    ' RowHeight not saved in xml
                    clsGlobal.StU(Me.Name & ".UltraGrid2.RowHeight", Nothing) = UltraGrid2.DisplayLayout.Rows.FilterRow.Height
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

End Class
