''' <summary>
''' A grid control that shows order rows from the NestOrd table, each joined to its NcData record,
''' lets the user edit some of them, and writes every change back to the database in a transaction.
''' Init must run first: it creates the dataset, the toolbar, the grid layout and the status strip.
''' DataLoad then runs the join query and builds the data adapter. Row insert, update and delete
''' events call DataUpdate, which uses that adapter. Activating a row restarts TimerUpdate, and its
''' tick hands the active row and its machine row to the parent frmData. That parent form also
''' supplies the provider factory, the connection string and the order filename.
''' </summary>
Public Class ctlNstOrd
    ''' <summary>
    ''' Holds the event helper built on UltraToolbarsManager1 as the last step of UltraTbsMngInit,
    ''' for as long as the control lives.
    ''' </summary>
    Private _UTbsMngEvent As MelneNor.UTbsMngEvent
    Private _DisplayMode As Integer = 0

    ''' <summary>
    ''' Created in Init and never replaced, so the grid binding, layout reset and save, DataLoad and
    ''' DataUpdate all work on this one dataset. Its "NstOrd" table is the grid's data source, and
    ''' its "Machine" table is searched by TimerUpdate_Tick.
    ''' </summary>
    Private _objDs As JalleLia.DsNcData = Nothing
    ''' <summary>
    ''' Starts as SingleEdit and is replaced by SettingUpdate. Only BeforeToolDropdown reads it, to
    ''' decide which of ToolSave and ToolEdit the rows popup shows.
    ''' </summary>
    Private _dataEditMode As clsPGAllUsersSettings.enumDataEditMode = clsPGAllUsersSettings.enumDataEditMode.SingleEdit
    ''' <summary>
    ''' Hand-off between BeforeRowsDeleted, which computes the visible index to reactivate, and
    ''' AfterRowsDeleted, which uses it and resets it to 0.
    ''' </summary>
    Private _RowVisibleIndexAfterRowsDeleted As Integer = 0

    ''' <summary>
    ''' Passed with _UgKeyT to DefaultLayoutLoad and DefaultLayoutSave, so the reset and save tools
    ''' read and write the same stored default layout.
    ''' </summary>
    Private _UgFilenameT As String = "Ug_NstOrd"
    Private _UgKeyT As String = "Standard"

    Private _Filename As String
    ''' <summary>
    ''' Built by DataLoad, whose command builder generates its insert, update and delete commands.
    ''' DataUpdate binds those commands to a fresh connection and transaction on each save, so it
    ''' needs DataLoad to have run first.
    ''' </summary>
    Private _objDaNestOrd As System.Data.Common.DbDataAdapter = Nothing

    ''' <summary>
    ''' Parent form, found lazily through clsGlobal.GetParentForm on first use by whichever method
    ''' needs it first. Every database access takes its provider factory and connection string from
    ''' it.
    ''' </summary>
    Private _frmData1 As frmData = Nothing

    ''' <summary>
    ''' When True, DataRefresh stops the timer without restarting it, so the detail controls of the
    ''' parent form are not refreshed.
    ''' </summary>
    Private Property InAction As Boolean = False
    Private _dataEdit As Boolean = False
    ''' <summary>
    ''' Set only through DataReadOnly. BeforeToolDropdown and UltraGrid1_KeyPress read it, and while
    ''' it is True typed input is not checked.
    ''' </summary>
    Private _dataReadOnly As Boolean

#Region "Init/Setting/Layouts"
    ''' <summary>
    ''' Must run before DataLoad. The dataset is created here before the grid is bound to it, and
    ''' ResetLayoutUg2 reads its table name, so the order of the steps below matters.
    ''' </summary>
    Public Sub Init()
        Try
            With TimerUpdate
                .Stop()
                Dim iInterval As Integer
                ' The setting comes back with 500 passed alongside the key. A result of zero or
                ' less is raised to 1 because a Windows Forms Timer rejects an interval below 1,
                ' for example 0 becomes 1 ms.
                iInterval = clsGlobal.StA("DataTimerUpdateInterval", 500)
                If iInterval <= 0 Then iInterval = 1
                .Interval = iInterval
            End With
            _objDs = New JalleLia.DsNcData
            _objDs.Localize()
            UltraTbsMngInit()
            ' UltraGridInit returns False when no saved layout file exists or its setup failed. In
            ' that case the stored default layout is loaded with no dialog (showDlg False) on top
            ' of the plain layout that UltraGridInit2 already applied.
            Dim bolLayout As Boolean = UltraGridInit()
            If Not bolLayout Then ResetLayoutUg2(False)
            StatusStripInit()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' The value read here is assigned straight to the enum field. It changes only how the rows
    ''' popup shows ToolSave and ToolEdit from then on; the grid is not touched.
    ''' </summary>
    Public Sub SettingUpdate()
        Try
            _dataEditMode = clsGlobal.StA("DataEditMode", Nothing)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Switches the grid between editable and locked through its Override flags and the active-row
    ''' selector image. The getter only returns the stored field.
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
        Set(ByVal value As Boolean)
            Try
                If value Then
                    ' Editing on: new rows, deletes and updates are all allowed, and the active
                    ' row shows the "RowEditOn" image. Each flag is written only when it differs.
                    With UltraGrid1.DisplayLayout
                        If .Override.AllowAddNew <> Infragistics.Win.UltraWinGrid.AllowAddNew.Yes Then .Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes
                        If .Override.AllowDelete <> Infragistics.Win.DefaultableBoolean.True Then .Override.AllowDelete = Infragistics.Win.DefaultableBoolean.True
                        If .Override.AllowUpdate <> Infragistics.Win.DefaultableBoolean.True Then .Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
                        If Not IsNothing(clsGlobal.Rm) Then
                            .RowSelectorImages.ActiveAndDataChangedImage = clsGlobal.Rm.GetImage("RowEdit", clsGlobal.Size12)
                            .RowSelectorImages.ActiveRowImage = clsGlobal.Rm.GetImage("RowEditOn", clsGlobal.Size12)
                        End If
                    End With
                Else
                    ' Editing off: delete and update are turned off, but AllowAddNew stays Yes in
                    ' both branches. The active row shows "RowEditOff". The images are set only
                    ' when clsGlobal.Rm is not Nothing.
                    With UltraGrid1.DisplayLayout
                        If .Override.AllowAddNew <> Infragistics.Win.UltraWinGrid.AllowAddNew.Yes Then .Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes
                        If .Override.AllowDelete <> Infragistics.Win.DefaultableBoolean.False Then .Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                        If .Override.AllowUpdate <> Infragistics.Win.DefaultableBoolean.False Then .Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
                        If Not IsNothing(clsGlobal.Rm) Then
                            .RowSelectorImages.ActiveAndDataChangedImage = clsGlobal.Rm.GetImage("RowEdit", clsGlobal.Size12)
                            .RowSelectorImages.ActiveRowImage = clsGlobal.Rm.GetImage("RowEditOff", clsGlobal.Size12)
                        End If
                    End With
                End If
                _dataEdit = value
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Critical)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' CurrentState is a bit set, so the InEdit bit is masked out and compared. ExitEditMode runs
    ''' only when a cell is actually being edited, which commits or cancels the pending cell value
    ''' before callers go on.
    ''' </summary>
    Public Sub DataExitEditMode()
        With UltraGrid1
            If (.CurrentState And Infragistics.Win.UltraWinGrid.UltraGridState.InEdit) = Infragistics.Win.UltraWinGrid.UltraGridState.InEdit Then .PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
        End With
    End Sub
    ''' <summary>
    ''' Locks or unlocks the grid the same way as DataEdit, with inverted meaning, and also keeps
    ''' the ToolEdit state button in step: read-only unchecks it and writable checks it.
    ''' </summary>
    Public Property DataReadOnly() As Boolean
        Get
            Return _dataReadOnly
        End Get
        Set(ByVal value As Boolean)
            If value Then
                With UltraGrid1.DisplayLayout
                    If .Override.AllowAddNew <> Infragistics.Win.UltraWinGrid.AllowAddNew.Yes Then .Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes
                    If .Override.AllowDelete <> Infragistics.Win.DefaultableBoolean.False Then .Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                    If .Override.AllowUpdate <> Infragistics.Win.DefaultableBoolean.False Then .Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
                    .RowSelectorImages.ActiveAndDataChangedImage = clsGlobal.Rm.GetImage("RowEdit", clsGlobal.Size12)
                    .RowSelectorImages.ActiveRowImage = clsGlobal.Rm.GetImage("RowReadOnly", clsGlobal.Size12)
                End With
                ' InitializeChecked sets the check state without going through ToolClick, so
                ' setting this property does not call DataReadOnlyToggle on the parent form again.
                With CType(UltraToolbarsManager1.Tools.Item("ToolEdit"), Infragistics.Win.UltraWinToolbars.StateButtonTool)
                    If .Checked Then .InitializeChecked(False)
                End With
            Else
                With UltraGrid1.DisplayLayout
                    If .Override.AllowAddNew <> Infragistics.Win.UltraWinGrid.AllowAddNew.Yes Then .Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes
                    If .Override.AllowDelete <> Infragistics.Win.DefaultableBoolean.True Then .Override.AllowDelete = Infragistics.Win.DefaultableBoolean.True
                    If .Override.AllowUpdate <> Infragistics.Win.DefaultableBoolean.True Then .Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
                    .RowSelectorImages.ActiveAndDataChangedImage = clsGlobal.Rm.GetImage("RowEdit", clsGlobal.Size12)
                    .RowSelectorImages.ActiveRowImage = clsGlobal.Rm.GetImage("RowEditOff", clsGlobal.Size12)
                End With
                With CType(UltraToolbarsManager1.Tools.Item("ToolEdit"), Infragistics.Win.UltraWinToolbars.StateButtonTool)
                    If Not .Checked Then .InitializeChecked(True)
                End With
            End If
            _dataReadOnly = value
        End Set
    End Property
    ''' <summary>
    ''' Describes every tool, popup menu, toolbar and ribbon group as dictionaries and hands them to
    ''' MelneNor.UTbsMng.Init, which builds UltraToolbarsManager1 from them. The settings file is
    ''' named after this control. Customization is enabled and a restore point is taken only after
    ''' that, so the restore point holds the built toolbars.
    ''' </summary>
    Private Sub UltraTbsMngInit()
        Try
            Dim TbsMngTools As Dictionary(Of String, MelneNor.cUT)
            Dim TbsMngToolsStyles As Dictionary(Of String, MelneNor.cUB)
            Dim iStyleProp As List(Of MelneNor.cUTP)
            Dim TbsMngToolsSecurity As Dictionary(Of String, MelneNor.cURT)
            Dim UserPropFilenames As List(Of String)

            TbsMngTools = New Dictionary(Of String, MelneNor.cUT)
            ' Ten tools in all, each keyed by a name that starts with "Tool". ToolEdit is the only
            ' state button. F4 opens customization and F5 reloads the rows.
            TbsMngTools.Add("ToolCustomize", New MelneNor.cUT(MelneNor.enumToolType.Button, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.F4, False, Nothing))
            TbsMngTools.Add("ToolSortOff", New MelneNor.cUT(MelneNor.enumToolType.Button, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            TbsMngTools.Add("ToolPropertyColumns", New MelneNor.cUT(MelneNor.enumToolType.Button, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            TbsMngTools.Add("ToolPropertyGrid", New MelneNor.cUT(MelneNor.enumToolType.Button, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            TbsMngTools.Add("ToolResetLayoutUg", New MelneNor.cUT(MelneNor.enumToolType.Button, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            TbsMngTools.Add("ToolSaveLayoutUg", New MelneNor.cUT(MelneNor.enumToolType.Button, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            TbsMngTools.Add("ToolSave", New MelneNor.cUT(MelneNor.enumToolType.Button, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            TbsMngTools.Add("ToolEdit", New MelneNor.cUT(MelneNor.enumToolType.StateButton, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            TbsMngTools.Add("ToolNstOrdSel", New MelneNor.cUT(MelneNor.enumToolType.Button, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            TbsMngTools.Add("ToolRowsRefresh", New MelneNor.cUT(MelneNor.enumToolType.Button, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.F5, False, Nothing))

            ' Each popup menu gets its own fresh list of tool entries; iStyleProp is reassigned
            ' before each menu so no menu shares another's list. The rows popup holds ToolSave and
            ' ToolEdit, whose visibility BeforeToolDropdown changes each time the menu opens.
            iStyleProp = New List(Of MelneNor.cUTP)
            iStyleProp.Add(New MelneNor.cUTP("ToolSave", Infragistics.Win.DefaultableBoolean.Default))
            iStyleProp.Add(New MelneNor.cUTP("ToolEdit", Infragistics.Win.DefaultableBoolean.Default))
            iStyleProp.Add(New MelneNor.cUTP("ToolNstOrdSel", Infragistics.Win.DefaultableBoolean.True))
            TbsMngTools.Add("MenuPopupRows", New MelneNor.cUT(MelneNor.enumToolType.Menu, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, iStyleProp))
            iStyleProp = New List(Of MelneNor.cUTP)
            iStyleProp.Add(New MelneNor.cUTP("ToolSortOff", Infragistics.Win.DefaultableBoolean.Default))
            TbsMngTools.Add("MenuPopupColumn", New MelneNor.cUT(MelneNor.enumToolType.Menu, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, iStyleProp))
            iStyleProp = New List(Of MelneNor.cUTP)
            iStyleProp.Add(New MelneNor.cUTP("ToolSortOff", Infragistics.Win.DefaultableBoolean.Default))
            iStyleProp.Add(New MelneNor.cUTP("ToolPropertyColumns", Infragistics.Win.DefaultableBoolean.True))
            iStyleProp.Add(New MelneNor.cUTP("ToolPropertyGrid", Infragistics.Win.DefaultableBoolean.Default))
            iStyleProp.Add(New MelneNor.cUTP("ToolResetLayoutUg", Infragistics.Win.DefaultableBoolean.True))
            iStyleProp.Add(New MelneNor.cUTP("ToolSaveLayoutUg", Infragistics.Win.DefaultableBoolean.Default))
            iStyleProp.Add(New MelneNor.cUTP("ToolNstOrdSel", Infragistics.Win.DefaultableBoolean.True))
            iStyleProp.Add(New MelneNor.cUTP("ToolRowsRefresh", Infragistics.Win.DefaultableBoolean.True))
            iStyleProp.Add(New MelneNor.cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.True))
            TbsMngTools.Add("MenuPopupProperty", New MelneNor.cUT(MelneNor.enumToolType.Menu, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, iStyleProp))

            TbsMngToolsStyles = New Dictionary(Of String, MelneNor.cUB)

            ' The TbBar toolbar, docked on the right, gets every dictionary key that starts with
            ' "Tool". The three "Menu..." keys fail that test, so all ten tools appear and none of
            ' the popups do.
            iStyleProp = New List(Of MelneNor.cUTP)
            For Each kvP As KeyValuePair(Of String, MelneNor.cUT) In TbsMngTools
                If kvP.Key.StartsWith("Tool") Then iStyleProp.Add(New MelneNor.cUTP(kvP.Key, Infragistics.Win.DefaultableBoolean.False))
            Next
            TbsMngToolsStyles.Add("TbBar", New MelneNor.cUB(Infragistics.Win.UltraWinToolbars.DockedPosition.Right, 0, 0, False, False, iStyleProp))

            ' The ribbon layout comes from UltraTbsMngInitRibbon and is passed as the fourth
            ' argument of UTbsMng.Init.
            TbsMngToolsSecurity = UltraTbsMngInitRibbon()

            UserPropFilenames = New List(Of String)

            ' The toolbar settings are stored in the user documents folder as "<control
            ' name>_UltraToolbarsManager1.xml". An empty filename list is passed as the last
            ' argument.
            MelneNor.UTbsMng.Init(UltraToolbarsManager1, TbsMngTools, TbsMngToolsStyles, TbsMngToolsSecurity,
                                EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, "UltraToolbarsManager1")), UserPropFilenames)
            MelneNor.UTbsMng.Localize(UltraToolbarsManager1, clsGlobal.Rm, "Camman")

            With UltraToolbarsManager1
                .ToolbarSettings.AllowCustomize = Infragistics.Win.DefaultableBoolean.True
                .CreateRestorePoint()
            End With

            _UTbsMngEvent = New MelneNor.UTbsMngEvent(UltraToolbarsManager1)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Builds three ribbon tabs, Tool, Nst and Layout, each as a dictionary of named groups listing
    ''' the tool keys they hold. All ten tools appear in exactly one group, and every flag here is
    ''' False.
    ''' </summary>
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, MelneNor.cURT)
        Dim TbsMngToolsSecurity As New Dictionary(Of String, MelneNor.cURT)
        Dim RibbonGroups As Dictionary(Of String, MelneNor.cURTG)

        '### Ribbon Tab Tool ##################################################
        RibbonGroups = New Dictionary(Of String, MelneNor.cURTG)
        RibbonGroups.Add("RibbonTabTool_Edit",
                         New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)(New MelneNor.cUTP() {
                                                            New MelneNor.cUTP("ToolEdit", Infragistics.Win.DefaultableBoolean.False),
                                                            New MelneNor.cUTP("ToolSave", Infragistics.Win.DefaultableBoolean.False),
                                                            New MelneNor.cUTP("ToolRowsRefresh", Infragistics.Win.DefaultableBoolean.False)
                                                        }
                          )))
        RibbonGroups.Add("RibbonTabTool_Filter",
                         New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)(New MelneNor.cUTP() {
                                                            New MelneNor.cUTP("ToolSortOff", Infragistics.Win.DefaultableBoolean.False)
                                                        }
                          )))
        TbsMngToolsSecurity.Add("RibbonTabTool",
                                       New MelneNor.cURT(False, RibbonGroups))
        '### Ribbon Tab Nst ###############################################
        RibbonGroups = New Dictionary(Of String, MelneNor.cURTG)
        RibbonGroups.Add("RibbonTabNst_Common",
                         New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)(New MelneNor.cUTP() {
                                                            New MelneNor.cUTP("ToolNstOrdSel", Infragistics.Win.DefaultableBoolean.False)
                                                        }
                          )))
        TbsMngToolsSecurity.Add("RibbonTabNst",
                                New MelneNor.cURT(False, RibbonGroups))
        '### Ribbon Tab Layout ############################################
        RibbonGroups = New Dictionary(Of String, MelneNor.cURTG)
        RibbonGroups.Add("RibbonTabLayout_Common",
                         New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)(New MelneNor.cUTP() {
                                                            New MelneNor.cUTP("ToolPropertyColumns", Infragistics.Win.DefaultableBoolean.False),
                                                            New MelneNor.cUTP("ToolPropertyGrid", Infragistics.Win.DefaultableBoolean.False)
                                                        }
                         )))
        RibbonGroups.Add("RibbonTabLayout_Reset",
                         New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)(New MelneNor.cUTP() {
                                                            New MelneNor.cUTP("ToolResetLayoutUg", Infragistics.Win.DefaultableBoolean.False)
                                                        }
                         )))
        RibbonGroups.Add("RibbonTabLayout_Save",
                         New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)(New MelneNor.cUTP() {
                                                            New MelneNor.cUTP("ToolSaveLayoutUg", Infragistics.Win.DefaultableBoolean.False)
                                                        }
                         )))
        RibbonGroups.Add("RibbonTabLayout_Menu",
                         New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)(New MelneNor.cUTP() {
                                                            New MelneNor.cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.False)
                                                        }
                         )))
        TbsMngToolsSecurity.Add("RibbonTabLayout",
                                New MelneNor.cURT(False, RibbonGroups))
        Return TbsMngToolsSecurity
    End Function
    ''' <summary>
    ''' Returns True only when a saved layout file for UltraGrid1 exists and was applied. Otherwise,
    ''' or on any exception, it returns False, and Init then loads the default layout.
    ''' </summary>
    Private Function UltraGridInit() As Boolean
        Try
            ' The file name matches the one SaveLayout writes, "<control name>_UltraGrid1.xml" in
            ' the user documents folder, so a layout saved on close is picked up on the next Init.
            Dim strFilename As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, UltraGrid1.Name))
            If System.IO.File.Exists(strFilename) Then
                With UltraGrid1
                    .Dock = DockStyle.Fill
                    .Text = ""
                    ' The grid is bound before LoadFromXml so the loaded layout is applied to the
                    ' bound NstOrd band.
                    .SetDataBinding(_objDs, "NstOrd")
                    .DisplayLayout.LoadFromXml(strFilename)
                    Dim iRowHeight As Integer
                    ' SaveLayout stores the filter row height under the same key. A stored 0 or
                    ' less leaves the height from the XML unchanged.
                    iRowHeight = clsGlobal.StU(Me.Name & ".UltraGrid1.RowHeight", 0)
                    If iRowHeight > 0 Then .DisplayLayout.Rows.FilterRow.Height = iRowHeight
                    .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnUpdate
                    .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation
                    ' These overrides are set after the XML is loaded so a saved layout can never
                    ' reopen the grid for delete or update; the grid always starts locked until
                    ' DataEdit or DataReadOnly changes it.
                    .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes
                    .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                    .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains
                    MelneNor.UGrid.DefaultRowAppearanceGeneral(UltraGrid1, clsGlobal.StA)
                    MelneNor.UGrid.UseFixedHeaders(UltraGrid1)
                    ' Adds the unbound OrdPrtDiff column only if the loaded layout does not
                    ' already contain it.
                    UltraGridColumnsAdd()
                End With
                Return True
            Else
                UltraGridInit2()
                Return False
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Full default setup, used when no saved layout exists and after a confirmed layout reset.
    ''' Edits are committed per row (OnUpdate), a filter row is used with Contains as the default
    ''' operator, and the grid starts with delete and update off.
    ''' </summary>
    Private Sub UltraGridInit2()
        Try
            With UltraGrid1
                .Dock = DockStyle.Fill
                .Text = ""
                .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
                .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical
                .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes
                .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
                .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Copy Or _
                                                            Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Paste Or _
                                                            Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Undo
                .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.SeparateElement
                .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.SingleAutoDrag
                .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinGroup
                .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Free
                .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
                .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
                .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.AllowAll
                .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
                .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
                .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard
                .DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
                .DisplayLayout.Override.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.Edit
                .DisplayLayout.Override.RowFilterAction = Infragistics.Win.UltraWinGrid.RowFilterAction.Default
                .DisplayLayout.Override.FilterClearButtonLocation = Infragistics.Win.UltraWinGrid.FilterClearButtonLocation.RowAndCell
                .DisplayLayout.Override.FilterOperatorLocation = Infragistics.Win.UltraWinGrid.FilterOperatorLocation.WithOperand
                .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains
                .DisplayLayout.LoadStyle = Infragistics.Win.UltraWinGrid.LoadStyle.LoadOnDemand
                MelneNor.UGrid.DefaultRowAppearance(UltraGrid1, clsGlobal.StA)
                .DisplayLayout.UseScrollWindow = Infragistics.Win.UltraWinGrid.UseScrollWindow.None
                .DisplayLayout.MaxColScrollRegions = 1
                .DisplayLayout.MaxRowScrollRegions = 1
                .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnUpdate
                .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation
                .DisplayLayout.UseFixedHeaders = True
                ' Binding comes after the Override settings and before the fixed-header helper and
                ' the column add, because both of those work on the bound band.
                .SetDataBinding(_objDs, "NstOrd")
                MelneNor.UGrid.UseFixedHeaders(UltraGrid1)
                UltraGridColumnsAdd()
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' OrdPrtDiff has no database column. Its value is filled per row in InitializeRow, and the
    ''' DataLoad select leaves it out because its key starts with "ord".
    ''' </summary>
    Private Sub UltraGridColumnsAdd()
        With UltraGrid1.DisplayLayout.Bands(0)
            If Not .Columns.Exists("OrdPrtDiff") Then .Columns.Add("OrdPrtDiff")
        End With
    End Sub
#End Region

#Region "Data"
    ''' <summary>
    ''' Clears the dataset, merges the machine data and loads the NstOrd grid table from a join of
    ''' NestOrd with NcData. It then builds _objDaNestOrd for later saves and prepares the grid
    ''' columns. The connection is opened for the loading and schema steps and disposed in Finally,
    ''' even on error.
    ''' </summary>
    Public Sub DataLoad()
        Dim objDbc As System.Data.Common.DbConnection = Nothing
        Try
            With _objDs
                .Clear()
                ' The order filename is read again on every load, so a selection made on the
                ' parent form takes effect on the next refresh.
                If _frmData1 Is Nothing Then _frmData1 = clsGlobal.GetParentForm(Me)
                _Filename = _frmData1.FilenameGet
                Dim objDbPf As System.Data.Common.DbProviderFactory = _frmData1.DbPf
                objDbc = objDbPf.CreateConnection
                objDbc.ConnectionString = _frmData1.dbDc.CnnStr
                If objDbc.State = ConnectionState.Closed Then objDbc.Open()
                Dim objDbcm As System.Data.Common.DbCommand = Nothing
                Dim strSelectCommand As String = ""
                ' The machine rows are merged into the dataset so TimerUpdate_Tick can find a
                ' row's machine. AcceptChanges then marks them unchanged.
                .Merge(clsGlobal.DsNcDataMachine)
                .AcceptChanges()
                Dim iColKeys As New List(Of String)
                With UltraGrid1.DisplayLayout.Bands(0).Columns.GetEnumerator
                    Dim ugCol As Infragistics.Win.UltraWinGrid.UltraGridColumn
                    Do While .MoveNext
                        ugCol = .Current
                        ' Grid column keys become NcData columns prefixed with "d.". Keys starting
                        ' with "ord" are skipped because the NestOrd columns come from
                        ' GetStrDataColumns, except "ordernumber", which is kept. Filename,
                        ' Machine and DataType are always taken even when hidden; the others only
                        ' when visible. Machine has to be selected for the machine lookup in
                        ' TimerUpdate_Tick.
                        If Not (ugCol.Key.ToLower.StartsWith("ord") And ugCol.Key.ToLower <> "ordernumber") Then
                            If ugCol.Key.ToLower = "filename" Then
                                iColKeys.Add("d." & ugCol.Key)
                            ElseIf ugCol.Key.ToLower = "machine" Then
                                iColKeys.Add("d." & ugCol.Key)
                            ElseIf ugCol.Key.ToLower = "datatype" Then
                                iColKeys.Add("d." & ugCol.Key)
                            ElseIf Not ugCol.Hidden Then
                                iColKeys.Add("d." & ugCol.Key)
                            End If
                        End If
                    Loop
                End With
                ' The keys are joined with a comma and a space; for example the visible keys
                ' Material and Thickness plus Filename give "d.Material, d.Thickness, d.Filename".
                Dim iColKeysAssign As String = Join(iColKeys.ToArray(), ", ")
                ' With no order filename the join selects the orders whose OrdFilename is null.
                ' Otherwise it selects only the orders of that filename, passed as a parameter
                ' rather than put into the SQL text.
                If _Filename.Length = 0 Then
                    strSelectCommand = "SELECT " & _
                                            .GetStrDataColumns("NESTORD", "o") & ", " & _
                                            iColKeysAssign & " " & _
                                       "FROM NestOrd AS o INNER JOIN NcData AS d ON o.OrdPrtFilename = d.Filename " & _
                                       "WHERE o.OrdFilename Is Null"
                Else
                    strSelectCommand = "SELECT " & _
                                            .GetStrDataColumns("NESTORD", "o") & ", " & _
                                            iColKeysAssign & " " & _
                                       "FROM NestOrd AS o INNER JOIN NcData AS d ON o.OrdPrtFilename = d.Filename " & _
                                       "WHERE o.OrdFilename=@OrdFilename1"
                End If
                objDbcm = objDbPf.CreateCommand
                objDbcm.CommandText = strSelectCommand
                If _Filename.Length > 0 Then objDbcm.Parameters.Add(BrariTro.clsDbPf.CreateParameter(objDbPf, "@OrdFilename1", DbType.String, 225, _Filename))
                objDbcm.Connection = objDbc
                BrariTro.clsDbPf.CommandFix(objDbcm)
                ' DataTable.Load reads the rows through the reader into the bound table. The
                ' reader is not closed explicitly; it goes away when the connection is disposed.
                .Tables("NstOrd").Load(objDbcm.ExecuteReader)
                ' This select is used only as the adapter's SelectCommand, so the command builder
                ' can derive the NESTORD schema. The WHERE clause asks for rows with all three
                ' filenames null, and the command is never used here to fill a table.
                strSelectCommand = "SELECT " & _
                                        .GetStrDataColumns("NESTORD", "") & " " & _
                                   "FROM NESTORD " & _
                                   "WHERE ORDFILENAME IS NULL AND ORDPRTFILENAME IS NULL AND ORDASMFILENAME IS NULL"
                objDbcm = objDbPf.CreateCommand
                objDbcm.CommandText = strSelectCommand
                objDbcm.Connection = objDbc
                _objDaNestOrd = objDbPf.CreateDataAdapter
                Dim objDbcb As System.Data.Common.DbCommandBuilder = objDbPf.CreateCommandBuilder
                objDbcb.ConflictOption = clsGlobal.CbConflictOption
                ' The builder takes its conflict option from clsGlobal.CbConflictOption. The
                ' insert, update and delete commands are generated here, while the connection is
                ' still open, and stored on the adapter. DataUpdate later only swaps their
                ' connection and transaction.
                objDbcb.DataAdapter = _objDaNestOrd
                With _objDaNestOrd
                    ' AddWithKey makes the adapter add key information when it reads schema.
                    .MissingSchemaAction = MissingSchemaAction.AddWithKey
                    .SelectCommand = objDbcm
                    .InsertCommand = objDbcb.GetInsertCommand()
                    .UpdateCommand = objDbcb.GetUpdateCommand()
                    .DeleteCommand = objDbcb.GetDeleteCommand()
                End With
                If objDbc.State = ConnectionState.Open Then objDbc.Close()
                ' A final AcceptChanges leaves every loaded row Unchanged, so DataUpdate finds
                ' nothing to save until the user edits.
                .AcceptChanges()
                ' The parent form's column setup runs first and this control's UltraGridColInitCtl
                ' runs last, so for the keys it handles the activation and style set here win.
                ' Then the first visible row is activated, which starts the detail refresh through
                ' AfterRowActivate.
                _frmData1.UltraGridColInitCtl(UltraGrid1, .Tables("NstOrd"))
                _frmData1.DataLoadUgDropDown(UltraGrid1)
                UltraGridColInitCtl(UltraGrid1, .Tables("NstOrd"))
                MelneNor.UGrid.FirstVisibleRowActivate(UltraGrid1)
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            If objDbc IsNot Nothing Then objDbc.Dispose()
        End Try
    End Sub
    Public Sub Clear()
    End Sub
    ''' <summary>
    ''' Writes the grid layout to the same file UltraGridInit reads, plus the filter row height.
    ''' Nothing is written when clsGlobal.bolLayoutRemove is set or clsGlobal.LayoutSave is False.
    ''' </summary>
    Public Sub SaveLayout()
        Try
            If clsGlobal.bolLayoutRemove Then Return
            If Not clsGlobal.LayoutSave Then Return
            Dim strFilename As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, UltraGrid1.Name))
            UltraGrid1.DisplayLayout.SaveAsXml(strFilename)
            clsGlobal.StU(Me.Name & ".UltraGrid1.RowHeight", Nothing) = UltraGrid1.DisplayLayout.Rows.FilterRow.Height
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "UltraGrid"
    ''' <summary>
    ''' After a cell changes, the column's CharacterCasing is looked up in the LayCol table, keyed
    ''' by the name from clsNst.GetLayColName, and applied to the cell value. The handler returns at
    ''' once when CharacterCasingCount is 0, and any exception is ignored without a message.
    ''' </summary>
    Private Sub UltraGrid1_AfterCellUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellUpdate
        Try
            If clsGlobal.CharacterCasingCount = 0 Then Return
            Dim iLayColName As String, iDtRow As System.Data.DataRow, iCharacterCasing As CharacterCasing
            iLayColName = clsNst.GetLayColName(e.Cell.Column.Key)
            iDtRow = clsGlobal.DsLayCols.Tables("LayCol").Rows.Find(iLayColName)
            If Not IsNothing(iDtRow) Then
                iCharacterCasing = iDtRow.Item("CharacterCasing")
                MelneNor.UGrid.CellValueCharacterCasing(e.Cell, iCharacterCasing)
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' A new row is saved as soon as the grid commits it.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowInsert(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles UltraGrid1.AfterRowInsert
        DataUpdate()
    End Sub
    ''' <summary>
    ''' The deletion is saved first, then the row computed in BeforeRowsDeleted is activated and the
    ''' index is reset. If the save fails, the table's changes are rejected inside DataUpdate before
    ''' the row is activated.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowsDeleted(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.AfterRowsDeleted
        Try
            DataUpdate()
            With UltraGrid1
                .ActiveRow = .Rows.GetRowAtVisibleIndex(_RowVisibleIndexAfterRowsDeleted)
                _RowVisibleIndexAfterRowsDeleted = 0
            End With
            StatusStripText()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Picks the row to activate after a delete: the one just above the first selected row. For
    ''' example, with rows at visible indexes 3 and 7 selected, the smallest is 3 and row 2 is
    ''' activated. Deleting from index 0 gives -1, which is clamped to 0. With no selected rows, the
    ''' start value Rows.Count minus 1 is used.
    ''' </summary>
    Private Sub UltraGrid1_BeforeRowsDeleted(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeRowsDeletedEventArgs) Handles UltraGrid1.BeforeRowsDeleted
        Try
            Dim iRowVisibleIndexAfterRowsDeleted As Integer
            With UltraGrid1
                iRowVisibleIndexAfterRowsDeleted = .Rows.Count
                Dim ugRow As Infragistics.Win.UltraWinGrid.UltraGridRow
                With .Selected.Rows.GetEnumerator
                    Do While .MoveNext
                        ugRow = .Current
                        If ugRow.VisibleIndex < iRowVisibleIndexAfterRowsDeleted Then iRowVisibleIndexAfterRowsDeleted = ugRow.VisibleIndex
                    Loop
                End With
                iRowVisibleIndexAfterRowsDeleted -= 1
                If iRowVisibleIndexAfterRowsDeleted < 0 Then iRowVisibleIndexAfterRowsDeleted = 0
            End With
            _RowVisibleIndexAfterRowsDeleted = iRowVisibleIndexAfterRowsDeleted
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Each committed row edit is saved at once, because UpdateMode OnUpdate commits per row.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles UltraGrid1.AfterRowUpdate
        DataUpdate()
    End Sub
    ''' <summary>
    ''' Runs for every row as it is initialized. It computes the unbound OrdPrtDiff value and colors
    ''' four cells, in their normal, active and selected appearances alike, so the color stays the
    ''' same when the row is active or selected.
    ''' </summary>
    Private Sub UltraGrid1_InitializeRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs) Handles UltraGrid1.InitializeRow
        Try
            Dim colorGreen As Color = Color.LightSkyBlue
            Dim colorRed As Color = Color.Coral
            With e.Row
                ' OrdPrtDiff is OrdPrtPrgCount minus OrdPrtCount. For example 12 and 10 give 2,
                ' shown light sky blue; 8 and 10 give -2, shown coral; equal counts give 0 and
                ' reset the color.
                .Cells("OrdPrtDiff").Value = .Cells("OrdPrtPrgCount").Value - .Cells("OrdPrtCount").Value
                If .Cells("OrdPrtDiff").Value > 0 Then
                    .Cells("OrdPrtDiff").Appearance.BackColor = colorGreen
                    .Cells("OrdPrtDiff").ActiveAppearance.BackColor = colorGreen
                    .Cells("OrdPrtDiff").SelectedAppearance.BackColor = colorGreen
                ElseIf .Cells("OrdPrtDiff").Value < 0 Then
                    .Cells("OrdPrtDiff").Appearance.BackColor = colorRed
                    .Cells("OrdPrtDiff").ActiveAppearance.BackColor = colorRed
                    .Cells("OrdPrtDiff").SelectedAppearance.BackColor = colorRed
                Else
                    .Cells("OrdPrtDiff").Appearance.ResetBackColor()
                    .Cells("OrdPrtDiff").ActiveAppearance.ResetBackColor()
                    .Cells("OrdPrtDiff").SelectedAppearance.ResetBackColor()
                End If
                ' OrdPrtProCount is compared with OrdPrtCount in the same way: above is light sky
                ' blue, below is coral, equal resets the color.
                If .Cells("OrdPrtProCount").Value > .Cells("OrdPrtCount").Value Then
                    .Cells("OrdPrtProCount").Appearance.BackColor = colorGreen
                    .Cells("OrdPrtProCount").ActiveAppearance.BackColor = colorGreen
                    .Cells("OrdPrtProCount").SelectedAppearance.BackColor = colorGreen
                ElseIf .Cells("OrdPrtProCount").Value < .Cells("OrdPrtCount").Value Then
                    .Cells("OrdPrtProCount").Appearance.BackColor = colorRed
                    .Cells("OrdPrtProCount").ActiveAppearance.BackColor = colorRed
                    .Cells("OrdPrtProCount").SelectedAppearance.BackColor = colorRed
                Else
                    .Cells("OrdPrtProCount").Appearance.ResetBackColor()
                    .Cells("OrdPrtProCount").ActiveAppearance.ResetBackColor()
                    .Cells("OrdPrtProCount").SelectedAppearance.ResetBackColor()
                End If
                ' Any nonzero OrdPrtWaste is coral, and 0 resets the color.
                If .Cells("OrdPrtWaste").Value <> 0 Then
                    .Cells("OrdPrtWaste").Appearance.BackColor = colorRed
                    .Cells("OrdPrtWaste").ActiveAppearance.BackColor = colorRed
                    .Cells("OrdPrtWaste").SelectedAppearance.BackColor = colorRed
                Else
                    .Cells("OrdPrtWaste").Appearance.ResetBackColor()
                    .Cells("OrdPrtWaste").ActiveAppearance.ResetBackColor()
                    .Cells("OrdPrtWaste").SelectedAppearance.ResetBackColor()
                End If
                ' NestStatus is colored coral only when it is not DBNull and greater than 2, for
                ' example 3. DBNull is checked first with AndAlso so the comparison never sees a
                ' null value.
                If Not IsDBNull(.Cells("NestStatus").Value) AndAlso .Cells("NestStatus").Value > 2 Then
                    .Cells("NestStatus").Appearance.BackColor = colorRed
                    .Cells("NestStatus").ActiveAppearance.BackColor = colorRed
                    .Cells("NestStatus").SelectedAppearance.BackColor = colorRed
                Else
                    .Cells("NestStatus").Appearance.ResetBackColor()
                    .Cells("NestStatus").ActiveAppearance.ResetBackColor()
                    .Cells("NestStatus").SelectedAppearance.ResetBackColor()
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Opens the popup menu that fits the grid element under the mouse. A click outside any cell
    ''' first ends editing. While a data cell is still being edited after that, no menu is shown.
    ''' </summary>
    Private Sub UltraGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseUp
        Try
            Dim ug As Infragistics.Win.UltraWinGrid.UltraGrid = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            Dim uiElement As Infragistics.Win.UIElement = ug.DisplayLayout.UIElement.LastElementEntered
            If uiElement Is Nothing Then Return
            Dim ColumnHeader As Infragistics.Win.UltraWinGrid.ColumnHeader = uiElement.GetContext(GetType(Infragistics.Win.UltraWinGrid.ColumnHeader))
            Dim Cell As Infragistics.Win.UltraWinGrid.UltraGridCell = uiElement.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridCell))
            If Cell Is Nothing Then ug.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
            If Not IsNothing(ug.ActiveCell) Then
                If ug.ActiveCell.IsDataCell Then
                    If ug.ActiveCell.IsInEditMode Then Return
                End If
            End If
            ' The corner row selector header and the scroll region intersection both open the
            ' property menu on a right click.
            If TypeOf uiElement Is Infragistics.Win.UltraWinGrid.RowSelectorHeaderUIElement Or _
                    TypeOf uiElement Is Infragistics.Win.UltraWinGrid.RowColRegionIntersectionUIElement Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    UltraToolbarsManager1.ShowPopup("MenuPopupProperty")
                End If
            ElseIf TypeOf uiElement Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement Then
                ' A right click on a row selector opens the rows menu only for a band 0 row. A
                ' left click there saves any pending changes through DataUpdate.
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    Dim ugRow As Infragistics.Win.UltraWinGrid.UltraGridRow = ug.ActiveRow
                    If ugRow Is Nothing Then Return
                    If ugRow.Band.Index = 0 Then
                        UltraToolbarsManager1.ShowPopup("MenuPopupRows")
                    End If
                ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
                    DataUpdate()
                End If
            ElseIf TypeOf uiElement Is Infragistics.Win.TextUIElement And Not ColumnHeader Is Nothing Then
                ' Header text is recognized by a TextUIElement whose context includes a column
                ' header; a right click on it opens the column menu.
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    UltraToolbarsManager1.ShowPopup("MenuPopupColumn")
                End If
            Else
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Returns 0 when there is nothing to save, 1 after a committed save, and -1 when the save
    ''' failed. On failure the transaction is rolled back, every unsaved change in the NstOrd table
    ''' is rejected and the error is shown.
    ''' </summary>
    Public Function DataUpdate() As Integer
        Try
            Dim iProcedeResult As Integer = 0
            If _objDs Is Nothing Then Return iProcedeResult
            ' GetChanges returns Nothing when no row is added, modified or deleted, so no
            ' connection is opened for a save with nothing to write.
            If _objDs.Tables("NstOrd").GetChanges Is Nothing Then Return iProcedeResult
            If _frmData1 Is Nothing Then _frmData1 = clsGlobal.GetParentForm(Me)
            Dim objDbc As System.Data.Common.DbConnection = _frmData1.DbPf.CreateConnection
            objDbc.ConnectionString = _frmData1.dbDc.CnnStr
            If objDbc.State = ConnectionState.Closed Then objDbc.Open()
            ' The commands from DataLoad were built on a connection that has since been disposed,
            ' so all three are bound to this new connection before use.
            With _objDaNestOrd
                .InsertCommand.Connection = objDbc
                .UpdateCommand.Connection = objDbc
                .DeleteCommand.Connection = objDbc
            End With
            ' All three commands share one transaction, so a batch of several rows is written
            ' completely or not at all.
            Dim objTrn As System.Data.Common.DbTransaction = objDbc.BeginTransaction
            Try
                _objDaNestOrd.DeleteCommand.Transaction = objTrn
                _objDaNestOrd.InsertCommand.Transaction = objTrn
                _objDaNestOrd.UpdateCommand.Transaction = objTrn
                ' The adapter writes a copy of the changed rows from GetChanges. After the commit,
                ' AcceptChanges on the bound table marks the originals saved.
                _objDaNestOrd.Update(_objDs.Tables("NstOrd").GetChanges)
                objTrn.Commit()
                _objDs.Tables("NstOrd").AcceptChanges()
                iProcedeResult = 1
            Catch ex As Exception
                ' Rollback undoes the database side and RejectChanges returns the grid table to
                ' its last accepted state. The exception is then rethrown to the outer Catch,
                ' which shows it and returns -1.
                objTrn.Rollback()
                _objDs.Tables("NstOrd").RejectChanges()
                iProcedeResult = 2
                Throw
            Finally
                If objDbc.State = ConnectionState.Open Then objDbc.Close()
            End Try
            If objDbc.State = ConnectionState.Open Then objDbc.Close()
            Return iProcedeResult
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return -1
        End Try
    End Function
#End Region

#Region "UltraTbsMng"
    ''' <summary>
    ''' Sets the visibility of ToolSave and ToolEdit each time the rows popup opens. Nothing changes
    ''' while the toolbar customize dialog is open.
    ''' </summary>
    Private Sub UltraToolbarsManager1_BeforeToolDropdown(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.BeforeToolDropdownEventArgs) Handles UltraToolbarsManager1.BeforeToolDropdown
        Try
            If clsMdi.IsFormOpen("CustomizeDialog") Then Return
            Dim oPopMenu As Infragistics.Win.UltraWinToolbars.PopupMenuTool
            oPopMenu = e.Tool
            If e.Tool.Key.ToLower = "MenuPopupRows".ToLower Then
                If Not UltraGrid1.ActiveRow Is Nothing AndAlso UltraGrid1.ActiveRow.IsDataRow Then
                    ' Read-only: Save is hidden, and Edit is shown unless the mode is FreeEdit. In
                    ' FreeEdit, Edit keeps whatever visibility it had before.
                    If _dataReadOnly Then
                        With oPopMenu.Tools.Item("ToolSave")
                            .InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                        End With
                        If _dataEditMode <> clsPGAllUsersSettings.enumDataEditMode.FreeEdit Then
                            With oPopMenu.Tools.Item("ToolEdit")
                                .InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
                            End With
                        End If
                    Else
                        ' Writable and the active row is Modified: FreeEdit shows only Save,
                        ' MultiEdit shows both, and any other mode shows only Edit. A row in the
                        ' Added state counts as unmodified here.
                        If GetActiveDataRow.RowState = DataRowState.Modified Then
                            If _dataEditMode = clsPGAllUsersSettings.enumDataEditMode.FreeEdit Then
                                With oPopMenu.Tools.Item("ToolSave")
                                    .InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
                                End With
                                With oPopMenu.Tools.Item("ToolEdit")
                                    .InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                                End With
                            ElseIf _dataEditMode = clsPGAllUsersSettings.enumDataEditMode.MultiEdit Then
                                With oPopMenu.Tools.Item("ToolSave")
                                    .InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
                                End With
                                With oPopMenu.Tools.Item("ToolEdit")
                                    .InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
                                End With
                            Else
                                With oPopMenu.Tools.Item("ToolSave")
                                    .InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                                End With
                                With oPopMenu.Tools.Item("ToolEdit")
                                    .InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
                                End With
                            End If
                        Else
                            ' Writable and unmodified: Edit alone unless the mode is FreeEdit, in
                            ' which case both tools are hidden.
                            If _dataEditMode <> clsPGAllUsersSettings.enumDataEditMode.FreeEdit Then
                                With oPopMenu.Tools.Item("ToolSave")
                                    .InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                                End With
                                With oPopMenu.Tools.Item("ToolEdit")
                                    .InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
                                End With
                            Else
                                With oPopMenu.Tools.Item("ToolSave")
                                    .InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                                End With
                                With oPopMenu.Tools.Item("ToolEdit")
                                    .InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                                End With
                            End If
                        End If
                    End If
                Else
                    ' With no active data row, such as the filter row or no row at all, both tools
                    ' are hidden.
                    With oPopMenu.Tools.Item("ToolSave")
                        .InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                    End With
                    With oPopMenu.Tools.Item("ToolEdit")
                        .InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                    End With
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Dispatches a toolbar or menu click by tool key. A key with no branch here is shown in a
    ''' message box, and an empty key is ignored.
    ''' </summary>
    Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            If e.Tool.Key <> "" Then
                If e.Tool.Key = "ToolCustomize" Then
                    UltraToolbarsManager1.Customize()
                ElseIf e.Tool.Key = "ToolEdit" Then
                    If _frmData1 Is Nothing Then _frmData1 = clsGlobal.GetParentForm(Me)
                    ' The read-only toggle is handled by the parent form, which passes on this
                    ' sender and event.
                    _frmData1.DataReadOnlyToggle(sender, e)
                ElseIf e.Tool.Key = "ToolSave" Then
                    DataUpdate()
                ElseIf e.Tool.Key = "ToolSortOff" Then
                    UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Clear()
                ElseIf e.Tool.Key = "ToolPropertyColumns" Then
                    MelneNor.UGrid.ShowPropertyColumns(UltraGrid1, MelneNor.UGrid.enumGridLayoutMode.Table, 0)
                ElseIf e.Tool.Key = "ToolPropertyGrid" Then
                    MelneNor.UGrid.ShowPropertyGrid(UltraGrid1, MelneNor.UGrid.enumGridLayoutMode.Table, _
                                                  False, -1, clsGlobal.StU, clsGlobal.LayoutSave)
                ElseIf e.Tool.Key = "ToolResetLayoutUg" Then
                    ResetLayoutUg()
                ElseIf e.Tool.Key = "ToolSaveLayoutUg" Then
                    SaveLayoutUg()
                ElseIf e.Tool.Key = "ToolNstOrdSel" Then
                    If _frmData1 Is Nothing Then _frmData1 = clsGlobal.GetParentForm(Me)
                    _frmData1.NstOrdSelShow()
                ElseIf e.Tool.Key = "ToolRowsRefresh" Then
                    ' Refresh reloads everything with DataLoad, which clears the dataset first.
                    DataLoad()
                Else
                    MsgBox(e.Tool.Key)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "StatusStrip"
    ''' <summary>
    ''' Adds the status strip items in order: Status, which fills the remaining width; Progress, a
    ''' hidden progress bar; Select, Filter and Sort, each with a left border; and Space, fixed at
    ''' 155 pixels. StatusStripText finds the items by these names.
    ''' </summary>
    Private Sub StatusStripInit()
        Try
            Dim ssLabel As System.Windows.Forms.ToolStripStatusLabel = Nothing
            ssLabel = New System.Windows.Forms.ToolStripStatusLabel
            With ssLabel
                .Name = "Status"
                .Spring = True
                .TextAlign = System.Drawing.ContentAlignment.MiddleLeft
                .Text = ""
            End With
            StatusStrip1.Items.Add(ssLabel)
            Dim ssProgressBar As New System.Windows.Forms.ToolStripProgressBar
            With ssProgressBar
                .Name = "Progress"
                .Visible = False
            End With
            StatusStrip1.Items.Add(ssProgressBar)
            ssLabel = New System.Windows.Forms.ToolStripStatusLabel
            With ssLabel
                .Name = "Select"
                .TextAlign = System.Drawing.ContentAlignment.MiddleLeft
                .Text = ""
                .BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
            End With
            StatusStrip1.Items.Add(ssLabel)
            ssLabel = New System.Windows.Forms.ToolStripStatusLabel
            With ssLabel
                .Name = "Filter"
                .TextAlign = System.Drawing.ContentAlignment.MiddleLeft
                .Text = ""
                .BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
            End With
            StatusStrip1.Items.Add(ssLabel)
            ssLabel = New System.Windows.Forms.ToolStripStatusLabel
            With ssLabel
                .Name = "Sort"
                .TextAlign = System.Drawing.ContentAlignment.MiddleLeft
                .Text = ""
                .BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
            End With
            StatusStrip1.Items.Add(ssLabel)
            ssLabel = New System.Windows.Forms.ToolStripStatusLabel
            With ssLabel
                .Name = "Space"
                .TextAlign = System.Drawing.ContentAlignment.MiddleLeft
                .Text = ""
                .BorderSides = System.Windows.Forms.ToolStripStatusLabelBorderSides.Left
                .AutoSize = False
                .Width = 155
            End With
            StatusStrip1.Items.Add(ssLabel)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Shows the active row's VisibleIndex + 1 (0 with none). Filter shows True when any rows are filtered
    ''' out, for example 50 rows with 42 filtered in.
    ''' </summary>
    Private Sub StatusStripText()
        Try
            Dim iVisibleIndex As Integer = 0
            If Not UltraGrid1.ActiveRow Is Nothing Then iVisibleIndex = UltraGrid1.ActiveRow.VisibleIndex + 1
            With StatusStrip1
                ' The items are looked up by the names given in StatusStripInit. The "Status" text
                ' pairs the active row number with the filtered-in row count, for example 3 of 42.
                .Items.Item("Status").Text = clsGlobal.Rm.GetString("Status_Status", "Datensatz: {0} von {1}", _
                    iVisibleIndex, UltraGrid1.Rows.FilteredInRowCount)
                .Items.Item("Select").Text = clsGlobal.Rm.GetString("Status_Select", "Markiert: {0}", _
                    UltraGrid1.Selected.Rows.Count)
                .Items.Item("Filter").Text = clsGlobal.Rm.GetString("Status_Filter", "Gefilter: {0}", _
                    UltraGrid1.Rows.Count - UltraGrid1.Rows.FilteredInRowCount <> 0)
                .Items.Item("Sort").Text = clsGlobal.Rm.GetString("Status_Sort", "Sortiert: {0}", _
                    UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Count)
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "Update Ctrls"
    ''' <summary>
    ''' Updates the status text and restarts TimerUpdate. Every row activation resets the countdown,
    ''' so scrolling quickly through rows causes only one detail update, after the last activation
    ''' plus the interval.
    ''' </summary>
    Private Sub DataRefresh()
        Try
            StatusStripText()
            With TimerUpdate
                .Stop()
                If Not _InAction Then .Start()
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Reapplies the active row appearance, then starts the delayed detail refresh.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.AfterRowActivate
        Try
            MelneNor.UGrid.ChangeActiveRowAppearance(CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid), clsGlobal.StA)
            DataRefresh()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' With showDlg True, DefaultLayoutLoad returns whether a layout was applied. The grid is
    ''' rebuilt with UltraGridInit2 only when that result is True.
    ''' </summary>
    Private Sub ResetLayoutUg()
        Try
            If ResetLayoutUg2(True) Then
                UltraGridInit2()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Passes the name of the NstOrd table in a one-item list, along with the layout file and key
    ''' fields, and returns the result of DefaultLayoutLoad.
    ''' </summary>
    Private Function ResetLayoutUg2(ByVal showDlg As Boolean) As Boolean
        Dim UgTables As New List(Of String)
        UgTables.Add(_objDs.Tables("NstOrd").TableName)
        Return MelneNor.UGrid.DefaultLayoutLoad(_UgFilenameT, clsGlobal.StU, clsGlobal.LayoutSave,
                                              clsGlobal.StL, UltraGrid1, _UgKeyT, UgTables, showDlg)
    End Function
    ''' <summary>
    ''' Stores the current grid layout as the default under the same file and key that
    ''' ResetLayoutUg2 loads from.
    ''' </summary>
    Private Sub SaveLayoutUg()
        Try
            Dim UgTables As New List(Of String)
            UgTables.Add(_objDs.Tables("NstOrd").TableName)
            MelneNor.UGrid.DefaultLayoutSave(_UgFilenameT, clsGlobal.StU, clsGlobal.LayoutSave,
                                           clsGlobal.StL, UltraGrid1, _UgKeyT, UgTables)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the DataRow behind the active grid row, taken through its DataRowView because the
    ''' grid is bound to a DataSet table. It returns Nothing when there is no active row or the
    ''' active row is not a data row.
    ''' </summary>
    Private Function GetActiveDataRow() As System.Data.DataRow
        With UltraGrid1
            If Not .ActiveRow Is Nothing AndAlso .ActiveRow.IsDataRow Then
                Return CType(.ActiveRow.ListObject, System.Data.DataRowView).Row
            End If
        End With
        Return Nothing
    End Function
    ''' <summary>
    ''' Runs once per restart: the timer is stopped first, so each activation causes at most one
    ''' detail update. With no data row the parent's detail controls are cleared; otherwise they are
    ''' filled from the row and its machine.
    ''' </summary>
    Private Sub TimerUpdate_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerUpdate.Tick
        Try
            TimerUpdate.Stop()
            Dim iDtRowNestOrd As System.Data.DataRow = GetActiveDataRow()
            If _frmData1 Is Nothing Then _frmData1 = clsGlobal.GetParentForm(Me)
            If iDtRowNestOrd Is Nothing Then
                _frmData1.NstCtrlsClear(clsGlobal.Rm.GetString("NstOrdPrt", "Auftragsteil"))
            Else
                Dim iDtRowMachine As System.Data.DataRow
                ' Rows.Find searches the Machine table by its primary key using the row's Machine
                ' value, which DataLoad always selects. If no machine matches, Nothing is passed
                ' on to CamData.
                iDtRowMachine = _objDs.Tables("Machine").Rows.Find(iDtRowNestOrd.Item("Machine"))
                Dim objCamData As New JalleLia.CamData(clsGlobal.Country, iDtRowNestOrd, iDtRowMachine)
                Dim objCamFiles As New JalleLia.CamFiles(objCamData, clsGlobal.Depth, clsGlobal.FileSearchMode)
                ' The same GetString key is used for both the clear and the update call.
                _frmData1.NstCtrlsUpdate(clsGlobal.Rm.GetString("NstOrdPrt", "Auftragsteil"), objCamData, objCamFiles)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "DropDown"
    ''' <summary>
    ''' Sets each band 0 column's activation and style by key, and gives the two drop-down columns
    ''' their value lists. Any key not listed becomes ActivateOnly, so only OrdPrtMaterial,
    ''' OrdPrtPriority and OrdPrtCount can be edited. OrdPrtDiff gets only its caption here and
    ''' keeps its current activation.
    ''' </summary>
    Public Sub UltraGridColInitCtl(ByRef ugGrid As Infragistics.Win.UltraWinGrid.UltraGrid, ByRef dt As System.Data.DataTable)
        Try
            Dim ugCol As Infragistics.Win.UltraWinGrid.UltraGridColumn
            With ugGrid.DisplayLayout.Bands(0).Columns.GetEnumerator
                Do While .MoveNext
                    ugCol = .Current
                    Select Case ugCol.Key
                        ' The caption is looked up with the column key as the second argument.
                        Case "OrdPrtDiff"
                            CType(ugCol.Header, Infragistics.Win.UltraWinGrid.HeaderBase).Caption = _
                            clsGlobal.Rm.GetString("DataSet_Camman_Table_NestOrd_Column_" & ugCol.Key & "_Caption", ugCol.Key)
                        ' These columns can be activated but not edited.
                        Case "OrdFilename", "OrdPrtFilename", "OrdAsmFilename", "OrdPrtPrgCount", "OrdPrtProCount", "OrdPrtWaste"
                            ugCol.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly
                        Case "OrdDataType"
                            ugCol.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly
                            ' The style is set before DataLoadUgDropDownCell, because that method
                            ' clears the value list and returns for any column that is not a
                            ' drop-down style.
                            ugCol.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList
                            DataLoadUgDropDownCell(ugCol)
                        Case "OrdPrtMaterial"
                            ugCol.CellActivation = Infragistics.Win.UltraWinGrid.Activation.AllowEdit
                            ugCol.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate
                            DataLoadUgDropDownCell(ugCol)
                        Case "OrdPrtPriority", "OrdPrtCount"
                            ugCol.CellActivation = Infragistics.Win.UltraWinGrid.Activation.AllowEdit
                            ugCol.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Default
                        Case Else
                            ugCol.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly
                    End Select
                Loop
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Builds or refreshes the UltraDropDown value list of a drop-down column. OrdDataType gets its
    ''' values from the enumCamDataType enum, OrdPrtMaterial gets the distinct materials in NcData,
    ''' and any other column that is not a drop-down style loses its list.
    ''' </summary>
    Private Sub DataLoadUgDropDownCell(ByVal ugCol As Infragistics.Win.UltraWinGrid.UltraGridColumn)
        Try
            If ugCol.Style <> Infragistics.Win.UltraWinGrid.ColumnStyle.DropDown And _
                    ugCol.Style <> Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList And _
                    ugCol.Style <> Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate Then
                ugCol.ValueList = Nothing
                Return
            End If
            If _frmData1 Is Nothing Then _frmData1 = clsGlobal.GetParentForm(Me)
            Dim objDbPf As System.Data.Common.DbProviderFactory = _frmData1.DbPf
            Dim objDbc As System.Data.Common.DbConnection = objDbPf.CreateConnection
            objDbc.ConnectionString = _frmData1.dbDc.CnnStr
            Dim objDbcm As System.Data.Common.DbCommand = objDbPf.CreateCommand
            Dim strSelect As String = ""
            Dim dtDropDown As System.Data.DataTable = Nothing
            Dim strColValueMember As String = ""
            Dim strColDisplayMember As String = ""
            Dim bolColAllowDbNull As Boolean = False
            If ugCol.Key.ToLower <> "" Then
                If ugCol.Key.ToLower = "OrdDataType".ToLower Then
                    dtDropDown = New System.Data.DataTable()
                    dtDropDown.Columns.Add(ugCol.Key, GetType(Integer))
                    dtDropDown.Columns.Add(ugCol.Key & "_Desc", GetType(String))
                    For Each iEnum As Integer In [Enum].GetValues(GetType(JalleLia.enumCamDataType))
                        ' Each enum value except All becomes a row whose text is the member name
                        ' with underscores replaced by spaces. For example, a member named X_Y
                        ' shows as "X Y" and stores its integer value.
                        If iEnum <> JalleLia.enumCamDataType.All Then dtDropDown.Rows.Add(iEnum, [Enum].GetName(GetType(JalleLia.enumCamDataType), iEnum).Replace("_", " "))
                    Next
                    strColValueMember = ugCol.Key
                    strColDisplayMember = ugCol.Key & "_Desc"
                    bolColAllowDbNull = False
                ElseIf ugCol.Key.ToLower = "OrdPrtMaterial".ToLower Then
                    strColValueMember = ugCol.Key
                    strColDisplayMember = ugCol.Key
                    bolColAllowDbNull = False
                    strColValueMember = ugCol.Key
                    strColDisplayMember = ugCol.Key
                    dtDropDown = New System.Data.DataTable
                    ' The distinct non-null Material values from NcData, in ascending order, are
                    ' renamed to the column key, so one column serves as both value and display.
                    strSelect = String.Format("SELECT DISTINCT {0} as {1} FROM NcData WHERE NOT({0} IS NULL) " & _
                                              "ORDER BY {0}", "Material", strColValueMember)
                    objDbcm = objDbc.CreateCommand
                    objDbcm.CommandType = CommandType.Text
                    objDbcm.CommandText = strSelect
                    objDbcm.Connection = objDbc
                    ' The connection is opened only for this query and closed in the inner Finally
                    ' even if the read fails.
                    If objDbc.State = ConnectionState.Closed Then objDbc.Open()
                    Try
                        BrariTro.clsDbPf.CommandFix(objDbcm)
                        Dim objDbcr As System.Data.Common.DbDataReader = objDbcm.ExecuteReader
                        dtDropDown.Load(objDbcr)
                        objDbcr.Close()
                    Finally
                        If objDbc.State = ConnectionState.Open Then objDbc.Close()
                    End Try
                End If
            End If
            ' When nulls are allowed and the list has no null entry, an empty row is added. It
            ' goes at the end when the select orders descending and at the start otherwise, so the
            ' blank entry sits before the first sorted value. The row filter is cleared
            ' afterwards.
            If bolColAllowDbNull And (ugCol.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList Or _
                    ugCol.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate) Then
                With dtDropDown.DefaultView
                    .RowFilter = String.Format("{0} IS NULL", strColValueMember)
                    If .Count = 0 Then
                        For Each objCol As System.Data.DataColumn In dtDropDown.Columns
                            If Not objCol.AllowDBNull Then
                                objCol.AllowDBNull = bolColAllowDbNull
                            End If
                        Next
                        If BrariTro.clsDbPf.IsSqlOrderByDesc(strSelect) Then
                            dtDropDown.Rows.Add(dtDropDown.NewRow())
                        Else
                            dtDropDown.Rows.InsertAt(dtDropDown.NewRow(), 0)
                        End If
                    End If
                    .RowFilter = Nothing
                End With
            End If
            Dim ugDropDown As Infragistics.Win.UltraWinGrid.UltraDropDown = Nothing
            ' An existing UltraDropDown on the column is reused and rebound, so calling this again
            ' only replaces the data. A new drop-down is created only the first time.
            If IsNothing(ugCol.ValueList) Then
                ugDropDown = New Infragistics.Win.UltraWinGrid.UltraDropDown
                With ugDropDown.DisplayLayout.Override
                    .BorderStyleCell = Infragistics.Win.UIElementBorderStyle.None
                    .BorderStyleRow = Infragistics.Win.UIElementBorderStyle.None
                End With
            Else
                ugDropDown = CType(ugCol.ValueList, Infragistics.Win.UltraWinGrid.UltraDropDown)
            End If
            ugDropDown.Name = ugCol.Key
            ugDropDown.DataSource = dtDropDown
            ugDropDown.ValueMember = strColValueMember
            ugDropDown.DisplayMember = strColDisplayMember
            ugDropDown.DisplayLayout.Bands(0).ColHeadersVisible = False
            ' When the value and display columns are the same, as for OrdPrtMaterial, that column
            ' stays visible. For OrdDataType the integer value column is hidden and only the text
            ' shows.
            If strColValueMember.ToLower = strColDisplayMember.ToLower Then
                ugDropDown.DisplayLayout.Bands(0).Columns.Item(strColValueMember).Hidden = False
            Else
                ugDropDown.DisplayLayout.Bands(0).Columns.Item(strColValueMember).Hidden = True
            End If
            ugDropDown.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn
            ugCol.ValueList = ugDropDown
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Blocks a typed character when the cell text it would produce is not allowed. Setting
    ''' e.Handled True discards the key. Control keys such as Backspace, non-data rows and a
    ''' read-only grid are never checked.
    ''' </summary>
    Private Sub UltraGrid1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles UltraGrid1.KeyPress
        Try
            Dim ultraGrid As Infragistics.Win.UltraWinGrid.UltraGrid = DirectCast(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            Dim ultraGridCell As Infragistics.Win.UltraWinGrid.UltraGridCell = ultraGrid.ActiveCell
            If ultraGridCell Is Nothing Then Return
            If Not ultraGridCell.Row.IsDataRow Then Return
            If _dataReadOnly Then Return
            If Char.IsControl(e.KeyChar) Then Return
            ' In VB, And binds tighter than Or, so only two kinds of cell are checked: any
            ' DropDownValidate column, and Default-style columns of type Int16, Int32 or Double.
            If Not (ultraGridCell.Column.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate Or ultraGridCell.Column.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Default And (ultraGridCell.Column.DataType = GetType(Int16) Or ultraGridCell.Column.DataType = GetType(Int32) Or ultraGridCell.Column.DataType = GetType(Double))) Then Return
            ' Builds the text the key would produce by replacing the current selection with the
            ' character. For example, "12" with the "2" selected and "5" typed gives "15".
            Dim strTextNew As String = ultraGrid.ActiveCell.EditorResolved.CurrentEditText.ToString
            strTextNew = strTextNew.Remove(ultraGrid.ActiveCell.EditorResolved.SelectionStart, ultraGrid.ActiveCell.EditorResolved.SelectionLength)
            strTextNew = strTextNew.Insert(ultraGrid.ActiveCell.EditorResolved.SelectionStart, e.KeyChar)
            If ultraGridCell.Column.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate Then
                Dim ultraDropDown As Infragistics.Win.UltraWinGrid.UltraDropDown
                ultraDropDown = CType(ultraGridCell.ValueListResolved, Infragistics.Win.UltraWinGrid.UltraDropDown)
                Dim dt As System.Data.DataTable = CType(ultraDropDown.DataSource, System.Data.DataTable)
                ' Blocked when no list entry's display text starts with the new text, ignoring
                ' case under the current culture. For example, with "Steel" in the list, typing
                ' "st" is kept but "stx" is blocked.
                e.Handled = (From row As System.Data.DataRow In dt
                                Where Not row.IsNull(ultraDropDown.DisplayMember)
                                Where row.Field(Of Object)(ultraDropDown.DisplayMember).ToString().StartsWith(strTextNew, StringComparison.CurrentCultureIgnoreCase)
                    Select row).Count <= 0
            ElseIf ultraGridCell.Column.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Default AndAlso IsNothing(ultraGridCell.Column.Format) And strTextNew.Length > 0 Then
                ' Numbers are checked only when the column has no Format and the text is not
                ' empty. The key is blocked when TryParse fails, for example in an Int16 cell,
                ' "3276" plus "8" gives 32768, which is above 32767 and is blocked.
                If ultraGridCell.Column.DataType = GetType(Int16) Then
                    Dim iType As Int16
                    e.Handled = Not Int16.TryParse(strTextNew, iType)
                ElseIf ultraGridCell.Column.DataType = GetType(Int32) Then
                    Dim iType As Int32
                    e.Handled = Not Int32.TryParse(strTextNew, iType)
                ElseIf ultraGridCell.Column.DataType = GetType(Double) Then
                    Dim iType As Double
                    e.Handled = Not Double.TryParse(strTextNew, iType)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "SelectChanged"
    ''' <summary>
    ''' A change of selection also reapplies the active row appearance, as row activation does, but
    ''' it does not restart the detail refresh timer.
    ''' </summary>
    Private Sub UltraGrid1_AfterSelectChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles UltraGrid1.AfterSelectChange
        Try
            MelneNor.UGrid.ChangeActiveRowAppearance(CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid), clsGlobal.StA)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

End Class
