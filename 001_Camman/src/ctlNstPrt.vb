''' <summary>
''' Shows NestAsm rows joined with their NcData records for one file in an Infragistics grid, lets
''' the user edit only AsmPrtMaterial and AsmPrtCount, and writes changes back in one transaction.
''' Init must run first: it creates the dataset, the toolbar and ribbon, the grid layout and the
''' status strip. DataLoad then takes the file name and the connection from the parent frmData,
''' fills the NstPrt table and builds the data adapter that DataUpdate needs. Row insert, update and
''' delete events, the Save tool and a left click on a row selector all save through DataUpdate.
''' </summary>
Public Class ctlNstPrt

#Region "Fields"

    ''' <summary>
    ''' Holds the MelneNor.UTbsMngEvent built over the toolbar manager at the end of
    ''' UltraTbsMngInit, so the object stays referenced for the control's lifetime.
    ''' </summary>
    Private _UTbsMngEvent As MelneNor.UTbsMngEvent
    Private _DisplayMode As Integer = 0
    ''' <summary>
    ''' Created in Init and cleared and refilled by each DataLoad. The grid stays bound to its
    ''' NstPrt table, so every method that reads or saves rows depends on Init having run.
    ''' </summary>
    Private _objDs As JalleLia.DsNcData = Nothing
    ''' <summary>
    ''' Read by BeforeToolDropdown to decide which of ToolSave and ToolEdit the rows menu shows. It
    ''' stays SingleEdit until SettingUpdate reads the user setting.
    ''' </summary>
    Private _dataEditMode As clsPGAllUsersSettings.enumDataEditMode = clsPGAllUsersSettings.enumDataEditMode.SingleEdit
    ''' <summary>
    ''' Passes a value from BeforeRowsDeleted to AfterRowsDeleted: the visible index of the row to
    ''' activate once the deletion is saved. It is reset to 0 after use.
    ''' </summary>
    Private _RowVisibleIndexAfterRowsDeleted As Integer = 0
    ''' <summary>
    ''' _UgFilenameT and _UgKeyT are passed unchanged to DefaultLayoutLoad and DefaultLayoutSave, so
    ''' resetting and saving the layout use the same name and key.
    ''' </summary>
    Private _UgFilenameT As String = "Ug_NstPrt"
    Private _UgKeyT As String = "Standard"
    ''' <summary>
    ''' Taken from the parent form on each DataLoad. An empty value selects the rows whose
    ''' AsmPrtFilename is null instead of matching a parameter.
    ''' </summary>
    Private _Filename As String
    ''' <summary>
    ''' Built in DataLoad and used by DataUpdate, so DataLoad must run before any save can succeed.
    ''' </summary>
    Private _objDaNestPrt As System.Data.Common.DbDataAdapter = Nothing
    ''' <summary>
    ''' The parent frmData, resolved the first time a method needs it through
    ''' clsGlobal.GetParentForm. The CType cast throws if the parent form is not a frmData.
    ''' </summary>
    Private _frmData1 As frmData = Nothing
    ''' <summary>
    ''' Checked by DataRefresh: while it is True the update timer is stopped and not restarted.
    ''' </summary>
    Private _InAction As Boolean = False
#End Region

#Region "Init"
    ''' <summary>
    ''' Order matters here: the dataset must exist before UltraGridInit or UltraGridInit2 binds the
    ''' grid to its NstPrt table, and the status strip items must exist before StatusStripText looks
    ''' them up.
    ''' </summary>
    Public Sub Init()
        Try

            With TimerUpdate
                .Stop()
                ' The interval is read through clsGlobal.StA, with 500 as its second argument. A
                ' Windows Forms timer rejects an interval below 1, so zero or negative values are
                ' raised to 1.
                Dim intInterval As Integer = CInt(clsGlobal.StA("DataTimerUpdateInterval", 500))
                If intInterval <= 0 Then intInterval = 1
                .Interval = intInterval
            End With
            _objDs = New JalleLia.DsNcData
            _objDs.Localize()

            UltraTbsMngInit()
            ' UltraGridInit returns False when no saved layout file exists (it has then already
            ' applied the built-in defaults) or when it fails. In either case ResetLayoutUg2 tries
            ' the stored default layout without showing a dialog.
            If Not UltraGridInit() Then
                ResetLayoutUg2(False)
            End If
            StatusStripInit()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' The menu logic only sees the cached _dataEditMode, so this must run again whenever the
    ''' DataEditMode setting changes. The integer from the setting is converted to the enum
    ''' implicitly.
    ''' </summary>
    Public Sub SettingUpdate()
        Try
            _dataEditMode = CInt(clsGlobal.StA("DataEditMode"))
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Describes every tool, popup menu, the docked toolbar and the ribbon as dictionaries keyed by
    ''' tool name, then hands them to MelneNor.UTbsMng.Init. The keys are the same strings that
    ''' ToolClick, BeforeToolDropdown and MouseUp use, so renaming a key here means renaming it
    ''' there too.
    ''' </summary>
    Private Sub UltraTbsMngInit()
        Try
            'Toolbars
            Dim dictTools As New Dictionary(Of String, MelneNor.cUT)
            ' F4 opens customization and F5 on ToolRowsRefresh reloads the data. The other tools
            ' get no shortcut.
            dictTools.Add("ToolCustomize", New MelneNor.cUT(MelneNor.enumToolType.ButtonTool, _
                                                                        Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, _
                                                                        System.Windows.Forms.Shortcut.F4, _
                                                                        False, _
                                                                        Nothing))
            dictTools.Add("ToolSortOff", New MelneNor.cUT(MelneNor.enumToolType.ButtonTool, _
                                                                        Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, _
                                                                        System.Windows.Forms.Shortcut.None, _
                                                                        False, _
                                                                        Nothing))
            dictTools.Add("ToolPropertyColumns", New MelneNor.cUT(MelneNor.enumToolType.ButtonTool, _
                                                                        Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, _
                                                                        System.Windows.Forms.Shortcut.None, _
                                                                        False, _
                                                                        Nothing))
            dictTools.Add("ToolPropertyGrid", New MelneNor.cUT(MelneNor.enumToolType.ButtonTool, _
                                                                        Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, _
                                                                        System.Windows.Forms.Shortcut.None, _
                                                                        False, _
                                                                        Nothing))

            dictTools.Add("ToolResetLayoutUg", New MelneNor.cUT(MelneNor.enumToolType.ButtonTool, _
                                                                        Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, _
                                                                        System.Windows.Forms.Shortcut.None, _
                                                                        False, _
                                                                        Nothing))
            dictTools.Add("ToolSaveLayoutUg", New MelneNor.cUT(MelneNor.enumToolType.ButtonTool, _
                                                                        Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, _
                                                                        System.Windows.Forms.Shortcut.None, _
                                                                        False, _
                                                                        Nothing))

            dictTools.Add("ToolSave", New MelneNor.cUT(MelneNor.enumToolType.ButtonTool, _
                                                                        Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, _
                                                                        System.Windows.Forms.Shortcut.None, _
                                                                        False, _
                                                                        Nothing))
            ' ToolEdit is the only state button. DataReadOnly checks or unchecks it so that the
            ' button follows the grid's edit state.
            dictTools.Add("ToolEdit", New MelneNor.cUT(MelneNor.enumToolType.StateButtonTool, _
                                                                        Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, _
                                                                        System.Windows.Forms.Shortcut.None, _
                                                                        False, _
                                                                        Nothing))

            dictTools.Add("ToolNstPrtSel", New MelneNor.cUT(MelneNor.enumToolType.ButtonTool, _
                                                                        Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, _
                                                                        System.Windows.Forms.Shortcut.None, _
                                                                        False, _
                                                                        Nothing))

            dictTools.Add("ToolRowsRefresh", New MelneNor.cUT(MelneNor.enumToolType.ButtonTool, _
                                                                        Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, _
                                                                        System.Windows.Forms.Shortcut.F5, _
                                                                        False, _
                                                                        Nothing))

            ' The popup menus list tool keys defined above. MouseUp shows MenuPopupRows on a row
            ' selector, MenuPopupColumn on a header and MenuPopupProperty on the grid corner.
            ' BeforeToolDropdown adjusts MenuPopupRows before it opens.
            dictTools.Add("MenuPopupRows", New MelneNor.cUT(MelneNor.enumToolType.PopupMenuTool, _
                                                                        Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, _
                                                                        System.Windows.Forms.Shortcut.None, _
                                                                        False, _
                                                                        New List(Of MelneNor.cUTP)(New MelneNor.cUTP() { _
                                                                        New MelneNor.cUTP("ToolSave", Infragistics.Win.DefaultableBoolean.Default), _
                                                                        New MelneNor.cUTP("ToolEdit", Infragistics.Win.DefaultableBoolean.Default), _
                                                                        New MelneNor.cUTP("ToolNstPrtSel", Infragistics.Win.DefaultableBoolean.True)})))
            dictTools.Add("MenuPopupColumn", New MelneNor.cUT(MelneNor.enumToolType.PopupMenuTool, _
                                                            Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, _
                                                            System.Windows.Forms.Shortcut.None, _
                                                            False, _
                                                            New List(Of MelneNor.cUTP)(New MelneNor.cUTP() { _
                                                                      New MelneNor.cUTP("ToolSortOff", Infragistics.Win.DefaultableBoolean.Default)})))

            dictTools.Add("MenuPopupProperty", New MelneNor.cUT(MelneNor.enumToolType.PopupMenuTool, _
                                                                        Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, _
                                                                        System.Windows.Forms.Shortcut.None, _
                                                                        False, _
                                                                        New List(Of MelneNor.cUTP)(New MelneNor.cUTP() { _
                                                                        New MelneNor.cUTP("ToolSortOff", Infragistics.Win.DefaultableBoolean.Default), _
                                                                        New MelneNor.cUTP("ToolPropertyColumns", Infragistics.Win.DefaultableBoolean.True), _
                                                                        New MelneNor.cUTP("ToolPropertyGrid", Infragistics.Win.DefaultableBoolean.Default), _
                                                                        New MelneNor.cUTP("ToolResetLayoutUg", Infragistics.Win.DefaultableBoolean.True), _
                                                                        New MelneNor.cUTP("ToolSaveLayoutUg", Infragistics.Win.DefaultableBoolean.Default), _
                                                                        New MelneNor.cUTP("ToolNstPrtSel", Infragistics.Win.DefaultableBoolean.True), _
                                                                        New MelneNor.cUTP("ToolRowsRefresh", Infragistics.Win.DefaultableBoolean.True), _
                                                                        New MelneNor.cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.True)})))
            'ToolbarsDock
            Dim dictToolbarsDock As New Dictionary(Of String, MelneNor.cUB)

            ' Only keys starting with Tool go on the docked bar, so the three Menu entries stay
            ' off it. The ten Tool entries above become the TbBar items, all docked on the right.
            Dim lstTp As New List(Of MelneNor.cUTP)
            For Each kvp As KeyValuePair(Of String, MelneNor.cUT) In dictTools
                If kvp.Key.StartsWith("Tool") Then lstTp.Add(New MelneNor.cUTP(kvp.Key, Infragistics.Win.DefaultableBoolean.False))
            Next
            dictToolbarsDock.Add("TbBar", New MelneNor.cUB(Infragistics.Win.UltraWinToolbars.DockedPosition.Right, 0, 0, _
                                                        False, False, _
                                                        lstTp))
            'Ribbon
            Dim dictRibbonTabs As Dictionary(Of String, MelneNor.cURT) = _
                UltraTbsMngInitRibbon()

            Dim lstCAdd As New List(Of String)
            ' The toolbar layout file name is built from Me.Name and the manager name, for example
            ' <Name>_UltraToolbarsManager1.xml under EvteVik.ComDocsAppUserDir, so each named
            ' control keeps its own toolbar file.
            Dim strFilename As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraToolbarsManager1"))
            MelneNor.UTbsMng.Init(Me.UltraToolbarsManager1, dictTools, dictToolbarsDock, dictRibbonTabs, strFilename, lstCAdd)
            MelneNor.UTbsMng.Localize(Me.UltraToolbarsManager1, clsGlobal.Rm, "Camman")

            Me.UltraToolbarsManager1.ToolbarSettings.AllowCustomize = Infragistics.Win.DefaultableBoolean.[True]

            ' The restore point is taken after localization and after customization is enabled, so
            ' it captures the fully set-up toolbar.
            Me.UltraToolbarsManager1.CreateRestorePoint()
            _UTbsMngEvent = New MelneNor.UTbsMngEvent(Me.UltraToolbarsManager1)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Builds three ribbon tabs: a tool tab with edit and filter groups, a nesting tab holding
    ''' ToolNstPrtSel, and a layout tab with column, reset, save and customize groups. Each group
    ''' maps to tool keys already defined in UltraTbsMngInit.
    ''' </summary>
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, MelneNor.cURT)
        Dim dictRibbonTabs As New Dictionary(Of String, MelneNor.cURT)

        Dim dictRibbonGroupsTool As New Dictionary(Of String, MelneNor.cURTG)
        dictRibbonGroupsTool.Add("RibbonTabTool_Edit", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)( _
            New MelneNor.cUTP() {New MelneNor.cUTP("ToolEdit", Infragistics.Win.DefaultableBoolean.False), _
                                New MelneNor.cUTP("ToolSave", Infragistics.Win.DefaultableBoolean.False), _
                                New MelneNor.cUTP("ToolRowsRefresh", Infragistics.Win.DefaultableBoolean.False)} _
       )))
        dictRibbonGroupsTool.Add("RibbonTabTool_Filter", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)( _
            New MelneNor.cUTP() {New MelneNor.cUTP("ToolSortOff", Infragistics.Win.DefaultableBoolean.False)} _
       )))
        dictRibbonTabs.Add("RibbonTabTool", _
                           New MelneNor.cURT(False, dictRibbonGroupsTool))

        Dim dictRibbonGroupsSort As New Dictionary(Of String, MelneNor.cURTG)
        dictRibbonGroupsSort.Add("RibbonTabNst_Common", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)( _
            New MelneNor.cUTP() {New MelneNor.cUTP("ToolNstPrtSel", Infragistics.Win.DefaultableBoolean.False) _
                               } _
       )))
        dictRibbonTabs.Add("RibbonTabNst", _
                           New MelneNor.cURT(False, dictRibbonGroupsSort))

        Dim dictRibbonGroupsLayout As New Dictionary(Of String, MelneNor.cURTG)
        dictRibbonGroupsLayout.Add("RibbonTabLayout_Common", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)( _
            New MelneNor.cUTP() {New MelneNor.cUTP("ToolPropertyColumns", Infragistics.Win.DefaultableBoolean.False), _
                               New MelneNor.cUTP("ToolPropertyGrid", Infragistics.Win.DefaultableBoolean.False) _
                               } _
       )))
        dictRibbonGroupsLayout.Add("RibbonTabLayout_Reset", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)( _
            New MelneNor.cUTP() {New MelneNor.cUTP("ToolResetLayoutUg", Infragistics.Win.DefaultableBoolean.False) _
                               } _
       )))
        dictRibbonGroupsLayout.Add("RibbonTabLayout_Save", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)( _
            New MelneNor.cUTP() {New MelneNor.cUTP("ToolSaveLayoutUg", Infragistics.Win.DefaultableBoolean.False) _
                               } _
       )))
        dictRibbonGroupsLayout.Add("RibbonTabLayout_Menu", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)( _
            New MelneNor.cUTP() {New MelneNor.cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.False) _
                               } _
       )))
        dictRibbonTabs.Add("RibbonTabLayout", _
                           New MelneNor.cURT(False, dictRibbonGroupsLayout))


        Return dictRibbonTabs
    End Function

    ''' <summary>
    ''' Restores the grid from the layout XML that SaveLayout writes, and both methods build the
    ''' same file name. It returns False when the file is missing (after applying UltraGridInit2's
    ''' defaults) and also on any error.
    ''' </summary>
    Private Function UltraGridInit() As Boolean
        Try
            Dim strFilename As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, Me.UltraGrid1.Name))
            If Not IO.File.Exists(strFilename) Then
                UltraGridInit2()
                Return False
            End If

            With Me.UltraGrid1
                .Dock = DockStyle.Fill
                .Text = ""
                .SetDataBinding(_objDs, "NstPrt")
                .DisplayLayout.LoadFromXml(strFilename)

                Dim intRowHeight As Integer
                ' The saved filter-row height is applied only when it is positive, so the 0 passed
                ' with the key leaves the loaded layout's height in place. SaveLayout writes the
                ' value back under the same key.
                intRowHeight = CInt(clsGlobal.StU(Me.Name + ".UltraGrid1.RowHeight", 0))
                If intRowHeight > 0 Then
                    .DisplayLayout.Rows.FilterRow.Height = intRowHeight
                End If

                ' Whatever the saved XML holds, the grid starts read-only here, with no add,
                ' delete or update. DataReadOnly or DataEdit later opens delete and update, while
                ' adding rows stays off in every case.
                .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnUpdate
                .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation

                .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False

                ' The filter row is re-evaluated as each cell value changes and defaults to a
                ' Contains match, so typing part of a value narrows the rows at once.
                .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains

                MelneNor.UGrid.DefaultRowAppearanceGeneral(Me.UltraGrid1, clsGlobal.StA)
                MelneNor.UGrid.UseFixedHeaders(Me.UltraGrid1)

            End With
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Applies the built-in layout used when no saved XML exists and after a successful reset: a
    ''' single vertical band, row selectors, multi-column sort on header click, a filter row, and
    ''' the same read-only permissions as UltraGridInit.
    ''' </summary>
    Private Sub UltraGridInit2()
        Try
            With Me.UltraGrid1
                .Dock = DockStyle.Fill
                .Text = ""
                .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
                .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical

                .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
                .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Copy Or Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Paste Or Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Undo

                .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.SeparateElement

                .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.SingleAutoDrag

                .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinBand
                .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Synchronized
                .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed

                .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
                .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.AllowAll
                .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll

                .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
                .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.XPThemed

                .DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
                .DisplayLayout.Override.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.Combo
                .DisplayLayout.Override.RowFilterAction = Infragistics.Win.UltraWinGrid.RowFilterAction.Default
                .DisplayLayout.Override.FilterClearButtonLocation = Infragistics.Win.UltraWinGrid.FilterClearButtonLocation.RowAndCell
                .DisplayLayout.Override.FilterOperatorLocation = Infragistics.Win.UltraWinGrid.FilterOperatorLocation.WithOperand
                .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains

                .DisplayLayout.LoadStyle = Infragistics.Win.UltraWinGrid.LoadStyle.LoadOnDemand

                MelneNor.UGrid.DefaultRowAppearance(Me.UltraGrid1, clsGlobal.StA)

                .DisplayLayout.UseScrollWindow = Infragistics.Win.UltraWinGrid.UseScrollWindow.None
                .DisplayLayout.MaxColScrollRegions = 1
                .DisplayLayout.MaxRowScrollRegions = 1

                .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnUpdate
                .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation

                .DisplayLayout.UseFixedHeaders = True

                ' Binding happens after the layout options are set. Unlike UltraGridInit, no
                ' stored row height is restored here.
                .SetDataBinding(_objDs, "NstPrt")

                MelneNor.UGrid.UseFixedHeaders(Me.UltraGrid1)

            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' The item names Status, Progress, Select, Filter, Sort and Space are the keys StatusStripText
    ''' looks up, so a name changed here must be changed there too.
    ''' </summary>
    Private Sub StatusStripInit()
        Try
            Dim Lbl As System.Windows.Forms.ToolStripStatusLabel = Nothing
            Lbl = New System.Windows.Forms.ToolStripStatusLabel
            Lbl.Name = "Status"
            ' Spring lets the Status label take whatever width the other items leave free. The
            ' Space label at the end is fixed at 155 pixels.
            Lbl.Spring = True
            Lbl.TextAlign = Drawing.ContentAlignment.MiddleLeft
            Lbl.Text = ""
            Me.StatusStrip1.Items.Add(Lbl)
            Dim Prg As New System.Windows.Forms.ToolStripProgressBar
            Prg.Name = "Progress"
            Prg.Visible = False
            Me.StatusStrip1.Items.Add(Prg)
            Lbl = New System.Windows.Forms.ToolStripStatusLabel
            Lbl.Name = "Select"
            Lbl.TextAlign = Drawing.ContentAlignment.MiddleLeft
            Lbl.Text = ""
            Lbl.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
            Me.StatusStrip1.Items.Add(Lbl)
            Lbl = New System.Windows.Forms.ToolStripStatusLabel
            Lbl.Name = "Filter"
            Lbl.TextAlign = Drawing.ContentAlignment.MiddleLeft
            Lbl.Text = ""
            Lbl.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
            Me.StatusStrip1.Items.Add(Lbl)
            Lbl = New System.Windows.Forms.ToolStripStatusLabel
            Lbl.Name = "Sort"
            Lbl.TextAlign = Drawing.ContentAlignment.MiddleLeft
            Lbl.Text = ""
            Lbl.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
            Me.StatusStrip1.Items.Add(Lbl)
            Lbl = New System.Windows.Forms.ToolStripStatusLabel
            Lbl.Name = "Space"
            Lbl.TextAlign = Drawing.ContentAlignment.MiddleLeft
            Lbl.Text = ""
            Lbl.BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
            Lbl.AutoSize = False
            Lbl.Width = 155
            Me.StatusStrip1.Items.Add(Lbl)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Called from DataRefresh on each row activation and after rows are deleted. It reads all
    ''' counts directly from the grid, so the text reflects the filter, selection and sort at that
    ''' moment.
    ''' </summary>
    Private Sub StatusStripText()
        Try
            Dim intVisibleIndex As Integer = 0
            If Not Me.UltraGrid1.ActiveRow Is Nothing Then
                intVisibleIndex = Me.UltraGrid1.ActiveRow.VisibleIndex + 1
            End If

            With Me.StatusStrip1
                ' VisibleIndex is zero-based, so 1 is added; 0 is shown when no row is active. The item names
                ' must match those created in StatusStripInit.
                .Items("Status").Text = _
                    clsGlobal.Rm.GetString("Status_Status", "Datensatz: {0} von {1}", New Object() {intVisibleIndex, Me.UltraGrid1.Rows.FilteredInRowCount})
                .Items("Select").Text = _
                    clsGlobal.Rm.GetString("Status_Select", "Markiert: {0}", New Object() {Me.UltraGrid1.Selected.Rows.Count})
                ' Filter shows a Boolean that is True when the filter hides any row. For example,
                ' 120 rows with 95 filtered in gives 120 - 95 = 25, which is not 0, so it shows
                ' True.
                .Items("Filter").Text = _
                    clsGlobal.Rm.GetString("Status_Filter", "Gefilter: {0}", New Object() {Me.UltraGrid1.Rows.Count - Me.UltraGrid1.Rows.FilteredInRowCount <> 0})
                ' Sort shows how many columns of the first band are sorted. ToolSortOff brings
                ' this count to 0.
                .Items("Sort").Text = _
                    clsGlobal.Rm.GetString("Status_Sort", "Sortiert: {0}", New Object() {Me.UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Count})
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "Properties"

    ''' <summary>
    ''' Switching to edit opens delete and update but keeps adding rows off. The row-selector images
    ''' change only when clsGlobal.Rm is set, and each permission is written only when it differs
    ''' from the current value.
    ''' </summary>
    Public Property DataEdit() As Boolean
        Get
            Try

                Return _dataEdit

            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Critical)
                Return False
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                If Value = True Then
                    With Me.UltraGrid1.DisplayLayout
                        If Not .Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No Then
                            .Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                        End If

                        If Not .Override.AllowDelete = Infragistics.Win.DefaultableBoolean.True Then
                            .Override.AllowDelete = Infragistics.Win.DefaultableBoolean.True
                        End If

                        If Not .Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True Then
                            .Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
                        End If

                        If Not IsNothing(clsGlobal.Rm) Then
                            .RowSelectorImages.ActiveAndDataChangedImage = clsGlobal.Rm.GetImage("RowEdit", clsGlobal.Size12)
                            .RowSelectorImages.ActiveRowImage = clsGlobal.Rm.GetImage("RowEditOn", clsGlobal.Size12)
                        End If
                    End With
                Else
                    With Me.UltraGrid1.DisplayLayout
                        If Not .Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No Then
                            .Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                        End If

                        If Not .Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False Then
                            .Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                        End If

                        If Not .Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False Then
                            .Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
                        End If

                        If Not IsNothing(clsGlobal.Rm) Then
                            .RowSelectorImages.ActiveAndDataChangedImage = clsGlobal.Rm.GetImage("RowEdit", clsGlobal.Size12)
                            .RowSelectorImages.ActiveRowImage = clsGlobal.Rm.GetImage("RowEditOff", clsGlobal.Size12)
                        End If
                    End With
                End If

                _dataEdit = Value

            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Critical)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' CurrentState is a flag set, so the InEdit bit is tested with a bitwise And. Ending edit mode
    ''' moves the editor's pending text into the cell.
    ''' </summary>
    Public Sub DataExitEditMode()
        With Me.UltraGrid1
            If (.CurrentState And Infragistics.Win.UltraWinGrid.UltraGridState.InEdit) = Infragistics.Win.UltraWinGrid.UltraGridState.InEdit Then
                .PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
            End If
        End With
    End Sub

    Private _dataEdit As Boolean = False
    ''' <summary>
    ''' Unlike DataEdit, this also keeps ToolEdit in step: read-only unchecks it and writable checks
    ''' it. clsGlobal.Rm is used without a null check, and the setter has no Try, so errors reach
    ''' the caller.
    ''' </summary>
    Public Property DataReadOnly() As Boolean
        Get
            Return _dataReadOnly
        End Get
        Set(ByVal Value As Boolean)
            If Value = True Then
                With Me.UltraGrid1.DisplayLayout
                    If Not .Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No Then
                        .Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                    End If

                    If Not .Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False Then
                        .Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                    End If

                    If Not .Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False Then
                        .Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
                    End If

                    .RowSelectorImages.ActiveAndDataChangedImage = clsGlobal.Rm.GetImage("RowEdit", clsGlobal.Size12)
                    .RowSelectorImages.ActiveRowImage = clsGlobal.Rm.GetImage("RowReadOnly", clsGlobal.Size12)
                End With

                ' ToolEdit must already exist in the toolbar manager, so UltraTbsMngInit has to
                ' run before this property is set.
                With CType(Me.UltraToolbarsManager1.Tools("ToolEdit"), Infragistics.Win.UltraWinToolbars.StateButtonTool)
                    If .Checked = True Then .InitializeChecked(False)
                End With
            Else
                With Me.UltraGrid1.DisplayLayout
                    If Not .Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No Then
                        .Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                    End If

                    If Not .Override.AllowDelete = Infragistics.Win.DefaultableBoolean.True Then
                        .Override.AllowDelete = Infragistics.Win.DefaultableBoolean.True
                    End If

                    If Not .Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True Then
                        .Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
                    End If

                    .RowSelectorImages.ActiveAndDataChangedImage = clsGlobal.Rm.GetImage("RowEdit", clsGlobal.Size12)
                    .RowSelectorImages.ActiveRowImage = clsGlobal.Rm.GetImage("RowEditOff", clsGlobal.Size12)
                End With

                With CType(Me.UltraToolbarsManager1.Tools("ToolEdit"), Infragistics.Win.UltraWinToolbars.StateButtonTool)
                    If .Checked = False Then .InitializeChecked(True)
                End With
            End If
            _dataReadOnly = Value
        End Set
    End Property
    ''' <summary>
    ''' Read by KeyPress, which skips key filtering when read-only, and by BeforeToolDropdown, which
    ''' hides ToolSave when read-only.
    ''' </summary>
    Private _dataReadOnly As Boolean

    Private Property InAction() As Boolean
        Get
            Return _InAction
        End Get
        Set(ByVal Value As Boolean)
            _InAction = Value
        End Set
    End Property

#End Region

#Region "Methods Data"

    ''' <summary>
    ''' Rebuilds everything from the database. It clears the dataset, dropping any unsaved edits,
    ''' merges the machine data, and loads NstPrt from a NestAsm/NcData join whose NcData columns
    ''' follow the grid's current columns. It then prepares _objDaNestPrt for DataUpdate, reapplies
    ''' the column rules and activates the first visible row.
    ''' </summary>
    Public Sub DataLoad()
        Try
            Me._objDs.Clear()
            If Me._frmData1 Is Nothing Then Me._frmData1 = CType(clsGlobal.GetParentForm(Me), frmData)
            _Filename = _frmData1.FilenameGet

            Dim dbPf As System.Data.Common.DbProviderFactory = Me._frmData1.DbPf
            Dim cnn As System.Data.Common.DbConnection = dbPf.CreateConnection()
            cnn.ConnectionString = Me._frmData1.dbDc.CnnStr
            ' One connection serves both statements and is closed in the Finally, even when a
            ' query throws.
            If cnn.State = ConnectionState.Closed Then cnn.Open()
            Try
                Dim cmd As System.Data.Common.DbCommand = Nothing

                Dim strSql As String = ""
                ' The merged rows are accepted at once so they carry no pending changes.
                ' DataUpdate only ever sends NstPrt changes.
                Me._objDs.Merge(clsGlobal.DsNcDataMachine)
                Me._objDs.AcceptChanges()


                Dim lstStr As New List(Of String)
                ' The NcData part of the select follows the grid. Column keys starting with asm
                ' are skipped because GetStrDataColumns supplies the NESTASM columns. Filename,
                ' Machine and DataType are always included, and any other column only when
                ' visible. For example, AsmFilename, Filename (hidden), Material and Length
                ' (hidden) yield d.Filename, d.Material. All comparisons are case-insensitive.
                For Each col As Infragistics.Win.UltraWinGrid.UltraGridColumn In Me.UltraGrid1.DisplayLayout.Bands(0).Columns
                    If Not col.Key.ToLower.StartsWith("asm") Then
                        If col.Key.ToLower = "filename" Then
                            lstStr.Add("d." & col.Key)
                        ElseIf col.Key.ToLower = "machine" Then
                            lstStr.Add("d." & col.Key)
                        ElseIf col.Key.ToLower = "datatype" Then
                            lstStr.Add("d." & col.Key)
                        ElseIf col.Hidden = False Then
                            lstStr.Add("d." & col.Key)
                        End If
                    End If
                Next
                Dim strNcData As String = Join(lstStr.ToArray, ", ")

                ' An empty file name lists the rows that have no AsmPrtFilename. Otherwise the
                ' name is passed as the @AsmPrtFilename1 parameter rather than placed into the SQL
                ' text.
                If _Filename.Length = 0 Then
                    strSql = String.Concat("SELECT ", Me._objDs.GetStrDataColumns("NESTASM", "a"), ", ", strNcData, " FROM NestAsm AS a INNER JOIN NcData AS d ON a.AsmFilename = d.Filename WHERE a.AsmPrtFilename Is Null")
                Else
                    strSql = String.Concat("SELECT ", Me._objDs.GetStrDataColumns("NESTASM", "a"), ", ", strNcData, " FROM NestAsm AS a INNER JOIN NcData AS d ON a.AsmFilename = d.Filename WHERE a.AsmPrtFilename=@AsmPrtFilename1")
                End If


                cmd = cnn.CreateCommand
                cmd.CommandText = strSql
                If _Filename.Length > 0 Then
                    ' The parameter is created as a string of size 225 through
                    ' BrariTro.clsDbPf.CreateParameter. CommandFix is then applied to the finished
                    ' command.
                    cmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbPf, "@AsmPrtFilename1", System.Data.DbType.String, 225, _Filename))
                End If

                BrariTro.clsDbPf.CommandFix(cmd)

                ' Load reads every joined record into the NstPrt table as one flat row, combining
                ' the a and d columns.
                Me._objDs.Tables("NstPrt").Load(cmd.ExecuteReader)

                ' This second select does not fill any rows. It gives the command builder the
                ' NESTASM schema, from which it derives the insert, update and delete commands
                ' that DataUpdate runs for NstPrt changes.
                strSql = String.Concat("SELECT ", Me._objDs.GetStrDataColumns("NESTASM"), " FROM NESTASM WHERE ASMFILENAME IS NULL AND ASMPRTFILENAME IS NULL")
                cmd = cnn.CreateCommand
                cmd.CommandText = strSql

                _objDaNestPrt = dbPf.CreateDataAdapter
                Dim cb As System.Data.Common.DbCommandBuilder = dbPf.CreateCommandBuilder
                ' The conflict option comes from clsGlobal.CbConflictOption and decides how the
                ' generated update and delete commands compare original row values.
                cb.ConflictOption = clsGlobal.CbConflictOption
                cb.DataAdapter = Me._objDaNestPrt
                With Me._objDaNestPrt
                    .MissingSchemaAction = System.Data.MissingSchemaAction.AddWithKey
                    .SelectCommand = cmd
                    .InsertCommand = cb.GetInsertCommand
                    .UpdateCommand = cb.GetUpdateCommand
                    .DeleteCommand = cb.GetDeleteCommand
                End With

            Finally
                If cnn.State = ConnectionState.Open Then cnn.Close()
            End Try
            ' Accepting again leaves every loaded row Unchanged, so DataUpdate only sees edits the
            ' user makes afterwards.
            _objDs.AcceptChanges()

            ' Column rules run in this order: the parent's generic column setup and dropdowns
            ' first, then this control's UltraGridColInitCtl. As a result, this control's
            ' activation and style choices win for the same columns.
            _frmData1.UltraGridColInitCtl(Me.UltraGrid1, Me._objDs.Tables("NstPrt"))
            _frmData1.DataLoadUgDropDown(Me.UltraGrid1)

            Me.UltraGridColInitCtl(Me.UltraGrid1, Me._objDs.Tables("NstPrt"))

            MelneNor.UGrid.FirstVisibleRowActivate(Me.UltraGrid1)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Sub Clear()
        Try

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "Methods Individual"

    ''' <summary>
    ''' Returns without saving when clsGlobal.bolLayoutRemove is set or clsGlobal.LayoutSave is off.
    ''' Otherwise it writes the same file that UltraGridInit reads, plus the filter-row height.
    ''' </summary>
    Public Sub SaveLayout()
        Try
            If clsGlobal.bolLayoutRemove Then Exit Sub
            If Not clsGlobal.LayoutSave Then Exit Sub
            Dim strFilename As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, Me.UltraGrid1.Name))
            Me.UltraGrid1.DisplayLayout.SaveAsXml(strFilename)

            ' UltraGridInit reads this key back and applies it only when it is positive.
            clsGlobal.StU(Me.Name + ".UltraGrid1.RowHeight") = Me.UltraGrid1.DisplayLayout.Rows.FilterRow.Height

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' After each cell edit, applies the CharacterCasing stored for the column in the LayCol table.
    ''' The column key is mapped to its LayCol name by clsNst.GetLayColName, and columns without a
    ''' LayCol row keep the text as typed. A CharacterCasingCount of 0 skips the lookup entirely.
    ''' </summary>
    Private Sub UltraGrid1_AfterCellUpdate(sender As Object, e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellUpdate
        Try
            If clsGlobal.CharacterCasingCount = 0 Then Exit Sub
            Dim strLayColName = clsNst.GetLayColName(e.Cell.Column.Key)
            Dim dr As DataRow = clsGlobal.DsLayCols.Tables("LayCol").Rows.Find(strLayColName)
            If Not IsNothing(dr) Then
                Dim CharacterCasing As System.Windows.Forms.CharacterCasing = CInt(dr.Item("CharacterCasing"))
                MelneNor.UGrid.CellValueCharacterCasing(e.Cell, CharacterCasing)
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Inserted and updated rows are each saved immediately through DataUpdate, one row event at a
    ''' time.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowInsert(sender As Object, e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles UltraGrid1.AfterRowInsert
        Me.DataUpdate()
    End Sub

    ''' <summary>
    ''' The deletions are saved first, and then the row chosen in BeforeRowsDeleted becomes active
    ''' before the status strip is refreshed.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowsDeleted(sender As Object, e As System.EventArgs) Handles UltraGrid1.AfterRowsDeleted
        Try
            Me.DataUpdate()
            With Me.UltraGrid1
                .ActiveRow = .Rows.GetRowAtVisibleIndex(Me._RowVisibleIndexAfterRowsDeleted)
                Me._RowVisibleIndexAfterRowsDeleted = 0
            End With
            Me.StatusStripText()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Picks the row just above the first selected row. It starts from Rows.Count, takes the
    ''' smallest visible index among the selected rows, subtracts 1 and clamps the result at 0. For
    ''' example, selected rows at 5 and 8 give 4, and deleting row 0 gives -1, which is clamped to
    ''' 0.
    ''' </summary>
    Private Sub UltraGrid1_BeforeRowsDeleted(sender As Object, e As Infragistics.Win.UltraWinGrid.BeforeRowsDeletedEventArgs) Handles UltraGrid1.BeforeRowsDeleted
        Try
            Dim intRowIndexNew As Integer = Me.UltraGrid1.Rows.Count
            For Each row As Infragistics.Win.UltraWinGrid.UltraGridRow In Me.UltraGrid1.Selected.Rows
                If row.VisibleIndex < intRowIndexNew Then intRowIndexNew = row.VisibleIndex
            Next
            intRowIndexNew -= 1
            If intRowIndexNew < 0 Then intRowIndexNew = 0
            Me._RowVisibleIndexAfterRowsDeleted = intRowIndexNew
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_AfterRowUpdate(sender As Object, e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles UltraGrid1.AfterRowUpdate
        Me.DataUpdate()
    End Sub

    Private Sub UltraGrid1_InitializeRow(sender As Object, e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs) Handles UltraGrid1.InitializeRow
        Try
            Dim clr1 As Drawing.Color = Drawing.Color.LightSkyBlue
            Dim clr2 As Drawing.Color = Drawing.Color.Coral
            Dim row As Infragistics.Win.UltraWinGrid.UltraGridRow
            row = e.Row
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the last UI element under the mouse to choose an action. The grid corner shows
    ''' MenuPopupProperty. A row selector shows MenuPopupRows on the right button (band 0 only) or
    ''' saves pending changes on the left button. Header text shows MenuPopupColumn.
    ''' </summary>
    Private Sub UltraGrid1_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseUp
        Try
            Dim ug As Infragistics.Win.UltraWinGrid.UltraGrid = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            Dim uie As Infragistics.Win.UIElement = ug.DisplayLayout.UIElement.LastElementEntered
            If uie Is Nothing Then Exit Sub

            Dim hdr As Infragistics.Win.UltraWinGrid.ColumnHeader = CType(uie.GetContext(GetType(Infragistics.Win.UltraWinGrid.ColumnHeader)), Infragistics.Win.UltraWinGrid.ColumnHeader)

            Dim cell As Infragistics.Win.UltraWinGrid.UltraGridCell = CType(uie.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridCell)), Infragistics.Win.UltraWinGrid.UltraGridCell)
            ' A click outside any cell ends cell editing, so the typed value is committed to the
            ' cell.
            If cell Is Nothing Then
                ug.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
            End If

            ' While a data cell is still in edit mode, the click belongs to the editor and no menu
            ' is opened.
            If Not IsNothing(ug.ActiveCell) Then
                If ug.ActiveCell.IsDataCell AndAlso ug.ActiveCell.IsInEditMode Then Exit Sub
            End If

            If TypeOf uie Is Infragistics.Win.UltraWinGrid.RowSelectorHeaderUIElement _
            Or TypeOf uie Is Infragistics.Win.UltraWinGrid.RowColRegionIntersectionUIElement Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    'PopupMenu       Grid
                    Me.UltraToolbarsManager1.ShowPopup("MenuPopupProperty")
                End If
            ElseIf TypeOf uie Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    'PopupMenu       Rows
                    Dim uigr As Infragistics.Win.UltraWinGrid.UltraGridRow
                    uigr = ug.ActiveRow
                    If IsNothing(uigr) Then
                        Exit Sub
                    End If

                    If uigr.Band.Index = 0 Then
                        Me.UltraToolbarsManager1.ShowPopup("MenuPopupRows")
                    End If
                ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
                    ' A left click on a row selector saves any pending NstPrt changes through
                    ' DataUpdate.
                    Me.DataUpdate()
                End If
            ElseIf TypeOf uie Is Infragistics.Win.TextUIElement And Not hdr Is Nothing Then
                'Menu Spalten
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    Me.UltraToolbarsManager1.ShowPopup("MenuPopupColumn")
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Returns 0 when there is nothing to save (no dataset or no NstPrt changes), 1 after a
    ''' committed save, and -1 when anything throws. The rollback path sets 2 but then rethrows, so
    ''' the outer Catch turns it into -1. Each call opens its own connection from the parent form
    ''' and closes it in the Finally.
    ''' </summary>
    Public Function DataUpdate() As Integer

        Try
            Dim intReturn As Integer = 0
            If Me._objDs Is Nothing Then
                Return intReturn
            End If
            If Me._objDs.Tables("NstPrt").GetChanges Is Nothing Then
                Return intReturn
            End If
            If Me._frmData1 Is Nothing Then Me._frmData1 = CType(clsGlobal.GetParentForm(Me), frmData)
            Dim cnn As System.Data.Common.DbConnection = _frmData1.DbPf.CreateConnection()
            cnn.ConnectionString = _frmData1.dbDc.CnnStr
            If cnn.State = ConnectionState.Closed Then cnn.Open()
            Try

                ' The adapter's commands were built in DataLoad without a live connection. Each
                ' save therefore attaches the new connection, and then its transaction, to all
                ' three commands.
                With Me._objDaNestPrt
                    .InsertCommand.Connection = cnn
                    .UpdateCommand.Connection = cnn
                    .DeleteCommand.Connection = cnn
                End With

                ' All inserts, updates and deletes share one transaction, so a failure on any row
                ' commits none of them.
                Dim t As System.Data.Common.DbTransaction = cnn.BeginTransaction
                Try
                    Me._objDaNestPrt.DeleteCommand.Transaction = t
                    Me._objDaNestPrt.InsertCommand.Transaction = t
                    Me._objDaNestPrt.UpdateCommand.Transaction = t
                    ' Update runs on the copy returned by GetChanges, so it does not change the
                    ' table's own row states. AcceptChanges after Commit marks the grid's rows as
                    ' saved.
                    Me._objDaNestPrt.Update(Me._objDs.Tables("NstPrt").GetChanges)
                    t.Commit()
                    Me._objDs.Tables("NstPrt").AcceptChanges()
                    intReturn = 1
                Catch ex As Exception
                    ' On failure the transaction is rolled back and RejectChanges reverts every
                    ' pending edit in NstPrt. This drops all unsaved edits and returns the rows to
                    ' their last loaded or saved values.
                    t.Rollback()
                    Me._objDs.Tables("NstPrt").RejectChanges()
                    intReturn = 2
                    Throw
                End Try

            Finally
                If cnn.State = ConnectionState.Open Then cnn.Close()
            End Try
            Return intReturn

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return -1
        End Try
    End Function

    ''' <summary>
    ''' Sets the visibility of ToolSave and ToolEdit in MenuPopupRows just before the menu opens. It
    ''' returns early while a CustomizeDialog form is open.
    ''' </summary>
    Private Sub UltraToolbarsManager1_BeforeToolDropdown(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.BeforeToolDropdownEventArgs) Handles UltraToolbarsManager1.BeforeToolDropdown
        Try
            If clsMdi.IsFormOpen("CustomizeDialog") Then Exit Sub
            Dim ptPopUpMenuTools As Infragistics.Win.UltraWinToolbars.PopupMenuTool

            ptPopUpMenuTools = CType(e.Tool, Infragistics.Win.UltraWinToolbars.PopupMenuTool)
            If e.Tool.Key.ToLower = "MenuPopupRows".ToLower Then
                ' Without an active data row, both tools are hidden.
                If Not Me.UltraGrid1.ActiveRow Is Nothing AndAlso Me.UltraGrid1.ActiveRow.IsDataRow Then
                    ' When read-only, ToolSave is hidden. ToolEdit is shown unless the mode is
                    ' FreeEdit; in that case its visibility stays as last set.
                    If Me._dataReadOnly Then
                        ptPopUpMenuTools.Tools("ToolSave").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                        If Not Me._dataEditMode = clsPGAllUsersSettings.enumDataEditMode.FreeEdit Then
                            ptPopUpMenuTools.Tools("ToolEdit").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
                        End If
                    Else
                        ' GetActiveDataRow cannot return Nothing here because the active row was
                        ' checked to be a data row. For a writable, modified row: FreeEdit shows
                        ' only Save, MultiEdit shows both, and any other mode shows only Edit. For
                        ' example, MultiEdit with a changed AsmPrtCount shows both Save and Edit.
                        If GetActiveDataRow.RowState = DataRowState.Modified Then
                            If Me._dataEditMode = clsPGAllUsersSettings.enumDataEditMode.FreeEdit Then
                                ptPopUpMenuTools.Tools("ToolSave").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
                                ptPopUpMenuTools.Tools("ToolEdit").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                            ElseIf Me._dataEditMode = clsPGAllUsersSettings.enumDataEditMode.MultiEdit Then
                                ptPopUpMenuTools.Tools("ToolSave").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
                                ptPopUpMenuTools.Tools("ToolEdit").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
                            Else
                                ptPopUpMenuTools.Tools("ToolSave").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                                ptPopUpMenuTools.Tools("ToolEdit").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
                            End If
                        Else
                            ' For an unmodified row, Edit is offered unless the mode is FreeEdit,
                            ' where neither tool appears. Save never shows for an unmodified row.
                            If Not Me._dataEditMode = clsPGAllUsersSettings.enumDataEditMode.FreeEdit Then
                                ptPopUpMenuTools.Tools("ToolSave").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                                ptPopUpMenuTools.Tools("ToolEdit").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
                            Else
                                ptPopUpMenuTools.Tools("ToolSave").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                                ptPopUpMenuTools.Tools("ToolEdit").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                            End If
                        End If
                    End If
                Else
                    ptPopUpMenuTools.Tools("ToolSave").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                    ptPopUpMenuTools.Tools("ToolEdit").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Dispatches on the tool key. The edit toggle and part selection are passed to the parent
    ''' frmData, and unknown keys are shown in a message box. ToolRowsRefresh reloads through
    ''' DataLoad, which clears the dataset and so drops unsaved edits.
    ''' </summary>
    Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            Select Case e.Tool.Key
                Case ""
                Case "ToolCustomize"
                    Me.UltraToolbarsManager1.Customize()
                Case "ToolEdit"
                    If Me._frmData1 Is Nothing Then Me._frmData1 = CType(clsGlobal.GetParentForm(Me), frmData)
                    Me._frmData1.DataReadOnlyToggle(sender, e)
                Case "ToolSave"
                    Me.DataUpdate()
                Case "ToolSortOff"
                    ' Removes every sort column of band 0, including multi-column sorts added by
                    ' header clicks.
                    Me.UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Clear()
                Case "ToolPropertyColumns"
                    MelneNor.UGrid.ShowPropertyColumns(Me.UltraGrid1, MelneNor.UGrid.enumGridLayoutMode.Table, 0)
                Case "ToolPropertyGrid"
                    MelneNor.UGrid.ShowPropertyGrid(Me.UltraGrid1, MelneNor.UGrid.enumGridLayoutMode.Table, False, -1, clsGlobal.StU, clsGlobal.LayoutSave)
                Case "ToolResetLayoutUg"
                    Me.ResetLayoutUg()
                Case "ToolSaveLayoutUg"
                    Me.SaveLayoutUg()
                Case "ToolNstPrtSel"
                    If Me._frmData1 Is Nothing Then Me._frmData1 = CType(clsGlobal.GetParentForm(Me), frmData)
                    Me._frmData1.NstPrtSelShow()
                Case "ToolRowsRefresh"
                    Me.DataLoad()
                Case Else
                    MsgBox(e.Tool.Key)
            End Select
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' Called on each row activation. It refreshes the status strip and restarts TimerUpdate unless
    ''' _InAction is set. Stopping before starting restarts the interval, so rapid row changes keep
    ''' pushing the tick back.
    ''' </summary>
    Private Sub DataRefresh()
        Try
            Me.StatusStripText()

            With Me.TimerUpdate
                .Stop()
                If Me._InAction = False Then
                    .Start()
                End If
            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the active-row appearance, then refreshes the status strip and timer through
    ''' DataRefresh.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowActivate(sender As Object, e As System.EventArgs) Handles UltraGrid1.AfterRowActivate
        Try
            Dim ugRes As Infragistics.Win.UltraWinGrid.UltraGrid = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            MelneNor.UGrid.ChangeActiveRowAppearance(ugRes, clsGlobal.StA)
            sender = ugRes
            Me.DataRefresh()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' The built-in defaults are reapplied through UltraGridInit2 only when ResetLayoutUg2, run
    ''' with its dialog shown, reports success.
    ''' </summary>
    Private Sub ResetLayoutUg()
        Try
            If Me.ResetLayoutUg2(True) Then Me.UltraGridInit2()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Loads the default layout for this grid using _UgFilenameT and _UgKeyT, limited to the NstPrt
    ''' table. Init calls it with showDlg False when no layout file of its own exists.
    ''' </summary>
    Private Function ResetLayoutUg2(ByVal showDlg As Boolean) As Boolean
        Dim lstTbl As New List(Of String)(New String() {Me._objDs.Tables("NstPrt").TableName})
        Return MelneNor.UGrid.DefaultLayoutLoad(_UgFilenameT, _
                                        clsGlobal.StU, clsGlobal.LayoutSave, clsGlobal.StL, _
                                        Me.UltraGrid1, _
                                        _UgKeyT, lstTbl, _
                                        showDlg)
    End Function
    ''' <summary>
    ''' Saves the current grid layout under the same name, key and table list that ResetLayoutUg2
    ''' loads from.
    ''' </summary>
    Private Sub SaveLayoutUg()
        Try
            Dim lstTbl As New List(Of String)(New String() {Me._objDs.Tables("NstPrt").TableName})
            MelneNor.UGrid.DefaultLayoutSave(_UgFilenameT, _
                                        clsGlobal.StU, clsGlobal.LayoutSave, clsGlobal.StL, _
                                        Me.UltraGrid1, _
                                        _UgKeyT, lstTbl)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the DataRow behind the active grid row. It returns Nothing when no row is active or
    ''' when the active row is not a data row, such as a group-by row.
    ''' </summary>
    Private Function GetActiveDataRow() As DataRow
        With Me.UltraGrid1
            If Not .ActiveRow Is Nothing AndAlso .ActiveRow.IsDataRow Then
                Return (CType(.ActiveRow.ListObject, System.Data.DataRowView)).Row
            Else
                Return Nothing
            End If
        End With
    End Function

    ''' <summary>
    ''' Each tick stops the timer, so it fires at most once after each DataRefresh.
    ''' </summary>
    Private Sub TimerUpdate_Tick(sender As Object, e As System.EventArgs) Handles TimerUpdate.Tick
        Try
            Me.TimerUpdate.Stop()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' Only AsmPrtMaterial and AsmPrtCount can be edited; every other column, including AsmFilename
    ''' and AsmPrtFilename, is activate-only. AsmPrtMaterial gets its validating dropdown style
    ''' before its list is loaded, because DataLoadUgDropDownCell acts only on dropdown styles.
    ''' </summary>
    Public Sub UltraGridColInitCtl(ByRef ugGrid As Infragistics.Win.UltraWinGrid.UltraGrid, ByRef dt As DataTable)
        Try
            For Each ugCol As Infragistics.Win.UltraWinGrid.UltraGridColumn In ugGrid.DisplayLayout.Bands(0).Columns
                Select Case ugCol.Key
                    Case "AsmFilename"
                        ugCol.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly
                    Case "AsmPrtFilename"
                        ugCol.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly
                    Case "AsmPrtMaterial"
                        ugCol.CellActivation = Infragistics.Win.UltraWinGrid.Activation.AllowEdit
                        ugCol.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate
                        DataLoadUgDropDownCell(ugCol)
                    Case "AsmPrtCount"
                        ugCol.CellActivation = Infragistics.Win.UltraWinGrid.Activation.AllowEdit
                        ugCol.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Default

                    Case Else
                        ugCol.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly

                End Select
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Builds or reuses an UltraDropDown as the column's value list. For AsmPrtMaterial it lists
    ''' each distinct non-null Material from NcData, aliased to the column key so that the value and
    ''' display members match the grid column.
    ''' </summary>
    Private Sub DataLoadUgDropDownCell(ByVal ugCol As Infragistics.Win.UltraWinGrid.UltraGridColumn)
        Try
            If ugCol.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDown _
                Or ugCol.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList _
                Or ugCol.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate Then

                If Me._frmData1 Is Nothing Then Me._frmData1 = CType(clsGlobal.GetParentForm(Me), frmData)
                Dim dbPf As System.Data.Common.DbProviderFactory = Me._frmData1.DbPf

                Dim cnn As System.Data.Common.DbConnection = dbPf.CreateConnection()

                cnn.ConnectionString = Me._frmData1.dbDc.CnnStr

                Dim cmd As System.Data.Common.DbCommand = dbPf.CreateCommand()

                Dim strSql As String = ""

                Dim lstCol As New List(Of String)

                Dim tb As DataTable = Nothing

                Dim colNameValue As String = ""
                Dim colNameDisplay As String = ""
                Dim blnUserValue As Boolean = False

                If Not ugCol.Key.ToLower = "" _
                                    AndAlso ugCol.Key.ToLower = "AsmPrtMaterial".ToLower Then

                    colNameValue = ugCol.Key
                    colNameDisplay = ugCol.Key
                    blnUserValue = False

                    colNameValue = ugCol.Key
                    colNameDisplay = ugCol.Key

                    tb = New DataTable
                    ' For key AsmPrtMaterial the statement reads: SELECT DISTINCT Material as
                    ' AsmPrtMaterial FROM NcData WHERE NOT(Material IS NULL) ORDER BY Material.
                    strSql = String.Format("SELECT DISTINCT {0} as {1} FROM NcData WHERE NOT({0} IS NULL) ORDER BY {0}", "Material", colNameValue)
                    cmd = cnn.CreateCommand
                    cmd.CommandType = CommandType.Text
                    cmd.CommandText = strSql
                    cmd.Connection = cnn
                    ' The connection is opened only for this read and is closed in the Finally
                    ' even if the reader throws.
                    If cnn.State = ConnectionState.Closed Then cnn.Open()
                    Try
                        BrariTro.clsDbPf.CommandFix(cmd)
                        Dim reader As System.Data.Common.DbDataReader
                        reader = cmd.ExecuteReader()
                        tb.Load(reader)
                        reader.Close()
                    Finally
                        If cnn.State = ConnectionState.Open Then cnn.Close()
                    End Try
                End If

                ' When blank user values are allowed for a list or validating dropdown and the
                ' list has no null entry yet, a blank row is added. The columns are made nullable
                ' first so the empty row can be inserted. The row goes at the end for a descending
                ' ORDER BY and at the top otherwise.
                If blnUserValue = True AndAlso (ugCol.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList _
                        Or ugCol.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate) Then
                    Dim dv As DataView = tb.DefaultView
                    dv.RowFilter = String.Format("{0} IS NULL", colNameValue)
                    If dv.Count = 0 Then
                        For Each coli As DataColumn In tb.Columns
                            If coli.AllowDBNull = False Then
                                coli.AllowDBNull = blnUserValue
                            End If
                        Next

                        If BrariTro.clsDbPf.IsSqlOrderByDesc(strSql) Then
                            tb.Rows.Add(tb.NewRow)
                        Else
                            tb.Rows.InsertAt(tb.NewRow, 0)
                        End If
                    End If
                    ' Clearing RowFilter restores the full view for the dropdown.
                    dv.RowFilter = Nothing
                End If


                Dim ugDrdDst As Infragistics.Win.UltraWinGrid.UltraDropDown = Nothing
                ' An existing dropdown is reused and rebound, so repeated DataLoad calls do not
                ' create a new one each time. A newly created dropdown gets borderless cells and
                ' rows.
                If IsNothing(ugCol.ValueList) Then
                    ugDrdDst = New Infragistics.Win.UltraWinGrid.UltraDropDown
                    ugDrdDst.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.None
                    ugDrdDst.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.None
                Else
                    ugDrdDst = CType(ugCol.ValueList, Infragistics.Win.UltraWinGrid.UltraDropDown)
                End If
                ' The dropdown is named after the column key and bound to the freshly loaded table
                ' on every call.
                ugDrdDst.Name = ugCol.Key
                ugDrdDst.DataSource = tb

                ugDrdDst.ValueMember = colNameValue

                ugDrdDst.DisplayMember = colNameDisplay

                ' Headers are hidden and the single column stretches to the dropdown's width. The
                ' value column stays visible because value and display are the same column here.
                If ugCol.Key.ToLower = "AsmPrtMaterial".ToLower Then
                    ugDrdDst.DisplayLayout.Bands(0).ColHeadersVisible = False

                    If colNameValue.ToLower = colNameDisplay.ToLower Then
                        ugDrdDst.DisplayLayout.Bands(0).Columns(colNameValue).Hidden = False
                    Else
                        ugDrdDst.DisplayLayout.Bands(0).Columns(colNameValue).Hidden = True
                    End If

                    ugDrdDst.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn
                End If

                ugCol.ValueList = ugDrdDst
            Else

                ' Columns not in a dropdown style have their value list removed.
                ugCol.ValueList = Nothing
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Filters typed characters before the editor accepts them, for editable data cells only. In a
    ''' validating dropdown a key is kept only if some list entry starts with the resulting text. In
    ''' a plain Short, Integer or Double column a key is kept only if the text still parses. Control
    ''' keys such as Backspace always pass.
    ''' </summary>
    Private Sub UltraGrid1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles UltraGrid1.KeyPress
        Try
            Dim ug As Infragistics.Win.UltraWinGrid.UltraGrid = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            Dim uggrcl As Infragistics.Win.UltraWinGrid.UltraGridCell

            uggrcl = ug.ActiveCell
            If IsNothing(uggrcl) Then Exit Sub
            If uggrcl.Row.IsDataRow = False Then Exit Sub
            If _dataReadOnly Then Exit Sub
            If Char.IsControl(e.KeyChar) Then Exit Sub
            If Not ((uggrcl.Column.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate) _
                Or (uggrcl.Column.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Default _
                    And (uggrcl.Column.DataType Is GetType(Short) _
                         Or uggrcl.Column.DataType Is GetType(Integer) _
                         Or uggrcl.Column.DataType Is GetType(Double)))) Then
                Exit Sub
            End If

            Dim strText As String = ""
            strText = ug.ActiveCell.EditorResolved.CurrentEditText.ToString()

            ' Builds the text the editor would hold after the key: the selection is removed and
            ' the character inserted at its start. For example, text 120 with the 2 selected
            ' (start 1, length 1) and key 5 gives 150.
            strText = strText.Remove(ug.ActiveCell.EditorResolved.SelectionStart, ug.ActiveCell.EditorResolved.SelectionLength)
            strText = strText.Insert(ug.ActiveCell.EditorResolved.SelectionStart, CStr(e.KeyChar))

            If uggrcl.Column.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate Then
                Dim ugDrd As Infragistics.Win.UltraWinGrid.UltraDropDown
                ugDrd = CType(uggrcl.ValueListResolved, Infragistics.Win.UltraWinGrid.UltraDropDown)
                Dim dt As DataTable = CType(ugDrd.DataSource, DataTable)
                ' Compares case-insensitively in the current culture against the dropdown's
                ' DisplayMember and skips null entries. Setting e.Handled to True suppresses the
                ' key. For example, with materials Steel and Stone, typing St is kept but Sx is
                ' dropped.
                e.Handled = Not (From row In dt _
                            Where Not row.IsNull(ugDrd.DisplayMember) _
                            Where row.Field(Of Object)(ugDrd.DisplayMember).ToString.StartsWith(strText, StringComparison.CurrentCultureIgnoreCase) _
                            Select row).Count > 0
            ElseIf (uggrcl.Column.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Default _
                    And (uggrcl.Column.DataType Is GetType(Short) _
                         Or uggrcl.Column.DataType Is GetType(Integer) _
                         Or uggrcl.Column.DataType Is GetType(Double))) Then

                ' Parsing is checked only for columns without a Format and only when there is
                ' text. For example, in a Short column, 3276 followed by 8 gives 32768, which is
                ' above 32767, so TryParse fails and the key is dropped.
                If IsNothing(uggrcl.Column.Format) And strText.Length > 0 Then
                    If uggrcl.Column.DataType Is GetType(Short) Then
                        Dim intResult As Short
                        e.Handled = Not Short.TryParse(strText, intResult)
                    ElseIf uggrcl.Column.DataType Is GetType(Integer) Then
                        Dim intResult As Integer
                        e.Handled = Not Integer.TryParse(strText, intResult)
                    ElseIf uggrcl.Column.DataType Is GetType(Double) Then
                        Dim intResult As Double
                        e.Handled = Not Double.TryParse(strText, intResult)
                    End If
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Keeps the active-row appearance in step when the selection changes. Unlike AfterRowActivate
    ''' it does not refresh the status strip, so the Select count updates on the next row
    ''' activation.
    ''' </summary>
    Private Sub UltraGrid1_AfterSelectChange(sender As Object, e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles UltraGrid1.AfterSelectChange
        Try
            Dim ugRes As Infragistics.Win.UltraWinGrid.UltraGrid = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            MelneNor.UGrid.ChangeActiveRowAppearance(ugRes, clsGlobal.StA)
            sender = ugRes
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

End Class
