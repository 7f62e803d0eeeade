' Lists order parts that still have an open quantity, lets the user pick some, and writes them
' into the owning frmNstCfg form's NestCfg and NestCfgOrd tables. Load restores the toolbar and
' grid layouts and reads the selection flags. Shown then calls DataLoad, which runs DataLoadAction
' inside a SolmeFen.MyTask while grid events and drawing are suspended. DataLoadAction builds a
' COUNT query and a data query from the grid's own band columns and sort, fills the NcDataOrd
' table of _objDs, and sets column captions. Row activation restarts TimerUpdate, whose tick
' pushes the active row to the owner form. The OK button, a double click and ToolNstOrdSel all run
' NstCfgOrdAdd.
Imports System.Data.Common
Imports MelneNor
Imports BrariTro
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinEditors

''' <summary>
''' Every cast of Owner to frmNstCfg in this class needs the dialog to be shown with such an owner.
''' A Nothing owner fails at the first member access after the cast.
''' </summary>
Public Class dlgNstCfgOrdSelNew

#Region "Declaration"
    'Toolbarsmanager
    Private _UTbsMngEvent As UTbsMngEvent

    ''' <summary>
    ''' Holds a value only while DataLoad_Task is running its task. DataLoad_Before treats a
    ''' leftover value as an unfinished load and shows a message.
    ''' </summary>
    Private _objTask As SolmeFen.MyTask = Nothing
    ''' <summary>
    ''' Row total from the COUNT query in DataLoadAction. StatusStripText compares the grid's
    ''' filtered-in count against it.
    ''' </summary>
    Private _intRecords As Integer = 0 'Grid Count Records

    ''' <summary>
    ''' Holds the NcDataOrd rows shown in the grid and a copy of MACHINE. It is created in Load,
    ''' cleared at the start of each DataLoadAction and disposed on FormClosing.
    ''' </summary>
    Private _objDs As clsDsNstCfg = Nothing
    ''' <summary>
    ''' _WsId and _UserId are upper-cased in Load. They go into the SQL parameters and into each new
    ''' NestCfgOrd row, so rows this dialog writes match the same pair in a later NOT EXISTS test.
    ''' </summary>
    Private _WsId As String = ""
    Private _UserId As String = ""

    ''' <summary>
    ''' Read from StA in Load. Together the two flags choose one of the four WHERE variants in
    ''' DataLoadAction, where 0 means no archive filter on that side.
    ''' </summary>
    Private _NstSelFlagCfgPrt As Integer = 0
    Private _NstSelFlagCfgOrd As Integer = 0

    ''' <summary>
    ''' Nonzero means the first selected row's machine replaces the configuration's machine and
    ''' later rows must match it. 0 keeps an existing CfgMachine, and machine plays no part when
    ''' rows are added.
    ''' </summary>
    Private _NstCfgPrtNewMachine As Integer = 0

    ''' <summary>
    ''' A custom DateTime format pattern. NstCfgOrdAdd uses it to build the new configuration file
    ''' name from the current time, and Load falls back to PyyMMddHH when the setting has no length.
    ''' </summary>
    Private _NstPrgName As String = "0"
    ''' <summary>
    ''' _NstFileName through _NstMaterialthickness are filled from the first selected row in
    ''' NstCfgOrdAdd. They are the match values for all later rows.
    ''' </summary>
    Private _NstFileName As String = ""
    Private _NstMachine As String = ""
    Private _NstMaterial As String = ""
    Private _NstMaterialthickness As Double = 0.0

    'Ultra grid tools
    Private _UgFilenameT As String = "Ug_NstCfgOrdSelNew"
    Private _UgKeyT As String = "Standard"

    'info about am working progress
    Private _InAction As Boolean = False
    ''' <summary>
    ''' The property and its field are used interchangeably. DataRefresh reads the field to keep
    ''' TimerUpdate stopped during a load.
    ''' </summary>
    Private Property InAction() As Boolean
        Get
            Return _InAction
        End Get
        Set(ByVal value As Boolean)
            _InAction = value
        End Set
    End Property

#End Region

#Region "dlgNstCfgOrdSelNew"
    ''' <summary>
    ''' Saves the form layout first. Then, only when layouts are not being removed and saving is on,
    ''' it writes the toolbar and grid layouts to per-user XML files. UltraTbsMngInit and
    ''' UltraGridInit rebuild the same paths, so a change to the name format in one place stops
    ''' saved layouts from being found.
    ''' </summary>
    Private Sub dlgNstCfgOrdSelNew_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            MyForm.LayoutSave(Me, StU, LayoutSave)
            'Toolbars save
            If bolLayoutRemove = False Then
                If LayoutSave = True Then
                    Dim strFileNameT As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraToolbarsManager1"))
                    UltraToolbarsManager1.SaveAsXml(strFileNameT, True)
                    strFileNameT = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, UltraGrid1.Name))
                    UltraGrid1.DisplayLayout.SaveAsXml(strFileNameT)
                    ' The filter row height is stored separately. UltraGridInit reapplies it only
                    ' when it is greater than 0.
                    StU.Item(Me.Name & ".UltraGrid1.RowHeight") = UltraGrid1.DisplayLayout.Rows.FilterRow.Height
                End If
            End If
            ' Disposed last, after the grid layout has been written while the grid is still bound.
            If Not _objDs Is Nothing Then _objDs.Dispose()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Runs before Shown, so the grid is bound to NcDataOrd with its columns in place by the time
    ''' Shown calls DataLoad. DataLoad builds its SQL from those columns.
    ''' </summary>
    Private Sub dlgNstCfgOrdSelNew_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Icon = Rm.GetIcon("TooldlgNstCfgOrdSelNew")
            Text = Rm.GetString(Me.Name & "_Text", "Auftragsteile wählen")
            OK_Button.Image = Rm.GetImage("Button_Accept", Size16)
            Cancel_Button.Image = Rm.GetImage("Button_Cancel", Size16)

            _WsId = Environment.MachineName.ToUpper
            _UserId = EvteVik.EvteVik.Username.ToUpper

            'Restore Desktop of Form
            MyForm.LayoutLoad(Me, StU)
            'Timer Update Toolbars
            With TimerUpdate
                .Stop()
                ' A Windows Forms Timer rejects an Interval of 0 or less, so a setting such as 0
                ' or -5 is raised to 1 ms. The default is 500.
                Dim intInterval As Integer = CInt(StA.Item("DataTimerUpdateInterval", 500))
                If intInterval <= 0 Then intInterval = 1
                .Interval = intInterval
            End With

            ' Must exist before UltraGridInit, which binds the grid to its NcDataOrd table.
            _objDs = New clsDsNstCfg
            _objDs.Localize()
            Call UltraTbsMngInit()
            ' UltraGridInit returns False in two cases: when no grid XML exists, after it has
            ' already built the grid through UltraGridInit2, and when it throws. In both cases the
            ' stored default layout is then applied without a dialog.
            If UltraGridInit() = False Then Call ResetLayoutUg2(False)
            Call StatusStripInit()

            ' These settings are read after the grid is set up. Only DataLoadAction and
            ' NstCfgOrdAdd use them, later on.
            _NstSelFlagCfgPrt = CInt(StA.Item("NstSelFlagCfgPrt", 0))
            _NstSelFlagCfgOrd = CInt(StA.Item("NstSelFlagCfgOrd", 0))
            _NstCfgPrtNewMachine = CInt(StA.Item("NstCfgPrtNewMachine", 0))
            _NstPrgName = CStr(StA.Item("NstPrgName", "PyyMMddHH"))
            If _NstPrgName.Length = 0 Then _NstPrgName = "PyyMMddHH"

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "UltraToolbarsManager"
    'Toolbars Initialisieren
    Private Sub UltraTbsMngInit()
        Try
            ' Definition Toolbarstemplate Elemts
            Dim hTbs As New Dictionary(Of String, cUT)
            ' Each key here must match a branch in UltraToolbarsManager1_ToolClick, because a key
            ' without a branch is shown in a message box. F4 and F5 are the shortcuts for
            ' ToolCustomize and ToolRowsRefresh.
            hTbs.Add("ToolCustomize", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.F4))

            hTbs.Add("ToolSortOff", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText))
            hTbs.Add("ToolPropertyColumns", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText))
            hTbs.Add("ToolPropertyGrid", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText))
            hTbs.Add("ToolResetLayoutUg", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText))
            hTbs.Add("ToolSaveLayoutUg", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText))
            hTbs.Add("ToolNstOrdSel", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText))
            hTbs.Add("ToolRowsRefresh", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.F5))

            ' UltraGrid1_MouseUp opens these popups by key. MenuPopupRows holds only ToolNstOrdSel
            ' and MenuPopupColumn only ToolSortOff; MenuPopupProperty holds the sort, layout,
            ' refresh and customize tools.
            hTbs.Add("MenuPopupRows", New cUT(enumToolType.PopupMenuTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, , , New List(Of cUTP) From {New cUTP("ToolNstOrdSel", Infragistics.Win.DefaultableBoolean.True)}))
            hTbs.Add("MenuPopupColumn", New cUT(enumToolType.PopupMenuTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, , , New List(Of cUTP) From {New cUTP("ToolSortOff", Infragistics.Win.DefaultableBoolean.Default)}))
            hTbs.Add("MenuPopupProperty", New cUT(enumToolType.PopupMenuTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, , , New List(Of cUTP) From {New cUTP("ToolSortOff", Infragistics.Win.DefaultableBoolean.Default), New cUTP("ToolPropertyColumns", Infragistics.Win.DefaultableBoolean.True), New cUTP("ToolPropertyGrid", Infragistics.Win.DefaultableBoolean.Default), New cUTP("ToolResetLayoutUg", Infragistics.Win.DefaultableBoolean.True), New cUTP("ToolSaveLayoutUg", Infragistics.Win.DefaultableBoolean.Default), New cUTP("ToolRowsRefresh", Infragistics.Win.DefaultableBoolean.True), New cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.True)}))

            ' Definiton Standard - Toolbars
            Dim hTbb As New Dictionary(Of String, cUB)
            Dim lstTbp As New List(Of cUTP)
            ' Only keys starting with Tool go onto the right-docked TbBar, so the three Menu
            ' popups are left out and the bar gets the eight button tools.
            For Each kvp In hTbs
                If kvp.Key.StartsWith("Tool") Then
                    lstTbp.Add(New cUTP(kvp.Key, Infragistics.Win.DefaultableBoolean.False))
                End If
            Next
            hTbb.Add("TbBar", New cUB(DockedPosition.Right, , , , , lstTbp))

            Dim hRt As Dictionary(Of String, cURT) = UltraTbsMngInitRibbon()

            Dim lstString As New List(Of String)
            ' The same file name that FormClosing writes. It is passed to UTbsMng.Init together
            ' with the tool, bar and ribbon definitions.
            Dim strFileNameT As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraToolbarsManager1"))
            UTbsMng.Init(UltraToolbarsManager1, hTbs, hTbb, hRt, strFileNameT, lstString)
            UTbsMng.Localize(UltraToolbarsManager1, Rm, "Camman")
            UltraToolbarsManager1.ToolbarSettings.AllowCustomize = Infragistics.Win.DefaultableBoolean.True
            ' The restore point is taken after the tools, localization and customize permission
            ' are all in place.
            UltraToolbarsManager1.CreateRestorePoint()

            _UTbsMngEvent = New UTbsMngEvent(UltraToolbarsManager1)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ' Definiton Ribbon - Toolbars
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)

        'define common tag of a RibbonTabTool - "Bearbeiten"
        Dim hRtTool As New Dictionary(Of String, cURT) 'Ribbon Toolbars (Tabs)

        Dim hRtTool_Edit As New Dictionary(Of String, cURTG) 'Ribbon Toolbars (Tabs) Groups
        hRtTool_Edit.Add("RibbonTabTool_Edit", New cURTG(False, New List(Of cUTP) From {New cUTP("ToolRowsRefresh", Infragistics.Win.DefaultableBoolean.False)}))
        hRtTool_Edit.Add("RibbonTabTool_Filter", New cURTG(False, New List(Of cUTP) From {New cUTP("ToolSortOff", Infragistics.Win.DefaultableBoolean.False)}))
        hRtTool.Add("RibbonTabTool", New cURT(False, hRtTool_Edit))

        Dim hRtNst As New Dictionary(Of String, cURTG) 'Ribbon Toolbars (Tabs) Groups
        hRtNst.Add("RibbonTabNst_Common", New cURTG(False, New List(Of cUTP) From {New cUTP("ToolNstOrdSel", Infragistics.Win.DefaultableBoolean.False)}))
        hRtTool.Add("RibbonTabNst", New cURT(False, hRtNst))

        Dim hRtLayout As New Dictionary(Of String, cURTG) 'Ribbon Toolbars (Tabs) Groups
        hRtLayout.Add("RibbonTabLayout_Common", New cURTG(False, New List(Of cUTP) From {New cUTP("ToolPropertyColumns", Infragistics.Win.DefaultableBoolean.False), New cUTP("ToolPropertyGrid", Infragistics.Win.DefaultableBoolean.False)}))
        hRtLayout.Add("RibbonTabLayout_Reset", New cURTG(False, New List(Of cUTP) From {New cUTP("ToolResetLayoutUg", Infragistics.Win.DefaultableBoolean.False)}))
        hRtLayout.Add("RibbonTabLayout_Save", New cURTG(False, New List(Of cUTP) From {New cUTP("ToolSaveLayoutUg", Infragistics.Win.DefaultableBoolean.False)}))
        hRtLayout.Add("RibbonTabLayout_Menu", New cURTG(False, New List(Of cUTP) From {New cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.False)}))
        hRtTool.Add("RibbonTabLayout", New cURT(False, hRtLayout))

        Return hRtTool
    End Function
#End Region

#Region "UltraGrid"
    ''' <summary>
    ''' Loads the saved grid layout when its XML file exists and returns True. Otherwise it builds
    ''' the default grid through UltraGridInit2 and returns False; an exception also yields False.
    ''' </summary>
    Private Function UltraGridInit() As Boolean
        Try
            Dim strFileNameT As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, UltraGrid1.Name))
            If IO.File.Exists(strFileNameT) = True Then
                With UltraGrid1
                    .Dock = DockStyle.Fill
                    .Text = ""
                    ' Bound before LoadFromXml, so the loaded layout is applied to a band that
                    ' already has the NcDataOrd columns.
                    .SetDataBinding(_objDs, "NcDataOrd")
                    'Try to read Layout from Xml-File
                    .DisplayLayout.LoadFromXml(strFileNameT)
                    Dim intRowHeightFilter As Integer = CInt(StU.Item(Me.Name & ".UltraGrid1.RowHeight", 0))
                    If intRowHeightFilter > 0 Then .DisplayLayout.Rows.FilterRow.Height = intRowHeightFilter
                    ' These overrides come after LoadFromXml, so a saved layout cannot turn
                    ' adding, deleting or editing back on. The grid is read-only when this method
                    ' ends.
                    .UpdateMode = UpdateMode.OnUpdate
                    .RowUpdateCancelAction = RowUpdateCancelAction.RetainDataAndActivation
                    .DisplayLayout.Override.AllowAddNew = AllowAddNew.No
                    .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
                    'besseres Filterdialog
                    .DisplayLayout.Override.FilterEvaluationTrigger = FilterEvaluationTrigger.OnCellValueChange
                    ' The Contains default operator and filtering on every cell value change are
                    ' set on both the saved-layout path and the default path.
                    .DisplayLayout.Override.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Contains
                    DefaultRowAppearanceGeneral(UltraGrid1, StA)
                    UseFixedHeaders(UltraGrid1)
                End With
                Return True
            Else
                Call UltraGridInit2()
                Return False
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds the grid from scratch and then binds it to NcDataOrd. It uses a single band,
    ''' read-only rows, a filter row, multi-column sorting on header click and fixed headers. It
    ''' runs when no saved grid XML exists and after a confirmed layout reset.
    ''' </summary>
    Private Sub UltraGridInit2()
        Try
            With UltraGrid1
            .Dock = DockStyle.Fill
            .Text = ""
            .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
            .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical

            .DisplayLayout.Override.AllowAddNew = AllowAddNew.No
            .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
            .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
            .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Copy Or Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Paste Or Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.Undo

            .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
            .DisplayLayout.Override.RowSelectorHeaderStyle = RowSelectorHeaderStyle.SeparateElement

            .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.SingleAutoDrag

            'Header commands
            .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinBand
            .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Free
            .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed

            .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Free
            .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.AllowAll
            .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Free

            'Default FilterRow
            .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
            .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard
            'For FilterRowAppearanceGeneral Start
            .DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True
            .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
            .DisplayLayout.Override.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.Combo
            .DisplayLayout.Override.RowFilterAction = Infragistics.Win.UltraWinGrid.RowFilterAction.Default
            .DisplayLayout.Override.FilterClearButtonLocation = Infragistics.Win.UltraWinGrid.FilterClearButtonLocation.Row
            .DisplayLayout.Override.FilterOperatorLocation = Infragistics.Win.UltraWinGrid.FilterOperatorLocation.WithOperand
            'For FilterRowAppearanceGeneral End

            'besseres Filterdialog
            .DisplayLayout.Override.FilterEvaluationTrigger = FilterEvaluationTrigger.OnCellValueChange
            .DisplayLayout.Override.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Contains

            'New Grid Layout
            .DisplayLayout.LoadStyle = Infragistics.Win.UltraWinGrid.LoadStyle.LoadOnDemand
            DefaultRowAppearance(UltraGrid1, StA)

            .DisplayLayout.UseFixedHeaders = False 'Define .DisplayLayout.UseFixedHeaders much earlier
            .DisplayLayout.UseScrollWindow = Infragistics.Win.UltraWinGrid.UseScrollWindow.None 'Define .DisplayLayout.UseScrollWindow much earlier
            .DisplayLayout.MaxColScrollRegions = 1
            .DisplayLayout.MaxRowScrollRegions = 1

            .UpdateMode = UpdateMode.OnUpdate
            .RowUpdateCancelAction = RowUpdateCancelAction.RetainDataAndActivation
            .DisplayLayout.UseFixedHeaders = True

            .SetDataBinding(_objDs, "NcDataOrd")
            UseFixedHeaders(UltraGrid1)
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "DataLoad"
    ''' <summary>
    ''' Runs one load under a wait cursor: DataLoad_Before suspends the grid, DataLoad_Task runs the
    ''' query and DataLoad_After resumes the grid. An error in the task is reported and
    ''' DataLoad_After still runs, so the grid is not left in BeginUpdate. The Finally re-enables
    ''' grid events even if DataLoad_After itself fails.
    ''' </summary>
    Public Sub DataLoad()
        Try
            Using Waitcursor As New WaitCursor
                DataLoad_Before()
                Try
                    ' If this throws, the Catch below clears _objTask, because DataLoad_Task
                    ' clears it only after Run returns. A stale value would make the next
                    ' DataLoad_Before show its warning.
                    DataLoad_Task()

                Catch ex As Exception
                    'Catch Block: Code which is executed, if an error occurs during the execution of 'Try' Block
                    _objTask = Nothing
                    MsgBox(ex.ToString, MsgBoxStyle.Critical)

                End Try
                DataLoad_After()
            End Using

        Catch ex As Exception
            ' Reached only when DataLoad_Before or DataLoad_After throws. The flag is reset so
            ' DataRefresh can start TimerUpdate again.
            InAction = False
            MsgBox(ex.ToString, MsgBoxStyle.Critical)

        Finally
            UltraGrid1.EventManager.AllEventsEnabled = True

        End Try
    End Sub

    ''' <summary>
    ''' A leftover _objTask means an earlier load did not finish. The message is shown, but the load
    ''' still goes ahead.
    ''' </summary>
    Public Sub DataLoad_Before()
        If _objTask IsNot Nothing Then
            MsgBox("DataLoad", MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, "TASK")
        End If
        'Suspend All Update and Draw for the Ultragrid
        _InAction = True
        ' Turning events off, BeginUpdate and SuspendRowSynchronization keep the grid from
        ' redrawing and from raising AfterRowActivate while _objDs is cleared and refilled.
        ' DataLoad_After undoes the three steps in reverse order.
        UltraGrid1.EventManager.AllEventsEnabled = False
        UltraGrid1.BeginUpdate()
        UltraGrid1.SuspendRowSynchronization()
    End Sub

    ''' <summary>
    ''' Registers DataLoadAction as a task on a new MyTask and runs it with the TaskTimeoutDataLoad
    ''' limit. _objTask is passed into the lambda so DataLoadAction can report progress on that
    ''' task's entry.
    ''' </summary>
    Public Sub DataLoad_Task()
        'We create and start now a DataLoad-task
        _objTask = New SolmeFen.MyTask(Me, SolmeFen.MyTask.enumMyTask.mtForm, Rm.GetString("msg_DataLoad", "Daten laden"))
        _objTask.TaskAdd(New Task(Sub() DataLoadAction(_objTask)))
        _objTask.Run(Me, TaskTimeoutDataLoad)
        _objTask = Nothing
    End Sub

    ''' <summary>
    ''' Reverse of DataLoad_Before. The flag is cleared before FirstVisibleRowActivate, so an
    ''' AfterRowActivate raised from here finds the load finished and restarts TimerUpdate.
    ''' </summary>
    Public Sub DataLoad_After()
        'Activate All Update and Draw for the Ultragrid
        UltraGrid1.ResumeRowSynchronization()
        UltraGrid1.EndUpdate()
        UltraGrid1.EventManager.AllEventsEnabled = True
        _InAction = False
        FirstVisibleRowActivate(UltraGrid1)
    End Sub

    '<<<<<<<<<<<<<<<<<<<<<<<<<<DataLoad>>>>>>>>>>>>>>>>>>>>>>>>>>>>
    Public Function DataLoadAction(objMyTask As SolmeFen.MyTask) As Boolean
        'Get the associated Task Information with the ID of the current task
        Dim id As Integer = CInt(Task.CurrentId)
        ' Task.CurrentId is the id of the task running this code and keys its progress entry in
        ' objMyTask. When called without a MyTask, no progress is reported.
        If objMyTask IsNot Nothing Then
            'Set Values
            With objMyTask(id)
                .ProgressState = SolmeFen.LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText
                .ProgressText = "DataLoadAction_" & Me.Name
                .ProgressValue = 0
            End With
        End If

        ' Clearing first makes a refresh replace the previous rows instead of adding to them.
        _objDs.Clear()

        'Parent = Werkzeuganzeige
        Dim frmNstCfg As frmNstCfg = CType(Owner, frmNstCfg)

        'Dc
        Dim dbPf As DbProviderFactory = frmNstCfg.dbDc.Pf
        ' The connection comes from the owner form's provider factory and connection string.
        ' GetSqlOrderBy later adapts its null ordering to the provider type.
        Dim dbConn As DbConnection = dbPf.CreateConnection
        dbConn.ConnectionString = frmNstCfg.dbDc.CnnStr
        If dbConn.State = ConnectionState.Closed Then dbConn.Open()
        ' The Finally closes the connection when any query or the fill throws.
        Try

            Dim dbCmd1 As DbCommand = Nothing
            Dim sqlCmd1 As String = ""
            Dim dbCmd2 As DbCommand = Nothing
            Dim sqlCmd2 As String = ""

            ' MACHINE rows are merged from the shared clsGlobal dataset into this dialog's dataset
            ' and then marked unchanged.
            _objDs.Tables("MACHINE").Merge(clsGlobal.DsNcDataMachine.Tables("MACHINE"))
            _objDs.Tables("MACHINE").AcceptChanges()

            'Basis Datatable is "NcData"
            Dim strDataColsBand0 As String = GetSqlCols()
            ' Fixed derived-table columns for the COUNT query, so it always exposes XOFilename,
            ' XODataArchive and XONestStatus for its join and WHERE.
            Dim strDataColsBand1 As String = "do2.Filename as XOFilename, do2.DataArchive as XoDataArchive, do2.NestStatus as XONestStatus"
            ' The data query's derived table do exposes only what GetSqlCols2 returns. Its join on
            ' do.XOFilename and its WHERE on do.XONestStatus therefore need those columns in band
            ' 0.
            Dim strDataColsBand1b As String = GetSqlCols2()
            'Cols from fitting Datatable above
            Dim strDataColsBand2 As String = clsGlobal.DsNcData.GetStrDataColumns("NESTORD", "o")
            'cdp - Alias for other Datatable 

            'Nof.Entweder oder, nie alle ausgewählt
            If _NstSelFlagCfgPrt = 0 And _NstSelFlagCfgOrd = 0 Then
                ' In every branch both queries share the same FROM and WHERE. NestOrd o is joined
                ' to do by OrdFilename and to dp by OrdPrtFilename. Rows must have XONestStatus 0
                ' and OrdPrtCount above OrdPrtPrgCount. A row is dropped when NestCfgOrd holds the
                ' same order, part and assembly for a different workstation or user. Example: a
                ' row stored for WS1/USERA is hidden from WS2/USERA but still listed for
                ' WS1/USERA.
                sqlCmd1 = "SELECT COUNT(*) FROM (" &
                    "NestOrd AS o " & _
                    "INNER JOIN " & _
                    "(SELECT " & strDataColsBand1 & " FROM NcData AS do2) AS do ON o.OrdFilename = do.XOFilename" & _
                    ") INNER JOIN " & _
                    "NcData AS dp ON o.OrdPrtFilename = dp.Filename " & _
                    "WHERE do.XONestStatus=0 " & _
                    "AND o.OrdPrtCount>o.OrdPrtPrgCount " & _
                    "AND NOT(Exists (select CfgOrdFilename, CfgOrdPrtFilename, CfgOrdAsmFilename From NestCfgOrd WHERE CfgOrdFilename = o.OrdFilename AND CfgOrdPrtFilename = o.OrdPrtFilename AND CfgOrdAsmFilename = o.OrdAsmFilename AND Not(CfgOrdWsId = @CfgOrdWsId and CfgOrdUserId = @CfgOrdUserId)))"

                ' OrdPrtDiff is OrdPrtPrgCount minus OrdPrtCount, and the WHERE keeps only rows
                ' where OrdPrtCount is larger, so the value here is negative. With 10 ordered and
                ' 4 programmed it is -6.
                sqlCmd2 = "SELECT (o.OrdPrtPrgCount - o.OrdPrtCount) as OrdPrtDiff, " & strDataColsBand2 & ", " & strDataColsBand0 & " FROM (" & _
                    "NestOrd AS o INNER JOIN (SELECT " & strDataColsBand1b & " FROM NcData AS do2) AS do ON o.OrdFilename = do.XOFilename" & _
                    ") INNER JOIN " & _
                    "NcData AS dp ON o.OrdPrtFilename = dp.Filename " & _
                    "WHERE do.XONestStatus=0 " & _
                    "AND o.OrdPrtCount>o.OrdPrtPrgCount " & _
                    "AND NOT(Exists (select CfgOrdFilename, CfgOrdPrtFilename, CfgOrdAsmFilename From NestCfgOrd WHERE CfgOrdFilename = o.OrdFilename AND CfgOrdPrtFilename = o.OrdPrtFilename AND CfgOrdAsmFilename = o.OrdAsmFilename AND Not(CfgOrdWsId = @CfgOrdWsId and CfgOrdUserId = @CfgOrdUserId)))"

            ElseIf _NstSelFlagCfgPrt <> 0 And _NstSelFlagCfgOrd = 0 Then
                ' Part-side flag only: dp.DataArchive must also be nonzero.
                sqlCmd1 = "SELECT COUNT(*) FROM (" & _
                    "NestOrd AS o INNER JOIN (SELECT " & strDataColsBand1 & " FROM NcData AS do2) AS do ON o.OrdFilename = do.XOFilename" & _
                    ") INNER JOIN " & _
                    "NcData AS dp ON o.OrdPrtFilename = dp.Filename " & _
                    "WHERE do.XONestStatus=0 " & _
                    "AND o.OrdPrtCount>o.OrdPrtPrgCount " & _
                    "AND dp.DataArchive <> 0 " & _
                    "AND NOT(Exists (select CfgOrdFilename, CfgOrdPrtFilename, CfgOrdAsmFilename From NestCfgOrd WHERE CfgOrdFilename = o.OrdFilename AND CfgOrdPrtFilename = o.OrdPrtFilename AND CfgOrdAsmFilename = o.OrdAsmFilename AND Not(CfgOrdWsId = @CfgOrdWsId and CfgOrdUserId = @CfgOrdUserId)))"

                sqlCmd2 = "SELECT (o.OrdPrtPrgCount - o.OrdPrtCount) as OrdPrtDiff, " & strDataColsBand2 & ", " & strDataColsBand0 & " FROM (" & _
                    "NestOrd AS o INNER JOIN (SELECT " & strDataColsBand1b & " FROM NcData AS do2) AS do ON o.OrdFilename = do.XOFilename" & _
                    ") INNER JOIN " & _
                    "NcData AS dp ON o.OrdPrtFilename = dp.Filename " & _
                    "WHERE do.XONestStatus=0 " & _
                    "AND o.OrdPrtCount>o.OrdPrtPrgCount " & _
                    "AND dp.DataArchive <> 0 " & _
                    "AND NOT(Exists (select CfgOrdFilename, CfgOrdPrtFilename, CfgOrdAsmFilename From NestCfgOrd WHERE CfgOrdFilename = o.OrdFilename AND CfgOrdPrtFilename = o.OrdPrtFilename AND CfgOrdAsmFilename = o.OrdAsmFilename AND Not(CfgOrdWsId = @CfgOrdWsId and CfgOrdUserId = @CfgOrdUserId)))"

            ElseIf _NstSelFlagCfgPrt = 0 And _NstSelFlagCfgOrd <> 0 Then
                ' Order-side flag only: do.XODataArchive must also be nonzero.
                sqlCmd1 = "SELECT COUNT(*) FROM (" & _
                    "NestOrd AS o INNER JOIN (SELECT " & strDataColsBand1 & " FROM NcData AS do2) AS do ON o.OrdFilename = do.XOFilename" & _
                    ") INNER JOIN " & _
                    "NcData AS dp ON o.OrdPrtFilename = dp.Filename " & _
                    "WHERE do.XONestStatus=0 " & _
                    "AND o.OrdPrtCount>o.OrdPrtPrgCount " & _
                    "AND do.XODataArchive <> 0 " & _
                    "AND NOT(Exists (select CfgOrdFilename, CfgOrdPrtFilename, CfgOrdAsmFilename From NestCfgOrd WHERE CfgOrdFilename = o.OrdFilename AND CfgOrdPrtFilename = o.OrdPrtFilename AND CfgOrdAsmFilename = o.OrdAsmFilename AND Not(CfgOrdWsId = @CfgOrdWsId and CfgOrdUserId = @CfgOrdUserId)))"

                sqlCmd2 = "SELECT (o.OrdPrtPrgCount - o.OrdPrtCount) as OrdPrtDiff, " & strDataColsBand2 & ", " & strDataColsBand0 & " FROM (" & _
                    "NestOrd AS o INNER JOIN (SELECT " & strDataColsBand1b & " FROM NcData AS do2) AS do ON o.OrdFilename = do.XOFilename" & _
                    ") INNER JOIN " & _
                    "NcData AS dp ON o.OrdPrtFilename = dp.Filename " & _
                    "WHERE do.XONestStatus=0 " & _
                    "AND o.OrdPrtCount>o.OrdPrtPrgCount " & _
                    "AND do.XODataArchive <> 0 " & _
                    "AND NOT(Exists (select CfgOrdFilename, CfgOrdPrtFilename, CfgOrdAsmFilename From NestCfgOrd WHERE CfgOrdFilename = o.OrdFilename AND CfgOrdPrtFilename = o.OrdPrtFilename AND CfgOrdAsmFilename = o.OrdAsmFilename AND Not(CfgOrdWsId = @CfgOrdWsId and CfgOrdUserId = @CfgOrdUserId)))"

            Else
                ' Both flags nonzero: both archive conditions must hold.
                sqlCmd1 = "SELECT COUNT(*) FROM (" & _
                    "NestOrd AS o INNER JOIN (SELECT " & strDataColsBand1 & " FROM NcData AS do2) AS do ON o.OrdFilename = do.XOFilename" & _
                    ") INNER JOIN " & _
                    "NcData AS dp ON o.OrdPrtFilename = dp.Filename " & _
                    "WHERE do.XONestStatus=0 " & _
                    "AND o.OrdPrtCount>o.OrdPrtPrgCount " & _
                    "AND dp.DataArchive <> 0 " & _
                    "AND do.XODataArchive <> 0 " & _
                    "AND NOT(Exists (select CfgOrdFilename, CfgOrdPrtFilename, CfgOrdAsmFilename From NestCfgOrd WHERE CfgOrdFilename = o.OrdFilename AND CfgOrdPrtFilename = o.OrdPrtFilename AND CfgOrdAsmFilename = o.OrdAsmFilename AND Not(CfgOrdWsId = @CfgOrdWsId and CfgOrdUserId = @CfgOrdUserId)))"

                sqlCmd2 = "SELECT (o.OrdPrtPrgCount - o.OrdPrtCount) as OrdPrtDiff, " & strDataColsBand2 & ", " & strDataColsBand0 & " FROM (" & _
                    "NestOrd AS o INNER JOIN (SELECT " & strDataColsBand1b & " FROM NcData AS do2) AS do ON o.OrdFilename = do.XOFilename" & _
                    ") INNER JOIN " & _
                    "NcData AS dp ON o.OrdPrtFilename = dp.Filename " & _
                    "WHERE do.XONestStatus=0 " & _
                    "AND o.OrdPrtCount>o.OrdPrtPrgCount " & _
                    "AND dp.DataArchive <> 0 " & _
                    "AND do.XODataArchive <> 0 " & _
                    "AND NOT(Exists (select CfgOrdFilename, CfgOrdPrtFilename, CfgOrdAsmFilename From NestCfgOrd WHERE CfgOrdFilename = o.OrdFilename AND CfgOrdPrtFilename = o.OrdPrtFilename AND CfgOrdAsmFilename = o.OrdAsmFilename AND Not(CfgOrdWsId = @CfgOrdWsId and CfgOrdUserId = @CfgOrdUserId)))"
            End If


            'db SELECT COUNT(*) FROM Task
            dbCmd1 = dbPf.CreateCommand
            ' Both commands bind @CfgOrdWsId and @CfgOrdUserId as 50-character strings taken from
            ' the upper-cased fields.
            With dbCmd1
                .CommandText = sqlCmd1
                .Parameters.Add(clsDbPf.CreateParameter(dbCmd1, "@CfgOrdWsId", DbType.String, 50, _WsId))
                .Parameters.Add(clsDbPf.CreateParameter(dbCmd1, "@CfgOrdUserId", DbType.String, 50, _UserId))
                .Connection = dbConn
                clsDbPf.CommandFix(dbCmd1)
            End With
            ' Val turns the scalar into a number. The result sets _intRecords, which drives the
            ' status bar warning when fewer rows are shown than counted.
            _intRecords = CInt(Val(dbCmd1.ExecuteScalar))

            'db SELECT * FROM NestOrd
            dbCmd2 = dbPf.CreateCommand
            ' ORDER BY is appended only when the SqlOrderBy setting is true and the grid has
            ' sorted columns. The provider type comes from the command's type name so
            ' GetSqlOrderBy can pick the null ordering.
            If CBool(StA.Item("SqlOrderBy")) = True Then
                Dim cmdText As String = GetSqlOrderBy(clsDbPf.GetPfType(dbCmd2.GetType.ToString))
                If cmdText.Length > 0 Then sqlCmd2 &= " ORDER BY " & cmdText
            End If
            With dbCmd2
                .CommandText = sqlCmd2
                .Connection = dbConn
                .Parameters.Add(clsDbPf.CreateParameter(dbCmd2, "@CfgOrdWsId", DbType.String, 50, _WsId))
                .Parameters.Add(clsDbPf.CreateParameter(dbCmd2, "@CfgOrdUserId", DbType.String, 50, _UserId))
                clsDbPf.CommandFix(dbCmd2)
            End With

            ' The fill runs through MyTask.DataAdapterFill with the task. Its Boolean result
            ' becomes this function's return value.
            Dim dbDa As DbDataAdapter = dbPf.CreateDataAdapter
            dbDa.SelectCommand = dbCmd2
            Dim blnReturn As Boolean = SolmeFen.MyTask.DataAdapterFill(objMyTask, dbDa, _objDs.Tables("NcDataOrd"))
            If dbConn.State = ConnectionState.Open Then dbConn.Close()

            ' AcceptChanges leaves the filled rows marked as unchanged.
            _objDs.AcceptChanges()

            ' Captions are set after the fill, on the columns of the bound band.
            Call UltraGridColInit()

            Return blnReturn
        Finally
            If dbConn.State = ConnectionState.Open Then dbConn.Close()
        End Try
    End Function

    ''' <summary>
    ''' For each LayCol row and each visible band, sets the DataTable caption of the matching grid
    ''' column and of its XO-prefixed twin. Example: a LayCol row with Key Filename and Caption C
    ''' sets Filename to C, and XOFilename to strErrord, a dot and C. A band key that is not a table
    ''' name is looked up as a relation, and its child table is used.
    ''' </summary>
    Private Sub UltraGridColInit()
        Try
            Dim strErrord As String = Rm.GetString("enumCamDataType_Ord", "Auftrag")
            With UltraGrid1
                ' The outer loop runs over LayCol rows, so a column is visited once for each band
                ' in which it appears.
                For Each drRow As DataRow In DsLayCols.Tables("LayCol").Rows
                    For Each band As UltraGridBand In .DisplayLayout.Bands
                        If band.Hidden = False Then
                            Dim dt As DataTable = Nothing
                            If _objDs.Tables.Contains(band.Key) = True Then
                                dt = _objDs.Tables(band.Key)
                            Else
                                dt = _objDs.Relations(band.Key).ChildTable
                            End If

                            If band.Columns.Exists(CStr(drRow("Key"))) = True Then
                                Dim col As UltraGridColumn = band.Columns.Item(drRow("Key"))
                                dt.Columns(col.Key).Caption = CStr(drRow("Caption"))
                                SetColMaskInput(drRow, col)
                            End If

                            If band.Columns.Exists(CStr("XO" & drRow("Key"))) = True Then
                                Dim col As UltraGridColumn = band.Columns("XO" & drRow("Key"))
                                dt.Columns(col.Key).Caption = CStr(strErrord & "." & drRow("Caption"))
                                SetColMaskInput(drRow, col)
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
    ''' Turns the sorted columns of band 0 into an ORDER BY list that uses the same aliases as the
    ''' SELECT. For OleDb and Sqlite, ascending gets NULLS FIRST and descending gets NULLS LAST;
    ''' other providers get plain ASC or DESC. Example for Sqlite: OrdPrtDiff descending then
    ''' Machine ascending gives (o.OrdPrtPrgCount - o.OrdPrtCount) DESC NULLS LAST, dp.Machine ASC
    ''' NULLS FIRST. With no sorted columns it returns an empty string.
    ''' </summary>
    Private Function GetSqlOrderBy(ByVal intPfType As BrariTro.EnumPfType) As String
        Dim lstOrderBy As New List(Of String)

        Dim strColName As String
        For Each col As UltraGridColumn In UltraGrid1.DisplayLayout.Bands(0).SortedColumns
            strColName = col.Key
            ' OrdPrtDiff is a computed alias, so its expression is written out. Keys starting with
            ' ord stay unqualified, except ordernumber, which falls through to dp.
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
                ' Keys starting with xo belong to the derived table do. Any key not matched above
                ' is taken from dp.
                strColName = "do." & col.Key
            Else
                strColName = "dp." & col.Key
            End If

            ' A sorted column whose indicator is neither Ascending nor Descending adds nothing.
            If col.SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Ascending Then
                If (intPfType = BrariTro.EnumPfType.OleDb Or intPfType = BrariTro.EnumPfType.Sqlite) Then
                    lstOrderBy.Add(String.Format("{0} {1}", strColName, "ASC NULLS FIRST"))
                Else
                    lstOrderBy.Add(String.Format("{0} {1}", strColName, "ASC"))
                End If
            ElseIf col.SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.Descending Then
                If (intPfType = BrariTro.EnumPfType.OleDb Or intPfType = BrariTro.EnumPfType.Sqlite) Then
                    lstOrderBy.Add(String.Format("{0} {1}", strColName, "DESC NULLS LAST"))
                Else
                    lstOrderBy.Add(String.Format("{0} {1}", strColName, "DESC"))
                End If
            End If
        Next

        If lstOrderBy.Count = 0 Then
            Return ""
        Else
            Return Join(lstOrderBy.ToArray, ", ")
        End If
    End Function

    ''' <summary>
    ''' Builds the dp and do column list for the data query from band 0. Keys starting with ord,
    ''' other than ordernumber, are skipped because the NESTORD list supplies them under o.
    ''' Filename, machine, datatype, nestrotation, nestmode, materialthickness, xodataarchive and
    ''' xodate01 are taken even when hidden. Other columns are taken only when visible, under do if
    ''' they start with xo and under dp otherwise. Example: visible Filename and XOFilename plus a
    ''' hidden Comment give dp.Filename, do.XOFilename. An empty list returns *.
    ''' </summary>
    Private Function GetSqlCols() As String
        'Namen des DataTables oder Aliasnamen vorsetzen
        Dim lstString As New List(Of String)
        For Each col As UltraGridColumn In UltraGrid1.DisplayLayout.Bands(0).Columns
            If col.Key.ToLower.StartsWith("ord") And col.Key.ToLower <> "ordernumber" Then
                'Nothing
            ElseIf col.Key.ToLower = "filename" Then
                lstString.Add("dp." & col.Key)
            ElseIf col.Key.ToLower = "machine" Then
                lstString.Add("dp." & col.Key)
            ElseIf col.Key.ToLower = "datatype" Then
                lstString.Add("dp." & col.Key)
            ElseIf col.Key.ToLower = "nestrotation" Then
                lstString.Add("dp." & col.Key)
            ElseIf col.Key.ToLower = "nestmode" Then
                lstString.Add("dp." & col.Key)
            ElseIf col.Key.ToLower = "materialthickness" Then
                lstString.Add("dp." & col.Key)
            ElseIf col.Key.ToLower = "xodataarchive" Then
                lstString.Add("do." & col.Key)
            ElseIf col.Key.ToLower = "xodate01" Then
                lstString.Add("do." & col.Key)
            ElseIf col.Hidden = False Then
                If col.Key.ToLower.StartsWith("xo") = False Then
                    lstString.Add("dp." & col.Key)
                Else
                    lstString.Add("do." & col.Key)
                End If
            End If
        Next

        If lstString.Count = 0 Then
            Return "*"
        Else
            Return Join(lstString.ToArray, ", ")
        End If
    End Function

    ''' <summary>
    ''' Builds the select list of derived table do2 from the xo columns by stripping the two-letter
    ''' prefix and aliasing back, so XODataArchive becomes do2.DataArchive as XODataArchive.
    ''' XOFilename, XODataArchive, XONestStatus and XODate01 are included even when hidden, and
    ''' other xo columns only when visible. Non-xo columns are ignored. With no match it returns *.
    ''' </summary>
    Private Function GetSqlCols2() As String
        'Namen des DataTables oder Aliasnamen vorsetzen
        Dim lstString As New List(Of String)
        For Each col As UltraGridColumn In UltraGrid1.DisplayLayout.Bands(0).Columns
            If col.Key.ToLower.StartsWith("xo") Then
                If col.Key.ToLower = "xofilename" Then
                    lstString.Add("do2." & col.Key.Substring(2) & " as " & col.Key)
                ElseIf col.Key.ToLower = "xodataarchive" Then
                    lstString.Add("do2." & col.Key.Substring(2) & " as " & col.Key)
                ElseIf col.Key.ToLower = "xoneststatus" Then
                    lstString.Add("do2." & col.Key.Substring(2) & " as " & col.Key)
                ElseIf col.Key.ToLower = "xodate01" Then
                    lstString.Add("do2." & col.Key.Substring(2) & " as " & col.Key)
                ElseIf col.Hidden = False Then
                    lstString.Add("do2." & col.Key.Substring(2) & " as " & col.Key)
                End If
            End If
        Next

        If lstString.Count = 0 Then
            Return "*"
        Else
            Return Join(lstString.ToArray, ", ")
        End If
    End Function

    Public Sub Clear()
    End Sub

    Public Sub SaveLayout()
        Try
            'Toolbars save
            If bolLayoutRemove = False Then
                If LayoutSave = True Then
                    Dim strFileNameT As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraDockManager1"))
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing when CharacterCasingCount is 0. Otherwise it looks up the column's LayCol row
    ''' and applies that row's CharacterCasing to the edited cell. Errors here are ignored without a
    ''' message.
    ''' </summary>
    Private Sub UltraGrid1_AfterCellUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellUpdate
        Try
            If CharacterCasingCount = 0 Then Exit Sub

            Dim strLayColKey As String = clsNst.GetLayColName(e.Cell.Column.Key)
            Dim drLayCol As DataRow = DsLayCols.Tables("LayCol").Rows.Find(strLayColKey)
            If IsNothing(drLayCol) = False Then
                Dim chaCasing As CharacterCasing = CType(drLayCol("CharacterCasing"), CharacterCasing)
                CellValueCharacterCasing(e.Cell, chaCasing)
            End If
        Catch ex As Exception
            'Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Recolors the active row on selection change, the same call AfterRowActivate makes.
    ''' </summary>
    Private Sub UltraGrid1_AfterSelectChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles UltraGrid1.AfterSelectChange
        Try
            ChangeActiveRowAppearance(CType(sender, UltraGrid), StA)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UltraGrid1.KeyUp
        Try
            If e.Control = True And e.KeyCode = Windows.Forms.Keys.A Then
                SelectAll(UltraGrid1)
            ElseIf e.KeyCode = Keys.F3 Then
                FilterRowF3(UltraGrid1)
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Picks a context menu from the UI element the mouse last entered, and only for the right
    ''' button. The top-left corner opens MenuPopupProperty, a row selector opens MenuPopupRows, and
    ''' a column header's text opens MenuPopupColumn.
    ''' </summary>
    Private Sub UltraGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseUp
        Try
            Dim Grid As UltraGrid = CType(sender, UltraGrid)
            Dim uiPoint As Infragistics.Win.UIElement = Grid.DisplayLayout.UIElement.LastElementEntered
            If uiPoint Is Nothing Then Exit Sub
            Dim uigcolheader As Infragistics.Win.UltraWinGrid.ColumnHeader = CType(uiPoint.GetContext(GetType(Infragistics.Win.UltraWinGrid.ColumnHeader)), Infragistics.Win.UltraWinGrid.ColumnHeader)
            Dim uigcell As UltraGridCell = CType(uiPoint.GetContext(GetType(UltraGridCell)), UltraGridCell)
            ' A click outside any cell ends cell editing first. If a data cell is still in edit
            ' mode after that, no menu is shown.
            If uigcell Is Nothing Then
                Grid.PerformAction(UltraGridAction.ExitEditMode)
            End If
            If IsNothing(Grid.ActiveCell) = False Then
                If Grid.ActiveCell.IsDataCell = True AndAlso Grid.ActiveCell.IsInEditMode = True Then Exit Sub
            End If

            If TypeOf uiPoint Is RowSelectorHeaderUIElement Or TypeOf uiPoint Is RowColRegionIntersectionUIElement Then
                'Case click on topleft corner or field between topleft corner and textcell
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    'Right click
                    UltraToolbarsManager1.ShowPopup("MenuPopupProperty")
                End If

            ElseIf TypeOf uiPoint Is RowSelectorUIElement Then
                ' Uses the grid's active row and opens the menu only when that row is in band 0,
                ' the NcDataOrd rows.
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    'Right click
                    Dim uigRow As Infragistics.Win.UltraWinGrid.UltraGridRow = Grid.ActiveRow
                    If IsNothing(uigRow) Then Exit Sub
                    If uigRow.Band.Index = 0 Then
                        UltraToolbarsManager1.ShowPopup("MenuPopupRows")
                    End If

                ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
                    'Case click on rowselector - Nothing to do

                End If

            ElseIf TypeOf uiPoint Is Infragistics.Win.TextUIElement And IsNothing(uigcolheader) = False Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    UltraToolbarsManager1.ShowPopup("MenuPopupColumn")
                End If

            Else

            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "UltraToolbar"

    ''' <summary>
    ''' Dispatches on the tool key. Any key without its own branch is shown in a message box.
    ''' </summary>
    Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            If e.Tool.Key = "" Then
                'nothing
            ElseIf e.Tool.Key = "ToolCustomize" Then
                UltraToolbarsManager1.Customize()

            ElseIf e.Tool.Key = "ToolEdit" Then

            ElseIf e.Tool.Key = "ToolSave" Then

            ElseIf e.Tool.Key = "ToolSortOff" Then
                'remove all assigned .SortedColumns
                UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Clear()

            ElseIf e.Tool.Key = "ToolPropertyColumns" Then
                ShowPropertyColumns(UltraGrid1, enumGridLayoutMode.Table, 0)

            ElseIf e.Tool.Key = "ToolPropertyGrid" Then
                ShowPropertyGrid(UltraGrid1, enumGridLayoutMode.Table, False, -1, StU, LayoutSave)

            ElseIf e.Tool.Key = "ToolResetLayoutUg" Then
                Call ResetLayoutUg()

            ElseIf e.Tool.Key = "ToolSaveLayoutUg" Then
                Call SaveLayoutUg()

            ElseIf e.Tool.Key = "ToolNstOrdSel" Then
                ' Unlike the OK button, the toolbar runs NstCfgOrdAdd and leaves the dialog open,
                ' whatever it returns.
                If NstCfgOrdAdd() = True Then
                End If

            ElseIf e.Tool.Key = "ToolRowsRefresh" Then
                ' Reruns both queries, so rows stored meanwhile in NestCfgOrd by another
                ' workstation or user drop out of the list.
                DataLoad()

            Else
                MsgBox(e.Tool.Key, MsgBoxStyle.OkOnly)
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Other methods look these items up by name: StatusStripText uses Status, Select, Filter and
    ''' Sort, and NstCfgOrdAdd uses Progress, so renaming one breaks those lookups. Status springs
    ''' to fill the free width, and Space has a fixed width of 155.
    ''' </summary>
    Private Sub StatusStripInit()
        Try
            Dim stsPanel As ToolStripStatusLabel = Nothing
            stsPanel = New ToolStripStatusLabel
            stsPanel.Name = "Status"
            stsPanel.Spring = True
            stsPanel.TextAlign = ContentAlignment.MiddleLeft
            stsPanel.Text = ""
            StatusStrip1.Items.Add(stsPanel)

            Dim stsProgress As New ToolStripProgressBar
            stsProgress.Name = "Progress"
            stsProgress.Visible = False
            StatusStrip1.Items.Add(stsProgress)

            stsPanel = New ToolStripStatusLabel
            stsPanel.Name = "Select"
            stsPanel.TextAlign = ContentAlignment.MiddleLeft
            stsPanel.Text = ""
            stsPanel.BorderSides = ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(stsPanel)

            stsPanel = New ToolStripStatusLabel
            stsPanel.Name = "Filter"
            stsPanel.TextAlign = ContentAlignment.MiddleLeft
            stsPanel.Text = ""
            stsPanel.BorderSides = ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(stsPanel)

            stsPanel = New ToolStripStatusLabel
            stsPanel.Name = "Sort"
            stsPanel.TextAlign = ContentAlignment.MiddleLeft
            stsPanel.Text = ""
            stsPanel.BorderSides = ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(stsPanel)

            stsPanel = New ToolStripStatusLabel
            stsPanel.Name = "Space"
            stsPanel.TextAlign = ContentAlignment.MiddleLeft
            stsPanel.Text = ""
            stsPanel.BorderSides = ToolStripStatusLabelBorderSides.Left
            stsPanel.AutoSize = False
            stsPanel.Width = 155
            StatusStrip1.Items.Add(stsPanel)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' A visible count below the COUNT total is shown in red. Example: 800 shown of 1000 counted. A
    ''' grid filter also lowers the visible count, so it triggers the same warning. RowIndex is
    ''' VisibleIndex + 1 and stays 0 when no row is active.
    ''' </summary>
    Private Sub StatusStripText()
        Try
            Dim RowIndex As Integer = 0
            If IsNothing(UltraGrid1.ActiveRow) = False Then
                RowIndex = UltraGrid1.ActiveRow.VisibleIndex + 1
            End If
            Dim sts As StatusStrip = StatusStrip1
            If UltraGrid1.Rows.FilteredInRowCount < _intRecords Then
                sts.Items("Status").ForeColor = Color.Tomato
                sts.Items("Status").Text = Rm.GetString("Status_Status_FillCancel", "Datensatz: {0} von {1} abgerufenen von {2}!", RowIndex, UltraGrid1.Rows.FilteredInRowCount, _intRecords)
            Else
                sts.Items("Status").ForeColor = SystemColors.ControlText
                sts.Items("Status").Text = Rm.GetString("Status_Status", "Datensatz: {0} von {1}", RowIndex, UltraGrid1.Rows.FilteredInRowCount)
            End If
            sts.Items("Select").Text = Rm.GetString("Status_Select", "Markiert: {0}", UltraGrid1.Selected.Rows.Count)
            sts.Items("Filter").Text = Rm.GetString("Status_Filter", "Gefilter: {0}", (UltraGrid1.Rows.Count - UltraGrid1.Rows.FilteredInRowCount) <> 0)
            sts.Items("Sort").Text = Rm.GetString("Status_Sort", "Sortiert: {0}", UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Count)
            sts = Nothing
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Updates the status bar and restarts TimerUpdate, so quick row changes collapse into one tick
    ''' after the last change. During a load the timer stays stopped.
    ''' </summary>
    Private Sub DataRefresh()
        Try
            StatusStripText()
            With TimerUpdate
                .Stop()
                If _InAction = False Then .Start()
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#Region "Events"

    ''' <summary>
    ''' Runs on every activation except while DataLoad or NstCfgOrdAdd have grid events turned off.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.AfterRowActivate
        Try
            ChangeActiveRowAppearance(CType(sender, UltraGrid), StA)
            DataRefresh()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Update paints the dialog before the blocking load starts.
    ''' </summary>
    Private Sub dlgNstCfgOrdSelNew_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Try
            Me.Update()
            DataLoad()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Try
            DialogResult = Windows.Forms.DialogResult.Cancel
            Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Closes with OK only when NstCfgOrdAdd returns True, which includes the case where there is
    ''' nothing to add. After an error the dialog stays open.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            If NstCfgOrdAdd() = True Then
                DialogResult = Windows.Forms.DialogResult.OK
                Close()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Copies the selected grid rows into the owner's NestCfgOrd table and sets up its NestCfg row
    ''' from the first selected row. It returns True without changes when the grid shows no rows, or
    ''' when nothing is selected even after selecting the active row. It returns False after an
    ''' error, and the Finally restores grid events and the cursor in every case.
    ''' </summary>
    Private Function NstCfgOrdAdd() As Boolean
        'Check for completion
        Try
            ' FilteredInRowCount counts only rows that pass the grid filter, so a filter that
            ' hides every row also returns True here.
            If UltraGrid1.Rows.FilteredInRowCount = 0 Then Return True

            If UltraGrid1.Selected.Rows.Count = 0 Then SelectActiveRow(UltraGrid1)
            If UltraGrid1.Selected.Rows.Count = 0 Then Return True

            Me.UseWaitCursor = True
            'Open NestCfg
            Dim frmNstCfg As frmNstCfg = CType(Owner, frmNstCfg)

            Dim ProgressBar As ToolStripProgressBar = CType(StatusStrip1.Items("Progress"), ToolStripProgressBar)
            'Prepare to Disable UltraGrid - Goes AfterRowActivate Event -> SQL -> Double Data


            UltraGrid1.EventManager.AllEventsEnabled = False
            ProgressBar.Value = 0
            ProgressBar.Minimum = 0
            ' One step for each selected row plus one after the loop. With 3 selected rows Maximum
            ' is 4, and the final increment reaches it.
            ProgressBar.Maximum = UltraGrid1.Selected.Rows.Count + 1
            ProgressBar.Visible = True
            StatusStrip1.Refresh()

            UltraGrid1.DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
            'In this variable we put our sorted array of selected rows
            UltraGrid1.Selected.Rows.Sort()
            Dim SelectedRows(UltraGrid1.Selected.Rows.Count - 1) As Infragistics.Win.UltraWinGrid.UltraGridRow
            UltraGrid1.Selected.Rows.CopyTo(SelectedRows, 0)

            Dim i As Integer = 0
            Dim intCfgOrderCount As Integer = 0
            Dim strPrtMaterial As String = ""
            Dim dblPrtMaterialthickness As Double = 0.0
            Dim strActCfgMachine As String = ""

            'own
            For Each Row As Infragistics.Win.UltraWinGrid.UltraGridRow In SelectedRows
                If Row.Selected Then
                    Row.Activate()
                    ProgressBar.Value += 1
                    ' Only the first selected row that is still selected runs this block. It sets
                    ' the job values that all later rows are compared against.
                    If i = 0 Then
                        i += 1
                        ' _NstPrgName is a custom DateTime format, so two runs within its finest
                        ' field produce the same file name. With PyyMMddHH that field is the hour.
                        _NstFileName = CDate(Now).ToString(_NstPrgName)
                        _NstMachine = CStr(NZ(Row.Cells("Machine").Value, ""))
                        _NstMaterial = CStr(NZ(Row.Cells("OrdPrtMaterial").Value, ""))
                        _NstMaterialthickness = CDbl(NZ(Row.Cells("MaterialThickness").Value, 0))
                        Dim intCfgOrderCountDiff As Integer = CInt(Row.Cells("OrdPrtCount").Value - Row.Cells("OrdPrtPrgCount").Value)
                        ' Called once per run, before the first new NestCfgOrd row is added.
                        Call frmNstCfg.NstCfgOrdDel()

                        Dim _NstCutOffset As Double = 0.0
                        Dim _NstPartDistance As Double = 0.0

                        ' Writes into the owner's first NestCfg row, which must exist.
                        With frmNstCfg.ObjDs.Tables("NestCfg").Rows(0)
                            .Item("CfgFilename") = _NstFileName
                            ' The first row's machine is taken when _NstCfgPrtNewMachine is
                            ' nonzero or the configuration has no machine. Otherwise the
                            ' configuration's machine is kept and copied into _NstMachine, so the
                            ' machine test below compares against it.
                            If _NstCfgPrtNewMachine <> 0 Or IsDBNull(.Item("CfgMachine")) = True Then
                                .Item("CfgMachine") = _NstMachine
                            Else
                                _NstMachine = CStr(.Item("CfgMachine"))
                            End If

                            .Item("CfgMaterial") = _NstMaterial
                            .Item("CfgMaterialThickness") = _NstMaterialthickness
                            ' NstCutGet receives machine, material and thickness. Whatever
                            ' _NstCutOffset and _NstPartDistance hold afterwards is stored as
                            ' CfgOffset and CfgPartdistance.
                            Call frmNstCfg.NstCutGet(_NstMachine, _NstMaterial, _NstMaterialthickness, _NstCutOffset, _NstPartDistance)
                            .Item("CfgOffset") = _NstCutOffset
                            .Item("CfgPartdistance") = _NstPartDistance
                        End With
                    End If

                    strPrtMaterial = CStr(NZ(Row.Cells("OrdPrtMaterial").Value, ""))
                    dblPrtMaterialthickness = CDbl(NZ(Row.Cells("MaterialThickness").Value, 0))
                    ' A DBNull machine becomes "", as for _NstMachine above, so the two compare
                    ' as text alike.
                    strActCfgMachine = CStr(NZ(Row.Cells("Machine").Value, ""))
                    ' Open quantity: with OrdPrtCount 10 and OrdPrtPrgCount 4 the value is 6.
                    ' Below, 6 is stored as both CfgOrdPrtCount and CfgOrdPrtPrgCount.
                    intCfgOrderCount = CInt(NZ(Row.Cells("OrdPrtCount").Value, 0) - NZ(Row.Cells("OrdPrtPrgCount").Value, 0))

                    ' And binds tighter than Or, so this reads as (flag 0 and open > 0 and same
                    ' material and same thickness) Or (flag nonzero, as for the job machine above,
                    ' and the same three tests and same machine). Material is an exact string
                    ' compare and thickness an exact Double compare, so 2 and 2.0 match but
                    ' 2.00001 does not. The first row is tested here too, so it is added only if
                    ' it has an open quantity.
                    If _NstCfgPrtNewMachine = 0 And intCfgOrderCount > 0 And strPrtMaterial = _NstMaterial And dblPrtMaterialthickness = _NstMaterialthickness Or _NstCfgPrtNewMachine <> 0 And intCfgOrderCount > 0 And strPrtMaterial = _NstMaterial And dblPrtMaterialthickness = _NstMaterialthickness And strActCfgMachine = _NstMachine Then
                        With frmNstCfg.ObjDs.Tables("NestCfgOrd")
                            Dim CfgOrd As DataRow = frmNstCfg.ObjDs.Tables("NestCfgOrd").NewRow
                            With CfgOrd
                                .Item("CfgOrdWsId") = _WsId
                                .Item("CfgOrdUserId") = _UserId
                                .Item("CfgOrdFilename") = Row.Cells("OrdFilename").Value
                                .Item("CfgOrdPrtFilename") = Row.Cells("OrdPrtFilename").Value
                                .Item("CfgOrdAsmFilename") = Row.Cells("OrdAsmFilename").Value
                                .Item("CfgOrdDataType") = Row.Cells("OrdDataType").Value
                                .Item("CfgOrdPrtMaterial") = Row.Cells("OrdPrtMaterial").Value
                                .Item("CfgOrdPrtPriority") = Row.Cells("OrdPrtPriority").Value
                                .Item("CfgOrdPrtCount") = intCfgOrderCount
                                .Item("CfgOrdPrtPrgCount") = intCfgOrderCount
                                ' Every NestCfgOrd column whose name does not start with CfgOrd,
                                ' compared case-insensitively, is copied by name from the grid
                                ' row. A column missing from the band is reported by its name and
                                ' left unset, and the loop goes on.
                                For Each dc As DataColumn In .Table.Columns
                                    If Not dc.ColumnName.StartsWith("CfgOrd", StringComparison.CurrentCultureIgnoreCase) Then
                                        'Check if Column of the DataGridView exists
                                        If Row.Band.Columns.Exists(dc.ColumnName) = True Then
                                            .Item(dc.ColumnName) = Row.Cells(dc.ColumnName).Value
                                        Else
                                            MyMsgBox.Show(dc.ColumnName)
                                        End If
                                    End If
                                Next
                            End With
                            ' Rows are added one at a time, so an error partway leaves the earlier
                            ' rows in the owner's table and returns False.
                            .Rows.Add(CfgOrd)
                        End With
                    End If
                End If
            Next
            ProgressBar.Value += 1
            ProgressBar.Visible = False
            UltraGrid1.EventManager.AllEventsEnabled = True
            ' The owner is refreshed only after all rows are added.
            frmNstCfg.DataUpdate()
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

    ''' <summary>
    ''' Marks every row deleted, walking from the last index down. Deleting a row in Added state
    ''' removes it from the collection, which would shift later indices. Rows already Deleted are
    ''' skipped.
    ''' </summary>
    Private Sub TableRowsDelete(ByRef dt As DataTable)
        For i As Integer = (dt.Rows.Count - 1) To 0 Step -1
            Dim dr As DataRow = dt.Rows(i)
            If dr.RowState <> DataRowState.Deleted Then dr.Delete()
        Next
    End Sub

    ''' <summary>
    ''' Shows the default-layout dialog, and rebuilds the grid through UltraGridInit2 only when it
    ''' returns True.
    ''' </summary>
    Private Sub ResetLayoutUg()
        Try
            If ResetLayoutUg2(True) = True Then
                Call UltraGridInit2()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Passes the NcDataOrd table name as the only key. showDlg is False when called from Load and
    ''' True from ResetLayoutUg.
    ''' </summary>
    Private Function ResetLayoutUg2(ByVal showDlg As Boolean) As Boolean
        Dim lstKeyVirt As New List(Of String)({_objDs.Tables("NcDataOrd").TableName})
        Return DefaultLayoutLoad(_UgFilenameT, StU, LayoutSave, StL, UltraGrid1, _UgKeyT, lstKeyVirt, showDlg)
    End Function

    Private Sub SaveLayoutUg()
        Try
            Dim lstKeyVirt As New List(Of String)({_objDs.Tables("NcDataOrd").TableName})
            DefaultLayoutSave(_UgFilenameT, StU, LayoutSave, StL, UltraGrid1, _UgKeyT, lstKeyVirt)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the DataRow behind the active grid row. It returns Nothing when no row is active or
    ''' the active row is not a data row, such as the filter row.
    ''' </summary>
    Private Function GetActiveDataRow() As DataRow
        'Return NC-Data of the current Row this is a DataRow or Nothing
        With UltraGrid1
            If IsNothing(.ActiveRow) = False AndAlso .ActiveRow.IsDataRow = True Then
                Return CType(.ActiveRow.ListObject, DataRowView).Row
            End If
        End With
        Return Nothing
    End Function

    ''' <summary>
    ''' Stops itself first, so each restart from DataRefresh gives exactly one tick. The active row
    ''' then fills the owner's controls, or the controls are cleared when there is no data row.
    ''' </summary>
    Private Sub TimerUpdate_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerUpdate.Tick
        Try
            TimerUpdate.Stop()
            Dim dr As DataRow = GetActiveDataRow()
            Dim frmNstCfg As frmNstCfg = CType(Owner, frmNstCfg)
            If dr Is Nothing Then
                frmNstCfg.NstCtrlsClear(Rm.GetString("NstOrdSelPrt", "Teil"))
            Else
                frmNstCfg.NstCtrlsUpdate(Rm.GetString("NstOrdSelPrt", "Teil"), dr)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Adds the selection the same way the toolbar tool does and leaves the dialog open.
    ''' </summary>
    Private Sub UltraGrid1_DoubleClickRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickRowEventArgs) Handles UltraGrid1.DoubleClickRow
        Try
            NstCfgOrdAdd()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

End Class
