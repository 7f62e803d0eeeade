''' <summary>
''' Shows the sheet records from NcData whose material and thickness match the owner form's single
''' nest configuration, and lets the user add the selected sheets, with a count, to the owner's
''' NestCfgSheet table. Load sets up resources, toolbars, the grid layout (a saved XML file or
''' defaults) and the status strip, and Shown then starts DataLoad. DataLoad places a background
''' task running DataLoadAction between DataLoad_Before and DataLoad_After, which suspend and then
''' restore grid events and painting. The OK button, a row double-click and the ToolNstShtSel tool
''' all go through NstCfgShtAdd. Activating a row restarts TimerUpdate, whose tick sends the active
''' row to the owner, and the owner must be a frmNstCfg because several methods DirectCast Owner to
''' that type.
''' </summary>
Public Class dlgNstCfgShtSel
    ''' <summary>
    ''' Set at the end of UltraTbsMngInit and kept in a field, so the helper built for
    ''' UltraToolbarsManager1 stays referenced while the dialog is open.
    ''' </summary>
    Private _UTbsMngEvent As MelneNor.UTbsMngEvent

    ''' <summary>
    ''' Holds a value only while DataLoad_Task is running Run, and is reset to Nothing afterwards or
    ''' in DataLoad's inner catch. DataLoad_Before shows a system-modal message when it finds the
    ''' field still set at the start of a new load.
    ''' </summary>
    Private _objTask As SolmeFen.MyTask = Nothing
    ''' <summary>
    ''' Result of the COUNT(*) query in DataLoadAction. StatusStripText compares the grid's
    ''' filtered-in row count against it, and it is also the progress maximum for the fill.
    ''' </summary>
    Private _intRecords As Integer = 0
    ''' <summary>
    ''' Created in Load and bound to UltraGrid1 through the "NcData" data member. DataLoadAction
    ''' clears and refills it on every load, and FormClosing disposes it.
    ''' </summary>
    Private _objDs As JalleLia.DsNcData = Nothing
    Private _WsId As String = ""
    Private _UserId As String = ""
    ''' <summary>
    ''' Read from the StA settings in Load. A value of 0 selects the queries without an archive
    ''' condition, and any other value adds "DataArchive &lt;&gt; 0" to both the count and the
    ''' select.
    ''' </summary>
    Private _NstSelFlagCfgSht As Integer = 0
    ''' <summary>
    ''' Default count offered in NstCfgShtAdd's input box. Load restores it from the user key Name
    ''' &amp; ".intShtCount" with a default of 1, each accepted input replaces it, and FormClosing
    ''' writes it back.
    ''' </summary>
    Private _intShtCount As Integer = 1
    ''' <summary>
    ''' Filled from the owner's NestCfg row only when that table holds exactly one row. Otherwise it
    ''' keeps its previous value, which starts as "", and that value is still passed to the queries.
    ''' </summary>
    Private _NstMaterial As String = ""
    ''' <summary>
    ''' Same rule as _NstMaterial, with a starting value of 0.
    ''' </summary>
    Private _NstMaterialthickness As Double = 0
    ''' <summary>
    ''' Layout file name passed to DefaultLayoutLoad and DefaultLayoutSave. It pairs with _UgKeyT,
    ''' so ResetLayoutUg2 loads exactly what SaveLayoutUg stored.
    ''' </summary>
    Private _UgFilenameT As String = "Ug_NstCfgShtSel"
    Private _UgKeyT As String = "Standard"

    Private _InAction As Boolean = False
    ''' <summary>
    ''' While this is True, DataRefresh does not restart TimerUpdate. DataLoad's outer catch clears
    ''' it through this property, and DataLoad_Before and DataLoad_After set the backing field
    ''' directly.
    ''' </summary>
    Private Property InAction() As Boolean
        Get
            Return _InAction
        End Get
        Set(ByVal value As Boolean)
            _InAction = value
        End Set
    End Property

    ''' <summary>
    ''' Form layout is saved first on every close. When layout removal is not flagged, the toolbar
    ''' XML, grid XML and filter-row height are saved if LayoutSave is on, and the sheet count is
    ''' saved in any case. The dataset is disposed last.
    ''' </summary>
    Private Sub dlgNstCfgShtSel_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Called on every close, including when bolLayoutRemove is set. The LayoutSave flag is
            ' passed through to it.
            MelneNor.MyForm.LayoutSave(Me, clsGlobal.StU, clsGlobal.LayoutSave)

            If Not clsGlobal.bolLayoutRemove Then
                If clsGlobal.LayoutSave Then
                    Dim strFilename As String
                    ' For a form named dlgNstCfgShtSel this yields
                    ' "dlgNstCfgShtSel_UltraToolbarsManager1.xml" in the user documents folder.
                    ' UltraTbsMngInit passes the same path to UTbsMng.Init.
                    strFilename = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Name, NameOf(UltraToolbarsManager1)))
                    UltraToolbarsManager1.SaveAsXml(strFilename, True)
                    ' UltraGridInit checks for this same file. Its existence on the next Load
                    ' decides between the saved layout and the default layout.
                    strFilename = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Name, UltraGrid1.Name))
                    UltraGrid1.DisplayLayout.SaveAsXml(strFilename)

                    ' The filter-row height is stored apart from the XML. UltraGridInit reapplies
                    ' it only when it is greater than 0.
                    clsGlobal.StU(Name & ".UltraGrid1.RowHeight") = UltraGrid1.DisplayLayout.Rows.FilterRow.Height
                End If

                ' Written whenever bolLayoutRemove is off, even if LayoutSave is off, so the last
                ' count entered in NstCfgShtAdd is kept between sessions.
                clsGlobal.StU(Name & ".intShtCount") = _intShtCount
            End If

            'objects
            If _objDs IsNot Nothing Then _objDs.Dispose()
        Catch ex As System.Exception
            ' Errors are only reported here. The handler does not set e.Cancel, so the form still
            ' closes.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' No data is read here; Shown starts DataLoad. The order matters: _objDs must exist before
    ''' UltraGridInit binds to it and before ResetLayoutUg2 reads its NcData table name.
    ''' </summary>
    Private Sub dlgNstCfgShtSel_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Try
            Icon = clsGlobal.Rm.GetIcon("TooldlgNstCfgOrdSel")
            Text = clsGlobal.Rm.GetString(Name & "_Text", "Blech mit gleichem Material und gleicher Blechdicke wählen")

            OK_Button.Image = clsGlobal.Rm.GetImage("Button_Accept", clsGlobal.Size16)
            Cancel_Button.Image = clsGlobal.Rm.GetImage("Button_Cancel", clsGlobal.Size16)

            ' Machine and user names are upper-cased once. NstCfgShtAdd writes them into
            ' NestCfgSheet and the queries compare against them, so both sides use the same
            ' casing.
            _WsId = System.Environment.MachineName.ToUpper
            _UserId = EvteVik.EvteVik.Username.ToUpper

            MelneNor.MyForm.LayoutLoad(Me, clsGlobal.StU)

            ' The value falls back to 1 when the user setting is missing.
            _intShtCount = clsGlobal.StU(Name & ".intShtCount", 1)

            ' The timer is stopped while its interval changes. Only DataRefresh starts it later.
            With TimerUpdate
                .Stop()
                Dim intInterval As Integer
                'DataTimerUpdateInterval (Property Punkte)
                intInterval = clsGlobal.StA("DataTimerUpdateInterval", 500)
                ' A Windows Forms Timer rejects intervals below 1. A configured 0 or -5 therefore
                ' becomes 1 ms instead of throwing.
                If intInterval <= 0 Then intInterval = 1
                .Interval = intInterval
            End With

            ' The dataset must exist before the grid binds to it. Localize is applied right after
            ' creation.
            _objDs = New JalleLia.DsNcData
            _objDs.Localize()

            UltraTbsMngInit()

            ' UltraGridInit returns False when no saved grid file exists, after it has applied
            ' UltraGridInit2's defaults, and also when it throws. The stored standard layout is
            ' then loaded without asking the user.
            If Not UltraGridInit() Then
                ResetLayoutUg2(False)
            End If

            StatusStripInit()

            ' Read after the grid is ready. It is consulted only later, in DataLoadAction.
            _NstSelFlagCfgSht = clsGlobal.StA("NstSelFlagCfgSht", 0)
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the tool list (tl), one docked toolbar (tb) and the ribbon tabs (tr), then hands them
    ''' and the user XML path to UTbsMng.Init. Localization, the customize flag, the restore point
    ''' and the event helper follow. Keys registered here must match those in ToolClick and in
    ''' MouseUp's ShowPopup calls.
    ''' </summary>
    Private Sub UltraTbsMngInit()
        Try
            Dim tl As New Dictionary(Of String, MelneNor.cUT)
            ' Standard tools show image and text. F4 is bound to customizing and F5 to
            ' ToolRowsRefresh; the other tools have no shortcut.
            tl.Add("ToolCustomize", New MelneNor.cUT(MelneNor.enumToolType.Std, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.F4, False, Nothing))
            tl.Add("ToolSortOff", New MelneNor.cUT(MelneNor.enumToolType.Std, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            tl.Add("ToolPropertyColumns", New MelneNor.cUT(MelneNor.enumToolType.Std, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            tl.Add("ToolPropertyGrid", New MelneNor.cUT(MelneNor.enumToolType.Std, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            tl.Add("ToolResetLayoutUg", New MelneNor.cUT(MelneNor.enumToolType.Std, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            tl.Add("ToolSaveLayoutUg", New MelneNor.cUT(MelneNor.enumToolType.Std, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            tl.Add("ToolNstShtSel", New MelneNor.cUT(MelneNor.enumToolType.Std, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            tl.Add("ToolRowsRefresh", New MelneNor.cUT(MelneNor.enumToolType.Std, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.F5, False, Nothing))
            ' MouseUp opens this popup on a right-click on a row selector. ToolNstShtSel is its
            ' only entry.
            tl.Add("MenuPopupRows", New MelneNor.cUT(MelneNor.enumToolType.PopupMenu, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, New List(Of MelneNor.cUTP)((New MelneNor.cUTP() _
                                                                                                                                                 {New MelneNor.cUTP("ToolNstShtSel", Infragistics.Win.DefaultableBoolean.True)}))))
            ' Opened for a right-click on a column header's text. It holds only ToolSortOff.
            tl.Add("MenuPopupColumn", New MelneNor.cUT(MelneNor.enumToolType.PopupMenu, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, New List(Of MelneNor.cUTP)((New MelneNor.cUTP() _
                                                                                                                                                  {New MelneNor.cUTP("ToolSortOff", Infragistics.Win.DefaultableBoolean.Default)}))))
            ' Opened for a right-click on the row-selector header or the region intersection. It
            ' gathers the sorting, layout, refresh and customize tools.
            tl.Add("MenuPopupProperty", New MelneNor.cUT(MelneNor.enumToolType.PopupMenu, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, New List(Of MelneNor.cUTP)((New MelneNor.cUTP() _
                                                                                                                                                   {New MelneNor.cUTP("ToolSortOff", Infragistics.Win.DefaultableBoolean.Default), _
                                                                                                                                                    New MelneNor.cUTP("ToolPropertyColumns", Infragistics.Win.DefaultableBoolean.True), _
                                                                                                                                                    New MelneNor.cUTP("ToolPropertyGrid", Infragistics.Win.DefaultableBoolean.Default), _
                                                                                                                                                    New MelneNor.cUTP("ToolResetLayoutUg", Infragistics.Win.DefaultableBoolean.True), _
                                                                                                                                                    New MelneNor.cUTP("ToolSaveLayoutUg", Infragistics.Win.DefaultableBoolean.Default), _
                                                                                                                                                    New MelneNor.cUTP("ToolRowsRefresh", Infragistics.Win.DefaultableBoolean.True), _
                                                                                                                                                    New MelneNor.cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.True)}))))
            ' Every key that starts with "Tool" (eight entries) goes onto the toolbar TbBar,
            ' docked on the right. The three "Menu..." popups are left out.
            Dim tb As New Dictionary(Of String, MelneNor.cUB)
            Dim listTools As New List(Of MelneNor.cUTP)
            For Each kvp In tl
                If kvp.Key.StartsWith("Tool") Then
                    listTools.Add(New MelneNor.cUTP(kvp.Key, Infragistics.Win.DefaultableBoolean.False))
                End If
            Next
            tb.Add("TbBar", New MelneNor.cUB(Infragistics.Win.UltraWinToolbars.DockedPosition.Right, 0, 0, False, False, listTools))
            ' Ribbon tabs come from UltraTbsMngInitRibbon. They refer only to tool keys already in
            ' tl.
            Dim tr As Dictionary(Of String, MelneNor.cURT) = UltraTbsMngInitRibbon()

            ' The list is passed to Init empty.
            Dim listCloseDocuments As New List(Of String)

            Dim strUserDocFileName As String
            ' Same file name that FormClosing writes with SaveAsXml, so customizations saved there
            ' are offered to Init here.
            strUserDocFileName = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Name, NameOf(UltraToolbarsManager1)))

            MelneNor.UTbsMng.Init(UltraToolbarsManager1, tl, tb, tr, strUserDocFileName, listCloseDocuments)
            MelneNor.UTbsMng.Localize(UltraToolbarsManager1, clsGlobal.Rm, "Camman")
            UltraToolbarsManager1.ToolbarSettings.AllowCustomize = Infragistics.Win.DefaultableBoolean.True

            ' The restore point is taken after localization and the customize setting are applied.
            UltraToolbarsManager1.CreateRestorePoint()

            ' Created after Init, so the helper is attached to a manager that already holds its
            ' tools.
            _UTbsMngEvent = New MelneNor.UTbsMngEvent(UltraToolbarsManager1)

        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Returns three ribbon tabs keyed RibbonTabTool, RibbonTabNst and RibbonTabLayout. Each tab is
    ''' made of named groups that each list one or two tool keys from UltraTbsMngInit.
    ''' </summary>
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, MelneNor.cURT)
        Dim ct As New Dictionary(Of String, MelneNor.cURT)
        Dim rg As Dictionary(Of String, MelneNor.cURTG)

        rg = New Dictionary(Of String, MelneNor.cURTG)
        rg.Add("RibbonTabTool_Edit", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)((New MelneNor.cUTP() _
                                                                     {New MelneNor.cUTP("ToolRowsRefresh", Infragistics.Win.DefaultableBoolean.False)}))))
        rg.Add("RibbonTabTool_Filter", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)((New MelneNor.cUTP() _
                                                                     {New MelneNor.cUTP("ToolSortOff", Infragistics.Win.DefaultableBoolean.False)}))))
        ct.Add("RibbonTabTool", New MelneNor.cURT(False, rg))

        rg = New Dictionary(Of String, MelneNor.cURTG)
        rg.Add("RibbonTabNst_Common", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)((New MelneNor.cUTP() _
                                                                     {New MelneNor.cUTP("ToolNstShtSel", Infragistics.Win.DefaultableBoolean.False)}))))
        ct.Add("RibbonTabNst", New MelneNor.cURT(False, rg))

        rg = New Dictionary(Of String, MelneNor.cURTG)
        rg.Add("RibbonTabLayout_Common", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)((New MelneNor.cUTP() _
                                                                     {New MelneNor.cUTP("ToolPropertyColumns", Infragistics.Win.DefaultableBoolean.False), _
                                                                      New MelneNor.cUTP("ToolPropertyGrid", Infragistics.Win.DefaultableBoolean.False)}))))
        rg.Add("RibbonTabLayout_Reset", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)((New MelneNor.cUTP() _
                                                                     {New MelneNor.cUTP("ToolResetLayoutUg", Infragistics.Win.DefaultableBoolean.False)}))))
        rg.Add("RibbonTabLayout_Save", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)((New MelneNor.cUTP() _
                                                                     {New MelneNor.cUTP("ToolSaveLayoutUg", Infragistics.Win.DefaultableBoolean.False)}))))
        rg.Add("RibbonTabLayout_Menu", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)((New MelneNor.cUTP() _
                                                                         {New MelneNor.cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.False)}))))
        ct.Add("RibbonTabLayout", New MelneNor.cURT(False, rg))

        Return ct
    End Function

#Region "UltraGrid"
    ''' <summary>
    ''' Returns True only when the saved layout file exists and was applied. The data is bound
    ''' before LoadFromXml, so the loaded layout maps onto the NcData band. Read-only, update-mode
    ''' and filter settings are set after loading, so they win over whatever the file contained.
    ''' </summary>
    Private Function UltraGridInit() As Boolean
        Try
            Dim strFilename As String
            strFilename = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Name, UltraGrid1.Name))

            If System.IO.File.Exists(strFilename) Then
                With UltraGrid1
                    .Dock = DockStyle.Fill
                    .Text = ""
                    ' Binding comes first so the XML layout has bound columns to apply to.
                    .SetDataBinding(_objDs, "NcData")
                    .DisplayLayout.LoadFromXml(strFilename)
                    ' A stored height of 0 (or none) leaves the height from the XML file in place.
                    Dim intHeight As Integer = clsGlobal.StU(Name & ".UltraGrid1.RowHeight", 0)
                    If intHeight > 0 Then .DisplayLayout.Rows.FilterRow.Height = intHeight
                    ' The following settings deliberately override values from the loaded XML: no
                    ' add, delete or update, and a "contains" filter applied on every cell change.
                    .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnUpdate
                    .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation
                    .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                    .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                    .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains

                    MelneNor.UGrid.DefaultRowAppearanceGeneral(UltraGrid1, clsGlobal.StA)
                    MelneNor.UGrid.UseFixedHeaders(UltraGrid1)

                End With
                Return True
            Else
                ' Without a saved file the defaults are applied here. False tells Load to also try
                ' the stored standard layout.
                UltraGridInit2()
                Return False
            End If
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            ' On an exception UltraGridInit2 is not called. Load still receives False and calls
            ' ResetLayoutUg2.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Default layout: single vertical band, read-only rows, row selectors with a column chooser,
    ''' multi-column sort on header click, and a filter row with a hidden operator that defaults to
    ''' "contains". ResetLayoutUg also calls it after a standard layout is loaded, so these settings
    ''' are laid over that layout.
    ''' </summary>
    Private Sub UltraGridInit2()
        Try
            With UltraGrid1
                .Dock = DockStyle.Fill
                .Text = ""

                .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
                .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical
                .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
                ' The three AllowMultiCellOperation flags are combined bitwise with Or.
                .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Copy _
                                                                   Or Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Paste _
                                                                   Or Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Undo

                .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.ColumnChooserButton
                .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.Extended

                .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinGroup
                .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Free
                .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
                .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Width
                .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.None
                .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Width
                ' Clicking headers builds a multi-column sort. GetSqlOrderBy reads that sort when
                ' SqlOrderBy is enabled.
                .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti

                .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard

                .DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
                .DisplayLayout.Override.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.Edit
                .DisplayLayout.Override.RowFilterAction = Infragistics.Win.UltraWinGrid.RowFilterAction.Default
                .DisplayLayout.Override.FilterClearButtonLocation = Infragistics.Win.UltraWinGrid.FilterClearButtonLocation.RowAndCell
                ' With the operator hidden, every filter-row entry uses the default "contains".
                ' Typing "12" keeps any cell holding "12" anywhere.
                .DisplayLayout.Override.FilterOperatorLocation = Infragistics.Win.UltraWinGrid.FilterOperatorLocation.Hidden
                .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains

                ' LoadOnDemand creates row objects as they are needed.
                .DisplayLayout.LoadStyle = Infragistics.Win.UltraWinGrid.LoadStyle.LoadOnDemand

                MelneNor.UGrid.DefaultRowAppearance(UltraGrid1, clsGlobal.StA)

                .DisplayLayout.UseScrollWindow = Infragistics.Win.UltraWinGrid.UseScrollWindow.None
                .DisplayLayout.MaxColScrollRegions = 1
                .DisplayLayout.MaxRowScrollRegions = 1

                .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnUpdate
                .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation
                .DisplayLayout.UseFixedHeaders = True

                ' Binding happens after all Override settings are in place, and again on each
                ' reset through ResetLayoutUg.
                .SetDataBinding(_objDs, "NcData")

                MelneNor.UGrid.UseFixedHeaders(UltraGrid1)

            End With
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Wraps one load. DataLoad_Task runs inside its own Try, so DataLoad_After always runs after a
    ''' task failure and restores row synchronization, painting and the _InAction flag. The outer
    ''' catch handles failures in Before or After, and Finally turns grid events back on in every
    ''' case.
    ''' </summary>
    Public Sub DataLoad()
        Try
            Using New MelneNor.WaitCursor
                DataLoad_Before()
                Try
                    DataLoad_Task()
                Catch ex As System.Exception
                    ' The field is cleared so the next DataLoad_Before does not report a task
                    ' still pending.
                    _objTask = Nothing
                    MsgBox(ex.ToString, MsgBoxStyle.Critical)
                End Try
                DataLoad_After()
            End Using
        Catch ex As System.Exception
            InAction = False
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            ' Runs even when DataLoad_After never ran, so the grid cannot stay without events.
            UltraGrid1.EventManager.AllEventsEnabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Sets _InAction and then suspends grid events, painting and row synchronization. Each step is
    ''' undone in DataLoad_After.
    ''' </summary>
    Public Sub DataLoad_Before()
        ' Reports a task left in _objTask from an earlier load. The load continues after the
        ' message.
        If _objTask IsNot Nothing Then MsgBox("DataLoad", MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, "TASK")
        _InAction = True
        'pendent zum EndUpdate finally
        UltraGrid1.EventManager.AllEventsEnabled = False
        'pendent zum EndUpdate finally
        UltraGrid1.BeginUpdate()
        'pendent zum ResumeRowSynchronization finally
        UltraGrid1.SuspendRowSynchronization()
    End Sub
    ''' <summary>
    ''' Creates a dialog-style MyTask titled with the localized "msg_DataLoad" text, adds a single
    ''' task that runs DataLoadAction, and waits in Run with the TaskTimeoutDataLoad limit.
    ''' </summary>
    Public Sub DataLoad_Task()
        _objTask = New SolmeFen.MyTask(Me, SolmeFen.MyTask.enumMyTask.mtDialog, clsGlobal.Rm.GetString("msg_DataLoad", "Daten laden"))

        '1 Task
        _objTask.TaskAdd(New Threading.Tasks.Task(Sub() DataLoadAction(_objTask)))

        _objTask.Run(Me, clsGlobal.TaskTimeoutDataLoad)
        ' Cleared once Run returns, so DataLoad_Before sees Nothing on the next load.
        _objTask = Nothing
    End Sub
    ''' <summary>
    ''' Undoes DataLoad_Before in reverse order. Events are enabled and _InAction is cleared before
    ''' the first visible row is activated. If that activation raises AfterRowActivate, its
    ''' DataRefresh can therefore start TimerUpdate and fill the owner's controls.
    ''' </summary>
    Public Sub DataLoad_After()
        'pendent zum ResumeRowSynchronization Before
        UltraGrid1.ResumeRowSynchronization()
        'pendent zum EndUpdate Before
        UltraGrid1.EndUpdate()
        'EventManager.AllEventsEnabled finally
        UltraGrid1.EventManager.AllEventsEnabled = True

        _InAction = False

        'erste Zeile
        MelneNor.UGrid.FirstVisibleRowActivate(UltraGrid1)
    End Sub

    ''' <summary>
    ''' Runs as the task body. It finds its progress entry by the current task id, reloads the
    ''' search values from the owner, counts the matching rows, and then fills NcData with a select
    ''' built from the grid's columns and optional sort. Its return value is whatever
    ''' MyTask.DataAdapterFill returns.
    ''' </summary>
    Public Function DataLoadAction(objMyTask As SolmeFen.MyTask) As Boolean
        Dim objProgress As SolmeFen.LorvotroProgressChangedEventArgs = Nothing
        Dim intTaskId = Threading.Tasks.Task.CurrentId
        If objMyTask IsNot Nothing Then
            objProgress = objMyTask.Item(intTaskId)
            objProgress.ProgressState = 3
            objProgress.ProgressText = "DataLoadAction_" & Name
            objProgress.ProgressValue = 0
        End If

        ' Removes all rows of the previous load, including the MACHINE rows that are merged back
        ' in below.
        _objDs.Clear()

        ' Precondition: the owner is a frmNstCfg whose ObjDs has a NestCfg table. The provider
        ' factory and connection string are also taken from it.
        Dim f As frmNstCfg = DirectCast(Owner, frmNstCfg)
        ' With 0 or 2+ NestCfg rows, the material and thickness from the previous load (initially
        ' "" and 0) are used unchanged. "" and 0 are the fallbacks passed to NZ.
        If f.ObjDs.Tables("NestCfg").Rows.Count = 1 Then
            _NstMaterial = clsGlobal.NZ(f.ObjDs.Tables("NestCfg").Rows(0)("CfgMaterial"), "")
            _NstMaterialthickness = clsGlobal.NZ(f.ObjDs.Tables("NestCfg").Rows(0)("CfgMaterialThickness"), 0)
        End If

        ' Commands, connection and adapter all come from the owner's factory. GetPfType later
        ' derives the dialect for ORDER BY from the command's type name.
        Dim objDbPf As System.Data.Common.DbProviderFactory = f.dbDc.Pf

        Using objDbCnn As System.Data.Common.DbConnection = objDbPf.CreateConnection
            objDbCnn.ConnectionString = f.dbDc.CnnStr

            ' A connection just created by the factory is closed, so it is opened here. It stays
            ' open for both commands and the fill.
            If objDbCnn.State = ConnectionState.Closed Then objDbCnn.Open()

            Dim objDbCmdRec As System.Data.Common.DbCommand = Nothing
            Dim strSqlRec As String = ""
            Dim objDbCmdSel As System.Data.Common.DbCommand = Nothing
            Dim strSqlSel As String = ""

            ' MACHINE rows are copied from the global cache into the local dataset on each load.
            ' AcceptChanges marks them as unchanged.
            _objDs.Tables("MACHINE").Merge(clsGlobal.DsNcDataMachine.Tables("MACHINE"))
            _objDs.Tables("MACHINE").AcceptChanges()

            ' The column list reflects the grid as it stands now: required columns plus visible
            ' ones, so columns hidden in the grid are not fetched.
            Dim strCols As String = GetSqlCols()

            ' Both branches require sheet data type, NestStatus 0, matching material and
            ' thickness, and either NestShtType 0 or type 1 with NestShtCount > 0. They also
            ' exclude any file listed in NestCfgSheet for a different workstation/user pair. A
            ' sheet reserved by WS1/USER1 therefore still shows for WS1/USER1 but is hidden from
            ' WS2/USER1.
            If _NstSelFlagCfgSht = 0 Then
                strSqlRec = "SELECT COUNT(*) FROM NcData " & _
                            "WHERE Filename Not In (SELECT CfgSheetFilename FROM NestCfgSheet " & _
                                                   "Where Not(CfgSheetWsId=@WsId AND CfgSheetUserId=@UserId)) " & _
                              "AND DataType = @DataType " & _
                              "AND (NestShtType = 0 OR (NestShtType = 1 AND NestShtCount > 0)) " & _
                              "AND Material = @Material " & _
                              "AND Materialthickness = @Materialthickness " & _
                              "AND NestStatus = 0"
                ' The select shares the count's WHERE clause, so _intRecords describes the same
                ' set the fill reads.
                strSqlSel = "SELECT " & strCols & " " & _
                            "FROM NcData " & _
                            "WHERE Filename Not In (SELECT CfgSheetFilename FROM NestCfgSheet " & _
                                                   "Where Not(CfgSheetWsId=@WsId AND CfgSheetUserId=@UserId)) " & _
                              "AND DataType = @DataType " & _
                              "AND (NestShtType = 0 OR (NestShtType = 1 AND NestShtCount > 0)) " & _
                              "AND Material = @Material " & _
                              "AND Materialthickness = @Materialthickness " & _
                              "AND NestStatus = 0"
            Else
                ' Same filters as above plus "DataArchive <> 0", chosen when NstSelFlagCfgSht is
                ' not 0.
                strSqlRec = "SELECT COUNT(*) FROM NcData " & _
                            "WHERE Filename Not In (SELECT CfgSheetFilename FROM NestCfgSheet " & _
                                                   "Where Not(CfgSheetWsId=@WsId AND CfgSheetUserId=@UserId)) " & _
                              "AND DataType = @DataType " & _
                              "AND DataArchive <> 0 " & _
                              "AND (NestShtType = 0 or (NestShtType = 1 AND NestShtCount > 0)) " & _
                              "AND Material = @Material " & _
                              "AND Materialthickness = @Materialthickness " & _
                              "AND NestStatus = 0"
                strSqlSel = "SELECT " & strCols & " " & _
                            "FROM NcData " & _
                            "WHERE Filename Not In (SELECT CfgSheetFilename FROM NestCfgSheet " & _
                                                   "Where Not(CfgSheetWsId=@WsId AND CfgSheetUserId=@UserId)) " & _
                              "AND DataType = @DataType " & _
                              "AND DataArchive <> 0 " & _
                              "AND (NestShtType = 0 or (NestShtType = 1 AND NestShtCount > 0)) " & _
                              "AND Material = @Material " & _
                              "AND Materialthickness = @Materialthickness " & _
                              "AND NestStatus = 0"
            End If

            ' The count command gets the same five named parameters as the select. CommandFix is
            ' applied to each command once its parameters are in place and before it is executed.
            objDbCmdRec = objDbPf.CreateCommand()
            objDbCmdRec.CommandText = strSqlRec
            objDbCmdRec.Parameters.Add(BrariTro.clsDbPf.CreateParameter(objDbCmdRec, "@WsId", DbType.String, 50, _WsId))
            objDbCmdRec.Parameters.Add(BrariTro.clsDbPf.CreateParameter(objDbCmdRec, "@UserId", DbType.String, 50, _UserId))
            ' DataType is bound as Int16 from enumCamDataType.Sht.
            objDbCmdRec.Parameters.Add(BrariTro.clsDbPf.CreateParameter(objDbCmdRec, "@DataType", DbType.Int16, JalleLia.enumCamDataType.Sht))
            objDbCmdRec.Parameters.Add(BrariTro.clsDbPf.CreateParameter(objDbCmdRec, "@Material", DbType.String, 50, _NstMaterial))
            objDbCmdRec.Parameters.Add(BrariTro.clsDbPf.CreateParameter(objDbCmdRec, "@Materialthickness", DbType.Double, _NstMaterialthickness))
            objDbCmdRec.Connection = objDbCnn

            BrariTro.clsDbPf.CommandFix(objDbCmdRec)

            ' Val turns the scalar into a number, which is stored as an Integer. A count of 42
            ' gives _intRecords = 42.
            _intRecords = Val(objDbCmdRec.ExecuteScalar())

            If objProgress IsNot Nothing Then
                ' The progress maximum is the counted total, so fill progress is measured against
                ' it.
                objProgress.ProgressMax = _intRecords
            End If

            objDbCmdSel = objDbPf.CreateCommand()

            'ORDER BY 
            If clsGlobal.StA("SqlOrderBy", False) Then
                Dim strSqlOrderBy As String = GetSqlOrderBy(BrariTro.clsDbPf.GetPfType(objDbCmdSel.GetType.ToString))
                If strSqlOrderBy.Length > 0 Then
                    strSqlSel &= " ORDER BY " & strSqlOrderBy
                End If
            End If
            'ORDER BY 

            objDbCmdSel.CommandText = strSqlSel
            objDbCmdSel.Connection = objDbCnn
            objDbCmdSel.Parameters.Add(BrariTro.clsDbPf.CreateParameter(objDbCmdSel, "@WsId", DbType.String, 50, _WsId))
            objDbCmdSel.Parameters.Add(BrariTro.clsDbPf.CreateParameter(objDbCmdSel, "@UserId", DbType.String, 50, _UserId))
            objDbCmdSel.Parameters.Add(BrariTro.clsDbPf.CreateParameter(objDbCmdSel, "@DataType", DbType.Int16, JalleLia.enumCamDataType.Sht))
            objDbCmdSel.Parameters.Add(BrariTro.clsDbPf.CreateParameter(objDbCmdSel, "@Material", DbType.String, 50, _NstMaterial))
            objDbCmdSel.Parameters.Add(BrariTro.clsDbPf.CreateParameter(objDbCmdSel, "@Materialthickness", DbType.Double, _NstMaterialthickness))
            BrariTro.clsDbPf.CommandFix(objDbCmdSel)

            Dim objDbDa As System.Data.Common.DbDataAdapter
            objDbDa = objDbPf.CreateDataAdapter
            objDbDa.SelectCommand = objDbCmdSel

            ' The adapter runs on the connection that is already open, so the fill leaves it open
            ' until the explicit Close below.
            DataLoadAction = SolmeFen.MyTask.DataAdapterFill(objMyTask, objDbDa, _objDs.Tables("NcData"))

            If objDbCnn.State = ConnectionState.Open Then objDbCnn.Close()
        End Using

        ' Fetched rows are marked unchanged before the grid shows them.
        _objDs.AcceptChanges()

        ' Captions and input masks need the bands and columns that exist after the fill.
        UltraGridColInit()
    End Function

    ''' <summary>
    ''' For each LayCol row and each non-hidden band, if the band has a column with the row's Key,
    ''' the caption goes onto the matching DataTable column and the input mask onto the grid column.
    ''' A band key is either a table name in _objDs or the name of one of its relations.
    ''' </summary>
    Private Sub UltraGridColInit()
        Try
            With UltraGrid1
                For Each row As DataRow In clsGlobal.DsLayCols.Tables("LayCol").Rows
                    For Each band As Infragistics.Win.UltraWinGrid.UltraGridBand In .DisplayLayout.Bands
                        If Not band.Hidden Then
                            Dim dt As DataTable = Nothing

                            ' The root band's key is the bound table's name ("NcData"). Any other
                            ' band key is looked up as a relation, and its child table is used.
                            If _objDs.Tables.Contains(band.Key) Then
                                dt = _objDs.Tables(band.Key)
                            Else
                                dt = _objDs.Relations(band.Key).ChildTable
                            End If

                            If band.Columns.Exists(row("Key")) Then
                                Dim colFrom As Infragistics.Win.UltraWinGrid.UltraGridColumn = band.Columns(row("Key"))
                                dt.Columns(colFrom.Key).Caption = row("Caption")
                                MelneNor.UGrid.SetColMaskInput(row, colFrom)
                            End If
                        End If
                    Next band

                Next row
            End With
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the ORDER BY list from band 0's sorted columns in their sort order, skipping columns
    ''' with no sort indicator. For SQLite and Oracle, explicit NULLS FIRST/LAST clauses place NULLs
    ''' before values when ascending and after them when descending. Example on Oracle: Material
    ''' ascending, then Filename descending, gives "Material ASC NULLS FIRST, Filename DESC NULLS
    ''' LAST". No sorted columns gives "".
    ''' </summary>
    Private Function GetSqlOrderBy(ByVal intPfType As BrariTro.EnumPfType) As String
        Dim listOrderBy As New List(Of String)

        For Each col As Infragistics.Win.UltraWinGrid.UltraGridColumn In UltraGrid1.DisplayLayout.Bands(0).SortedColumns
            If col.SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Ascending Then
                If intPfType = BrariTro.EnumPfType.SqLite Or _
                   intPfType = BrariTro.EnumPfType.Oracle Then
                    listOrderBy.Add(String.Format("{0} {1}", col.Key, "ASC NULLS FIRST"))
                Else
                    listOrderBy.Add(String.Format("{0} {1}", col.Key, "ASC"))
                End If
            ElseIf col.SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Descending Then
                If intPfType = BrariTro.EnumPfType.SqLite Or _
                   intPfType = BrariTro.EnumPfType.Oracle Then
                    listOrderBy.Add(String.Format("{0} {1}", col.Key, "DESC NULLS LAST"))
                Else
                    listOrderBy.Add(String.Format("{0} {1}", col.Key, "DESC"))
                End If
            End If
        Next col

        If listOrderBy.Count = 0 Then
            Return ""
        Else
            Return Join(listOrderBy.ToArray, ", ")
        End If
    End Function

    ''' <summary>
    ''' Column keys go into the SQL as they stand, and matching on the required names ignores case.
    ''' Example: required Filename (hidden), other column ColA visible and ColB hidden gives
    ''' "Filename, ColA", and also any other required keys present.
    ''' </summary>
    Private Function GetSqlCols() As String
        Dim listCols As New List(Of String)
        Dim col As Infragistics.Win.UltraWinGrid.UltraGridColumn

        ' Filename, Machine, DataType, NestShtType, NestShtCount, Material, MaterialThickness and
        ' MaterialFormat are fetched even when hidden. NstCfgShtAdd reads Filename, NestShtType,
        ' NestShtCount, Material, MaterialThickness and MaterialFormat from the cells. Any other
        ' column is fetched only while it is visible.
        For Each col In UltraGrid1.DisplayLayout.Bands(0).Columns
            If col.Key.ToLower = "filename" Then
                listCols.Add(col.Key)
            ElseIf col.Key.ToLower = "machine" Then
                listCols.Add(col.Key)
            ElseIf col.Key.ToLower = "datatype" Then
                listCols.Add(col.Key)
            ElseIf col.Key.ToLower = "nestshttype" Then
                listCols.Add(col.Key)
            ElseIf col.Key.ToLower = "nestshtcount" Then
                listCols.Add(col.Key)
            ElseIf col.Key.ToLower = "material" Then
                listCols.Add(col.Key)
            ElseIf col.Key.ToLower = "materialthickness" Then
                listCols.Add(col.Key)
            ElseIf col.Key.ToLower = "materialformat" Then
                listCols.Add(col.Key)
            ElseIf Not col.Hidden Then
                listCols.Add(col.Key)
            End If
        Next col

        ' An empty band yields "*", so the select still returns every column.
        If listCols.Count = 0 Then
            Return "*"
        Else
            Return Join(listCols.ToArray, ", ")
        End If
    End Function

    Public Sub Clear()
    End Sub

    Public Sub SaveLayout()
        Try
            If Not clsGlobal.bolLayoutRemove Then
                If clsGlobal.LayoutSave Then
                    Dim strFilename As String
                    strFilename = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Name, "UltraDockManager1"))
                End If
            End If
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Does nothing when CharacterCasingCount is 0. Otherwise the column key is mapped to its
    ''' LayCol name, looked up by primary key, and the row's CharacterCasing is applied to the
    ''' edited cell. Exceptions are swallowed, so a failure never interrupts editing.
    ''' </summary>
    Private Sub UltraGrid1_AfterCellUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellUpdate
        Try
            If clsGlobal.CharacterCasingCount = 0 Then Exit Sub

            Dim strColName As String = clsNst.GetLayColName(e.Cell.Column.Key)
            Dim rowLayCol As DataRow = clsGlobal.DsLayCols.Tables("LayCol").Rows.Find(strColName)
            If Not IsNothing(rowLayCol) Then
                ' The stored value is converted implicitly to the CharacterCasing enum.
                Dim cc As System.Windows.Forms.CharacterCasing = rowLayCol("CharacterCasing")
                MelneNor.UGrid.CellValueCharacterCasing(e.Cell, cc)
            End If
        Catch ex As System.Exception
        End Try
    End Sub

    Private Sub UltraGrid1_AfterSelectChange(sender As Object, e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles UltraGrid1.AfterSelectChange
        Try
            ' Re-applies the active-row appearance whenever the selection changes.
            MelneNor.UGrid.ChangeActiveRowAppearance(sender, clsGlobal.StA)
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UltraGrid1.KeyUp
        Try
            ' Ctrl+A selects all rows, and F3 is handed to FilterRowF3. Both react on key release.
            If e.Control And e.KeyCode = Keys.A Then
                MelneNor.UGrid.SelectAll(UltraGrid1)
            ElseIf e.KeyCode = Keys.F3 Then
                MelneNor.UGrid.FilterRowF3(UltraGrid1)
            End If
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Works out which UI element the mouse was released on and opens the matching popup. The
    ''' row-selector header or intersection opens the property menu, a band-0 row selector the rows
    ''' menu, and a header's text the column menu. Any click outside a cell first leaves edit mode,
    ''' and nothing further happens while a data cell is still being edited.
    ''' </summary>
    Private Sub UltraGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseUp
        Try
            Dim gridTag As Infragistics.Win.UltraWinGrid.UltraGrid = sender
            Dim elementClicked As Infragistics.Win.UIElement = gridTag.DisplayLayout.UIElement.LastElementEntered
            If elementClicked Is Nothing Then Exit Sub
            ' A non-Nothing header context is what later separates a header caption from other
            ' text elements.
            Dim ch As Infragistics.Win.UltraWinGrid.ColumnHeader = elementClicked.GetContext(GetType(Infragistics.Win.UltraWinGrid.ColumnHeader))
            If IsNothing(CType(elementClicked.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridCell)), Infragistics.Win.UltraWinGrid.UltraGridCell)) Then
                gridTag.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
            End If

            If Not IsNothing(gridTag.ActiveCell) AndAlso gridTag.ActiveCell.IsDataCell AndAlso gridTag.ActiveCell.IsInEditMode Then
                Exit Sub
            End If

            If TypeOf elementClicked Is Infragistics.Win.UltraWinGrid.RowSelectorHeaderUIElement Or _
               TypeOf elementClicked Is Infragistics.Win.UltraWinGrid.RowColRegionIntersectionUIElement Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    UltraToolbarsManager1.ShowPopup("MenuPopupProperty")
                End If
            ElseIf TypeOf elementClicked Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    Dim MyRow As Infragistics.Win.UltraWinGrid.UltraGridRow = gridTag.ActiveRow

                    If IsNothing(MyRow) Then Exit Sub

                    ' The rows menu appears only for top-level rows. The default layout is
                    ' single-band.
                    If MyRow.Band.Index = 0 Then
                        UltraToolbarsManager1.ShowPopup("MenuPopupRows")
                    End If

                ElseIf e.Button = Windows.Forms.MouseButtons.Left Then

                End If

            ElseIf TypeOf elementClicked Is Infragistics.Win.TextUIElement And ch IsNot Nothing Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    UltraToolbarsManager1.ShowPopup("MenuPopupColumn")
                End If

            Else
                ' Some other element.  Just let the button propagate thru.
            End If

        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches on tool keys registered in UltraTbsMngInit. Empty, ToolEdit and ToolSave do
    ''' nothing, and any other unknown key is shown in a message box.
    ''' </summary>
    Private Sub UltraToolbarsManager1_ToolClick(sender As Object, e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            If e.Tool.Key = "" Then
            ElseIf e.Tool.Key = "ToolCustomize" Then
                UltraToolbarsManager1.Customize()
            ElseIf e.Tool.Key = "ToolEdit" Then
            ElseIf e.Tool.Key = "ToolSave" Then
            ElseIf e.Tool.Key = "ToolSortOff" Then
                ' Removes the grid sort. The next load then sends no ORDER BY, even with
                ' SqlOrderBy enabled.
                UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Clear()
            ElseIf e.Tool.Key = "ToolPropertyColumns" Then
                MelneNor.UGrid.ShowPropertyColumns(UltraGrid1)
            ElseIf e.Tool.Key = "ToolPropertyGrid" Then
                MelneNor.UGrid.ShowPropertyGrid(UltraGrid1, , , , clsGlobal.StU, clsGlobal.LayoutSave)
            ElseIf e.Tool.Key = "ToolResetLayoutUg" Then
                ResetLayoutUg()
            ElseIf e.Tool.Key = "ToolSaveLayoutUg" Then
                SaveLayoutUg()
            ElseIf e.Tool.Key = "ToolNstShtSel" Then
                Dim bolTmp As Boolean
                ' Adds the selection like the OK button but leaves the dialog open. The result is
                ' not used.
                bolTmp = NstCfgShtAdd()
            ElseIf e.Tool.Key = "ToolRowsRefresh" Then
                ' Reloads with the current column visibility and sort, so layout changes take
                ' effect in the SQL.
                DataLoad()
            Else
                MsgBox(e.Tool.Key)
            End If
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#Region "StatusStrip"
    ''' <summary>
    ''' Adds six items in this order: Status (springs), Progress (hidden), Select, Filter, Sort and
    ''' a fixed-width Space. StatusStripText and NstCfgShtAdd find them by these names. A string
    ''' lookup that finds nothing returns Nothing, so renaming an item breaks those callers.
    ''' </summary>
    Private Sub StatusStripInit()
        Try
            Dim tssl As ToolStripStatusLabel = Nothing

            tssl = New ToolStripStatusLabel
            tssl.Name = "Status"
            tssl.Spring = True
            tssl.TextAlign = ContentAlignment.MiddleLeft
            tssl.Text = ""
            StatusStrip1.Items.Add(tssl)

            Dim tspb As System.Windows.Forms.ToolStripProgressBar
            tspb = New ToolStripProgressBar
            tspb.Name = "Progress"
            tspb.Visible = False
            StatusStrip1.Items.Add(tspb)

            tssl = New ToolStripStatusLabel
            tssl.Name = "Select"
            tssl.TextAlign = ContentAlignment.MiddleLeft
            tssl.Text = ""
            tssl.BorderSides = ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(tssl)

            tssl = New ToolStripStatusLabel
            tssl.Name = "Filter"
            tssl.TextAlign = ContentAlignment.MiddleLeft
            tssl.Text = ""
            tssl.BorderSides = ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(tssl)

            tssl = New ToolStripStatusLabel
            tssl.Name = "Sort"
            tssl.TextAlign = ContentAlignment.MiddleLeft
            tssl.Text = ""
            tssl.BorderSides = ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(tssl)

            tssl = New ToolStripStatusLabel
            tssl.Name = "Space"
            tssl.TextAlign = ContentAlignment.MiddleLeft
            tssl.Text = ""
            tssl.BorderSides = ToolStripStatusLabelBorderSides.Left
            tssl.AutoSize = False
            ' The fixed 155-pixel width only applies because AutoSize is turned off first.
            tssl.Width = 155
            StatusStrip1.Items.Add(tssl)

        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the active row's 1-based visible position, the counts and the sort state. Example:
    ''' 500 counted, 120 filtered in, active visible index 4 gives "5 of 120 of 500" in tomato red.
    ''' Narrowing rows with the grid's filter row also drops below _intRecords, so red appears then
    ''' too.
    ''' </summary>
    Private Sub StatusStripText()

        Try
            Dim RowVisibleIndex As Integer = 0
            If Not UltraGrid1.ActiveRow Is Nothing Then
                RowVisibleIndex = UltraGrid1.ActiveRow.VisibleIndex + 1
            End If

            With StatusStrip1
                If UltraGrid1.Rows.FilteredInRowCount < _intRecords Then
                    .Items("Status").ForeColor = Color.Tomato
                    .Items("Status").Text = clsGlobal.Rm.GetString("Status_Status_FillCancel", "Datensatz: {0} von {1} abgerufenen von {2}!", RowVisibleIndex, UltraGrid1.Rows.FilteredInRowCount, _intRecords)
                Else
                    .Items("Status").ForeColor = SystemColors.ControlText
                    .Items("Status").Text = clsGlobal.Rm.GetString("Status_Status", "Datensatz: {0} von {1}", RowVisibleIndex, UltraGrid1.Rows.FilteredInRowCount)
                End If

                .Items("Select").Text = clsGlobal.Rm.GetString("Status_Select", "Markiert: {0}", UltraGrid1.Selected.Rows.Count)
                ' The argument is a Boolean. 500 rows with 120 filtered in gives 380 <> 0, so True
                ' is shown.
                .Items("Filter").Text = clsGlobal.Rm.GetString("Status_Filter", "Gefilter: {0}", UltraGrid1.Rows.Count - UltraGrid1.Rows.FilteredInRowCount <> 0)
                .Items("Sort").Text = clsGlobal.Rm.GetString("Status_Sort", "Sortiert: {0}", UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Count)
            End With

        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the status text, then restarts TimerUpdate so the owner is updated once, an interval
    ''' after the last activation. With 500 ms and five rows activated 200 ms apart, only one tick
    ''' follows, 500 ms after the fifth row. No restart happens during a load.
    ''' </summary>
    Private Sub DataRefresh()
        Try
            StatusStripText()

            With TimerUpdate
                .Stop()
                If Not _InAction Then .Start()
            End With
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Every activation restyles the active row and goes through the debounced DataRefresh.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowActivate(sender As Object, e As EventArgs) Handles UltraGrid1.AfterRowActivate
        Try
            MelneNor.UGrid.ChangeActiveRowAppearance(sender, clsGlobal.StA)
            DataRefresh()
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub dlgNstCfgShtSel_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            ' Paints the newly shown dialog before DataLoad occupies the UI thread.
            Me.Update()
            DataLoad()
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Try
            ' Setting DialogResult before Close tells the caller the dialog was cancelled.
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Closes with OK only when NstCfgShtAdd returns True. That includes having no visible or
    ''' selected rows, so OK then closes without changes. Cancelling the count prompt or an error
    ''' keeps the dialog open.
    ''' </summary>
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Try
            If NstCfgShtAdd() Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Asks for a count and adds or updates one NestCfgSheet row in the owner per selected grid
    ''' row, keyed by workstation, user and Filename. Returns True when nothing is visible or
    ''' selected and after a completed add, and False when the prompt is cancelled or an exception
    ''' occurs.
    ''' </summary>
    Private Function NstCfgShtAdd() As Boolean
        Try
            ' No rows pass the filter, so there is nothing to add and the caller may close.
            If UltraGrid1.Rows.FilteredInRowCount = 0 Then
                Return True
            End If

            ' With nothing selected, the active row is selected so it can still be added.
            If UltraGrid1.Selected.Rows.Count = 0 Then
                MelneNor.UGrid.SelectActiveRow(UltraGrid1)
            End If

            If UltraGrid1.Selected.Rows.Count = 0 Then
                Return True
            End If

            Dim intShtCount As Integer = 0
            ' Integer prompt prefilled with the last count. The entered value is returned through
            ' intShtCount.
            If MelneNor.MyInputBox.Show(MelneNor.enumInputBoxType.Integer, clsGlobal.Rm.GetString("Msg_InfoNstShtSel_Prompt", "Anzahl"), clsGlobal.Rm.GetString("Msg_InfoNstShtSel_Title", "Blech hinzufügen"), _intShtCount.ToString, intShtCount, clsGlobal.Rm.GetImage("Button_Accept", clsGlobal.Size16), clsGlobal.Rm.GetImage("Button_Cancel", clsGlobal.Size16)) <> Windows.Forms.DialogResult.OK Then
                Return False
            End If

            ' Kept for the next prompt and saved in FormClosing.
            _intShtCount = intShtCount

            Me.UseWaitCursor = True
            Dim f As frmNstCfg = DirectCast(Owner, frmNstCfg)
            Dim ToolStripProgressBar As System.Windows.Forms.ToolStripProgressBar
            ToolStripProgressBar = StatusStrip1.Items("Progress")

            ' Events are off so the Activate calls in the loop do not run AfterRowActivate,
            ' DataRefresh or the timer for each row.
            UltraGrid1.EventManager.AllEventsEnabled = False
            ToolStripProgressBar.Value = 0
            ToolStripProgressBar.Minimum = 0
            ' One step per selected row plus one after the loop. Three rows give a maximum of 4,
            ' reached as 1, 2, 3 and then 4.
            ToolStripProgressBar.Maximum = UltraGrid1.Selected.Rows.Count + 1
            ToolStripProgressBar.Visible = True
            StatusStrip1.Refresh()
            UltraGrid1.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False

            'gleiche Datensätze aufbereiten
            UltraGrid1.Selected.Rows.Sort()

            ' The loop runs over a copy of the selection rather than the live Selected collection.
            ' Each row's Selected flag is checked again when it is reached.
            Dim arrUgRow((UltraGrid1.Selected.Rows.Count - 1)) As Infragistics.Win.UltraWinGrid.UltraGridRow
            UltraGrid1.Selected.Rows.CopyTo(arrUgRow, 0)

            Dim intCfgCount As Integer = 0
            Dim intUtilCount As Integer = 0
            Dim dblWidth As Double = 0
            Dim dblHeight As Double = 0

            For Each ugRow As Infragistics.Win.UltraWinGrid.UltraGridRow In arrUgRow
                If ugRow.Selected Then
                    ugRow.Activate()

                    ToolStripProgressBar.Value += 1

                    ' NestShtCount caps the count for rows whose NestShtType is not 0. With type 0
                    ' the entered count is used as is.
                    intCfgCount = clsGlobal.NZ(ugRow.Cells("NestShtCount").Value, 0)
                    intUtilCount = clsGlobal.NZ(ugRow.Cells("NestShtType").Value, 0)

                    ' "3000x1500" gives width 3000 and height 1500. "2500,5 X 1250" is lowered,
                    ' split at "x", and the comma is turned into a point, giving 2500.5 and 1250
                    ' because Val ignores the spaces. An empty format leaves both at 0.
                    Dim strFormat() As String = clsGlobal.NZ(ugRow.Cells("MaterialFormat").Value, "").ToLower.Split("x")
                    dblWidth = 0
                    If strFormat.Count > 0 Then dblWidth = Val(strFormat(0).Replace(",", "."))
                    dblHeight = 0
                    If strFormat.Count > 1 Then dblHeight = Val(strFormat(1).Replace(",", "."))

                    With f.ObjDs.Tables("NestCfgSheet")
                        Dim row As DataRow
                        ' Rows.Find needs NestCfgSheet's primary key to be WsId, UserId and
                        ' Filename, in that order.
                        row = f.ObjDs.Tables("NestCfgSheet").Rows.Find(New Object() {_WsId, _UserId, ugRow.Cells("Filename").Value})

                        If Not row Is Nothing Then
                            ' An existing row adds the new count to the stored one. Stored 2 plus
                            ' entered 3 gives 5. With NestShtType 1 and NestShtCount 4 the result
                            ' is capped to 4, and with type 0 it stays 5.
                            Dim intSheetCount As Integer = intShtCount + clsGlobal.NZ(row("CfgSheetCount"), 0)
                            If intUtilCount = 0 Then
                                row("CfgSheetCount") = intSheetCount
                            Else
                                If intCfgCount < intSheetCount Then
                                    row("CfgSheetCount") = intCfgCount
                                Else
                                    row("CfgSheetCount") = intSheetCount
                                End If
                            End If
                        Else
                            ' A new row gets the entered count, capped to NestShtCount for
                            ' non-zero types, together with material, thickness and the parsed
                            ' width and height.
                            row = f.ObjDs.Tables("NestCfgSheet").NewRow
                            row("CfgSheetWsId") = _WsId
                            row("CfgSheetUserId") = _UserId
                            row("CfgSheetFilename") = ugRow.Cells("Filename").Value
                            If intUtilCount = 0 Then
                                row("CfgSheetCount") = intShtCount
                            Else
                                If intCfgCount < intShtCount Then
                                    row("CfgSheetCount") = intCfgCount
                                Else
                                    row("CfgSheetCount") = intShtCount
                                End If
                            End If

                            row("CfgSheetMaterial") = ugRow.Cells("Material").Value
                            row("CfgSheetMaterialThickness") = ugRow.Cells("MaterialThickness").Value

                            row("CfgSheetWidth") = dblWidth
                            row("CfgSheetHeight") = dblHeight

                            For Each col As DataColumn In row.Table.Columns
                                ' Every column not prefixed "CfgSheet" (any case) is copied from
                                ' the grid cell with the same name. A column the grid band lacks
                                ' is reported by name and left unset.
                                If Not col.ColumnName.StartsWith("CfgSheet", StringComparison.CurrentCultureIgnoreCase) Then
                                    If ugRow.Band.Columns.Exists(col.ColumnName) Then
                                        row(col.ColumnName) = ugRow.Cells(col.ColumnName).Value
                                    Else
                                        MelneNor.MyMsgBox.Show(col.ColumnName)
                                    End If
                                End If
                            Next col

                            ' The row is added only after all its fields are filled.
                            .Rows.Add(row)
                        End If
                    End With
                End If
            Next ugRow
            ' Final step, which brings the bar to its Maximum.
            ToolStripProgressBar.Value += 1
            ToolStripProgressBar.Visible = False
            UltraGrid1.EventManager.AllEventsEnabled = True

            ' The owner refreshes its data and grid after all rows are written.
            f.DataUpdate()
            f.UltraGrid1.Refresh()

            Return True

        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False

        Finally
            ' Finally also runs after the early returns above, so events and the cursor are always
            ' restored.
            UltraGrid1.EventManager.AllEventsEnabled = True
            Me.UseWaitCursor = False
        End Try
    End Function

    ''' <summary>
    ''' DefaultLayoutLoad may ask the user. Only on success are UltraGridInit2's defaults laid over
    ''' the loaded layout and the data rebound.
    ''' </summary>
    Private Sub ResetLayoutUg()
        Try
            If ResetLayoutUg2(True) Then
                UltraGridInit2()
            End If
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' The NcData table name, layout file and key are passed to DefaultLayoutLoad, and its result
    ''' is returned. Load calls this with showDlg False, ResetLayoutUg with True.
    ''' </summary>
    Private Function ResetLayoutUg2(showDlg As Boolean) As Boolean
        Dim listTables As New List(Of String)({_objDs.Tables("NcData").TableName})
        Return MelneNor.UGrid.DefaultLayoutLoad(_UgFilenameT, clsGlobal.StU, clsGlobal.LayoutSave, clsGlobal.StL, UltraGrid1, _UgKeyT, listTables, showDlg)
    End Function

    ''' <summary>
    ''' Stores the current grid layout under the same file name and key that ResetLayoutUg2 loads.
    ''' </summary>
    Private Sub SaveLayoutUg()
        Try
            Dim listTables As New List(Of String)({_objDs.Tables("NcData").TableName})
            MelneNor.UGrid.DefaultLayoutSave(_UgFilenameT, clsGlobal.StU, clsGlobal.LayoutSave, clsGlobal.StL, UltraGrid1, _UgKeyT, listTables)
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the DataRow behind the active grid row. It returns Nothing when no row is active or
    ''' the active row is not a data row.
    ''' </summary>
    Private Function GetActiveDataRow() As DataRow
        With UltraGrid1
            If Not .ActiveRow Is Nothing Then
                If .ActiveRow.IsDataRow Then
                    Return DirectCast(.ActiveRow.ListObject, DataRowView).Row
                End If
            End If
        End With

        Return Nothing
    End Function

    ''' <summary>
    ''' Acts as a one-shot: it stops itself, then sends the active data row to the owner's
    ''' NstCtrlsUpdate under the localized "NstOrdSelSht" caption. When there is no data row, it
    ''' calls NstCtrlsClear instead.
    ''' </summary>
    Private Sub TimerUpdate_Tick(sender As Object, e As EventArgs) Handles TimerUpdate.Tick
        Try
            TimerUpdate.Stop()
            Dim row As DataRow = GetActiveDataRow()
            Dim f As frmNstCfg = DirectCast(Owner, frmNstCfg)
            If row Is Nothing Then
                f.NstCtrlsClear(clsGlobal.Rm.GetString("NstOrdSelSht", "Blech"))
            Else
                f.NstCtrlsUpdate(clsGlobal.Rm.GetString("NstOrdSelSht", "Blech"), row)
            End If
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' A double-click adds the selection but leaves the dialog open, and the result is not used.
    ''' </summary>
    Private Sub UltraGrid1_DoubleClickRow(sender As Object, e As Infragistics.Win.UltraWinGrid.DoubleClickRowEventArgs) Handles UltraGrid1.DoubleClickRow
        Try
            NstCfgShtAdd()
        Catch ex As System.Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
