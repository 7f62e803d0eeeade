' Shows NstAsm rows, joined to their NcData part records, in an Infragistics grid. The user can
' edit only the material and count columns, and changes are written back to the NESTASM table in
' one transaction. Init must run first: it creates the dataset, the toolbar and ribbon
' definitions, the grid layout (a saved per-user XML file or defaults set in code) and the status
' strip. DataLoad then fills the table for the parent form's current assembly file and builds the
' data adapter that DataUpdate needs. Grid events for insert, update, delete and row-selector
' clicks call DataUpdate. Row activation restarts a timer whose Tick passes the active row to the
' parent form, which is looked up once and cached in _frmData1.
Imports MelneNor
Imports BrariTro
Imports EvteVik.EvteVik
Imports BrariTro.clsDbPf
Imports MelneNor.UTbsMng
Imports MelneNor.UGrid
Imports Camman.clsGlobal
Imports GalbeVex.GalbeVex
Imports JalleLia

Public Class ctlNstAsm
    ''' <summary>
    ''' Created at the end of UltraTbsMngInit from the toolbar manager. Keeping it in a field keeps
    ''' the object referenced for as long as this control exists.
    ''' </summary>
    Private _UTbsMngEvent As UTbsMngEvent

    Private _DisplayMode As Integer = 0

    ''' <summary>
    ''' Created in Init and Nothing before that, in which case DataUpdate returns 0 at once. Its
    ''' NstAsm table is the grid's data source. Its Machine table, merged in from DsNcDataMachine by
    ''' DataLoad, is where TimerUpdate_Tick looks up the machine row.
    ''' </summary>
    Private _objDs As DsNcData = Nothing

    ''' <summary>
    ''' Starts as SingleEdit and is replaced by SettingUpdate. Only BeforeToolDropdown reads it, to
    ''' decide whether ToolSave and ToolEdit are visible in the row popup.
    ''' </summary>
    Private _dataEditMode As clsPGAllUsersSettings.enumDataEditMode = clsPGAllUsersSettings.enumDataEditMode.SingleEdit
    ''' <summary>
    ''' Written by BeforeRowsDeleted before the grid removes rows. AfterRowsDeleted reads it to
    ''' reactivate a row and then resets it to 0, so each value serves one delete.
    ''' </summary>
    Private _RowVisibleIndexAfterRowsDeleted As Integer = 0
    ''' <summary>
    ''' This field and _UgKeyT are the name and key passed to UGrid.DefaultLayoutLoad and
    ''' DefaultLayoutSave for the shared default layout. They are separate from the per-user XML
    ''' file that UltraGridInit and SaveLayout use.
    ''' </summary>
    Private _UgFilenameT As String = "Ug_NstAsm"
    Private _UgKeyT As String = "Standard"

    ''' <summary>
    ''' Set by DataLoad from the parent form. An empty string makes DataLoad select rows whose
    ''' AsmFilename is NULL instead of matching a parameter.
    ''' </summary>
    Private _Filename As String

    ''' <summary>
    ''' Built at the end of DataLoad. DataUpdate uses its generated insert, update and delete
    ''' commands, so DataLoad has to run before any change can be saved.
    ''' </summary>
    Private _objDaNestAsm As System.Data.Common.DbDataAdapter = Nothing
    ''' <summary>
    ''' Filled on first need from GetParentForm(Me) by DataLoad, DataUpdate, the tool handlers, the
    ''' timer and the drop-down loader, then reused.
    ''' </summary>
    Private _frmData1 As frmData = Nothing
    ''' <summary>
    ''' While True, DataRefresh stops the update timer without restarting it, so the active row is
    ''' not passed to the parent form.
    ''' </summary>
    Private _InAction As Boolean = False
    ' ------------------------------------------------------------------------------
    Private Property InAction() As Boolean
        Get
            Return _InAction
        End Get
        Set(ByVal value As Boolean)
            _InAction = value
        End Set
    End Property
    ' ------------------------------------------------------------------------------
    '   Name ........ : Init()
    '   Description . :
    ' ------------------------------------------------------------------------------
    Public Sub Init()
        ' The timer is stopped before anything else so that no Tick can reach the parent form
        ' while the dataset and grid are still being built.
        Try
            With Me.TimerUpdate
                .Stop()

                ' StA is asked for DataTimerUpdateInterval with 500 as the second argument. A
                ' Windows Forms Timer rejects an interval below 1, so zero or negative values are
                ' raised to 1 ms. For example, -20 becomes 1.
                Dim iInterval As Integer = StA("DataTimerUpdateInterval", 500)
                If iInterval <= 0 Then iInterval = 1
                .Interval = iInterval
            End With

            ' -- Init Dataset
            _objDs = New DsNcData
            _objDs.Localize()

            ' -- Toolbar Manager initialisieren
            UltraTbsMngInit()

            ' -- Grid initialisieren
            If Not UltraGridInit() Then
                ' UltraGridInit returns False when no saved layout file exists (after applying the
                ' code defaults) or when it failed. In both cases the shared default layout is
                ' then loaded without showing a dialog.
                ResetLayoutUg2(False)
            End If

            ' -- Statusleiste initialisieren
            StatusStripInit()
        Catch objException As System.Exception
            ' Like most methods in this control, errors are not passed to the caller. The full
            ' exception text is shown in a critical message box and execution continues after the
            ' Try block.
            Dim strErrorMessage As String = objException.ToString
            MsgBox(strErrorMessage, MsgBoxStyle.Critical)
        End Try
    End Sub ' Init()
    ' ----------------------------------------------------------------------------
    Public Sub SettingUpdate()
        Try
            ' The StA result is converted implicitly to the edit-mode enum. A value that cannot be
            ' converted ends up in the message box, and the previous mode is kept.
            _dataEditMode = StA("DataEditMode")
        Catch objException As System.Exception
            Dim strErrorMessage As String = objException.ToString
            MsgBox(strErrorMessage, MsgBoxStyle.Critical)
        End Try
    End Sub
    ' ------------------------------------------------------------------------------
    Dim _dataEdit As Boolean = False
    ''' <summary>
    ''' Switches the grid between editable and view-only. Delete and update are turned on or off,
    ''' and add-new stays Yes in both branches. Each property is written only if it differs from the
    ''' wanted value. The backing field changes only after the grid settings succeed, so an
    ''' exception leaves the old value.
    ''' </summary>
    Public Property DataEdit() As Boolean
        Get
            Try
                Return _dataEdit
            Catch objException As System.Exception
                Dim strErrorMessage As String = objException.ToString
                MsgBox(strErrorMessage, MsgBoxStyle.Critical)
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                If value Then
                    With Me.UltraGrid1.DisplayLayout
                        If .Override.AllowAddNew <> Infragistics.Win.UltraWinGrid.AllowAddNew.Yes Then
                            .Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes
                        End If
                        If .Override.AllowDelete <> Infragistics.Win.DefaultableBoolean.True Then
                            .Override.AllowDelete = Infragistics.Win.DefaultableBoolean.True
                        End If
                        If .Override.AllowUpdate <> Infragistics.Win.DefaultableBoolean.True Then
                            .Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
                        End If
                        ' The row-selector images are replaced only when Rm exists. The active-row
                        ' image marks the current mode.
                        If Not IsNothing(Rm) Then
                            .RowSelectorImages.ActiveAndDataChangedImage = Rm.GetImage("RowEdit", Size12)
                            .RowSelectorImages.ActiveRowImage = Rm.GetImage("RowEditOn", Size12)
                        End If
                    End With
                Else
                    With Me.UltraGrid1.DisplayLayout
                        If .Override.AllowAddNew <> Infragistics.Win.UltraWinGrid.AllowAddNew.Yes Then
                            .Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes
                        End If
                        If .Override.AllowDelete <> Infragistics.Win.DefaultableBoolean.False Then
                            .Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                        End If
                        If .Override.AllowUpdate <> Infragistics.Win.DefaultableBoolean.False Then
                            .Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
                        End If
                        If Not IsNothing(Rm) Then
                            .RowSelectorImages.ActiveAndDataChangedImage = Rm.GetImage("RowEdit", Size12)
                            .RowSelectorImages.ActiveRowImage = Rm.GetImage("RowEditOff", Size12)
                        End If
                    End With
                End If

                ' -- Finally set new value
                _dataEdit = value
            Catch objException As System.Exception
                Dim strErrorMessage As String = objException.ToString
                MsgBox(strErrorMessage, MsgBoxStyle.Critical)
            End Try
        End Set
    End Property
    ' ------------------------------------------------------------------------------
    Public Sub DataExitEditMode()
        ' CurrentState is a set of bit flags, so InEditMode is isolated with And before testing.
        ' The action is performed only when a cell is actually being edited.
        With UltraGrid1
            If (.CurrentState And Infragistics.Win.UltraWinGrid.UltraGridState.InEditMode) = Infragistics.Win.UltraWinGrid.UltraGridState.InEditMode Then
                .PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
            End If
        End With

    End Sub
    ' ------------------------------------------------------------------------------
    Dim _dataReadOnly As Boolean
    ''' <summary>
    ''' The counterpart of DataEdit: True makes the grid view-only and False makes it editable. It
    ''' also keeps the ToolEdit state button in step, unchecked when read-only and checked when
    ''' editable.
    ''' </summary>
    Public Property DataReadOnly() As Boolean
        Get
            Return _dataReadOnly
        End Get
        Set(ByVal value As Boolean)
            If value Then
                With Me.UltraGrid1.DisplayLayout
                    If .Override.AllowAddNew <> Infragistics.Win.UltraWinGrid.AllowAddNew.Yes Then
                        .Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes
                    End If
                    If .Override.AllowDelete <> Infragistics.Win.DefaultableBoolean.False Then
                        .Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                    End If
                    If .Override.AllowUpdate <> Infragistics.Win.DefaultableBoolean.False Then
                        .Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
                    End If
                    .RowSelectorImages.ActiveAndDataChangedImage = Rm.GetImage("RowEdit", Size12)
                    .RowSelectorImages.ActiveRowImage = Rm.GetImage("RowReadOnly", Size12)
                End With

                ' InitializeChecked changes the button's state without raising its click event.
                ' This way the ToolEdit case in UltraToolbarsManager1_ToolClick, which calls
                ' DataReadOnlyToggle on the parent form, is not triggered again by this setter.
                With CType(UltraToolbarsManager1.Tools("ToolEdit"), Infragistics.Win.UltraWinToolbars.StateButtonTool)
                    If .Checked Then
                        .InitializeChecked(False)
                    End If
                End With
            Else
                With Me.UltraGrid1.DisplayLayout
                    If .Override.AllowAddNew <> Infragistics.Win.UltraWinGrid.AllowAddNew.Yes Then
                        .Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes
                    End If
                    If .Override.AllowDelete <> Infragistics.Win.DefaultableBoolean.True Then
                        .Override.AllowDelete = Infragistics.Win.DefaultableBoolean.True
                    End If
                    If .Override.AllowUpdate <> Infragistics.Win.DefaultableBoolean.True Then
                        .Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
                    End If
                    .RowSelectorImages.ActiveAndDataChangedImage = Rm.GetImage("RowEdit", Size12)
                    .RowSelectorImages.ActiveRowImage = Rm.GetImage("RowEditOff", Size12)
                End With

                With CType(UltraToolbarsManager1.Tools("ToolEdit"), Infragistics.Win.UltraWinToolbars.StateButtonTool)
                    If Not .Checked Then
                        .InitializeChecked(True)
                    End If
                End With
            End If
            ' The field is written last. BeforeToolDropdown and KeyPress read it to hide save
            ' options and to ignore typed keys.
            _dataReadOnly = value
        End Set
    End Property
    ' ------------------------------------------------------------------------------
    '   Name ........ : UltraTbsMngInit()
    '   Description . : 
    ' ------------------------------------------------------------------------------
    Private Sub UltraTbsMngInit()
        ' Builds the declarative description of every tool, toolbar, popup and ribbon group and
        ' passes it to UTbsMng.Init. The layout can then be localized, customized and restored.
        ' Each key used here is looked up later by ShowPopup, ToolClick or BeforeToolDropdown.
        Try
            ' -- UltraToolbarManager initialisieren

            ' -- Tools (einzelne Buttons / Menüeinträge)
            Dim dicUTs As New Dictionary(Of String, cUT)

            ' F4 opens the customize dialog, and ToolRowsRefresh below is bound to F5. All other
            ' tools have no shortcut.
            dicUTs.Add("ToolCustomize", New cUT(enumToolType.ToolCommon, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Windows.Forms.Shortcut.F4))

            dicUTs.Add("ToolSortOff", New cUT(enumToolType.ToolCommon, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Windows.Forms.Shortcut.None))

            dicUTs.Add("ToolPropertyColumns", New cUT(enumToolType.ToolCommon, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Windows.Forms.Shortcut.None))
            dicUTs.Add("ToolPropertyGrid", New cUT(enumToolType.ToolCommon, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Windows.Forms.Shortcut.None))
            dicUTs.Add("ToolResetLayoutUg", New cUT(enumToolType.ToolCommon, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Windows.Forms.Shortcut.None))
            dicUTs.Add("ToolSaveLayoutUg", New cUT(enumToolType.ToolCommon, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Windows.Forms.Shortcut.None))

            dicUTs.Add("ToolSave", New cUT(enumToolType.ToolCommon, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Windows.Forms.Shortcut.None))
            ' ToolEdit is the only state tool, which is why DataReadOnly can cast it to
            ' StateButtonTool and read or initialize its Checked state.
            dicUTs.Add("ToolEdit", New cUT(enumToolType.ToolState, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Windows.Forms.Shortcut.None))

            dicUTs.Add("ToolNstAsmSel", New cUT(enumToolType.ToolCommon, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Windows.Forms.Shortcut.None))
            dicUTs.Add("ToolRowsRefresh", New cUT(enumToolType.ToolCommon, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Windows.Forms.Shortcut.F5))

            ' MenuPopupRows is opened by a right-click on a row selector in UltraGrid1_MouseUp.
            ' BeforeToolDropdown changes the visibility of its ToolSave and ToolEdit entries each
            ' time before it opens.
            dicUTs.Add("MenuPopupRows", New cUT(enumToolType.Popup, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Windows.Forms.Shortcut.None, False,
                                                New List(Of cUTP)({New cUTP("ToolSave", Infragistics.Win.DefaultableBoolean.Default),
                                                                   New cUTP("ToolEdit", Infragistics.Win.DefaultableBoolean.Default),
                                                                   New cUTP("ToolNstAsmSel", Infragistics.Win.DefaultableBoolean.True)})))

            ' MenuPopupColumn opens on a right-click on a column header and offers only
            ' ToolSortOff.
            dicUTs.Add("MenuPopupColumn", New cUT(enumToolType.Popup, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Windows.Forms.Shortcut.None, False,
                                                  New List(Of cUTP)({New cUTP("ToolSortOff", Infragistics.Win.DefaultableBoolean.Default)})))

            ' MenuPopupProperty opens on a right-click on the row-selector header or the region
            ' intersection. It gathers the layout, selection, refresh and customize tools.
            dicUTs.Add("MenuPopupProperty", New cUT(enumToolType.Popup, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Windows.Forms.Shortcut.None, False,
                                                    New List(Of cUTP)({New cUTP("ToolSortOff", Infragistics.Win.DefaultableBoolean.Default),
                                                                       New cUTP("ToolPropertyColumns", Infragistics.Win.DefaultableBoolean.True),
                                                                       New cUTP("ToolPropertyGrid", Infragistics.Win.DefaultableBoolean.Default),
                                                                       New cUTP("ToolResetLayoutUg", Infragistics.Win.DefaultableBoolean.True),
                                                                       New cUTP("ToolSaveLayoutUg", Infragistics.Win.DefaultableBoolean.Default),
                                                                       New cUTP("ToolNstAsmSel", Infragistics.Win.DefaultableBoolean.True),
                                                                       New cUTP("ToolRowsRefresh", Infragistics.Win.DefaultableBoolean.True),
                                                                       New cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.True)})))

            ' -- Toolbars (Menüleisten)
            Dim dicUBs As New Dictionary(Of String, cUB)

            ' --- Alle Tools
            Dim lstUTPs As New List(Of cUTP)
            ' Every key beginning with "Tool" goes onto the toolbar "TbBar", which is docked on
            ' the right, while the "Menu..." popups are left out by the prefix. A new tool named
            ' "Tool..." therefore appears on the toolbar without further changes here.
            For Each kvp As KeyValuePair(Of String, cUT) In dicUTs
                If kvp.Key.StartsWith("Tool") Then
                    lstUTPs.Add(New cUTP(kvp.Key, Infragistics.Win.DefaultableBoolean.False))
                End If
            Next
            dicUBs.Add("TbBar", New cUB(Infragistics.Win.UltraWinToolbars.DockedPosition.Right, 0, 0, False, False, lstUTPs))

            ' -- Ribbon Ergebnisliste initialisieren
            Dim dicURT As Dictionary(Of String, cURT) = UltraTbsMngInitRibbon()

            ' -- Keine Menüs / Kontextmenüs
            Dim lstMenus As New List(Of String)(New String() {})
            ' The toolbar layout file lives in ComDocsAppUserDir and is named from the control and
            ' manager names. For a control named ctlNstAsm this gives
            ' ctlNstAsm_UltraToolbarsManager1.xml.
            Dim strUltraToolbarsManagerFilename As String = PathCombine(ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, "UltraToolbarsManager1"))

            ' lstMenus is empty, so no menu bar or context menus are created beyond the popups
            ' defined above.
            UTbsMng.Init(UltraToolbarsManager1, dicUTs, dicUBs, dicURT, strUltraToolbarsManagerFilename, lstMenus)
            UTbsMng.Localize(UltraToolbarsManager1, Rm, "Camman")

            ' -- Allow to Customize
            UltraToolbarsManager1.ToolbarSettings.AllowCustomize = Infragistics.Win.DefaultableBoolean.True

            ' -- UltraToolbarsManger Restore Point
            UltraToolbarsManager1.CreateRestorePoint()

            ' -- Create global UTbsMngEvent, 
            _UTbsMngEvent = New UTbsMngEvent(UltraToolbarsManager1)

        Catch objException As System.Exception
            Dim strErrorMessage As String = objException.ToString
            MsgBox(strErrorMessage, MsgBoxStyle.Critical)
        End Try
    End Sub
    ' ------------------------------------------------------------------------------
    '   Name ........ : UltraTbsMngInitRibbon()
    '   Description . : 
    ' ------------------------------------------------------------------------------
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)
        ' Defines three ribbon tabs: RibbonTabTool with edit/save/refresh and sort-off groups,
        ' RibbonTabNst with the nest-assembly selector, and RibbonTabLayout with column/grid
        ' properties, reset, save and customize. Every tool key used here is one defined in
        ' UltraTbsMngInit.
        Dim dicURT As New Dictionary(Of String, cURT)

        ' -- Menüband Einblenden
        Dim dicURTG0 As New Dictionary(Of String, cURTG)

        dicURTG0.Add("RibbonTabTool_Edit", New cURTG(False, New List(Of cUTP)({New cUTP("ToolEdit", Infragistics.Win.DefaultableBoolean.False),
                                                                               New cUTP("ToolSave", Infragistics.Win.DefaultableBoolean.False),
                                                                               New cUTP("ToolRowsRefresh", Infragistics.Win.DefaultableBoolean.False)})))

        dicURTG0.Add("RibbonTabTool_Filter", New cURTG(False, New List(Of cUTP)({New cUTP("ToolSortOff", Infragistics.Win.DefaultableBoolean.False)})))

        dicURT.Add("RibbonTabTool", New cURT(False, dicURTG0))
        ' --

        Dim dicURTG1 As New Dictionary(Of String, cURTG)

        dicURTG1.Add("RibbonTabNst_Common", New cURTG(False, New List(Of cUTP)({New cUTP("ToolNstAsmSel", Infragistics.Win.DefaultableBoolean.False)})))
        ' --

        dicURT.Add("RibbonTabNst", New cURT(False, dicURTG1))

        Dim dicURTG2 As New Dictionary(Of String, cURTG)

        dicURTG2.Add("RibbonTabLayout_Common", New cURTG(False, New List(Of cUTP)({New cUTP("ToolPropertyColumns", Infragistics.Win.DefaultableBoolean.False),
                                                                                   New cUTP("ToolPropertyGrid", Infragistics.Win.DefaultableBoolean.False)})))

        dicURTG2.Add("RibbonTabLayout_Reset", New cURTG(False, New List(Of cUTP)({New cUTP("ToolResetLayoutUg", Infragistics.Win.DefaultableBoolean.False)})))
        dicURTG2.Add("RibbonTabLayout_Save", New cURTG(False, New List(Of cUTP)({New cUTP("ToolSaveLayoutUg", Infragistics.Win.DefaultableBoolean.False)})))

        dicURTG2.Add("RibbonTabLayout_Menu", New cURTG(False, New List(Of cUTP)({New cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.False)})))

        ' --
        dicURT.Add("RibbonTabLayout", New cURT(False, dicURTG2))

        Return dicURT
    End Function
    ' ------------------------------------------------------------------------------
    '   Name ........ : UltraGridInit()
    '   Description . : 
    ' ------------------------------------------------------------------------------
    Private Function UltraGridInit() As Boolean
        ' Returns True only when a saved per-user layout file exists and was applied. The grid is
        ' bound first and the XML is then loaded onto the bound band.
        Try
            Dim strUltraGridFilename As String = PathCombine(ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, Me.UltraGrid1.Name))
            If IO.File.Exists(strUltraGridFilename) Then
                With Me.UltraGrid1
                    ' -- Layout laden
                    .Dock = DockStyle.Fill
                    .Text = ""
                    .SetDataBinding(_objDs, "NstAsm")
                    .DisplayLayout.LoadFromXml(strUltraGridFilename)

                    ' StU is asked for "<Name>.UltraGrid1.RowHeight" with 0 as the second
                    ' argument, the same key that SaveLayout writes. Only a positive value is
                    ' applied to the filter row. For example, 22 sets it to 22 and 0 keeps the
                    ' height from the XML.
                    Dim iRowHeight As Integer = StU(Me.Name & ".UltraGrid1.RowHeight", 0)
                    If iRowHeight > 0 Then
                        .DisplayLayout.Rows.FilterRow.Height = iRowHeight
                    End If

                    ' The following settings are imposed after LoadFromXml, so whatever the XML
                    ' held, the grid starts view-only with add-new allowed and "contains"
                    ' filtering on each cell change.
                    .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnUpdate
                    .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation

                    .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes
                    .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False

                    .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                    .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains

                    ' -- Farben
                    UGrid.DefaultRowAppearanceGeneral(Me.UltraGrid1, StA)

                    ' -- Properties verwenden
                    UseFixedHeaders(Me.UltraGrid1)
                End With
                ' True tells Init that no default layout needs to be loaded.
                Return True
            End If

            ' -- Initialisieren
            UltraGridInit2()
            Return False

        Catch objException As System.Exception
            Dim strErrorMessage As String = objException.ToString
            MsgBox(strErrorMessage, MsgBoxStyle.Critical)
            ' A failure also returns False, which makes Init fall back to the default layout.
            Return False
        End Try
    End Function
    ' ------------------------------------------------------------------------------
    '   Name ........ : UltraGridInit2()
    '   Description . : 
    ' ------------------------------------------------------------------------------
    Private Sub UltraGridInit2()
        ' Builds the complete grid layout in code: one vertical band, row selectors, a filter row
        ' with "contains" operands, multi-column sorting by header click and on-demand row
        ' loading. It runs when no per-user file exists and again after ResetLayoutUg. Binding
        ' comes after all settings.
        Try
            With Me.UltraGrid1
                .Dock = DockStyle.Fill
                .Text = ""
                .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
                .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical

                .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.Yes
                .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False

                ' The Copy, Paste and Undo flags are combined with Or, so these three multi-cell
                ' operations are allowed together.
                .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Copy Or _
                                                                   Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Paste Or _
                                                                   Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Undo
                .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.SeparateElement
                .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.SingleAutoDrag

                .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinGroup
                .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Free
                .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed

                .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Free
                .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.Free
                .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Free

                ' Each header click adds the column to the sort. ToolSortOff clears SortedColumns
                ' to undo this, and StatusStripText reports the count.
                .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti

                .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard ' Only show permanent filter icon

                .DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
                .DisplayLayout.Override.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.DropDownList
                .DisplayLayout.Override.RowFilterAction = Infragistics.Win.UltraWinGrid.RowFilterAction.Default

                .DisplayLayout.Override.FilterClearButtonLocation = Infragistics.Win.UltraWinGrid.FilterClearButtonLocation.RowAndCell
                .DisplayLayout.Override.FilterOperatorLocation = Infragistics.Win.UltraWinGrid.FilterOperatorLocation.WithOperand

                .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains

                ' With LoadOnDemand the grid creates row objects as they are scrolled into view
                ' rather than all at once.
                .DisplayLayout.LoadStyle = Infragistics.Win.UltraWinGrid.LoadStyle.LoadOnDemand

                ' -- Farben
                UGrid.DefaultRowAppearance(Me.UltraGrid1, StA)

                .DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Solid
                .DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Solid

                .DisplayLayout.UseScrollWindow = Infragistics.Win.UltraWinGrid.UseScrollWindow.None

                .DisplayLayout.MaxColScrollRegions = 1
                .DisplayLayout.MaxRowScrollRegions = 1

                ' OnUpdate holds edited cell values in the grid until an update commits the row.
                ' RetainDataAndActivation keeps the user's values and the active row if that row
                ' update is cancelled.
                .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnUpdate
                .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation

                ' -- Display Layout Options
                .DisplayLayout.UseFixedHeaders = True

                ' Binding to the NstAsm table of _objDs is done after the layout settings, so the
                ' band columns come from that table's schema.
                .SetDataBinding(_objDs, "NstAsm")

                ' -- Properties verwenden
                UseFixedHeaders(Me.UltraGrid1)
            End With
        Catch objException As System.Exception
            Dim strErrorMessage As String = objException.ToString
            MsgBox(strErrorMessage, MsgBoxStyle.Critical)
        End Try
    End Sub ' UltraGridInit2()
    ' ------------------------------------------------------------------------------
    '   Name ........ : DataLoad()
    '   Description . : 
    ' ------------------------------------------------------------------------------
    Public Sub DataLoad()
        ' Reloads NstAsm for the parent form's current file and rebuilds the adapter. Any unsaved
        ' edits are discarded because the whole dataset is cleared first.
        Try
            ' Clear empties every table of _objDs, including the Machine rows that are merged back
            ' in below.
            _objDs.Clear()
            If _frmData1 Is Nothing Then _frmData1 = GetParentForm(Me)
            _Filename = _frmData1.FilenameGet()
            Dim dbPf As System.Data.Common.DbProviderFactory = _frmData1.DbPf

            Dim dbCn As System.Data.Common.DbConnection = dbPf.CreateConnection()
            dbCn.ConnectionString = _frmData1.dbDc.CnnStr
            ' The connection is opened here and closed at the end of the inner Try on both the
            ' success and the error path.
            If dbCn.State = ConnectionState.Closed Then dbCn.Open()
            Dim dbCm As System.Data.Common.DbCommand = Nothing
            Dim strSql As String = ""

            ' AcceptChanges marks the merged Machine rows as Unchanged. The Machine table only
            ' serves as a lookup in TimerUpdate_Tick.
            _objDs.Merge(DsNcDataMachine)
            _objDs.AcceptChanges()

            ' -- Verbindung SQL-Server öffnen
            Try
                ' -- Tabellen aus SQL-Database laden
                ' -- NestAsm

                Dim lstColumns As New List(Of String)
                ' The NcData columns are chosen from the grid's band 0, skipping keys that start
                ' with "asm" in any case, since those come from NestAsm through GetStrDataColumns.
                ' Filename, Machine and DataType are always fetched, even when hidden, and any
                ' other column only when visible. For example, a hidden Material column is not
                ' queried, but a hidden Machine column is, which TimerUpdate_Tick needs for its
                ' lookup.
                For Each ugCol As Infragistics.Win.UltraWinGrid.UltraGridColumn In Me.UltraGrid1.DisplayLayout.Bands(0).Columns
                    If Not ugCol.Key.ToLower.StartsWith("asm") Then
                        If ugCol.Key.ToLower = "filename" Then
                            ' -- Filename
                            lstColumns.Add("d." & ugCol.Key)
                        ElseIf ugCol.Key.ToLower = "machine" Then
                            ' -- Machine
                            lstColumns.Add("d." & ugCol.Key)
                        ElseIf ugCol.Key.ToLower = "datatype" Then
                            ' -- DataType
                            lstColumns.Add("d." & ugCol.Key)
                        ElseIf Not ugCol.Hidden Then
                            lstColumns.Add("d." & ugCol.Key)
                        End If
                    End If
                Next
                ' The list becomes "d.Col1, d.Col2, ..." and is appended after the NestAsm columns
                ' from alias a.
                Dim strColumns As String = Join(lstColumns.ToArray, ", ")

                ' The INNER JOIN drops any NestAsm row whose AsmPrtFilename has no matching
                ' NcData.Filename. An empty _Filename selects rows with a NULL AsmFilename, and
                ' otherwise the filename is bound as a parameter.
                If _Filename.Length = 0 Then
                    strSql = "SELECT " & _objDs.GetStrDataColumns("NESTASM", "a") & ", " & strColumns & _
                             " FROM NestAsm AS a INNER JOIN NcData AS d ON a.AsmPrtFilename = d.Filename" & _
                             " WHERE a.AsmFilename Is Null"
                Else
                    strSql = "SELECT " & _objDs.GetStrDataColumns("NESTASM", "a") & ", " & strColumns & _
                             " FROM NestAsm AS a INNER JOIN NcData AS d ON a.AsmPrtFilename = d.Filename" & _
                             " WHERE a.AsmFilename=@AsmFilename1"
                End If

                dbCm = dbPf.CreateCommand()
                dbCm.CommandText = strSql
                ' The parameter is added under the same condition as the WHERE clause that
                ' references it, so the command and its parameters always match.
                If _Filename.Length > 0 Then
                    dbCm.Parameters.Add(clsDbPf.CreateParameter(dbPf, "@AsmFilename1", DbType.String, 225, _Filename))
                End If

                dbCm.Connection = dbCn
                clsDbPf.CommandFix(dbCm)

                ' The reader's rows are loaded straight into the dataset table that the grid is
                ' bound to.
                _objDs.Tables("NstAsm").Load(dbCm.ExecuteReader)

                ' Legt die Select-Anweisung fest, um zusätzliche Daten zu laden
                strSql = "SELECT " & _objDs.GetStrDataColumns("NESTASM", "") & " FROM NESTASM" & _
                         " WHERE ASMFILENAME IS NULL AND ASMPRTFILENAME IS NULL"
                ' This select covers NESTASM alone, without the join, so the command builder can
                ' derive insert, update and delete statements for that single table. Its WHERE
                ' clause matches only rows where both filename columns are NULL. The adapter is
                ' never filled in this control, so this select only supplies the schema.
                dbCm = dbPf.CreateCommand()
                dbCm.CommandText = strSql
                dbCm.Connection = dbCn

                _objDaNestAsm = dbPf.CreateDataAdapter()
                Dim dbCbNestAsm As System.Data.Common.DbCommandBuilder = dbPf.CreateCommandBuilder()
                ' CbConflictOption decides which original values the generated UPDATE and DELETE
                ' statements compare in their WHERE clauses.
                dbCbNestAsm.ConflictOption = CbConflictOption
                dbCbNestAsm.DataAdapter = _objDaNestAsm
                With _objDaNestAsm
                    ' AddWithKey lets the adapter take key information from the database schema.
                    .MissingSchemaAction = MissingSchemaAction.AddWithKey
                    .SelectCommand = dbCm
                    ' The commands are generated now, while the connection is still open, and kept
                    ' on the adapter. They contain only NESTASM columns, so edits to the joined
                    ' NcData columns in the grid are not written back by DataUpdate.
                    .InsertCommand = dbCbNestAsm.GetInsertCommand()
                    .UpdateCommand = dbCbNestAsm.GetUpdateCommand()
                    .DeleteCommand = dbCbNestAsm.GetDeleteCommand()
                End With

                ' -- Verbindung SQL-Server schliessen
                If dbCn.State = ConnectionState.Open Then dbCn.Close()

                ' -- Accept Changes
                _objDs.AcceptChanges()
            Catch objException As System.Exception
                ' On a load error the message is shown, the connection is closed, and the grid
                ' setup below still runs with whatever rows were loaded.
                Dim strErrorMessage As String = objException.ToString
                MsgBox(strErrorMessage, MsgBoxStyle.Critical)

                ' -- Verbindung SQL-Server schliessen
                If dbCn.State = ConnectionState.Open Then dbCn.Close()
            End Try

            ' -- Grid Controls updaten
            _frmData1.UltraGridColInitCtl(Me.UltraGrid1, _objDs.Tables("NstAsm"))
            ' Column setup runs in three steps: the parent form's generic column setup, then its
            ' drop-down loading, then this control's own UltraGridColInitCtl. Because this
            ' control's method runs last, its activation and style rules per column win over the
            ' parent's.
            _frmData1.DataLoadUgDropDown(Me.UltraGrid1)
            UltraGridColInitCtl(UltraGrid1, _objDs.Tables("NstAsm"))

            UGrid.FirstVisibleRowActivate(Me.UltraGrid1)
        Catch objException As System.Exception
            Dim strErrorMessage As String = objException.ToString
            MsgBox(strErrorMessage, MsgBoxStyle.Critical)
        End Try
    End Sub ' DataLoad()
    ' ------------------------------------------------------------------------------
    '   Name ........ : Clear()
    '   Description . : 
    ' ------------------------------------------------------------------------------
    Public Sub Clear()
    End Sub ' Clear()
    ' -----------------------------------------------------------------------------
    '   Name ........ : SaveLayout()
    '   Description . : 
    ' -----------------------------------------------------------------------------
    Public Sub SaveLayout()
        ' Writes only when layout removal is not pending and LayoutSave is set. The file path is
        ' the one UltraGridInit reads, and the filter-row height goes to the StU key that
        ' UltraGridInit restores.
        Try
            If Not bolLayoutRemove AndAlso LayoutSave Then
                Dim strUltraGridFilename As String = PathCombine(ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, Me.UltraGrid1.Name))
                Me.UltraGrid1.DisplayLayout.SaveAsXml(strUltraGridFilename)

                StU(Me.Name & ".UltraGrid1.RowHeight") = Me.UltraGrid1.DisplayLayout.Rows.FilterRow.Height
            End If
        Catch objException As System.Exception
            Dim strErrorMessage As String = objException.ToString
            MsgBox(strErrorMessage, MsgBoxStyle.Critical)
        End Try
    End Sub ' SaveLayout()
    ' ------------------------------------------------------------------------------
    Private Sub UltraGrid1_AfterCellUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellUpdate
        ' Applies the configured character casing to a cell after its value changes. When
        ' CharacterCasingCount is 0 the lookup is skipped entirely. Errors here are ignored
        ' without a message.
        Try
            If CharacterCasingCount = 0 Then Exit Sub

            ' The grid column key is mapped to a layout column name, which is then found by
            ' primary key in the LayCol table. Columns without a LayCol entry keep their value
            ' unchanged.
            Dim strColName As String = clsNst.GetLayColName(e.Cell.Column.Key)
            Dim drLayCol As DataRow = clsGlobal.DsLayCols.Tables("LayCol").Rows.Find(strColName)
            If IsNothing(drLayCol) Then Exit Sub

            ' The stored integer is cast to the Windows Forms CharacterCasing enum, where 0 is
            ' Normal, 1 is Upper and 2 is Lower.
            Dim csCasing As CharacterCasing = CInt(drLayCol("CharacterCasing"))
            UGrid.CellValueCharacterCasing(e.Cell, csCasing)

        Catch objException As Exception
        End Try
    End Sub
    ' -----------------------------------------------------------------------------
    Private Sub UltraGrid1_AfterRowInsert(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles UltraGrid1.AfterRowInsert
        ' A newly inserted row is written to the database at once.
        DataUpdate()
    End Sub
    ' -----------------------------------------------------------------------------
    Private Sub UltraGrid1_AfterRowsDeleted(ByVal sender As Object, ByVal e As EventArgs) Handles UltraGrid1.AfterRowsDeleted
        ' The deletions are saved first. Then the row chosen in BeforeRowsDeleted is activated,
        ' the index is reset and the status strip refreshed.
        Try
            DataUpdate()

            With Me.UltraGrid1
                .ActiveRow = .Rows.GetRowAtVisibleIndex(_RowVisibleIndexAfterRowsDeleted)
            End With
            _RowVisibleIndexAfterRowsDeleted = 0
            StatusStripText()
        Catch objException As System.Exception
            Dim strErrorMessage As String = objException.ToString
            MsgBox(strErrorMessage, MsgBoxStyle.Critical)
        End Try
    End Sub
    ' -----------------------------------------------------------------------------
    Private Sub UltraGrid1_BeforeRowsDeleted(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeRowsDeletedEventArgs) Handles UltraGrid1.BeforeRowsDeleted
        ' Finds the lowest visible index among the selected rows, starting from Rows.Count as an
        ' upper bound. It then steps back one so the row just above the deleted block becomes
        ' active. For example, with rows 4 and 7 selected the result is 3. With row 0 selected, -1
        ' is raised to 0. With no selection, Count minus 1 is used.
        Try
            Dim iRowVisibleIndex As Integer = Me.UltraGrid1.Rows.Count
            Dim ugRow As Infragistics.Win.UltraWinGrid.UltraGridRow
            For Each ugRow In Me.UltraGrid1.Selected.Rows
                If ugRow.VisibleIndex < iRowVisibleIndex Then iRowVisibleIndex = ugRow.VisibleIndex
            Next
            iRowVisibleIndex -= 1
            If iRowVisibleIndex < 0 Then iRowVisibleIndex = 0
            _RowVisibleIndexAfterRowsDeleted = iRowVisibleIndex
        Catch objException As System.Exception
            Dim strErrorMessage As String = objException.ToString
            MsgBox(strErrorMessage, MsgBoxStyle.Critical)
        End Try
    End Sub ' Me.UltraGrid1.BeforeRowsDeleted
    ' -----------------------------------------------------------------------------
    Private Sub UltraGrid1_AfterRowUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles UltraGrid1.AfterRowUpdate
        ' Each committed row update is saved immediately.
        DataUpdate()
    End Sub
    ' -----------------------------------------------------------------------------
    Private Sub UltraGrid1_InitializeRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs) Handles UltraGrid1.InitializeRow
        Try
            With e.Row
                Dim backColor As Color = Color.LightSkyBlue
                Dim foreColor As Color = Color.Coral
                ' -- Ready
            End With
        Catch objException As System.Exception
            Dim strErrorMessage As String = objException.ToString
            MsgBox(strErrorMessage, MsgBoxStyle.Critical)
        End Try
    End Sub
    ' ------------------------------------------------------------------------------
    Private Sub UltraGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseUp
        ' Opens the popup that matches the clicked element and ends cell editing when the click
        ' was not on a cell. LastElementEntered is the element under the pointer. GetContext
        ' reports the header or cell it belongs to, and returns Nothing otherwise.
        Try
            Dim ug As Infragistics.Win.UltraWinGrid.UltraGrid = sender
            Dim uie As Infragistics.Win.UIElement = ug.DisplayLayout.UIElement.LastElementEntered
            ' -- Ist noch ein Element vorhanden
            If uie Is Nothing Then Exit Sub
            ' -- ColumnHeader nur bei Kontextmenü gültig
            Dim ugch As Infragistics.Win.UltraWinGrid.ColumnHeader = uie.GetContext(GetType(Infragistics.Win.UltraWinGrid.ColumnHeader))
            Dim ugc As Infragistics.Win.UltraWinGrid.UltraGridCell = uie.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridCell))
            ' A click outside any cell leaves edit mode, so the edited value is committed before
            ' the popups below are considered.
            If ugc Is Nothing Then
                ' -- Kein Eintrag
                ug.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
            End If
            ' Popups and the left-click save are used only when no data cell is still in edit
            ' mode. This keeps a context menu from opening over an active editor.
            If IsNothing(ug.ActiveCell) OrElse Not (ug.ActiveCell.IsDataCell AndAlso ug.ActiveCell.IsInEditMode) Then
                If TypeOf uie Is Infragistics.Win.UltraWinGrid.RowSelectorHeaderUIElement Or _
                    TypeOf uie Is Infragistics.Win.UltraWinGrid.RowColRegionIntersectionUIElement Then
                    If e.Button = Windows.Forms.MouseButtons.Right Then
                        ' --- Kein Row Selektiert
                        Me.UltraToolbarsManager1.ShowPopup("MenuPopupProperty")
                    End If
                ElseIf TypeOf uie Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement Then
                    ' A right-click on a row selector shows the row popup, but only for an active
                    ' row in band 0. A left-click saves pending changes through DataUpdate.
                    If e.Button = Windows.Forms.MouseButtons.Right Then
                        Dim ugrd As Infragistics.Win.UltraWinGrid.UltraGridRow = ug.ActiveRow
                        If ugrd Is Nothing Then
                            ' -- Kein Row aktiv
                            Exit Sub
                        End If
                        If ugrd.Band.Index = 0 Then
                            Me.UltraToolbarsManager1.ShowPopup("MenuPopupRows")
                        End If
                    ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
                        ' -- Aktive Row verändern
                        DataUpdate()
                    End If
                ElseIf TypeOf uie Is Infragistics.Win.TextUIElement And Not ugch Is Nothing Then
                    ' -- Spalten-Header

                    If e.Button = Windows.Forms.MouseButtons.Right Then
                        Me.UltraToolbarsManager1.ShowPopup("MenuPopupColumn")
                    End If
                End If
            End If
        Catch objException As System.Exception
            Dim strErrorMessage As String = objException.ToString
            MsgBox(strErrorMessage, MsgBoxStyle.Critical)
        End Try
    End Sub
    ' ----------------------------------------------------------------------------
    Public Function DataUpdate() As Integer
        ' Writes pending NstAsm changes in one transaction. It returns 0 when there is no dataset
        ' or nothing to save, 1 after a commit, and -1 when anything fails. In that case the
        ' rolled-back exception is rethrown to the outer handler, which reports it and closes the
        ' connection.
        Dim dbCn As System.Data.Common.DbConnection = Nothing
        Try
            Dim iResult As Integer = 0

            If _objDs Is Nothing Then Return iResult
            ' GetChanges returns Nothing when no row is Added, Modified or Deleted, which makes a
            ' click on ToolSave with nothing changed a no-op.
            If _objDs.Tables("NstAsm").GetChanges() Is Nothing Then Return iResult

            ' -- SQL Server connection öffnen
            If _frmData1 Is Nothing Then _frmData1 = GetParentForm(Me)
            dbCn = _frmData1.DbPf.CreateConnection()
            dbCn.ConnectionString = _frmData1.dbDc.CnnStr
            If dbCn.State = ConnectionState.Closed Then dbCn.Open()

            ' Set the command objects connection to our connection.
            With _objDaNestAsm
                ' The adapter's commands were created against DataLoad's connection, which is
                ' already closed. Each save therefore opens a new connection and attaches it to
                ' all three commands.
                .InsertCommand.Connection = dbCn
                .UpdateCommand.Connection = dbCn
                .DeleteCommand.Connection = dbCn
            End With

            ' -- Get First transaction object from connection object
            Dim dbTa As System.Data.Common.DbTransaction = dbCn.BeginTransaction
            Try
                ' -- Take the transaction object we started on and plug it into our command.
                _objDaNestAsm.DeleteCommand.Transaction = dbTa
                _objDaNestAsm.InsertCommand.Transaction = dbTa
                _objDaNestAsm.UpdateCommand.Transaction = dbTa
                ' GetChanges hands the adapter a copy of the changed rows. The original table
                ' therefore still holds its pending states until the explicit AcceptChanges after
                ' the commit.
                _objDaNestAsm.Update(_objDs.Tables("NstAsm").GetChanges)

                dbTa.Commit()
                _objDs.Tables("NstAsm").AcceptChanges()
                iResult = 1
            Catch objException As Exception
                dbTa.Rollback()
                ' On failure every pending edit in NstAsm is reverted, so the grid shows the last
                ' saved state again.
                _objDs.Tables("NstAsm").RejectChanges()
                iResult = 2
                Throw
            End Try

            ' -- SQL Server connection schliessen
            If dbCn.State = ConnectionState.Open Then dbCn.Close()
            ' --
            Return iResult
        Catch objException As System.Exception
            Dim strErrorMessage As String = objException.ToString
            MsgBox(strErrorMessage, MsgBoxStyle.Critical)
            If dbCn IsNot Nothing AndAlso dbCn.State = ConnectionState.Open Then dbCn.Close()
            Return -1
        End Try
    End Function
    ' ------------------------------------------------------------------------------
    Private Sub UltraToolbarsManager1_BeforeToolDropdown(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.BeforeToolDropdownEventArgs) Handles UltraToolbarsManager1.BeforeToolDropdown
        ' Sets which entries of MenuPopupRows are visible, based on the active row and the edit
        ' settings. Other popups are left unchanged, and nothing is altered while the customize
        ' dialog is open.
        Try
            If clsMdi.IsFormOpen("CustomizeDialog") Then Exit Sub
            Dim Popup As Infragistics.Win.UltraWinToolbars.PopupMenuTool = e.Tool
            If e.Tool.Key.ToLower = "MenuPopupRows".ToLower Then
                If Me.UltraGrid1.ActiveRow IsNot Nothing AndAlso Me.UltraGrid1.ActiveRow.IsDataRow Then
                    ' Read-only hides ToolSave. ToolEdit is shown unless the mode is FreeEdit, in
                    ' which case its visibility stays as it was.
                    If _dataReadOnly Then
                        Popup.Tools("ToolSave").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                        If _dataEditMode <> clsPGAllUsersSettings.enumDataEditMode.FreeEdit Then
                            Popup.Tools("ToolEdit").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
                        End If
                    Else
                        Dim drActiveRow As DataRow = GetActiveDataRow()
                        ' For a modified row: FreeEdit shows only Save, MultiEdit shows both, and
                        ' any other mode (such as the initial SingleEdit) shows only Edit. For an
                        ' unmodified row: FreeEdit shows neither, and other modes show only Edit.
                        If drActiveRow.RowState = DataRowState.Modified Then
                            If _dataEditMode = clsPGAllUsersSettings.enumDataEditMode.FreeEdit Then
                                Popup.Tools("ToolSave").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
                                Popup.Tools("ToolEdit").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                            ElseIf _dataEditMode = clsPGAllUsersSettings.enumDataEditMode.MultiEdit Then
                                Popup.Tools("ToolSave").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
                                Popup.Tools("ToolEdit").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
                            Else
                                Popup.Tools("ToolSave").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                                Popup.Tools("ToolEdit").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
                            End If
                        Else
                            If _dataEditMode <> clsPGAllUsersSettings.enumDataEditMode.FreeEdit Then
                                Popup.Tools("ToolSave").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                                Popup.Tools("ToolEdit").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.True
                            Else
                                Popup.Tools("ToolSave").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                                Popup.Tools("ToolEdit").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                            End If
                        End If
                    End If
                Else
                    ' With no active data row, for example on the filter row, both entries are
                    ' hidden.
                    Popup.Tools("ToolSave").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                    Popup.Tools("ToolEdit").InstanceProps.Visible = Infragistics.Win.DefaultableBoolean.False
                End If
            End If
        Catch objException As System.Exception
            Dim strErrorMessage As String = objException.ToString
            MsgBox(strErrorMessage, MsgBoxStyle.Critical)
        End Try
    End Sub
    ' ------------------------------------------------------------------------------
    Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        ' Dispatches a tool click by its key. An unknown key is shown in a message box, so a new
        ' tool that has no Case here becomes visible at once.
        Try
            Select Case e.Tool.Key
                Case ""
                Case "ToolCustomize"
                    Me.UltraToolbarsManager1.Customize()
                Case "ToolEdit"
                    If _frmData1 Is Nothing Then _frmData1 = GetParentForm(Me)
                    ' Toggling is delegated to the parent form. The DataReadOnly setter above
                    ' keeps the ToolEdit check state consistent.
                    _frmData1.DataReadOnlyToggle(sender, e)
                Case "ToolSave"
                    DataUpdate()
                Case "ToolSortOff"
                    ' Clearing SortedColumns removes every sort that multi-column header clicks
                    ' added.
                    Me.UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Clear()

                Case "ToolPropertyColumns"
                    UGrid.ShowPropertyColumns(Me.UltraGrid1, UGrid.enumGridLayoutMode.Table, 0)
                Case "ToolPropertyGrid"
                    UGrid.ShowPropertyGrid(Me.UltraGrid1, UGrid.enumGridLayoutMode.Table, False, -1, StU, LayoutSave)
                Case "ToolResetLayoutUg"
                    ResetLayoutUg()
                Case "ToolSaveLayoutUg"
                    SaveLayoutUg()
                Case "ToolNstAsmSel"
                    If _frmData1 Is Nothing Then _frmData1 = GetParentForm(Me)
                    _frmData1.NstAsmSelShow()
                Case "ToolRowsRefresh"
                    ' DataLoad clears the dataset first, so refreshing discards edits that were
                    ' not yet saved.
                    DataLoad()

                Case Else
                    MsgBox(e.Tool.Key)
            End Select
        Catch objException As System.Exception
            Dim strErrorMessage As String = objException.ToString
            MsgBox(strErrorMessage, MsgBoxStyle.Critical)
        End Try
    End Sub
    ' ------------------------------------------------------------------------------
    Private Sub StatusStripInit()
        ' Creates the status labels that StatusStripText later finds by name ("Status", "Select",
        ' "Filter", "Sort"), so renaming one here breaks its text update. "Status" springs to fill
        ' the free width, "Progress" starts hidden, and "Space" keeps a fixed width of 155 pixels.
        Try
            Dim tsi As ToolStripStatusLabel = Nothing

            ' -- Status
            tsi = New ToolStripStatusLabel
            tsi.Name = "Status"
            tsi.Spring = True
            tsi.TextAlign = ContentAlignment.MiddleLeft
            tsi.Text = ""
            Me.StatusStrip1.Items.Add(tsi)

            ' -- Progress
            Dim pb As New ToolStripProgressBar
            pb.Name = "Progress"
            pb.Visible = False
            Me.StatusStrip1.Items.Add(pb)

            ' -- Select
            tsi = New ToolStripStatusLabel
            tsi.Name = "Select"
            tsi.TextAlign = ContentAlignment.MiddleLeft
            tsi.Text = ""
            tsi.BorderSides = ToolStripStatusLabelBorderSides.Left
            Me.StatusStrip1.Items.Add(tsi)

            ' -- Filter
            tsi = New ToolStripStatusLabel
            tsi.Name = "Filter"
            tsi.TextAlign = ContentAlignment.MiddleLeft
            tsi.Text = ""
            tsi.BorderSides = ToolStripStatusLabelBorderSides.Left
            Me.StatusStrip1.Items.Add(tsi)

            ' -- Sort
            tsi = New ToolStripStatusLabel
            tsi.Name = "Sort"
            tsi.TextAlign = ContentAlignment.MiddleLeft
            tsi.Text = ""
            tsi.BorderSides = ToolStripStatusLabelBorderSides.Left
            Me.StatusStrip1.Items.Add(tsi)

            ' -- Space
            tsi = New ToolStripStatusLabel()
            tsi.Name = "Space"
            tsi.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            tsi.Text = ""
            tsi.BorderSides = ToolStripStatusLabelBorderSides.Left
            tsi.AutoSize = False
            tsi.Width = 155
            Me.StatusStrip1.Items.Add(tsi)
        Catch objException As System.Exception
            Dim strErrorMessage As String = objException.ToString
            MsgBox(strErrorMessage, MsgBoxStyle.Critical)
        End Try
    End Sub
    ' ------------------------------------------------------------------------------
    Private Sub StatusStripText()
        ' Fills the four status labels from the grid: position of the active row, number of
        ' selected rows, whether a filter is active, and number of sort columns.
        Try
            Dim iVisibleIndexActive As Integer = 0

            If Not Me.UltraGrid1.ActiveRow Is Nothing Then
                iVisibleIndexActive = Me.UltraGrid1.ActiveRow.VisibleIndex + 1
            End If
            With Me.StatusStrip1
                ' iVisibleIndexActive is the zero-based VisibleIndex + 1, and it is 0 when no row
                ' is active.
                .Items("Status").Text = Rm.GetString("Status_Status", "Datensatz: {0} von {1}", iVisibleIndexActive, Me.UltraGrid1.Rows.FilteredInRowCount)
                .Items("Select").Text = Rm.GetString("Status_Select", "Markiert: {0}", Me.UltraGrid1.Selected.Rows.Count)
                ' The Filter text receives a Boolean that is True when any row is filtered out.
                ' For example, 50 rows with 30 filtered in gives True, and 50 with 50 gives False.
                .Items("Filter").Text = Rm.GetString("Status_Filter", "Gefilter: {0}", (Me.UltraGrid1.Rows.Count - Me.UltraGrid1.Rows.FilteredInRowCount) <> 0)
                .Items("Sort").Text = Rm.GetString("Status_Sort", "Sortiert: {0}", Me.UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Count)
            End With
        Catch objException As System.Exception
            Dim strErrorMessage As String = objException.ToString
            MsgBox(strErrorMessage, MsgBoxStyle.Critical)
        End Try
    End Sub
    ' ------------------------------------------------------------------------------
    Private Sub DataRefresh()
        ' Debounces row changes: each call stops and restarts the timer, so only the last of
        ' several quick activations within one interval leads to a Tick. The timer is not started
        ' again while _InAction is set.
        Try
            StatusStripText()

            With Me.TimerUpdate
                .Stop()
                If Not _InAction Then .Start()
            End With
        Catch objException As System.Exception
            Dim strErrorMessage As String = objException.ToString
            MsgBox(strErrorMessage, MsgBoxStyle.Critical)
        End Try
    End Sub
    ' ------------------------------------------------------------------------------
    Private Sub UltraGrid1_AfterRowActivate(ByVal sender As Object, ByVal e As EventArgs) Handles UltraGrid1.AfterRowActivate
        ' The active-row appearance is updated at once. The parent form is updated later through
        ' the debounced timer.
        Try
            UGrid.ChangeActiveRowAppearance(sender, StA)
            DataRefresh()
        Catch objException As System.Exception
            Dim strErrorMessage As String = objException.ToString
            MsgBox(strErrorMessage, MsgBoxStyle.Critical)
        End Try
    End Sub
    ' ------------------------------------------------------------------------------
    Private Sub ResetLayoutUg()
        ' ResetLayoutUg2(True) shows the dialog for loading the default layout. Only when it
        ' returns True are the code defaults from UltraGridInit2 applied again.
        Try
            If ResetLayoutUg2(True) Then
                UltraGridInit2()
            End If
        Catch objException As System.Exception
            Dim strErrorMessage As String = objException.ToString
            MsgBox(strErrorMessage, MsgBoxStyle.Critical)
        End Try
    End Sub
    ' ------------------------------------------------------------------------------
    Private Function ResetLayoutUg2(ByVal showDlg As Boolean) As Boolean
        ' The default layout is loaded for the single table NstAsm. showDlg decides whether the
        ' user is asked first, which Init avoids at startup.
        Dim ugTables As New List(Of String)({_objDs.Tables("NstAsm").TableName})
        Return UGrid.DefaultLayoutLoad(_UgFilenameT, StU, LayoutSave, StL, Me.UltraGrid1, _UgKeyT, ugTables, showDlg)
    End Function
    ' ------------------------------------------------------------------------------
    Private Sub SaveLayoutUg()
        Try
            ' The same table list, name and key as in ResetLayoutUg2 are used, so a saved layout
            ' can be loaded again by a reset.
            Dim ugTables As New List(Of String)({_objDs.Tables("NstAsm").TableName})
            UGrid.DefaultLayoutSave(_UgFilenameT, StU, LayoutSave, StL, Me.UltraGrid1, _UgKeyT, ugTables)
        Catch objException As System.Exception
            Dim strErrorMessage As String = objException.ToString
            MsgBox(strErrorMessage, MsgBoxStyle.Critical)
        End Try
    End Sub
    ' ------------------------------------------------------------------------------
    Private Function GetActiveDataRow() As DataRow
        ' Returns the DataRow behind the active grid row by reading it through its DataRowView
        ' list object. It returns Nothing when no row is active or the active row is not a data
        ' row.
        With Me.UltraGrid1
            If Not .ActiveRow Is Nothing AndAlso .ActiveRow.IsDataRow Then
                Dim drv As DataRowView = .ActiveRow.ListObject
                Return drv.Row
            End If
        End With
        Return Nothing
    End Function
    ' ------------------------------------------------------------------------------
    Private Sub TimerUpdate_Tick(ByVal sender As Object, ByVal e As EventArgs) Handles TimerUpdate.Tick
        Try
            ' The timer stops itself first, so it fires once for each DataRefresh.
            Me.TimerUpdate.Stop()

            Dim drAct As DataRow = GetActiveDataRow()
            If _frmData1 Is Nothing Then _frmData1 = GetParentForm(Me)

            ' With no active data row, the parent's controls are cleared. Otherwise the row's
            ' Machine value is looked up by primary key in the Machine table. The lookup yields
            ' Nothing when no such machine exists, and the CamData and CamFiles built from it are
            ' passed to the parent form.
            If drAct Is Nothing Then
                _frmData1.NstCtrlsClear(Rm.GetString("NstAsmPrt", "Zusammenbauteil"))
            Else
                Dim drAm As DataRow = _objDs.Tables("Machine").Rows.Find(drAct("Machine"))
                Dim cdAct As New CamData(Country, drAct, drAm)
                Dim cfAct As New CamFiles(cdAct, Depth, FileSearchMode)
                _frmData1.NstCtrlsUpdate(Rm.GetString("NstAsmPrt", "Zusammenbauteil"), cdAct, cfAct)
            End If
        Catch objException As System.Exception
            Dim strErrorMessage As String = objException.ToString
            MsgBox(strErrorMessage, MsgBoxStyle.Critical)
        End Try
    End Sub
    ' ------------------------------------------------------------------------------
    Public Sub UltraGridColInitCtl(ByRef ugGrid As Infragistics.Win.UltraWinGrid.UltraGrid, ByRef dt As DataTable)
        ' Sets cell activation on band 0: only AsmPrtMaterial and AsmPrtCount can be edited, while
        ' AsmFilename, AsmPrtFilename and every other column are ActivateOnly. It runs after the
        ' parent's own column setup in DataLoad, so these rules apply last.
        Try
            Dim dtColumn As DataColumn = Nothing
            Dim ugColumn As Infragistics.Win.UltraWinGrid.UltraGridColumn = Nothing
            ' ------
            With ugGrid.DisplayLayout.Bands(0)
                For Each ugColum As Infragistics.Win.UltraWinGrid.UltraGridColumn In .Columns
                    Select Case ugColum.Key
                        Case "AsmFilename", _
                             "AsmPrtFilename"
                            ugColum.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly
                        Case "AsmPrtMaterial"
                            ugColum.CellActivation = Infragistics.Win.UltraWinGrid.Activation.AllowEdit
                            ugColum.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate
                            ' The style has to be set before this call, because
                            ' DataLoadUgDropDownCell builds a list only for drop-down styles and
                            ' clears the value list otherwise.
                            DataLoadUgDropDownCell(ugColum)
                        Case "AsmPrtCount"
                            ugColum.CellActivation = Infragistics.Win.UltraWinGrid.Activation.AllowEdit
                            ugColum.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Default
                        Case Else
                            ugColum.CellActivation = Infragistics.Win.UltraWinGrid.Activation.ActivateOnly
                    End Select
                Next
            End With ' With ugGrid

        Catch objException As System.Exception
            Dim strErrorMessage As String = objException.ToString
            MsgBox(strErrorMessage, MsgBoxStyle.Critical)
        End Try
    End Sub
    ' -----------------------------------------------------------------------------
    Private Sub DataLoadUgDropDownCell(ByVal ugCol As Infragistics.Win.UltraWinGrid.UltraGridColumn)
        ' Attaches an UltraDropDown value list to a column with a drop-down style and clears the
        ' value list for any other style. Data is loaded only for AsmPrtMaterial: the distinct
        ' non-NULL Material values of NcData.
        Try
            If ugCol.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList Or _
                ugCol.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate Or _
                ugCol.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDown Then
                If _frmData1 Is Nothing Then _frmData1 = GetParentForm(Me)

                With _frmData1.DbPf
                    Dim db As System.Data.Common.DbConnection = .CreateConnection()
                    db.ConnectionString = _frmData1.dbDc.CnnStr

                    Dim cmd As System.Data.Common.DbCommand = .CreateCommand()
                    Dim strSql As String = ""
                    Dim dt As DataTable = Nothing
                    Dim cDisplayMember As String = ""
                    Dim cValueMember As String = ""
                    Dim blAllowDBNull As Boolean = False

                    Dim dView As DataView = Nothing
                    If ugCol.Key.ToLower <> "" Then
                        If ugCol.Key.ToLower = "AsmPrtMaterial".ToLower Then
                            cDisplayMember = ugCol.Key
                            cValueMember = ugCol.Key
                            blAllowDBNull = False

                            cDisplayMember = ugCol.Key
                            cValueMember = ugCol.Key
                            dt = New DataTable
                            ' The list's column is aliased to the grid key. This yields SELECT
                            ' DISTINCT Material as AsmPrtMaterial FROM NcData WHERE NOT(Material
                            ' IS NULL) ORDER BY Material, with AsmPrtMaterial as both display and
                            ' value member.
                            strSql = String.Format("SELECT DISTINCT {0} as {1} FROM NcData WHERE NOT({0} IS NULL) ORDER BY {0}", "Material", cDisplayMember)

                            cmd = db.CreateCommand()
                            cmd.CommandType = CommandType.Text
                            cmd.CommandText = strSql
                            cmd.Connection = db

                            ' The connection is opened only for this query and closed in the
                            ' Finally block, even when the reader fails.
                            If db.State = ConnectionState.Closed Then db.Open()
                            Try
                                clsDbPf.CommandFix(cmd)
                                Dim dbDr As System.Data.Common.DbDataReader = cmd.ExecuteReader
                                dt.Load(dbDr)
                                dbDr.Close()
                            Finally
                                If db.State = ConnectionState.Open Then db.Close()
                            End Try
                        End If
                    End If

                    ' -- MaterialGroup
                    If blAllowDBNull AndAlso (ugCol.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate OrElse _
                                               ugCol.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDown) Then
                        ' This block runs only when blAllowDBNull is True. It then allows NULLs in
                        ' every column and inserts one empty row if none exists, at the end for a
                        ' descending ORDER BY and at the top otherwise. Because the only branch
                        ' above sets blAllowDBNull to False, the material list gets no empty
                        ' entry.
                        dView = dt.DefaultView
                        dView.RowFilter = String.Format("{0} IS NULL", cDisplayMember)

                        If dView.Count = 0 Then
                            ' -- Complete AllowDBNull
                            For Each dCol As DataColumn In dt.Columns
                                If Not dCol.AllowDBNull Then
                                    dCol.AllowDBNull = blAllowDBNull
                                End If
                            Next

                            ' -- Insert first Null Row
                            If IsSqlOrderByDesc(strSql) Then
                                dt.Rows.Add(dt.NewRow)
                            Else
                                dt.Rows.InsertAt(dt.NewRow, 0)
                            End If
                        End If
                        dView.RowFilter = Nothing
                    End If

                    ' --
                    Dim ugDropDown As Infragistics.Win.UltraWinGrid.UltraDropDown = Nothing
                    ' A drop-down that is already attached is reused, so repeated DataLoad calls
                    ' rebind it to new data instead of creating another one.
                    If IsNothing(ugCol.ValueList) Then
                        ugDropDown = New Infragistics.Win.UltraWinGrid.UltraDropDown
                        ugDropDown.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.Default
                        ugDropDown.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.Default
                    Else
                        ugDropDown = ugCol.ValueList
                    End If
                    ugDropDown.Name = ugCol.Key
                    ugDropDown.DataSource = dt
                    ugDropDown.ValueMember = cValueMember
                    ugDropDown.DisplayMember = cDisplayMember
                    ugDropDown.DisplayLayout.Bands(0).ColHeadersVisible = False
                    ' When value and display member are the same column it stays visible, because
                    ' hiding it would leave the list empty. Otherwise the value column is hidden
                    ' and only the display text is shown.
                    If cValueMember.ToLower = cDisplayMember.ToLower Then
                        ugDropDown.DisplayLayout.Bands(0).Columns(cValueMember).Hidden = False
                    Else
                        ugDropDown.DisplayLayout.Bands(0).Columns(cValueMember).Hidden = True
                    End If
                    ugDropDown.DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ResizeAllColumns
                    ugCol.ValueList = ugDropDown
                End With
            Else
                ugCol.ValueList = Nothing
            End If
        Catch objException As System.Exception
            Dim strErrorMessage As String = objException.ToString
            MsgBox(strErrorMessage, MsgBoxStyle.Critical)
        End Try
    End Sub
    ' ------------------------------------------------------------------------------
    ' -- Suchen in DropDowns bei KeyPress
    Private Sub UltraGrid1_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs) Handles UltraGrid1.KeyPress
        ' Checks each typed character before it reaches the cell editor and sets e.Handled to True
        ' to drop it. Read-only mode, non-data rows and control keys such as Backspace are not
        ' checked.
        Try
            Dim strKeyPressChar As String
            Dim ug As Infragistics.Win.UltraWinGrid.UltraGrid = sender
            Dim ugc As Infragistics.Win.UltraWinGrid.UltraGridCell = ug.ActiveCell
            If ugc Is Nothing Then Exit Sub
            If Not ugc.Row.IsDataRow Then Exit Sub
            If _dataReadOnly Then Exit Sub
            If Char.IsControl(e.KeyChar) Then Exit Sub

            If ugc.Column.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate Or _
               (ugc.Column.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Default And _
                    (ugc.Column.DataType Is GetType(Short) Or _
                     ugc.Column.DataType Is GetType(Integer) Or _
                     ugc.Column.DataType Is GetType(Double))) Then
                strKeyPressChar = ug.ActiveCell.EditorResolved.CurrentEditText.ToString
                ' Builds the text the cell would contain after the key press: the selected text is
                ' removed and the character is inserted at the caret. For example, "ST" with the
                ' caret at 2 and "E" typed gives "STE". With "ST" fully selected, typing "A" gives
                ' "A".
                strKeyPressChar = strKeyPressChar.Remove(ug.ActiveCell.EditorResolved.SelectionStart, ug.ActiveCell.EditorResolved.SelectionLength)
                strKeyPressChar = strKeyPressChar.Insert(ug.ActiveCell.EditorResolved.SelectionStart, e.KeyChar)

                If ugc.Column.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownValidate Then
                    Dim ugd As Infragistics.Win.UltraWinGrid.UltraDropDown = ugc.ValueListResolved
                    Dim dt As DataTable = ugd.DataSource

                    ' For validated drop-downs, the key is rejected when no list entry starts with
                    ' the new text, compared case-insensitively in the current culture. For
                    ' example, with "Steel" in the list, "ste" is accepted and "stx" is rejected.
                    e.Handled = (From row In dt
                                 Where Not row.IsNull(ugd.DisplayMember)
                                 Where row.Field(Of Object)(ugd.DisplayMember).ToString.StartsWith(strKeyPressChar, StringComparison.CurrentCultureIgnoreCase)
                                 Select row).Count <= 0

                ElseIf ugc.Column.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.Default AndAlso _
                        (ugc.Column.Format Is Nothing And strKeyPressChar.Length > 0) Then

                    ' For numeric columns without a Format, the new text must parse as the column
                    ' type, otherwise the key is rejected. For example, "12a" fails for Integer,
                    ' and "40000" fails for Short because it exceeds Short's range. Double parsing
                    ' uses the current culture.
                    If ugc.Column.DataType Is GetType(Short) Then
                        Dim short1 As Short
                        e.Handled = Not Short.TryParse(strKeyPressChar, short1)
                        ' --
                    ElseIf ugc.Column.DataType Is GetType(Integer) Then
                        Dim int1 As Integer
                        e.Handled = Not Integer.TryParse(strKeyPressChar, int1)
                        ' --
                    ElseIf ugc.Column.DataType Is GetType(Double) Then
                        Dim dbl1 As Double
                        e.Handled = Not Double.TryParse(strKeyPressChar, dbl1)
                        ' --
                    Else
                        Debug.Print(ugc.Column.DataType.ToString)
                    End If
                End If
            End If
        Catch objException As System.Exception
            Dim strErrorMessage As String = objException.ToString
            MsgBox(strErrorMessage, MsgBoxStyle.Critical)
        End Try
    End Sub
    ' -----------------------------------------------------------------------------
    '   Name ........ : UltraGrid1_AfterSelectChange()
    '   Description . : 
    ' -----------------------------------------------------------------------------
    Private Sub UltraGrid1_AfterSelectChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles UltraGrid1.AfterSelectChange
        Try
            ' A change of selection can also change which row is drawn as active, so the same
            ' appearance update as in AfterRowActivate runs here.
            UGrid.ChangeActiveRowAppearance(sender, StA)
        Catch objException As System.Exception
            Dim strErrorMessage As String = objException.ToString
            MsgBox(strErrorMessage, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
