' Lists NcData records of the Asm data type in an Infragistics grid, lets the user pick rows, and
' adds them as parts to NestAsm under the file currently open in the owning frmData. On Load the
' form sets up its icon, the update timer, the dataset, the toolbar and ribbon, the grid layout
' (saved XML or defaults) and the status strip. On Shown it runs DataLoad, which runs
' DataLoadAction in a MyTask between DataLoad_Before and DataLoad_After; those two suspend and
' resume grid events and painting. Activating a row restarts TimerUpdate, whose tick pushes the
' active row to the owner's Nst controls. OK, a double-click and the ToolNstAsmSel tool all call
' NstAsmAddPrt, which asks for a count and inserts or increments one NestAsm row per valid
' selected part.
Imports SolmeFen
Imports MelneNor
Imports JalleLia
Imports Infragistics.Win.UltraWinGrid
Imports System.Text

Public Class dlgNstAsmSel
    ''' <summary>
    ''' Created only at the end of UltraTbsMngInit, once the toolbar manager is fully set up.
    ''' </summary>
    Private _UTbsMngEvent As UTbsMngEvent
    ''' <summary>
    ''' Holds the running MyTask only while DataLoad_Task executes and is reset to Nothing
    ''' afterwards, so DataLoad_Before treats a non-Nothing value as a load that is still marked as
    ''' running.
    ''' </summary>
    Private _objTask As SolmeFen.MyTask = Nothing
    ''' <summary>
    ''' Row total returned by the COUNT(*) query in DataLoadAction; StatusStripText compares the
    ''' grid's filtered-in row count against it.
    ''' </summary>
    Private _intRecords As Integer = 0
    ''' <summary>
    ''' Built in Load before UltraGridInit, because both grid setup paths bind the grid to its
    ''' NcData table; DataLoadAction clears and refills it on every load.
    ''' </summary>
    Private _objDs As DsNcData = Nothing
    Private _Filename As String
    ''' <summary>
    ''' Read from StA in Load; 0 loads every Asm row, and any other value also restricts the queries
    ''' to DataArchive = 0.
    ''' </summary>
    Private _NstSelFlagAsmPrt As Integer = 0
    ''' <summary>
    ''' Last count entered in NstAsmAddPrt; starts at 1 and pre-fills the input box on the next call
    ''' while this dialog instance lives.
    ''' </summary>
    Private _intPrtCount As Integer = 1
    ''' <summary>
    ''' This name and the key below are passed unchanged to UGrid.DefaultLayoutLoad and
    ''' DefaultLayoutSave to identify the stored default grid layout.
    ''' </summary>
    Private _UgFilenameT As String = "Ug_NstAsmSel"
    Private _UgKeyT As String = "Standard"
    ''' <summary>
    ''' True from DataLoad_Before until DataLoad_After; while it is set, DataRefresh stops the timer
    ''' but does not restart it.
    ''' </summary>
    Private _InAction As Boolean = False

#Region "Form"
    ''' <summary>
    ''' DataLoad_Before and DataLoad_After write the backing field directly; this property is only
    ''' used by DataLoad's outer error handler to clear the flag.
    ''' </summary>
    Private Property InAction() As Boolean
        Get
            Return _InAction
        End Get
        Set(ByVal Value As Boolean)
            _InAction = Value
        End Set
    End Property

    ''' <summary>
    ''' Writes the toolbar and grid XML to the same paths that UltraTbsMngInit and UltraGridInit
    ''' read on the next open, so customizations carry over between sessions. Both files are written
    ''' only when layout removal is not flagged and LayoutSave is on.
    ''' </summary>
    Private Sub dlgNstAsmSel_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            'Layout speichern
            MyForm.LayoutSave(Me, StU, LayoutSave)

            If (Not bolLayoutRemove) Then
                If (LayoutSave) Then

                    'Toolbar speichern
                    Dim strFilename As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, "UltraToolbarsManager1"))
                    Me.UltraToolbarsManager1.SaveAsXml(strFilename, True)

                    'UltraGrid
                    strFilename = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, Me.UltraGrid1.Name))
                    Me.UltraGrid1.DisplayLayout.SaveAsXml(strFilename)
                    ' The filter row height is stored separately under "<form
                    ' name>.UltraGrid1.RowHeight"; UltraGridInit reapplies it after LoadFromXml,
                    ' and only when it is greater than 0.
                    StU(Me.Name & ".UltraGrid1.RowHeight") = Me.UltraGrid1.DisplayLayout.Rows.FilterRow.Height
                End If
            End If
        Catch ex As Exception
            ' The error is shown and not rethrown, so the form still closes.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' The order of the steps matters: the dataset must exist before UltraGridInit binds the grid
    ''' to it, and _NstSelFlagAsmPrt must be read before Shown starts the first DataLoad.
    ''' </summary>
    Private Sub dlgNstAsmSel_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = Rm.GetIcon("ToolNstAsmSel")
            Me.Text = Rm.GetString(Me.Name & "_Text", "Teile zum Zusammenbau wählen")
            Me.OK_Button.Image = Rm.GetImage("Button_Accept", Size16)
            Me.Cancel_Button.Image = Rm.GetImage("Button_Cancel", Size16)

            Call MyForm.LayoutLoad(Me, StU)

            ' Timer
            With Me.TimerUpdate
                ' The timer is stopped before its interval changes, so no tick uses a
                ' half-configured timer.
                .Stop()
                Dim intValue As Integer = CType(StA("DataTimerUpdateInterval", 500), Integer)
                ' A Windows Forms timer rejects an interval below 1, so a stored value of 0 or -5
                ' becomes 1 ms; the default is 500 ms.
                If (intValue <= 0) Then
                    intValue = 1
                End If
                .Interval = intValue
            End With

            ' Datasets
            _objDs = New DsNcData()
            _objDs.Localize()

            UltraTbsMngInit()
            ' False means either no saved grid XML existed (UltraGridInit2 has then applied the
            ' standard settings) or loading failed; in both cases the stored default layout is
            ' tried without showing a dialog.
            If (Not UltraGridInit()) Then
                Call ResetLayoutUg2(False)
            End If
            StatusStripInit()

            ' Consulted by DataLoadAction to pick between the two query variants.
            _NstSelFlagAsmPrt = CType(StA("NstSelFlagAsmPrt", 0), Integer)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Toolbarinitialisierung
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UltraTbsMngInit()
        Try
            ' Tools
            Dim dicTools As New Dictionary(Of String, cUT)
            ' F4 and F5 shortcuts open customization and reload the rows; every key here must
            ' match a string tested in UltraToolbarsManager1_ToolClick or passed to ShowPopup.
            dicTools.Add("ToolCustomize", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.F4, False, Nothing))
            dicTools.Add("ToolSortOff", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            dicTools.Add("ToolPropertyColumns", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            dicTools.Add("ToolPropertyGrid", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            dicTools.Add("ToolResetLayoutUg", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            dicTools.Add("ToolSaveLayoutUg", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            dicTools.Add("ToolNstAsmSel", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            dicTools.Add("ToolRowsRefresh", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.F5, False, Nothing))

            ' Popupmenüs
            dicTools.Add("MenuPopupRows", New cUT(enumToolType.PopupMenuTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, New List(Of cUTP)(New cUTP() {New cUTP("ToolNstAsmSel", Infragistics.Win.DefaultableBoolean.True)})))
            dicTools.Add("MenuPopupColumn", New cUT(enumToolType.PopupMenuTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, New List(Of cUTP)(New cUTP() {New cUTP("ToolSortOff", Infragistics.Win.DefaultableBoolean.Default)})))
            dicTools.Add("MenuPopupProperty", New cUT(enumToolType.PopupMenuTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, New List(Of cUTP)(New cUTP() {New cUTP("ToolSortOff", Infragistics.Win.DefaultableBoolean.Default), New cUTP("ToolPropertyColumns", Infragistics.Win.DefaultableBoolean.True), New cUTP("ToolPropertyGrid", Infragistics.Win.DefaultableBoolean.Default), New cUTP("ToolResetLayoutUg", Infragistics.Win.DefaultableBoolean.True), New cUTP("ToolSaveLayoutUg", Infragistics.Win.DefaultableBoolean.Default), New cUTP("ToolRowsRefresh", Infragistics.Win.DefaultableBoolean.True), New cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.True)})))

            ' Toolbars
            Dim dicBars As New Dictionary(Of String, cUB)
            ' Only keys starting with "Tool" go onto the toolbar, so the three "Menu..." popups
            ' are excluded; any new "Tool..." entry added to dicTools appears on TbBar
            ' automatically.
            Dim lstBarTools As New List(Of cUTP)
            For Each kvpTool As KeyValuePair(Of String, cUT) In dicTools
                If (kvpTool.Key.StartsWith("Tool")) Then
                    lstBarTools.Add(New cUTP(kvpTool.Key, Infragistics.Win.DefaultableBoolean.False))
                End If
            Next
            ' A single toolbar docked on the right holds every button tool.
            dicBars.Add("TbBar", New cUB(Infragistics.Win.UltraWinToolbars.DockedPosition.Right, 0, 0, False, False, lstBarTools))

            ' Ribbon
            Dim dicRibbon As Dictionary(Of String, cURT) = UltraTbsMngInitRibbon()

            Dim lstRemove As New List(Of String)(New String() {})
            ' Same path that FormClosing writes, so UTbsMng.Init can pick up the user's saved
            ' toolbar customization.
            Dim strFilename As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, "UltraToolbarsManager1"))

            Call UTbsMng.Init(Me.UltraToolbarsManager1, dicTools, dicBars, dicRibbon, strFilename, lstRemove)
            Call UTbsMng.Localize(Me.UltraToolbarsManager1, Rm, "Camman")

            Me.UltraToolbarsManager1.ToolbarSettings.AllowCustomize = Infragistics.Win.DefaultableBoolean.True
            ' The restore point is taken after localization and after customizing is allowed, so
            ' it captures the configured starting state.
            Me.UltraToolbarsManager1.CreateRestorePoint()

            Me._UTbsMngEvent = New UTbsMngEvent(Me.UltraToolbarsManager1)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Ribboninitialisierung
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)
        Dim dicTabs As New Dictionary(Of String, cURT)

        ' Tab Tool
        Dim dicGroupsTool As New Dictionary(Of String, cURTG)
        dicGroupsTool.Add("RibbonTabTool_Edit", New cURTG(False, New List(Of cUTP)(New cUTP() {New cUTP("ToolRowsRefresh", Infragistics.Win.DefaultableBoolean.False)})))
        dicGroupsTool.Add("RibbonTabTool_Filter", New cURTG(False, New List(Of cUTP)(New cUTP() {New cUTP("ToolSortOff", Infragistics.Win.DefaultableBoolean.False)})))
        dicTabs.Add("RibbonTabTool", New cURT(False, dicGroupsTool))

        ' Tab Nst
        Dim dicGroupsNst As New Dictionary(Of String, cURTG)
        dicGroupsNst.Add("RibbonTabNst_Common", New cURTG(False, New List(Of cUTP)(New cUTP() {New cUTP("ToolNstAsmSel", Infragistics.Win.DefaultableBoolean.False)})))
        dicTabs.Add("RibbonTabNst", New cURT(False, dicGroupsNst))

        ' Tab Layout
        Dim dicGroupsLayout As New Dictionary(Of String, cURTG)
        dicGroupsLayout.Add("RibbonTabLayout_Common", New cURTG(False, New List(Of cUTP)(New cUTP() {New cUTP("ToolPropertyColumns", Infragistics.Win.DefaultableBoolean.False), New cUTP("ToolPropertyGrid", Infragistics.Win.DefaultableBoolean.False)})))
        dicGroupsLayout.Add("RibbonTabLayout_Reset", New cURTG(False, New List(Of cUTP)(New cUTP() {New cUTP("ToolResetLayoutUg", Infragistics.Win.DefaultableBoolean.False)})))
        dicGroupsLayout.Add("RibbonTabLayout_Save", New cURTG(False, New List(Of cUTP)(New cUTP() {New cUTP("ToolSaveLayoutUg", Infragistics.Win.DefaultableBoolean.False)})))
        dicGroupsLayout.Add("RibbonTabLayout_Menu", New cURTG(False, New List(Of cUTP)(New cUTP() {New cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.False)})))
        dicTabs.Add("RibbonTabLayout", New cURT(False, dicGroupsLayout))

        Return dicTabs
    End Function

    ''' <summary>
    ''' UltraGrid mit gespeichertem Layout initialisieren
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function UltraGridInit() As Boolean
        Try
            Dim strFilename As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, Me.UltraGrid1.Name))
            If (IO.File.Exists(strFilename)) Then
                With Me.UltraGrid1
                    .Dock = DockStyle.Fill
                    .Text = ""
                    ' The grid is bound before LoadFromXml, so the saved layout is applied to the
                    ' NcData band's columns.
                    .SetDataBinding(_objDs, "NcData")
                    .DisplayLayout.LoadFromXml(strFilename)

                    ' A stored height of 0, or no stored value, leaves the height from the XML
                    ' unchanged.
                    Dim intRowHeight As Integer = CInt(StU(Me.Name & ".UltraGrid1.RowHeight", 0))
                    If (intRowHeight > 0) Then
                        .DisplayLayout.Rows.FilterRow.Height = intRowHeight
                    End If

                    ' These settings are applied again after the XML is loaded, so the grid stays
                    ' read-only with "Contains" filtering no matter what the saved file contains.
                    .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnRowChangeOrLostFocus
                    .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation
                    .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                    .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                    .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains

                    Call UGrid.DefaultRowAppearanceGeneral(UltraGrid1, StA)
                    Call UGrid.UseFixedHeaders(UltraGrid1)
                    Return True
                End With
            End If

            ' Without a saved file the standard settings are used, and False lets Load try the
            ' stored default layout next.
            Call UltraGridInit2()
            Return False

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            ' A failure also returns False, so Load still falls back to ResetLayoutUg2.
            Return False
        End Try
    End Function

    ''' <summary>
    ''' UltraGrid mit Standardlayout initialisieren
    ''' </summary>
    ''' <remarks></remarks>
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
                ' These are bit flags, so Or combines all three permitted multi-cell operations.
                .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Copy Or Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Paste Or Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Undo
                .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.SeparateElement
                .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.SingleAutoDrag
                .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinGroup
                .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Synchronized
                .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
                .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
                .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.AllowAll
                .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
                .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
                .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard
                .DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
                .DisplayLayout.Override.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.Combo
                .DisplayLayout.Override.RowFilterAction = Infragistics.Win.UltraWinGrid.RowFilterAction.Default
                .DisplayLayout.Override.FilterClearButtonLocation = Infragistics.Win.UltraWinGrid.FilterClearButtonLocation.RowAndCell
                .DisplayLayout.Override.FilterOperatorLocation = Infragistics.Win.UltraWinGrid.FilterOperatorLocation.WithOperand
                .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains
                .DisplayLayout.LoadStyle = Infragistics.Win.UltraWinGrid.LoadStyle.LoadOnDemand

                ' Called before the binding below, which comes last, so every layout property is
                ' already set when the columns are created.
                Call UGrid.DefaultRowAppearance(UltraGrid1, StA)

                .DisplayLayout.UseScrollWindow = Infragistics.Win.UltraWinGrid.UseScrollWindow.None
                .DisplayLayout.MaxColScrollRegions = 1
                .DisplayLayout.MaxRowScrollRegions = 1
                .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnRowChangeOrLostFocus
                .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation
                .DisplayLayout.UseFixedHeaders = True
                .SetDataBinding(_objDs, "NcData")

                Call UGrid.UseFixedHeaders(UltraGrid1)
            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "Task"
    ''' <summary>
    ''' The inner Try makes sure DataLoad_After runs even when the task fails, so grid painting and
    ''' row synchronization resume. The outer Finally turns grid events back on if DataLoad_Before
    ''' or DataLoad_After throws.
    ''' </summary>
    Public Sub DataLoad()
        Try

            Using New WaitCursor()
                Call DataLoad_Before()

                Try
                    Call DataLoad_Task()
                Catch ex As Exception
                    ' The task reference is cleared on failure so the next DataLoad_Before does
                    ' not report it as still running.
                    _objTask = Nothing
                    MsgBox(ex.ToString, MsgBoxStyle.Critical)
                End Try

                Call DataLoad_After()
            End Using
        Catch ex As Exception
            ' Clearing the flag lets DataRefresh restart the timer again after a failed load.
            Me.InAction = False
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            Me.UltraGrid1.EventManager.AllEventsEnabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Must always be balanced by DataLoad_After: BeginUpdate and SuspendRowSynchronization here
    ''' pair with ResumeRowSynchronization and EndUpdate there.
    ''' </summary>
    Public Sub DataLoad_Before()
        ' A task left over from an earlier load only produces a message; the load still goes on.
        If (Not _objTask Is Nothing) Then
            MsgBox("DataLoad", MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, "TASK")
        End If

        'Load
        Me._InAction = True

        'Controls vorbereiten
        Me.UltraGrid1.EventManager.AllEventsEnabled = False

        Me.UltraGrid1.BeginUpdate()
        Me.UltraGrid1.SuspendRowSynchronization()
    End Sub

    ''' <summary>
    ''' The lambda reads the _objTask field when it executes, so the field has to stay set until Run
    ''' returns; it is cleared only after that.
    ''' </summary>
    Public Sub DataLoad_Task()
        ' Objektinitialisierung
        _objTask = New SolmeFen.MyTask(Me, MyTask.enumMyTask.mtForm, Rm.GetString("msg_DataLoad", "Daten laden"))
        _objTask.TaskAdd(New Threading.Tasks.Task(Function() DataLoadAction(_objTask)))
        _objTask.Run(Me, TaskTimeoutDataLoad)
        _objTask = Nothing
    End Sub

    ''' <summary>
    ''' Resumes in the reverse order of DataLoad_Before. The first visible row is activated after
    ''' events are back on, so AfterRowActivate fires and the owner's controls follow the new data.
    ''' </summary>
    Public Sub DataLoad_After()
        Me.UltraGrid1.ResumeRowSynchronization()
        Me.UltraGrid1.EndUpdate()
        ' Ereignisse einschalten
        Me.UltraGrid1.EventManager.AllEventsEnabled = True
        ' Daten aktivität ende
        Me._InAction = False

        Call UGrid.FirstVisibleRowActivate(Me.UltraGrid1)
    End Sub

    ''' <summary>
    ''' Returns whatever MyTask.DataAdapterFill reports. The steps are: prepare progress, clear the
    ''' dataset, open a connection from the owner's provider, merge DsNcDataMachine, count the rows,
    ''' build the SELECT from the grid's columns and sort, fill NcData, and let the owner set up the
    ''' grid columns and drop-downs.
    ''' </summary>
    Public Function DataLoadAction(ByVal objMyTask As SolmeFen.MyTask) As Boolean
        Dim intTaskId As Integer
        intTaskId = Threading.Tasks.Task.CurrentId

        ' Initialisierung
        Dim objTaskValue As SolmeFen.LorvotroProgressChangedEventArgs = Nothing
        If (Not objMyTask Is Nothing) Then
            ' The MyTask indexer is looked up with the current task id, so the progress values
            ' belong to the task that runs this method.
            objTaskValue = objMyTask(intTaskId)
            objTaskValue.ProgressState = SolmeFen.LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText
            objTaskValue.ProgressText = "DataLoadAction_" & Me.Name
            objTaskValue.ProgressValue = 0
        End If

        ' Dataset leeren
        Me._objDs.Clear()

        ' DbConnection
        Dim objFrmData As frmData = CType(Me.Owner, frmData)
        _Filename = objFrmData.FilenameGet

        Dim dbPf As System.Data.Common.DbProviderFactory = objFrmData.dbPf
        Dim dbCnn As System.Data.Common.DbConnection = dbPf.CreateConnection
        Try
            dbCnn.ConnectionString = objFrmData.dbDc.CnnStr
            If (dbCnn.State <> ConnectionState.Open) Then
                dbCnn.Open()
            End If

            ' DbCommand 01
            Dim dbCmd1 As System.Data.Common.DbCommand = Nothing
            Dim cmdText1 As String = ""
            Dim dbCmd2 As System.Data.Common.DbCommand = Nothing
            Dim cmdText2 As String = ""

            ' AcceptChanges right after the merge marks the merged rows as unchanged before the
            ' fill adds more rows.
            Me._objDs.Merge(DsNcDataMachine)

            Me._objDs.AcceptChanges()

            ' Uses the grid's current columns, so hidden columns are left out of the query unless
            ' GetSqlCols always adds them.
            Dim strCols As String = GetSqlCols()

            If (Me._NstSelFlagAsmPrt = 0) Then
                cmdText1 = "SELECT COUNT(*) FROM NcData WHERE DataType = @DataType"                                          'Anzahl
                ' The only difference from the Else branch is the extra DataArchive = 0 condition,
                ' which is used when _NstSelFlagAsmPrt is not 0.
                cmdText2 = "SELECT " & strCols & " FROM NcData WHERE DataType = @DataType"      'Reihenfolge der Parameter beachten
            Else
                cmdText1 = "SELECT COUNT(*) FROM NcData WHERE DataType =@DataType AND DataArchive = @DataArchive"                                                  'Anzahl
                cmdText2 = "SELECT " & strCols & " FROM NcData WHERE DataType = @DataType AND DataArchive = @DataArchive"                  'Reihenfolge der Parameter beachten
            End If

            dbCmd1 = dbPf.CreateCommand()
            dbCmd1.CommandText = cmdText1

            If (Me._NstSelFlagAsmPrt = 0) Then
                ' Parameters are added in the order their markers appear, because positional
                ' providers such as OLE DB match parameters by position rather than by name.
                dbCmd1.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbPf, "@DataType", DbType.Int16, JalleLia.enumCamDataType.Asm))          'Reihenfolge der Parameter beachten
            Else
                dbCmd1.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbPf, "@DataType", DbType.Int16, JalleLia.enumCamDataType.Asm))          'Reihenfolge der Parameter beachten
                dbCmd1.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbPf, "@DataArchive", DbType.Int16, 0))          'Reihenfolge der Parameter beachten
            End If

            dbCmd1.Connection = dbCnn
            BrariTro.clsDbPf.CommandFix(dbCmd1)

            ' Anzahl Datensätze
            Me._intRecords = CInt(Val(dbCmd1.ExecuteScalar))
            If (Not objTaskValue Is Nothing) Then
                ' ProgressMax uses the row count, so the fill reports its progress from 0 up to
                ' that count.
                objTaskValue.ProgressMax = Me._intRecords
            End If

            ' DbCommand 02
            dbCmd2 = dbPf.CreateCommand()

            ' SqlOrderBy
            Dim strSqlOrderBy As String
            If (CBool(StA("SqlOrderBy", False))) Then
                ' The provider type is taken from the runtime type name of the command, so Oracle
                ' providers receive the NULLS FIRST/LAST form of the sort clause.
                strSqlOrderBy = GetSqlOrderBy(BrariTro.clsDbPf.GetPfType(dbCmd2.GetType.ToString))
                ' An empty string means no column is sorted, and then no ORDER BY is appended.
                If (strSqlOrderBy.Length > 0) Then
                    cmdText2 = cmdText2 & " ORDER BY " & strSqlOrderBy
                End If
            End If
            dbCmd2.CommandText = cmdText2

            If (Me._NstSelFlagAsmPrt = 0) Then
                dbCmd2.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbPf, "@DataType", DbType.Int16, JalleLia.enumCamDataType.Asm))          'Reihenfolge der Parameter beachten
            Else
                dbCmd2.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbPf, "@DataType", DbType.Int16, JalleLia.enumCamDataType.Asm))          'Reihenfolge der Parameter beachten
                dbCmd2.Parameters.Add(BrariTro.clsDbPf.CreateParameter(dbPf, "@DataArchive", DbType.Int16, 0))          'Reihenfolge der Parameter beachten
            End If

            dbCmd2.Connection = dbCnn
            BrariTro.clsDbPf.CommandFix(dbCmd2)

            ' DataAdapter
            Dim dbDa As System.Data.Common.DbDataAdapter = dbPf.CreateDataAdapter()
            dbDa.SelectCommand = dbCmd2

            ' DataTable fill
            DataLoadAction = SolmeFen.MyTask.DataAdapterFill(objMyTask, dbDa, Me._objDs.Tables("NcData"))
            ' The connection is closed before the grid work below, which no longer needs it.
            If (dbCnn.State = ConnectionState.Open) Then
                dbCnn.Close()
            End If
            ' Acceptchanges

            Me._objDs.AcceptChanges()
            ' Spalteninitialisierung
            Call objFrmData.UltraGridColInitCtl(Me.UltraGrid1, Me._objDs.Tables("NcData"))

            Call objFrmData.DataLoadUgDropDown(Me.UltraGrid1)
        Finally
            ' Dispose in Finally releases the connection even when opening it, the count or the
            ' fill throws.
            dbCnn.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' Walks the band-0 sorted columns in sort order and skips columns without an ascending or
    ''' descending indicator. For example, Material ascending then Filename descending becomes
    ''' "Material ASC NULLS FIRST, Filename DESC NULLS LAST" on Oracle and "Material ASC, Filename
    ''' DESC" on other providers. On Oracle this makes nulls order as the smallest value in both
    ''' directions.
    ''' </summary>
    Private Function GetSqlOrderBy(intPfType As BrariTro.EnumPfType) As String
        Dim result1 As New List(Of String)

        For Each col As UltraGridColumn In UltraGrid1.DisplayLayout.Bands(0).SortedColumns
            If (col.SortIndicator = SortIndicator.Ascending) Then
                If (intPfType = BrariTro.EnumPfType.Oracle Or intPfType = BrariTro.EnumPfType.OracleOdp) Then
                    result1.Add(String.Format("{0} {1}", col.Key, "ASC NULLS FIRST"))
                Else
                    result1.Add(String.Format("{0} {1}", col.Key, "ASC"))
                End If
            ElseIf (col.SortIndicator = SortIndicator.Descending) Then
                If (intPfType = BrariTro.EnumPfType.Oracle Or intPfType = BrariTro.EnumPfType.OracleOdp) Then
                    result1.Add(String.Format("{0} {1}", col.Key, "DESC NULLS LAST"))
                Else
                    result1.Add(String.Format("{0} {1}", col.Key, "DESC"))
                End If
            End If
        Next

        If (result1.Count = 0) Then
            Return ""
        End If

        Return Join(result1.ToArray, ", ")
    End Function

    ''' <summary>
    ''' Always adds Filename, Machine and DataType (key matched without regard to case), even when
    ''' hidden, plus every visible column, in the band's column order. NstAsmAddPrt reads the
    ''' Filename and DataType cells. For example, Filename (hidden), Material (visible) and Note
    ''' (hidden) give "Filename, Material". "*" is returned only when the band has no columns.
    ''' </summary>
    Private Function GetSqlCols() As String
        Dim result1 As New List(Of String)

        Dim colEnumerator As ColumnEnumerator = Me.UltraGrid1.DisplayLayout.Bands(0).Columns.GetEnumerator
        While colEnumerator.MoveNext
            Dim col As UltraGridColumn = colEnumerator.Current

            If (col.Key.ToLower = "filename") Then
                result1.Add(col.Key)
            ElseIf (col.Key.ToLower = "machine") Then
                result1.Add(col.Key)
            ElseIf (col.Key.ToLower = "datatype") Then
                result1.Add(col.Key)
            ElseIf (Not col.Hidden) Then
                result1.Add(col.Key)
            End If
        End While

        If (result1.Count = 0) Then
            Return "*"
        End If

        Return Join(result1.ToArray, ", ")
    End Function
#End Region

#Region "Clear"
    Public Sub Clear()

    End Sub
#End Region

#Region "Layout"
    Public Sub SaveLayout()
        Dim strFilename As String

        Try
            If (Not bolLayoutRemove) Then
                If (LayoutSave) Then
                    strFilename = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, "UltraDockManager1"))
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "UltraGrid"
    ''' <summary>
    ''' Applies the CharacterCasing stored in the LayCol table to an edited cell. Any error is
    ''' caught and ignored here, so a cell edit never raises a message box.
    ''' </summary>
    Private Sub UltraGrid1_AfterCellUpdate(sender As Object, e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellUpdate
        Try
            ' When CharacterCasingCount is 0, the handler returns before any lookup.
            If (CharacterCasingCount = 0) Then
                Exit Sub
            End If
            Dim strLayColColumnname As String = clsNst.GetLayColName(e.Cell.Column.Key)
            ' Rows.Find searches by the LayCol table's primary key with the name mapped by
            ' clsNst.GetLayColName; a column without an entry returns Nothing and its text stays
            ' unchanged.
            Dim row As DataRow = clsGlobal.DsLayCols.Tables("LayCol").Rows.Find(strLayColColumnname)
            If (Not IsNothing(row) = True) Then
                ' The column is stored as an Integer and converted to the CharacterCasing enum.
                Dim eCharacterCasing As System.Windows.Forms.CharacterCasing = CType(row("CharacterCasing"), Integer)

                Call UGrid.CellValueCharacterCasing(e.Cell, eCharacterCasing)
            End If

        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Restyles the active row whenever the selection changes.
    ''' </summary>
    Private Sub UltraGrid1_AfterSelectChange(sender As Object, e As AfterSelectChangeEventArgs) Handles UltraGrid1.AfterSelectChange
        Try
            Call UGrid.ChangeActiveRowAppearance(sender, StA)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_KeyUp(sender As Object, e As KeyEventArgs) Handles UltraGrid1.KeyUp
        Try
            ' Ctrl+A selects all rows; F3 is handled in the branch below.
            If (e.Control = True And e.KeyCode = Keys.A) Then
                Call UGrid.SelectAll(UltraGrid1)
            ElseIf (e.KeyCode = Keys.F3) Then
                'Toggle Filter Row
                Call UGrid.FilterRowF3(UltraGrid1)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses a context menu from the last UI element the mouse entered: the row selector header
    ''' or the scroll region intersection opens MenuPopupProperty, a band-0 row selector opens
    ''' MenuPopupRows, and a header caption opens MenuPopupColumn. Menus open on the right button
    ''' only.
    ''' </summary>
    Private Sub UltraGrid1_MouseUp(sender As Object, e As MouseEventArgs) Handles UltraGrid1.MouseUp
        Try
            Dim objCtl As Infragistics.Win.UltraWinGrid.UltraGrid = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            Dim objUiElement As Infragistics.Win.UIElement = objCtl.DisplayLayout.UIElement.LastElementEntered
            If (objUiElement Is Nothing) Then
                Exit Sub
            End If

            Dim colHeader As Infragistics.Win.UltraWinGrid.ColumnHeader = CType(objUiElement.GetContext(GetType(Infragistics.Win.UltraWinGrid.ColumnHeader)), Infragistics.Win.UltraWinGrid.ColumnHeader)
            Dim cell As Infragistics.Win.UltraWinGrid.UltraGridCell = CType(objUiElement.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridCell)), Infragistics.Win.UltraWinGrid.UltraGridCell)

            ' TypeOf on Nothing is False, so any click outside a cell takes the grid out of edit
            ' mode.
            If (TypeOf (cell) Is Infragistics.Win.UltraWinGrid.UltraGridCell = False) Then
                objCtl.PerformAction(UltraGridAction.ExitEditMode)
            End If

            ' If a data cell is still being edited, no grid menu is shown over the editor.
            If (IsNothing(objCtl.ActiveCell) = False AndAlso objCtl.ActiveCell.IsDataCell = True AndAlso objCtl.ActiveCell.IsInEditMode = True) Then
                Exit Sub
            End If

            If (TypeOf (objUiElement) Is Infragistics.Win.UltraWinGrid.RowSelectorHeaderUIElement Or _
                TypeOf (objUiElement) Is Infragistics.Win.UltraWinGrid.RowColRegionIntersectionUIElement) Then
                'Rechtsklick - Eigenschaften
                If (e.Button = Windows.Forms.MouseButtons.Right) Then
                    Me.UltraToolbarsManager1.ShowPopup("MenuPopupProperty")
                End If

            ElseIf (TypeOf (objUiElement) Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement) Then
                'Rechtsklick - Rows
                If (e.Button = Windows.Forms.MouseButtons.Right) Then
                    Dim row As UltraGridRow = objCtl.ActiveRow
                    If (row Is Nothing) Then Exit Sub
                    ' Only rows of the top band (index 0) get the rows menu.
                    If (row.Band.Index = 0) Then
                        Me.UltraToolbarsManager1.ShowPopup("MenuPopupRows")
                    End If
                    'Linksklick - Rows
                ElseIf (e.Button = Windows.Forms.MouseButtons.Left) Then
                    'Nothing
                End If

            ElseIf (TypeOf (objUiElement) Is Infragistics.Win.TextUIElement And (Not colHeader Is Nothing)) Then
                'Rechtsklick - Column
                If (e.Button = Windows.Forms.MouseButtons.Right) Then
                    Me.UltraToolbarsManager1.ShowPopup("MenuPopupColumn")
                End If

            Else
                'Nothing
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Menü-/Toolbar-/Ribbonbutton clicked Ereigniss
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub UltraToolbarsManager1_ToolClick(sender As Object, e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            If (e.Tool.Key = "") Then

            ElseIf (e.Tool.Key = "ToolCustomize") Then
                'Toolbars: Anpassen
                Me.UltraToolbarsManager1.Customize()
            ElseIf (e.Tool.Key = "ToolEdit") Then
                ' Bearbeiten
            ElseIf (e.Tool.Key = "ToolSave") Then
                ' Speichern
            ElseIf (e.Tool.Key = "ToolSortOff") Then
                'Sortierung aufheben
                Me.UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Clear()
            ElseIf (e.Tool.Key = "ToolPropertyColumns") Then
                Call UGrid.ShowPropertyColumns(UltraGrid1, UGrid.enumGridLayoutMode.Table, 0)
            ElseIf (e.Tool.Key = "ToolPropertyGrid") Then
                Call UGrid.ShowPropertyGrid(UltraGrid1, UGrid.enumGridLayoutMode.Table, False, -1, StU, LayoutSave)
            ElseIf (e.Tool.Key = "ToolResetLayoutUg") Then
                Call ResetLayoutUg()
            ElseIf (e.Tool.Key = "ToolSaveLayoutUg") Then
                Call SaveLayoutUg()
            ElseIf (e.Tool.Key = "ToolNstAsmSel") Then
                ' The result is ignored, so unlike the OK button this tool keeps the dialog open
                ' after adding parts.
                If (NstAsmAddPrt()) Then

                End If
            ElseIf (e.Tool.Key = "ToolRowsRefresh") Then
                'Zeilen aktualisieren
                Call DataLoad()
            Else
                'Button nicht implementiert
                MsgBox(e.Tool.Key)
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Statusleisteninitialisierung
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub StatusStripInit()
        Try
            Dim lbl As ToolStripStatusLabel = Nothing

            ' Statusanzeige
            lbl = New ToolStripStatusLabel()
            lbl.Name = "Status"
            lbl.Spring = True
            lbl.TextAlign = ContentAlignment.MiddleLeft
            lbl.Text = ""
            Me.StatusStrip1.Items.Add(lbl)

            ' Progressbar wird später eingefügt
            Dim progress As New ToolStripProgressBar()
            progress.Name = "Progress"
            progress.Visible = False
            Me.StatusStrip1.Items.Add(progress)

            ' Selected Count
            lbl = New ToolStripStatusLabel()
            lbl.Name = "Select"
            lbl.TextAlign = ContentAlignment.MiddleLeft
            lbl.Text = ""
            lbl.BorderSides = ToolStripStatusLabelBorderSides.Left
            Me.StatusStrip1.Items.Add(lbl)

            ' Filtered Count
            lbl = New ToolStripStatusLabel()
            lbl.Name = "Filter"
            lbl.TextAlign = ContentAlignment.MiddleLeft
            lbl.Text = ""
            lbl.BorderSides = ToolStripStatusLabelBorderSides.Left
            Me.StatusStrip1.Items.Add(lbl)

            ' Sorted Count
            lbl = New ToolStripStatusLabel()
            lbl.Name = "Sort"
            lbl.TextAlign = ContentAlignment.MiddleLeft
            lbl.Text = ""
            lbl.BorderSides = ToolStripStatusLabelBorderSides.Left
            Me.StatusStrip1.Items.Add(lbl)

            ' Filler
            lbl = New ToolStripStatusLabel()
            lbl.Name = "Space"
            lbl.TextAlign = ContentAlignment.MiddleLeft
            lbl.Text = ""
            lbl.BorderSides = ToolStripStatusLabelBorderSides.Left
            lbl.AutoSize = False
            lbl.Width = 155
            Me.StatusStrip1.Items.Add(lbl)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Statusleistentext anzeigen
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub StatusStripText()
        Try
            Dim intPos As Integer = 0
            If (Not Me.UltraGrid1.ActiveRow Is Nothing) Then
                intPos = Me.UltraGrid1.ActiveRow.VisibleIndex + 1
            End If

            With Me.StatusStrip1
                ' For example, if the active row is the third visible one, 40 rows are filtered in
                ' and 50 were counted, the text reads "3 of 40 fetched of 50" in red. It also
                ' turns red when a grid filter hides rows, because that lowers the filtered-in
                ' count below _intRecords as well.
                If (Me.UltraGrid1.Rows.FilteredInRowCount < Me._intRecords) Then
                    .Items("Status").ForeColor = Color.Tomato
                    .Items("Status").Text = Rm.GetString("Status_Status_FillCancel", "Datensatz: {0} von {1} abgerufenen von {2}!", {intPos, Me.UltraGrid1.Rows.FilteredInRowCount, Me._intRecords})
                Else
                    .Items("Status").ForeColor = SystemColors.ControlText
                    .Items("Status").Text = Rm.GetString("Status_Status", "Datensatz: {0} von {1}", {intPos, Me.UltraGrid1.Rows.FilteredInRowCount})
                End If
                .Items("Select").Text = Rm.GetString("Status_Select", "Markiert: {0}", {Me.UltraGrid1.Selected.Rows.Count})
                ' The argument is True when at least one row is filtered out and False otherwise.
                .Items("Filter").Text = Rm.GetString("Status_Filter", "Gefilter: {0}", {Me.UltraGrid1.Rows.Count - Me.UltraGrid1.Rows.FilteredInRowCount <> 0})
                .Items("Sort").Text = Rm.GetString("Status_Sort", "Sortiert: {0}", {Me.UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Count})
            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Each call stops the timer and starts it again, so the owner's controls update only after row
    ''' activation has been idle for one interval; during a load the timer stays stopped.
    ''' </summary>
    Private Sub DataRefresh()
        Try

            StatusStripText()

            With Me.TimerUpdate
                .Stop()
                If (Not Me._InAction) Then
                    .Start()
                End If
            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Fires whenever the active row changes while grid events are on, including the activation
    ''' done at the end of DataLoad_After.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowActivate(sender As Object, e As System.EventArgs) Handles UltraGrid1.AfterRowActivate
        Try
            Call UGrid.ChangeActiveRowAppearance(sender, StA)

            Call DataRefresh()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "Button"
    Private Sub dlgNstAsmSel_Shown(sender As Object, e As System.EventArgs) Handles MyBase.Shown
        Try
            ' Paints the form before DataLoad starts, so the dialog is visible during the first
            ' load.
            Me.Update()

            Call DataLoad()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Try
            ' Setting DialogResult before Close lets the caller tell cancel apart from OK.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            ' The dialog closes only on True; on False (no target file, lock kept, count input
            ' cancelled, or an error) it stays open.
            If (NstAsmAddPrt()) Then
                Me.DialogResult = Windows.Forms.DialogResult.OK
                Me.Close()
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Teil hinzufügen
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function NstAsmAddPrt() As Boolean
        Try
            If (Me.UltraGrid1.Rows.FilteredInRowCount = 0) Then
                Return True
            End If

            If (Me.UltraGrid1.Selected.Rows.Count = 0) Then
                ' With nothing selected, the active row is selected; if there is still no
                ' selection, the method returns True.
                UGrid.SelectActiveRow(Me.UltraGrid1)
            End If

            If (Me.UltraGrid1.Selected.Rows.Count = 0) Then
                Return True
            End If

            Me.UseWaitCursor = True

            Dim objFrmData As frmData = CType(Me.Owner, frmData)

            Dim strFilename As String = objFrmData.FilenameGet()

            ' The target is the owner's current file; without one nothing can be assigned, so the
            ' method returns False.
            If (strFilename.Length = 0) Then
                MyMsgBox.Show(Rm.GetString("Msg_InfoNestDataMissing", "Es existiert kein Datensatz, dem die gewählten Datensätze zugewiesen werden können!"), MsgBoxStyle.Information)
                Return False
            End If

            Dim enumDataEditMode As clsPGAllUsersSettings.enumDataEditMode = objFrmData.DataEditMode
            Dim bolDataReadOnly As Boolean = objFrmData.DataReadOnly
            Dim intDataArchive As Integer = CInt(objFrmData.objCamData.GetVal("DataArchive", 0))

            Dim stb As New StringBuilder

            ' Prompts when the data is read-only and the mode is not FreeEdit, or when it is
            ' archived (DataArchive = 1) and the mode is FreeEdit. For example, read-only with
            ' FreeEdit and archive 0 gives no prompt. Yes unlocks through DataReadOnlyOff; No
            ' returns False.
            If ((bolDataReadOnly And (Not enumDataEditMode = clsPGAllUsersSettings.enumDataEditMode.FreeEdit)) Or (intDataArchive = 1 And enumDataEditMode = clsPGAllUsersSettings.enumDataEditMode.FreeEdit)) Then
                If (MyMsgBox.Show(Rm.GetString("Msg_InfoNestDataLocked", "Datensatz ist gesperrt!" & vbCrLf & "Datensatz entsperren?"), MsgBoxStyle.Question Or MsgBoxStyle.YesNo Or MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes) Then
                    objFrmData.DataReadOnlyOff()
                Else
                    Return False
                End If
            End If


            Dim AsmPrtCount As Integer = 0
            ' For example, entering 3 gives every newly inserted part a count of 3 and raises
            ' every existing count by 3; cancelling returns False with _intPrtCount unchanged.
            If (MyInputBox.Show(enumInputBoxType.Int32, Rm.GetString("Msg_InfoNstAsmSel_Prompt", "Anzahl"), Rm.GetString("Msg_InfoNstAsmSel_Title", "Teile zum Zusammenbau hinzufügen"), _intPrtCount.ToString, AsmPrtCount, Rm.GetImage("Button_Accept", clsGlobal.Size16), Rm.GetImage("Button_Cancel", clsGlobal.Size16)) = Windows.Forms.DialogResult.OK) Then
                _intPrtCount = AsmPrtCount
            Else
                Return False
            End If

            ' One connection is shared by all rows; it is opened only when a row passes the
            ' material check and closed again after each row.
            Dim objDbPf As System.Data.Common.DbProviderFactory = objFrmData.DbPf
            Dim objDbCnn As System.Data.Common.DbConnection = objDbPf.CreateConnection
            objDbCnn.ConnectionString = objFrmData.dbDc.CnnStr

            Dim sslState As System.Windows.Forms.ToolStripProgressBar = DirectCast(Me.StatusStrip1.Items("Progress"), System.Windows.Forms.ToolStripProgressBar)

            ' Ereignisse ausschalten
            Me.UltraGrid1.EventManager.AllEventsEnabled = False

            sslState.Value = 0
            sslState.Minimum = 0
            ' The maximum is the selected count plus 1: one step per selected row inside the loop
            ' and a final step after it, so the bar ends exactly at its maximum.
            sslState.Maximum = Me.UltraGrid1.Selected.Rows.Count + 1
            sslState.Visible = True
            Me.StatusStrip1.Refresh()

            ' no AllowDelete!!!
            Me.UltraGrid1.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False

            ' The selection is sorted into grid order and copied to an array, because activating
            ' rows while iterating can change the Selected collection; rows found deselected by
            ' then are skipped.
            Me.UltraGrid1.Selected.Rows.Sort()

            ' VB array bounds are upper bounds, so a size of Count - 1 gives exactly Count
            ' elements.
            Dim tempArray(Me.UltraGrid1.Selected.Rows.Count - 1) As UltraGridRow
            Me.UltraGrid1.Selected.Rows.CopyTo(tempArray, 0)
            For Each objRow As UltraGridRow In tempArray
                If (objRow.Selected = True) Then
                    objRow.Activate()

                    sslState.Value += 1
                    ' NZ maps a null DataType to 0, so rows with no DataType are processed too;
                    ' rows with any other value are skipped without a warning.
                    If CInt(clsGlobal.NZ(objRow.Cells("DataType").Value, 0)) = 0 Then
                        Dim AsmPrtFilename As String = CType(clsGlobal.NZ(objRow.Cells("Filename").Value, ""), String)
                        Dim AsmPrtMaterial As String = CType(clsGlobal.NZ(objRow.Cells("Material").Value, ""), String)
                        ' Val reads the leading number with "." as the decimal separator, so "2.5"
                        ' becomes 2.5 and non-numeric text becomes 0, which then fails the check
                        ' below.
                        Dim AsmPrtMaterialThickness As Double = Val(clsGlobal.NZ(objRow.Cells("MaterialThickness").Value, "0"))


                        ' A part needs both a material and a thickness above 0; otherwise it is
                        ' only listed in the warning.
                        If (AsmPrtMaterial.Length > 0 And AsmPrtMaterialThickness > 0) Then


                            If (objDbCnn.State <> ConnectionState.Open) Then
                                objDbCnn.Open()
                            End If

                            Dim objDbCmd As System.Data.Common.DbCommand = objDbCnn.CreateCommand
                            ' The count decides between insert and update, so each (AsmFilename,
                            ' AsmPrtFilename) pair keeps at most one row from this path; with an
                            ' existing count of 2 and an input of 3, the update stores 5.
                            objDbCmd.CommandText = "SELECT COUNT(*) FROM NestAsm WHERE AsmFilename = @AsmFilename AND AsmPrtFilename = @AsmPrtFilename"
                            objDbCmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(objDbPf, "@AsmFilename", DbType.String, 225, strFilename))
                            objDbCmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(objDbPf, "@AsmPrtFilename", DbType.String, 225, AsmPrtFilename))
                            BrariTro.clsDbPf.CommandFix(objDbCmd)

                            If (CInt(objDbCmd.ExecuteScalar) = 0) Then
                                objDbCmd = objDbCnn.CreateCommand
                                objDbCmd.CommandText = "INSERT INTO NestAsm (AsmFilename, AsmPrtFilename, AsmPrtCount, AsmPrtMaterial) VALUES(@AsmFilename, @AsmPrtFilename, @AsmPrtCount, @AsmPrtMaterial)"
                                objDbCmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(objDbPf, "@AsmFilename", DbType.String, 225, strFilename))
                                objDbCmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(objDbPf, "@AsmPrtFilename", DbType.String, 225, AsmPrtFilename))
                                objDbCmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(objDbPf, "@AsmPrtCount", DbType.Int32, _intPrtCount))
                                objDbCmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(objDbPf, "@AsmPrtMaterial", DbType.String, 50, AsmPrtMaterial))
                                BrariTro.clsDbPf.CommandFix(objDbCmd)

                                ' Each statement runs in its own transaction. On failure it is
                                ' rolled back, the connection disposed and the error rethrown to
                                ' the outer handler, which shows it and returns False; rows
                                ' committed earlier stay written.
                                Dim objDbTrn As System.Data.Common.DbTransaction = objDbCnn.BeginTransaction
                                objDbCmd.Transaction = objDbTrn
                                Try
                                    objDbCmd.ExecuteNonQuery()
                                    objDbTrn.Commit()
                                Catch ex As Exception
                                    Try
                                        objDbTrn.Rollback()
                                    Finally
                                        objDbCnn.Dispose()
                                    End Try
                                    Throw
                                End Try

                            Else
                                objDbCmd = objDbCnn.CreateCommand
                                objDbCmd.CommandText = "UPDATE NestAsm SET AsmPrtCount = (AsmPrtCount + @AsmPrtCount) WHERE AsmFilename = @AsmFilename AND AsmPrtFilename = @AsmPrtFilename"
                                objDbCmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(objDbPf, "@AsmPrtCount", DbType.Int32, _intPrtCount))
                                objDbCmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(objDbPf, "@AsmFilename", DbType.String, 225, strFilename))
                                objDbCmd.Parameters.Add(BrariTro.clsDbPf.CreateParameter(objDbPf, "@AsmPrtFilename", DbType.String, 225, AsmPrtFilename))
                                BrariTro.clsDbPf.CommandFix(objDbCmd)

                                Dim objDbTrn As System.Data.Common.DbTransaction = objDbCnn.BeginTransaction
                                objDbCmd.Transaction = objDbTrn
                                Try
                                    objDbCmd.ExecuteNonQuery()
                                    objDbTrn.Commit()
                                Catch ex As Exception
                                    Try
                                        objDbTrn.Rollback()
                                    Finally
                                        objDbCnn.Dispose()
                                    End Try
                                    Throw
                                End Try


                            End If

                            ' Closed after each row and reopened by the Open check on the next
                            ' valid row.
                            If (objDbCnn.State = ConnectionState.Open) Then
                                objDbCnn.Close()
                            End If
                        Else
                            ' Adds one warning line per skipped part with its file name, material
                            ' and thickness; all lines are shown together after the loop.
                            stb.AppendLine(Rm.GetString("Msg_InfoNestAsmPrtCheck01", " - Teil: {0}; Material: {1}; Dicke: {2}", AsmPrtFilename, AsmPrtMaterial, AsmPrtMaterialThickness))
                        End If
                    End If
                End If
            Next

            ' The final step that the + 1 in the maximum reserved.
            sslState.Value += 1

            sslState.Visible = False

            Me.UltraGrid1.EventManager.AllEventsEnabled = True

            Dim bolFlag As Boolean = True

            ' Files aktualisieren
            Call clsNst.NstStatusUpdate(objDbCnn, strFilename, enumCamDataType.Asm)

            ' Warning
            If (stb.Length > 0) Then
                ' Skipped parts are reported only as information; they do not change the return
                ' value.
                MyMsgBox.Show(Rm.GetString("Msg_InfoNestOrdCheck01", "Parameter überprüfen") & vbNewLine & stb.ToString(), MsgBoxStyle.Information)
            End If

            ' NstAsm aktualisieren
            If (Not objFrmData._CtlNstAsm Is Nothing) Then
                objFrmData._CtlNstAsm.DataLoad()
            End If


            objDbCnn.Dispose()

            ' Returns True even when some rows ended up in the warning list.
            Return bolFlag

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        Finally
            ' Runs on every exit, including the early returns after the wait cursor was set, so
            ' grid events are back on and the cursor is reset.
            Me.UltraGrid1.EventManager.AllEventsEnabled = True
            Me.UseWaitCursor = False
        End Try
    End Function
#End Region

#Region "Layout"
    ''' <summary>
    ''' Lets the user choose a stored default layout through UGrid.DefaultLayoutLoad; when that
    ''' returns True, the standard settings of UltraGridInit2 are applied on top of it.
    ''' </summary>
    Private Sub ResetLayoutUg()
        Try
            If (ResetLayoutUg2(True)) Then
                Call UltraGridInit2()
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' The table list holds only NcData; showDlg is False when Load calls this without a saved grid
    ''' file.
    ''' </summary>
    Private Function ResetLayoutUg2(ByVal showDlg As Boolean) As Boolean
        Dim lstTables As New List(Of String)(New String() {Me._objDs.Tables("NcData").TableName})
        ResetLayoutUg2 = UGrid.DefaultLayoutLoad(Me._UgFilenameT, StU, LayoutSave, StL, UltraGrid1, Me._UgKeyT, lstTables, showDlg)

    End Function

    Private Sub SaveLayoutUg()
        Try
            ' Stores the current grid layout under the same file name, key and table list that
            ' ResetLayoutUg2 loads from.
            Dim lstTables As New List(Of String)(New String() {Me._objDs.Tables("NcData").TableName})
            Call UGrid.DefaultLayoutSave(Me._UgFilenameT, StU, LayoutSave, StL, UltraGrid1, Me._UgKeyT, lstTables)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "Connector"
    ''' <summary>
    ''' Returns Nothing when there is no active row or the active row is not a data row; data rows
    ''' wrap a DataRowView because the grid is bound to a DataSet table.
    ''' </summary>
    Private Function GetActiveDataRow() As DataRow
        If ((Not Me.UltraGrid1.ActiveRow Is Nothing) AndAlso UltraGrid1.ActiveRow.IsDataRow = True) Then
            Return CType(Me.UltraGrid1.ActiveRow.ListObject, DataRowView).Row
        Else
            Return Nothing
        End If
    End Function

    Private Sub TimerUpdate_Tick(sender As Object, e As EventArgs) Handles TimerUpdate.Tick
        Try
            ' Stopped first so that each restart from DataRefresh causes exactly one update of the
            ' owner's controls.
            Me.TimerUpdate.Stop()

            Dim row As DataRow = GetActiveDataRow()
            Dim objFrmData As frmData = CType(Me.Owner, frmData)

            If (row Is Nothing) Then
                ' With no data row active, the owner's Nst controls are cleared under the "Teil"
                ' caption.
                Call objFrmData.NstCtrlsClear(Rm.GetString("NstAsmSelPrt", "Teil"))
            Else
                ' CamData is built from the active row and the global Country, and CamFiles from
                ' that CamData with the global Depth and FileSearchMode.
                Dim objCamData As New CamData(Country, row)
                Dim objCamFiles As New CamFiles(objCamData, Depth, FileSearchMode)

                'Controls aktualisieren
                Call objFrmData.NstCtrlsUpdate(Rm.GetString("NstAsmSelPrt", "Teil"), objCamData, objCamFiles)
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Adds the selected parts the same way as the ToolNstAsmSel tool; the result is ignored, so
    ''' the dialog stays open.
    ''' </summary>
    Private Sub UltraGrid1_DoubleClickRow(sender As Object, e As Infragistics.Win.UltraWinGrid.DoubleClickRowEventArgs) Handles UltraGrid1.DoubleClickRow
        Try
            Call NstAsmAddPrt()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
