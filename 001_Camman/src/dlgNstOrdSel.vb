' Shows the part and assembly records of the NcData table in a grid, and adds the rows the user
' picks, with a quantity, to the NestOrd table of the file the owning frmData currently has open.
' Load configures the toolbars, the grid (from saved XML or from defaults) and the status strip,
' and reads two archive flags. Shown then runs DataLoad, which suspends the grid and fills _objDs
' through DataLoadAction inside a task. Row activation restarts TimerUpdate, whose tick sends the
' active row to the owner's preview controls. OK, double-click and the ToolNstOrdSel tool all call
' NstOrdAddPrt, which inserts or increments NestOrd rows, expands assemblies into their parts and
' reloads the owner's order control. The dialog must be owned by a frmData, because several
' methods cast Owner to that type.
Option Explicit On

Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinDock
Imports MelneNor
Imports JalleLia
Imports BrariTro
Imports MelneNorSerializable
Imports System.Data.Common

Public Class dlgNstOrdSel
    ''' <summary>
    ''' Event wrapper created last in UltraTbsMngInit, after the restore point, and held for the
    ''' lifetime of the form.
    ''' </summary>
    Private _UTbsMngEvent As UTbsMngEvent
    ''' <summary>
    ''' Set only while DataLoad_Task runs. DataLoad_Before warns if it is still set, and DataLoad
    ''' resets it to Nothing when the task throws.
    ''' </summary>
    Private _objTask As SolmeFen.MyTask = Nothing
    ''' <summary>
    ''' Result of the COUNT(*) query in DataLoadAction. StatusStripText compares the grid's
    ''' filtered-in row count against it.
    ''' </summary>
    Private _intRecords As Integer = 0
    ''' <summary>
    ''' Bound to the grid through its "NcData" table. It is created in Load, then cleared and
    ''' refilled by every DataLoadAction.
    ''' </summary>
    Private _objDs As JalleLia.DsNcData = Nothing
    Private _Filename As String   'Filename der Nutzen
    ''' <summary>
    ''' When nonzero, DataLoadAction adds "DataArchive &lt;&gt; 0" to the part branch of its WHERE
    ''' clause. Read from StA in Load.
    ''' </summary>
    Private _NstSelFlagOrdPrt As Integer = 0
    ''' <summary>
    ''' Same as the part flag, but it restricts the assembly branch of the WHERE clause.
    ''' </summary>
    Private _NstSelFlagOrdAsm As Integer = 0
    ''' <summary>
    ''' Quantity entered last. It starts at 1, is offered as the initial value in the next quantity
    ''' prompt, and is the multiplier for every NestOrd count that NstOrdAddPrt writes.
    ''' </summary>
    Private _intPrtCount As Integer = 1
    ''' <summary>
    ''' File key and layout key passed to both UGrid.DefaultLayoutLoad and DefaultLayoutSave, so
    ''' reset and save use the same stored layout.
    ''' </summary>
    Private _UgFilenameT As String = "Ug_NstOrdSel"
    Private _UgKeyT As String = "Standard"
    Private _InAction As Boolean = False

    ''' <summary>
    ''' True from DataLoad_Before until DataLoad_After or DataLoad's error handler. While it is set,
    ''' DataRefresh stops TimerUpdate and does not restart it.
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
    ''' MyForm.LayoutSave always runs. The toolbar XML, the grid XML and the filter row height are
    ''' written only when LayoutSave is on and bolLayoutRemove is off. Their paths match the ones
    ''' read by UltraTbsMngInit and UltraGridInit, so the next opening restores them.
    ''' </summary>
    Private Sub dlgNstOrdSel_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            MyForm.LayoutSave(Me, StU, LayoutSave)
            'GridLayout und Toolbar
            If Not bolLayoutRemove AndAlso LayoutSave Then
                Dim strFilenameToolbars As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, "UltraToolbarsManager1"))
                UltraToolbarsManager1.SaveAsXml(strFilenameToolbars, True)
                Dim strFilenameT As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, UltraGrid1.Name))
                UltraGrid1.DisplayLayout.SaveAsXml(strFilenameT)
                ' Stored under "<form name>.UltraGrid1.RowHeight". UltraGridInit applies it only
                ' when the value is greater than 0.
                StU.Content(Me.Name & ".UltraGrid1.RowHeight") = UltraGrid1.DisplayLayout.Rows.FilterRow.Height
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' The order matters here: _objDs must exist before UltraGridInit binds the grid to it. Data is
    ''' not loaded here; that happens in the Shown handler.
    ''' </summary>
    Private Sub dlgNstOrdSel_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.Icon = Rm.GetIcon("ToolNstOrdSel")
            Me.Text = Rm.GetString(Me.Name & "_Text", "Teile zum Auftrag wählen")
            Me.OK_Button.Image = Rm.GetImage("Button_Accept", Size16)
            Me.Cancel_Button.Image = Rm.GetImage("Button_Cancel", Size16)
            MyForm.LayoutLoad(Me, StU)
            With TimerUpdate
                .Stop()
                ' The interval comes from StA with a default of 500 ms. A stored 0 or a negative
                ' value is raised to 1, because a Windows Forms Timer rejects intervals below 1.
                Dim intInterval As Integer = CType(StA.Content("DataTimerUpdateInterval", 500), Integer)
                If intInterval <= 0 Then intInterval = 1
                .Interval = intInterval
            End With
            _objDs = New JalleLia.DsNcData
            _objDs.Localize()
            UltraTbsMngInit()
            ' UltraGridInit returns True only on the saved-XML path. It returns False both when no
            ' saved file exists (after UltraGridInit2 has run) and on an exception, and in both
            ' cases the stored default layout is loaded silently.
            If Not UltraGridInit() Then
                Me.ResetLayoutUg2(False)
            End If
            StatusStripInit()
            ' Together these two flags select one of the four WHERE clauses in DataLoadAction.
            _NstSelFlagOrdPrt = CType(StA.Content("NstSelFlagOrdPrt", 0), Integer)
            _NstSelFlagOrdAsm = CType(StA.Content("NstSelFlagOrdAsm", 0), Integer)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#Region "ToolbarsManager Initialisierung"
    ''' <summary>
    ''' Builds the tool definitions, then a toolbar holding every definition whose key starts with
    ''' "Tool", then the ribbon tabs. All of them go to UTbsMng.Init together with the same XML path
    ''' that FormClosing writes. The keys defined here must match the cases in
    ''' UltraToolbarsManager1_ToolClick and the popup names used in UltraGrid1_MouseUp.
    ''' </summary>
    Private Sub UltraTbsMngInit()
        Try
            '   Toolbars
            Dim dicUTs As New Dictionary(Of String, cUT)
            dicUTs.Add("ToolCustomize", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.F4, False, Nothing))                        'Set by Toolbar
            dicUTs.Add("ToolSortOff", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))                       'Set by Toolbar
            dicUTs.Add("ToolPropertyColumns", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))                'Set by Toolbar
            dicUTs.Add("ToolPropertyGrid", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))                   'Set by Toolbar
            dicUTs.Add("ToolResetLayoutUg", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))                 'Set by Toolbar
            dicUTs.Add("ToolSaveLayoutUg", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))                  'Set by Toolbar
            dicUTs.Add("ToolNstOrdSel", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))                     'General
            dicUTs.Add("ToolRowsRefresh", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.F5, False, Nothing))                     'Set by Toolbar
            ' The three popup menus only reference tools defined above by key. Their keys start
            ' with "Menu", so the loop below keeps them off the toolbar.
            dicUTs.Add("MenuPopupRows", New cUT(enumToolType.PopupMenuTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False,
                                                New List(Of cUTP)({
                                                                  New cUTP("ToolNstOrdSel", DefaultableBoolean.True)})))
            dicUTs.Add("MenuPopupColumn", New cUT(enumToolType.PopupMenuTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False,
                                                  New List(Of cUTP)({
                                                                    New cUTP("ToolSortOff", DefaultableBoolean.Default)})))
            dicUTs.Add("MenuPopupProperty", New cUT(enumToolType.PopupMenuTool, ToolDisplayStyle.ImageAndText, Shortcut.None, False,
                                                  New List(Of cUTP)({
                                                                     New cUTP("ToolSortOff", DefaultableBoolean.Default),
                                                                     New cUTP("ToolPropertyColumns", DefaultableBoolean.True),
                                                                     New cUTP("ToolPropertyGrid", DefaultableBoolean.Default),
                                                                     New cUTP("ToolResetLayoutUg", DefaultableBoolean.True),
                                                                     New cUTP("ToolSaveLayoutUg", DefaultableBoolean.Default),
                                                                     New cUTP("ToolRowsRefresh", DefaultableBoolean.True),
                                                                     New cUTP("ToolCustomize", DefaultableBoolean.True)})))
            '   Toolbar
            Dim dicUBs As New Dictionary(Of String, cUB)
            Dim lstUTPs As New List(Of cUTP)
            ' Filters by key prefix. For example, "ToolRowsRefresh" is added to the bar while
            ' "MenuPopupRows" is not, which gives eight tools on the toolbar.
            For Each objDicUTs As KeyValuePair(Of String, cUT) In dicUTs
                If objDicUTs.Key.StartsWith("Tool") Then
                    lstUTPs.Add(New cUTP(objDicUTs.Key, DefaultableBoolean.False))
                End If
            Next
            ' The single toolbar is docked on the right-hand side.
            dicUBs.Add("TbBar", New cUB(DockedPosition.Right, 0, 0, False, False, lstUTPs))
            '   Ribbon
            Dim dicURTs As Dictionary(Of String, cURT) = UltraTbsMngInitRibbon()
            '   FilenameToolbars
            Dim lstSG As New List(Of String)
            ' This is the same file name pattern, <form name>_UltraToolbarsManager1.xml, that
            ' FormClosing saves to.
            Dim strFilenameToolbars As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, "UltraToolbarsManager1"))
            UTbsMng.Init(UltraToolbarsManager1, dicUTs, dicUBs, dicURTs, strFilenameToolbars, lstSG)
            '   Localize
            UTbsMng.Localize(UltraToolbarsManager1, Rm, "Camman")
            UltraToolbarsManager1.ToolbarSettings.AllowCustomize = DefaultableBoolean.True
            ' The restore point is taken after localization and after customizing is enabled, so
            ' it captures the fully configured toolbars.
            UltraToolbarsManager1.CreateRestorePoint()
            ' Created last so the wrapper attaches to the manager in its final state.
            _UTbsMngEvent = New UTbsMngEvent(UltraToolbarsManager1)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Returns three ribbon tabs, each holding groups of tools referenced by key. Every key must
    ''' already exist in the dictionary that UltraTbsMngInit builds.
    ''' </summary>
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)
        Dim dicURTs As New Dictionary(Of String, cURT)

        Dim dicURTGs As New Dictionary(Of String, cURTG)
        dicURTGs.Add("RibbonTabTool_Edit", New cURTG(False, New List(Of cUTP)({
                                                 New cUTP("ToolRowsRefresh", DefaultableBoolean.False)})))
        dicURTGs.Add("RibbonTabTool_Filter", New cURTG(False, New List(Of cUTP)({
                                                 New cUTP("ToolSortOff", DefaultableBoolean.False)})))
        dicURTs.Add("RibbonTabTool", New cURT(False, dicURTGs))
        Dim dicURTGs2 As New Dictionary(Of String, cURTG)
        dicURTGs2.Add("RibbonTabNst_Common", New cURTG(False, New List(Of cUTP)({
                                                 New cUTP("ToolNstOrdSel", DefaultableBoolean.False)})))
        dicURTs.Add("RibbonTabNst", New cURT(False, dicURTGs2))
        Dim dicURTGs5 As New Dictionary(Of String, cURTG)
        dicURTGs5.Add("RibbonTabLayout_Common", New cURTG(False, New List(Of cUTP)({
                                                 New cUTP("ToolPropertyColumns", DefaultableBoolean.False),
                                                 New cUTP("ToolPropertyGrid", DefaultableBoolean.False)})))
        dicURTGs5.Add("RibbonTabLayout_Reset", New cURTG(False, New List(Of cUTP)({
                                                 New cUTP("ToolResetLayoutUg", DefaultableBoolean.False)})))
        dicURTGs5.Add("RibbonTabLayout_Save", New cURTG(False, New List(Of cUTP)({
                                                 New cUTP("ToolSaveLayoutUg", DefaultableBoolean.False)})))
        dicURTGs5.Add("RibbonTabLayout_Menu", New cURTG(False, New List(Of cUTP)({
                                                 New cUTP("ToolCustomize", DefaultableBoolean.False)})))
        dicURTs.Add("RibbonTabLayout", New cURT(False, dicURTGs5))

        Return dicURTs
    End Function
#End Region
#Region "UltraGrid Initialisierung"
    ''' <summary>
    ''' On the saved-file path the grid is bound first and the saved XML layout is loaded
    ''' afterwards, then the editing, filter and appearance settings are reapplied on top. With no
    ''' file it delegates to UltraGridInit2 and falls through to the function's default of False.
    ''' </summary>
    Private Function UltraGridInit() As Boolean
        Try
            Dim strFilenameT As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, UltraGrid1.Name))
            If System.IO.File.Exists(strFilenameT) Then
                With UltraGrid1
                    .Dock = DockStyle.Fill
                    .Text = ""
                    .SetDataBinding(_objDs, "NcData")
                    .DisplayLayout.LoadFromXml(strFilenameT)
                    ' A stored height of 0 (the default) means no height was saved, so the height
                    ' from the loaded layout is kept.
                    Dim intRowHeight As Integer = CType(StU.Content(Me.Name & ".UltraGrid1.RowHeight", 0), Integer)
                    If intRowHeight > 0 Then .DisplayLayout.Rows.FilterRow.Height = intRowHeight
                    .UpdateMode = UpdateMode.OnUpdate
                    .RowUpdateCancelAction = RowUpdateCancelAction.RetainDataAndActivation
                    ' New rows may be added, but existing rows can be neither deleted nor edited.
                    ' UltraGridInit2 sets the same three overrides.
                    .DisplayLayout.Override.AllowAddNew = AllowAddNew.Yes
                    .DisplayLayout.Override.AllowDelete = DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.False
                    ' Filters are re-evaluated on every keystroke in the filter row, and the
                    ' operator defaults to Contains. Both initialization paths set these two
                    ' values.
                    .DisplayLayout.Override.FilterEvaluationTrigger = FilterEvaluationTrigger.OnCellValueChange
                    .DisplayLayout.Override.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Contains
                    UGrid.DefaultRowAppearanceGeneral(UltraGrid1, StA)
                    UGrid.UseFixedHeaders(UltraGrid1)
                    Return True
                End With
            Else
                UltraGridInit2()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Applies the complete default grid setup. It is used when no saved layout exists and again
    ''' after ResetLayoutUg accepts a reset. The data binding is set near the end, after all the
    ''' overrides have been configured.
    ''' </summary>
    Private Sub UltraGridInit2()
        Try
            With UltraGrid1
                .Dock = DockStyle.Fill
                .Text = ""
                .DisplayLayout.ViewStyle = ViewStyle.SingleBand
                .DisplayLayout.ViewStyleBand = ViewStyleBand.Vertical
                .DisplayLayout.Override.AllowAddNew = AllowAddNew.Yes
                .DisplayLayout.Override.AllowDelete = DefaultableBoolean.False
                .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.False
                ' Combines the flags with a bitwise Or, so copy, paste and undo are all enabled
                ' together.
                .DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.Copy Or AllowMultiCellOperation.Paste Or AllowMultiCellOperation.Undo
                .DisplayLayout.Override.RowSelectors = DefaultableBoolean.True
                .DisplayLayout.Override.RowSelectorHeaderStyle = RowSelectorHeaderStyle.SeparateElement
                .DisplayLayout.Override.SelectTypeCol = SelectType.SingleAutoDrag
                .DisplayLayout.Override.AllowColMoving = AllowColMoving.WithinGroup
                .DisplayLayout.Override.AllowColSizing = AllowColSizing.Free
                .DisplayLayout.Override.AllowColSwapping = AllowColSwapping.NotAllowed
                .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Free
                .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.AllowAll
                .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Free
                ' Clicking a header sorts by that column. The sorted columns also feed
                ' GetSqlOrderBy for the next load.
                .DisplayLayout.Override.HeaderClickAction = HeaderClickAction.SortMulti
                .DisplayLayout.Override.HeaderStyle = HeaderStyle.Standard
                .DisplayLayout.Override.AllowRowFiltering = DefaultableBoolean.True
                .DisplayLayout.Override.FilterUIType = FilterUIType.FilterRow
                .DisplayLayout.Override.FilterOperandStyle = FilterOperandStyle.Combo
                .DisplayLayout.Override.RowFilterAction = RowFilterAction.Default
                .DisplayLayout.Override.FilterClearButtonLocation = FilterClearButtonLocation.RowAndCell
                .DisplayLayout.Override.FilterOperatorLocation = FilterOperatorLocation.WithOperand
                .DisplayLayout.Override.FilterEvaluationTrigger = FilterEvaluationTrigger.OnCellValueChange
                .DisplayLayout.Override.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Contains
                .DisplayLayout.LoadStyle = LoadStyle.LoadOnDemand
                UGrid.DefaultRowAppearance(UltraGrid1, StA)
                .DisplayLayout.UseScrollWindow = UseScrollWindow.None
                ' Limits the grid to one column scroll region and one row scroll region, so it
                ' cannot be split.
                .DisplayLayout.MaxColScrollRegions = 1
                .DisplayLayout.MaxRowScrollRegions = 1
                .UpdateMode = UpdateMode.OnUpdate
                .RowUpdateCancelAction = RowUpdateCancelAction.RetainDataAndActivation
                .DisplayLayout.UseFixedHeaders = True
                .SetDataBinding(_objDs, "NcData")
                UGrid.UseFixedHeaders(UltraGrid1)
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region
#Region "Daten laden"
    ''' <summary>
    ''' Runs Before, Task and After under a wait cursor. When the task throws, only _objTask is
    ''' cleared and a message is shown, so After still resumes the grid. The outer Catch handles
    ''' failures in Before or After by resetting InAction. The Finally block re-enables grid events
    ''' in every case.
    ''' </summary>
    Public Sub DataLoad()
        Try
            Using New MelneNor.WaitCursor
                DataLoad_Before()
                Try
                    DataLoad_Task()
                Catch ex As Exception
                    _objTask = Nothing
                    MsgBox(ex.ToString, MsgBoxStyle.Critical)
                End Try
                DataLoad_After()
            End Using
        Catch ex As Exception
            InAction = False
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            UltraGrid1.EventManager.AllEventsEnabled = True
        End Try
    End Sub
    ''' <summary>
    ''' Disables grid events, painting and row synchronization so that filling the dataset fires no
    ''' row events. Each call must be paired with DataLoad_After.
    ''' </summary>
    Public Sub DataLoad_Before()
        If _objTask IsNot Nothing Then MsgBox("DataLoad", MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical, "TASK")
        InAction = True
        UltraGrid1.EventManager.AllEventsEnabled = False
        UltraGrid1.BeginUpdate()
        UltraGrid1.SuspendRowSynchronization()
    End Sub
    ''' <summary>
    ''' Wraps DataLoadAction in a Task that receives the MyTask, then runs it with this form and
    ''' TaskTimeoutDataLoad. The field is cleared again once Run returns.
    ''' </summary>
    Public Sub DataLoad_Task()
        _objTask = New SolmeFen.MyTask(Me, SolmeFen.MyTask.enumMyTask.mtForm, Rm.GetString("msg_DataLoad", "Daten laden"))
        _objTask.TaskAdd(New System.Threading.Tasks.Task(Sub() DataLoadAction(_objTask)))
        _objTask.Run(Me, TaskTimeoutDataLoad)
        _objTask = Nothing
    End Sub
    ''' <summary>
    ''' Undoes DataLoad_Before in reverse order. InAction is cleared before the first visible row is
    ''' activated, so a DataRefresh caused by that activation can start the timer.
    ''' </summary>
    Public Sub DataLoad_After()
        UltraGrid1.ResumeRowSynchronization()
        UltraGrid1.EndUpdate()
        UltraGrid1.EventManager.AllEventsEnabled = True
        InAction = False
        UGrid.FirstVisibleRowActivate(UltraGrid1)
    End Sub
    ''' <summary>
    ''' Runs inside the task. It clears _objDs, merges the machine data, counts the matching rows,
    ''' selects the chosen columns with an optional ORDER BY, fills NcData through
    ''' MyTask.DataAdapterFill, and lets the owner configure the grid columns and drop-downs. It
    ''' returns the fill result. The connection is disposed in the Finally block whether or not a
    ''' step fails.
    ''' </summary>
    Public Function DataLoadAction(ByVal objMyTask As SolmeFen.MyTask) As Boolean
        ' Identifies the running task so the matching progress entry of objMyTask can be updated.
        Dim intTaskId As Integer = System.Threading.Tasks.Task.CurrentId
        If objMyTask IsNot Nothing Then
            With objMyTask(intTaskId)
                .ProgressState = 3
                .ProgressText = "DataLoadAction_" & Name
                .ProgressValue = 0
            End With
        End If
        ' Cleared first so that rows from the previous load do not survive the merge and fill that
        ' follow.
        _objDs.Clear()
        ' Owner must be a frmData; any other owner makes this cast throw. The connection factory,
        ' connection string and target file name all come from it.
        Dim CtlOwner As frmData = CType(Owner, frmData)
        _Filename = CtlOwner.FilenameGet
        Dim pf As System.Data.Common.DbProviderFactory = CtlOwner.DbPf
        Dim cnn As System.Data.Common.DbConnection = pf.CreateConnection
        Try
            cnn.ConnectionString = CtlOwner.dbDc.CnnStr
            If cnn.State = ConnectionState.Closed Then cnn.Open()
            Dim cmdR As System.Data.Common.DbCommand = Nothing
            Dim strSqlR As String = ""
            Dim cmdS As System.Data.Common.DbCommand = Nothing
            Dim strSqlS As String = ""
            ' Machine data is merged, then accepted, so those rows count as unchanged rather than
            ' as additions.
            _objDs.Merge(clsGlobal.DsNcDataMachine)
            _objDs.AcceptChanges()
            ' The SELECT list depends on the grid's current columns, so changing which columns are
            ' hidden changes what the next load fetches.
            Dim strCols As String = Me.GetSqlCols()
            ' For example, with the part flag at 1 and the assembly flag at 0, the query returns
            ' only archived parts (DataArchive <> 0) plus every assembly.
            If _NstSelFlagOrdPrt = 0 And _NstSelFlagOrdAsm = 0 Then
                strSqlR = "SELECT COUNT(*) FROM NcData WHERE (DataType = @DataTypePrt OR DataType = @DataTypeAsm)"
                strSqlS = "SELECT " & strCols & " FROM NcData WHERE (DataType = @DataTypePrt OR DataType = @DataTypeAsm)"
            ElseIf _NstSelFlagOrdPrt <> 0 And _NstSelFlagOrdAsm = 0 Then
                strSqlR = "SELECT COUNT(*) FROM NcData WHERE ((DataType = @DataTypePrt AND DataArchive <> 0) OR DataType = @DataTypeAsm)"
                strSqlS = "SELECT " & strCols & " FROM NcData WHERE ((DataType = @DataTypePrt AND DataArchive <> 0) OR DataType = @DataTypeAsm)"
            ElseIf _NstSelFlagOrdPrt = 0 And _NstSelFlagOrdAsm <> 0 Then
                strSqlR = "SELECT COUNT(*) FROM NcData WHERE (DataType = @DataTypePrt OR (DataType = @DataTypeAsm AND DataArchive <> 0))"
                strSqlS = "SELECT " & strCols & " FROM NcData WHERE (DataType = @DataTypePrt OR (DataType = @DataTypeAsm AND DataArchive <> 0))"
            Else
                strSqlR = "SELECT COUNT(*) FROM NcData WHERE ((DataType = @DataTypePrt AND DataArchive <> 0) OR (DataType = @DataTypeAsm AND DataArchive <> 0))"
                strSqlS = "SELECT " & strCols & " FROM NcData WHERE ((DataType = @DataTypePrt AND DataArchive <> 0) OR (DataType = @DataTypeAsm AND DataArchive <> 0))"
            End If
            '   Records
            cmdR = pf.CreateCommand
            cmdR.CommandText = strSqlR
            cmdR.Parameters.Add(clsDbPf.CreateParameter(pf, "@DataTypePrt", DbType.Int16, enumCamDataType.Prt))
            cmdR.Parameters.Add(clsDbPf.CreateParameter(pf, "@DataTypeAsm", DbType.Int16, enumCamDataType.Asm))
            cmdR.Connection = cnn
            clsDbPf.CommandFix(cmdR)
            ' The count is kept for the status strip. When it exceeds the number of rows shown,
            ' the status text turns red.
            _intRecords = CType(Val(cmdR.ExecuteScalar), Integer)

            '   Select
            cmdS = pf.CreateCommand
            '   Df Sort
            If CType(StA.Content("SqlOrderBy", False), Boolean) Then
                Dim strSqlOrderBy As String = GetSqlOrderBy(clsDbPf.GetPfType(cmdS.GetType.ToString))
                If strSqlOrderBy.Length > 0 Then
                    strSqlS &= " ORDER BY " & strSqlOrderBy
                End If
            End If
            cmdS.CommandText = strSqlS
            ' Both commands bind the same two Int16 parameters, carrying the Prt and Asm enum
            ' values.
            cmdS.Parameters.Add(clsDbPf.CreateParameter(pf, "@DataTypePrt", DbType.Int16, enumCamDataType.Prt))
            cmdS.Parameters.Add(clsDbPf.CreateParameter(pf, "@DataTypeAsm", DbType.Int16, enumCamDataType.Asm))
            cmdS.Connection = cnn
            clsDbPf.CommandFix(cmdS)
            Dim DaS As System.Data.Common.DbDataAdapter = pf.CreateDataAdapter
            DaS.SelectCommand = cmdS
            Dim bolReturn As Boolean = SolmeFen.MyTask.DataAdapterFill(objMyTask, DaS, _objDs.Tables("NcData"))

            If cnn.State = ConnectionState.Open Then cnn.Close()
            _objDs.AcceptChanges()
            ' The owner configures columns and drop-downs only after the table is filled and
            ' accepted, so they reflect the newly loaded table.
            CtlOwner.UltraGridColInitCtl(UltraGrid1, _objDs.Tables("NcData"))
            CtlOwner.DataLoadUgDropDown(UltraGrid1)
            Return bolReturn
        Finally
            cnn.Dispose()
        End Try
    End Function
    ''' <summary>
    ''' Builds the sort from the band's SortedColumns. For example, Material ascending and Filename
    ''' descending give "Material ASC NULLS FIRST, Filename DESC NULLS LAST" on Postgres or Sqlite,
    ''' and "Material ASC, Filename DESC" on any other provider. Columns without a sort indicator
    ''' are skipped, and an empty result means the caller adds no ORDER BY. Column keys are used
    ''' directly as SQL column names.
    ''' </summary>
    Private Function GetSqlOrderBy(ByVal intPfType As BrariTro.EnumPfType) As String
        Dim lstSqlsOrderBy As New List(Of String)
        For Each objColumn As UltraGridColumn In UltraGrid1.DisplayLayout.Bands(0).SortedColumns
            If objColumn.SortIndicator = SortIndicator.Ascending Then
                If intPfType = EnumPfType.Postgres Or intPfType = EnumPfType.Sqlite Then
                    lstSqlsOrderBy.Add(String.Format("{0} {1}", objColumn.Key, "ASC NULLS FIRST"))
                Else
                    lstSqlsOrderBy.Add(String.Format("{0} {1}", objColumn.Key, "ASC"))
                End If
            ElseIf objColumn.SortIndicator = SortIndicator.Descending Then
                If intPfType = EnumPfType.Postgres Or intPfType = EnumPfType.Sqlite Then
                    lstSqlsOrderBy.Add(String.Format("{0} {1}", objColumn.Key, "DESC NULLS LAST"))
                Else
                    lstSqlsOrderBy.Add(String.Format("{0} {1}", objColumn.Key, "DESC"))
                End If
            End If
        Next
        If lstSqlsOrderBy.Count = 0 Then
            Return ""
        Else
            Return Join(lstSqlsOrderBy.ToArray, ", ")
        End If
    End Function
    ''' <summary>
    ''' Selects every visible column, plus Filename, Machine and DataType even when hidden; these
    ''' three keys are compared case-insensitively. For example, Filename (hidden), Material
    ''' (visible) and Note (hidden) give "Filename, Material". When the band has no columns, "*" is
    ''' returned.
    ''' </summary>
    Private Function GetSqlCols() As String
        Dim lstSqlCols As New List(Of String)
        For Each objColumn As UltraGridColumn In UltraGrid1.DisplayLayout.Bands(0).Columns
            If objColumn.Key.ToLower = "filename" Then
                lstSqlCols.Add(objColumn.Key)
            ElseIf objColumn.Key.ToLower = "machine" Then
                lstSqlCols.Add(objColumn.Key)
            ElseIf objColumn.Key.ToLower = "datatype" Then
                lstSqlCols.Add(objColumn.Key)
            ElseIf Not objColumn.Hidden Then
                lstSqlCols.Add(objColumn.Key)
            End If
        Next
        If lstSqlCols.Count = 0 Then
            Return "*"
        Else
            Return Join(lstSqlCols.ToArray, ", ")
        End If
    End Function
    Public Sub Clear()
    End Sub
    Public Sub SaveLayout()
        Try
            'Toolbar
            If Not bolLayoutRemove AndAlso LayoutSave Then
                Dim strFilename As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, "UltraDockManager1"))
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region
#Region "UltraGrid"
    ''' <summary>
    ''' Applies the CharacterCasing stored in the LayCol row that belongs to the edited column. When
    ''' CharacterCasingCount is 0 the handler returns at once, and any exception is dropped without
    ''' a message, unlike the other handlers.
    ''' </summary>
    Private Sub UltraGrid1_AfterCellUpdate(sender As Object, e As CellEventArgs) Handles UltraGrid1.AfterCellUpdate
        Try
            If CharacterCasingCount = 0 Then Return
            Dim strLayColName As String = clsNst.GetLayColName(e.Cell.Column.Key)
            Dim objRowCol As DataRow = clsGlobal.DsLayCols.Tables("LayCol").Rows.Find(strLayColName)
            If Not IsNothing(objRowCol) Then
                ' The stored integer is cast to the Windows Forms CharacterCasing enum: Normal is
                ' 0, Upper is 1 and Lower is 2.
                Dim myCharacterCasing As Windows.Forms.CharacterCasing = CType(objRowCol("CharacterCasing"), Integer)
                UGrid.CellValueCharacterCasing(e.Cell, myCharacterCasing)
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub UltraGrid1_AfterSelectChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles UltraGrid1.AfterSelectChange
        Try
            UGrid.ChangeActiveRowAppearance(sender, StA)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Ctrl+A selects all rows and F3 goes to UGrid.FilterRowF3. Because "=" binds tighter than
    ''' "And", the first condition reads Control And (KeyCode = A).
    ''' </summary>
    Private Sub UltraGrid1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UltraGrid1.KeyUp
        Try
            If e.Control And e.KeyCode = Keys.A Then
                UGrid.SelectAll(UltraGrid1)
            ElseIf e.KeyCode = Keys.F3 Then
                UGrid.FilterRowF3(UltraGrid1)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Picks a popup from the last UI element the mouse entered. A right-click on the row selector
    ''' header or the corner area opens the property menu, on a row selector with an active band 0
    ''' row opens the rows menu, and on header text opens the column menu. No menu appears while a
    ''' data cell is being edited.
    ''' </summary>
    Private Sub UltraGrid1_MouseUp(ByVal sender As System.Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseUp
        Try
            Dim objUltraGrid As UltraGrid = CType(sender, UltraGrid)
            Dim objUiElement As UIElement = objUltraGrid.DisplayLayout.UIElement.LastElementEntered
            If objUiElement Is Nothing Then Exit Sub
            Dim objColumnHeader As ColumnHeader = CType(objUiElement.GetContext(GetType(ColumnHeader)), ColumnHeader)
            '   Selektion aufheben
            Dim objGridCell As UltraGridCell = CType(objUiElement.GetContext(GetType(UltraGridCell)), UltraGridCell)
            ' A click outside any cell leaves edit mode first. Only after that does the edit-mode
            ' check below decide whether a menu may be shown.
            If objGridCell Is Nothing Then objUltraGrid.PerformAction(UltraGridAction.ExitEditMode)
            '   Edit?
            If Not IsNothing(objUltraGrid.ActiveCell) AndAlso objUltraGrid.ActiveCell.IsDataCell AndAlso objUltraGrid.ActiveCell.IsInEditMode Then Exit Sub
            '    Popup anzeigen
            If TypeOf objUiElement Is RowSelectorHeaderUIElement OrElse TypeOf objUiElement Is RowColRegionIntersectionUIElement Then
                If e.Button = Windows.Forms.MouseButtons.Right Then UltraToolbarsManager1.ShowPopup("MenuPopupProperty")
            ElseIf TypeOf objUiElement Is RowSelectorUIElement Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    Dim objUltraGridRow As UltraGridRow = objUltraGrid.ActiveRow
                    If objUltraGridRow Is Nothing Then Exit Sub
                    ' Only rows of the top band get the rows menu, which holds the add-to-order
                    ' tool.
                    If objUltraGridRow.Band.Index = 0 Then
                        UltraToolbarsManager1.ShowPopup("MenuPopupRows")
                    End If
                ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
                End If
            ElseIf TypeOf objUiElement Is TextUIElement AndAlso objColumnHeader IsNot Nothing Then
                If e.Button = Windows.Forms.MouseButtons.Right Then UltraToolbarsManager1.ShowPopup("MenuPopupColumn")
            Else
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region
#Region "UltraToolbarsManager"
    ''' <summary>
    ''' Dispatches on the tool key. The empty key, "ToolEdit" and "ToolSave" do nothing, and any
    ''' unknown key is shown in a message box.
    ''' </summary>
    Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            Select Case e.Tool.Key
                Case ""
                Case "ToolCustomize"
                    UltraToolbarsManager1.Customize()
                Case "ToolEdit"
                Case "ToolSave"
                Case "ToolSortOff"
                    ' Clears the grid sort, so GetSqlOrderBy returns "" on the next load.
                    UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Clear()
                Case "ToolPropertyColumns"
                    UGrid.ShowPropertyColumns(UltraGrid1, UGrid.enumGridLayoutMode.Table, 0)
                Case "ToolPropertyGrid"
                    UGrid.ShowPropertyGrid(UltraGrid1, UGrid.enumGridLayoutMode.Table, False, -1, StU, LayoutSave)
                Case "ToolResetLayoutUg"
                    ResetLayoutUg()
                Case "ToolSaveLayoutUg"
                    SaveLayoutUg()
                Case "ToolNstOrdSel"
                    ' Unlike the OK button, this keeps the dialog open whatever NstOrdAddPrt
                    ' returns.
                    If Me.NstOrdAddPrt() Then
                    End If
                Case "ToolRowsRefresh"
                    Me.DataLoad()
                Case Else
                    MsgBox(e.Tool.Key)
            End Select
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Adds six status items, looked up later by name: "Progress" by NstOrdAddPrt, and "Status",
    ''' "Select", "Filter" and "Sort" by StatusStripText. "Status" springs to fill the free width,
    ''' and "Space" has a fixed width of 155 pixels.
    ''' </summary>
    Private Sub StatusStripInit()
        Try
            Dim TsLabel As ToolStripStatusLabel
            Dim TsProgressBar As ToolStripProgressBar
            TsLabel = Nothing
            TsLabel = New ToolStripStatusLabel
            TsLabel.Name = "Status"
            TsLabel.Spring = True
            TsLabel.TextAlign = ContentAlignment.MiddleLeft
            TsLabel.Text = ""
            StatusStrip1.Items.Add(TsLabel)

            TsProgressBar = New ToolStripProgressBar
            TsProgressBar.Name = "Progress"
            ' Hidden until NstOrdAddPrt shows it during an add and hides it afterwards.
            TsProgressBar.Visible = False
            StatusStrip1.Items.Add(TsProgressBar)

            TsLabel = New ToolStripStatusLabel
            TsLabel.Name = "Select"
            TsLabel.TextAlign = ContentAlignment.MiddleLeft
            TsLabel.Text = ""
            TsLabel.BorderSides = ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(TsLabel)

            TsLabel = New ToolStripStatusLabel
            TsLabel.Name = "Filter"
            TsLabel.TextAlign = ContentAlignment.MiddleLeft
            TsLabel.Text = ""
            TsLabel.BorderSides = ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(TsLabel)

            TsLabel = New ToolStripStatusLabel
            TsLabel.Name = "Sort"
            TsLabel.TextAlign = ContentAlignment.MiddleLeft
            TsLabel.Text = ""
            TsLabel.BorderSides = ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(TsLabel)

            TsLabel = New ToolStripStatusLabel
            TsLabel.Name = "Space"
            TsLabel.TextAlign = ContentAlignment.MiddleLeft
            TsLabel.Text = ""
            TsLabel.BorderSides = ToolStripStatusLabelBorderSides.Left
            TsLabel.AutoSize = False
            TsLabel.Width = 155
            StatusStrip1.Items.Add(TsLabel)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' The row number is VisibleIndex + 1, 0 with no active row. Red text means fewer rows are filtered in
    ''' than the database count. For example, with 500 counted and 120 shown, it reads "120 of 500".
    ''' </summary>
    Private Sub StatusStripText()
        Try
            Dim intRowNr As Integer = 0
            If Not UltraGrid1.ActiveRow Is Nothing Then intRowNr = UltraGrid1.ActiveRow.VisibleIndex + 1
            With Me.StatusStrip1
                If UltraGrid1.Rows.FilteredInRowCount < _intRecords Then
                    .Items("Status").ForeColor = System.Drawing.Color.Tomato
                    .Items("Status").Text = Rm.GetString("Status_Status_FillCancel", "Datensatz: {0} von {1} abgerufenen von {2}!", intRowNr, UltraGrid1.Rows.FilteredInRowCount, _intRecords)
                Else
                    .Items("Status").ForeColor = System.Drawing.SystemColors.ControlText
                    .Items("Status").Text = Rm.GetString("Status_Status", "Datensatz: {0} von {1}", intRowNr, UltraGrid1.Rows.FilteredInRowCount)
                End If
                ' Shows the number of rows currently selected in the grid.
                .Items("Select").Text = Rm.GetString("Status_Select", "Markiert: {0}", UltraGrid1.Selected.Rows.Count)
                ' Shows a Boolean rather than a number. For example, with 500 rows and 120
                ' filtered in, 380 <> 0 gives True.
                .Items("Filter").Text = Rm.GetString("Status_Filter", "Gefilter: {0}", UltraGrid1.Rows.Count - UltraGrid1.Rows.FilteredInRowCount <> 0)
                ' Shows the number of sorted columns in band 0.
                .Items("Sort").Text = Rm.GetString("Status_Sort", "Sortiert: {0}", UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Count)
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Updates the status strip, then restarts TimerUpdate. Quick successive row changes therefore
    ''' lead to a single preview update, one interval after the last change. The timer is stopped
    ''' before the InAction check, so activations during a load also cancel a pending tick.
    ''' </summary>
    Private Sub DataRefresh()
        Try
            Me.StatusStripText()
            With TimerUpdate
                .Stop()
                If InAction Then Exit Sub
                .Start()
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Refreshes the active-row appearance, then hands off to DataRefresh for the status strip and
    ''' the timer.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.AfterRowActivate
        Try
            UGrid.ChangeActiveRowAppearance(sender, StA)
            Me.DataRefresh()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Me.Update paints the dialog before the blocking load starts, so the user sees the form while
    ''' the data loads.
    ''' </summary>
    Private Sub dlgNstOrdSel_Shown(sender As System.Object, e As System.EventArgs) Handles Me.Shown
        Try
            Me.Update()
            DataLoad()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Try
            ' Sets the Cancel result before closing, so the caller can tell this close apart from
            ' an OK.
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            ' Closes with OK only when NstOrdAddPrt returns True. That also happens when no rows
            ' are filtered in or selected, in which case nothing is added.
            If NstOrdAddPrt() Then Me.DialogResult = Windows.Forms.DialogResult.OK : Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Adds the selected rows to NestOrd for the owner's current file. It returns True when there
    ''' was nothing to add or the add succeeded. It returns False when the file name is empty, the
    ''' unlock or quantity prompt is declined, or any step throws. Grid events and the wait cursor
    ''' are restored in the outer Finally block.
    ''' </summary>
    Private Function NstOrdAddPrt() As Boolean
        Try
            If UltraGrid1.Rows.FilteredInRowCount = 0 Then Return True
            ' With no selection, the active row is selected. If there is still no selection, there
            ' is nothing to add.
            If UltraGrid1.Selected.Rows.Count = 0 Then UGrid.SelectActiveRow(UltraGrid1)
            If UltraGrid1.Selected.Rows.Count = 0 Then Return True
            Me.UseWaitCursor = True
            Dim CtlOwner As frmData = CType(Owner, frmData)
            Dim strFilenameNst As String = CtlOwner.FilenameGet
            If strFilenameNst.Length = 0 Then
                MyMsgBox.Show(Rm.GetString("Msg_InfoNestDataMissing", "Es existiert kein Datensatz, dem die gewählten Datensätze zugewiesen werden können!"), MsgBoxStyle.Information)
                Return False
            End If
            Dim enuDataEditMode As clsPGAllUsersSettings.enumDataEditMode = CtlOwner.DataEditMode
            Dim bolDataReadOnly As Boolean = CtlOwner.DataReadOnly
            Dim intDataArchiv As Integer = CType(CtlOwner.objCamData.GetVal("DataArchive", 0), Integer)
            Dim strMsg As New System.Text.StringBuilder
            ' "And" binds tighter than "OrElse", so the prompt appears when the data is read-only
            ' outside FreeEdit, or when DataArchive is 1 in FreeEdit mode. Answering Yes unlocks
            ' through the owner and continues; No returns False.
            If bolDataReadOnly And Not enuDataEditMode = clsPGAllUsersSettings.enumDataEditMode.FreeEdit _
                OrElse intDataArchiv = 1 And enuDataEditMode = clsPGAllUsersSettings.enumDataEditMode.FreeEdit Then
                If MyMsgBox.Show(Rm.GetString("Msg_InfoNestDataLocked", "Datensatz ist gesperrt!" & vbNewLine & _
                                                                        "Datensatz entsperren?"), MsgBoxStyle.Question + MsgBoxStyle.YesNo + MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
                    CtlOwner.DataReadOnlyOff()
                Else
                    Return False
                End If
            End If
            '   Anzahl
            Dim intCount As Integer = 0
            ' The prompt is prefilled with the last quantity. Only OK stores the new value, which
            ' then applies to this call and is offered again next time; Cancel leaves _intPrtCount
            ' unchanged.
            If MyInputBox.Show(enumInputBoxType.NumericUpDown, _
                               Rm.GetString("Msg_InfoNstOrdSel_Prompt", "Anzahl"), _
                               Rm.GetString("Msg_InfoNstOrdSel_Title", "Teile zum Auftrag hinzufügen"), _
                               _intPrtCount.ToString, intCount, Rm.GetImage("Button_Accept", Size16), Rm.GetImage("Button_Cancel", Size16)) <> Windows.Forms.DialogResult.OK Then
                Return False
            Else
                _intPrtCount = intCount
            End If
            Dim pf As System.Data.Common.DbProviderFactory = CtlOwner.DbPf
            Dim cnn As System.Data.Common.DbConnection = pf.CreateConnection
            Try
                cnn.ConnectionString = CtlOwner.dbDc.CnnStr
                Dim tspBase As ToolStripProgressBar = CType(StatusStrip1.Items("Progress"), ToolStripProgressBar)
                ' Events are off during the loop so that calling Activate on each row does not
                ' trigger the row handlers and the preview timer.
                UltraGrid1.EventManager.AllEventsEnabled = False
                tspBase.Value = 0
                tspBase.Minimum = 0
                ' The maximum is the selection count plus one: one step per row and one final step
                ' after the loop. For example, 3 selected rows give a maximum of 4, and the bar
                ' ends at 4.
                tspBase.Maximum = UltraGrid1.Selected.Rows.Count + 1
                tspBase.Visible = True
                StatusStrip1.Refresh()
                UltraGrid1.DisplayLayout.Override.AllowDelete = DefaultableBoolean.False
                '   Rows sortieren und in array kopieren
                UltraGrid1.Selected.Rows.Sort()
                Dim aryRows(UltraGrid1.Selected.Rows.Count - 1) As UltraGridRow
                UltraGrid1.Selected.Rows.CopyTo(aryRows, 0)
                For Each objNcRow As Infragistics.Win.UltraWinGrid.UltraGridRow In aryRows
                    If objNcRow.Selected Then
                        objNcRow.Activate()
                        tspBase.Value += 1
                        ' A null DataType becomes 0. Only Prt and Asm rows write anything; any
                        ' other type only advances the progress bar.
                        Dim DataType As JalleLia.enumCamDataType = CType(NZ(objNcRow.Cells("DataType").Value, 0), JalleLia.enumCamDataType)
                        If DataType = enumCamDataType.Prt Then
                            Dim PrtFilename As String = CType(NZ(objNcRow.Cells("Filename").Value, ""), String)
                            Dim PrtMaterial As String = CType(NZ(objNcRow.Cells("Material").Value, ""), String)
                            Dim PrtMaterialThickness As Double = Val(NZ(objNcRow.Cells("MaterialThickness").Value, "0"))
                            Dim ArchivFiles As Integer = CType(NZ(objNcRow.Cells("DataArchive").Value, 0), Integer)
                            ' A part needs a material and a thickness greater than 0. Otherwise it
                            ' is listed in strMsg and shown after the loop; for example, a
                            ' thickness of "0" gives Val 0 and the part is listed.
                            If PrtMaterial.Length > 0 And PrtMaterialThickness > 0 Then
                                If cnn.State = ConnectionState.Closed Then cnn.Open()
                                '   Prüfen
                                Dim cmd As System.Data.Common.DbCommand = cnn.CreateCommand
                                ' A part entry is identified by order file, part file and data
                                ' type. With no match, a new row is inserted with OrdAsmFilename
                                ' "_", priority 50, count equal to the quantity, and zero program
                                ' and produced counts. Otherwise the UPDATE adds the quantity to
                                ' the count, so an existing 4 plus a quantity of 3 gives 7.
                                cmd.CommandText = "SELECT COUNT(*) FROM NestOrd WHERE OrdFilename = @OrdFilename AND OrdPrtFilename = @OrdPrtFilename AND OrdDataType = @OrdDataType"
                                cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdFilename", DbType.String, 225, strFilenameNst))
                                cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdPrtFilename", DbType.String, 225, PrtFilename))
                                cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdDataType", DbType.Int16, DataType))
                                clsDbPf.CommandFix(cmd)
                                If CType(cmd.ExecuteScalar, Integer) = 0 Then
                                    cmd = cnn.CreateCommand
                                    cmd.CommandText = "INSERT INTO NestOrd (OrdFilename, OrdPrtFilename, OrdDataType, OrdAsmFilename, OrdPrtMaterial, OrdPrtPriority, OrdPrtCount, OrdPrtPrgCount, OrdPrtProCount) VALUES(@OrdFilename, @OrdPrtFilename, @OrdDataType, @OrdAsmFilename, @OrdPrtMaterial, @OrdPrtPriority, @OrdPrtCount, @OrdPrtPrgCount, @OrdPrtProCount)"
                                    cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdFilename", DbType.String, 225, strFilenameNst))
                                    cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdPrtFilename", DbType.String, 225, PrtFilename))
                                    cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdDataType", DbType.Int16, DataType))
                                    cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdAsmFilename", DbType.String, 225, "_"))
                                    cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdPrtMaterial", DbType.String, 50, PrtMaterial))
                                    cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdPrtPriority", DbType.Int32, 50))
                                    cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdPrtCount", DbType.Int32, _intPrtCount))
                                    cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdPrtPrgCount", DbType.Int32, 0))
                                    cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdPrtProCount", DbType.Int32, 0))
                                    clsDbPf.CommandFix(cmd)
                                    ' Each insert or update runs in its own transaction. A failure
                                    ' rolls back only that statement and rethrows to the outer
                                    ' Catch, which returns False; rows committed earlier in the
                                    ' loop remain.
                                    Dim tra As System.Data.Common.DbTransaction = cnn.BeginTransaction
                                    cmd.Transaction = tra
                                    Try
                                        cmd.ExecuteNonQuery()
                                        tra.Commit()
                                    Catch ex As Exception
                                        tra.Rollback()
                                        Throw
                                    End Try
                                Else
                                    cmd = cnn.CreateCommand
                                    cmd.CommandText = "UPDATE NestOrd SET OrdPrtCount = (OrdPrtCount + @OrdPrtCount) WHERE OrdFilename = @OrdFilename AND OrdPrtFilename = @OrdPrtFilename AND OrdDataType = @OrdDataType"
                                    cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdPrtCount", DbType.Int32, _intPrtCount))
                                    cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdFilename", DbType.String, 225, strFilenameNst))
                                    cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdPrtFilename", DbType.String, 225, PrtFilename))
                                    cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdDataType", DbType.Int16, DataType))
                                    clsDbPf.CommandFix(cmd)
                                    Dim tra As System.Data.Common.DbTransaction = cnn.BeginTransaction
                                    cmd.Transaction = tra
                                    Try
                                        cmd.ExecuteNonQuery()
                                        tra.Commit()
                                    Catch ex As Exception
                                        tra.Rollback()
                                        Throw
                                    End Try
                                End If
                                ' The connection is closed after every part, and the next row
                                ' reopens it if needed.
                                If cnn.State = ConnectionState.Open Then cnn.Close()
                            Else
                                strMsg.AppendLine(Rm.GetString("Msg_InfoNestOrdPrtCheck01", " - Teil: {0}; Material: {1}; Dicke: {2}", PrtFilename, PrtMaterial, PrtMaterialThickness))
                            End If
                        ElseIf DataType = enumCamDataType.Asm Then
                            ' An assembly is expanded into its parts through NestAsm joined to
                            ' NcData. Each part entry is keyed additionally by the assembly file
                            ' and keeps the Asm data type, so it stays separate from a standalone
                            ' entry for the same part.
                            Dim AsmFilename As String = CType(NZ(objNcRow.Cells("Filename").Value, ""), String)
                            If cnn.State = ConnectionState.Closed Then cnn.Open()
                            Dim cmd As System.Data.Common.DbCommand = cnn.CreateCommand
                            cmd.CommandText = "SELECT " & clsGlobal.DsNcData.GetStrDataColumns("NESTASM", "NestAsm") & ", " & clsGlobal.DsNcData.GetStrDataColumns("NCDATA", "NcData") & " FROM NestAsm INNER JOIN NcData ON NestAsm.AsmPrtFilename = NcData.Filename WHERE NestAsm.AsmFilename = @AsmFilename"
                            cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@AsmFilename", DbType.String, 225, AsmFilename))
                            clsDbPf.CommandFix(cmd)
                            Dim DtChdAsmAll As New DataTable("NstAsm ")
                            DtChdAsmAll.Load(cmd.ExecuteReader)
                            DtChdAsmAll.AcceptChanges()
                            For Each objRow As DataRow In DtChdAsmAll.Rows
                                Dim AsmPrtFilename As String = CType(NZ(objRow("AsmPrtFilename"), ""), String)
                                Dim AsmPrtMaterial As String = CType(NZ(objRow("AsmPrtMaterial"), ""), String)
                                Dim AsmPrtMaterialThickness As Double = Val(NZ(objRow("MaterialThickness"), "0"))
                                ' A null count becomes "0", so that part is written with a count
                                ' of 0.
                                Dim AsmPrtCount As Object = NZ(objRow("AsmPrtCount"), "0")
                                cmd = cnn.CreateCommand
                                cmd.CommandText = "SELECT COUNT(*) FROM NestOrd WHERE OrdFilename = @OrdFilename AND OrdPrtFilename = @OrdPrtFilename AND OrdDataType = @OrdDataType AND OrdAsmFilename = @OrdAsmFilename"
                                cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdFilename", DbType.String, 225, strFilenameNst))
                                cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdPrtFilename", DbType.String, 225, AsmPrtFilename))
                                cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdDataType", DbType.Int16, DataType))
                                cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdAsmFilename", DbType.String, 225, AsmFilename))
                                clsDbPf.CommandFix(cmd)
                                If CType(cmd.ExecuteScalar, Integer) = 0 Then
                                    cmd = cnn.CreateCommand
                                    cmd.CommandText = "INSERT INTO NestOrd (OrdFilename, OrdPrtFilename, OrdDataType, OrdAsmFilename, OrdPrtMaterial, OrdPrtPriority, OrdPrtCount, OrdPrtPrgCount, OrdPrtProCount) VALUES(@OrdFilename, @OrdPrtFilename, @OrdDataType, @OrdAsmFilename, @OrdPrtMaterial, @OrdPrtPriority, @OrdPrtCount, @OrdPrtPrgCount, @OrdPrtProCount)"
                                    cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdFilename", DbType.String, 225, strFilenameNst))
                                    cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdPrtFilename", DbType.String, 225, AsmPrtFilename))
                                    cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdDataType", DbType.Int16, DataType))
                                    cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdAsmFilename", DbType.String, 225, AsmFilename))
                                    cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdPrtMaterial", DbType.String, 50, AsmPrtMaterial))
                                    cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdPrtPriority", DbType.Int32, 50))
                                    ' The count is the quantity times the assembly's part count.
                                    ' For example, a quantity of 2 and an AsmPrtCount of 3 insert
                                    ' 6, or add 6 to an existing entry.
                                    cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdPrtCount", DbType.Int32, _intPrtCount * AsmPrtCount))
                                    cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdPrtPrgCount", DbType.Int32, 0))
                                    cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdPrtProCount", DbType.Int32, 0))
                                    clsDbPf.CommandFix(cmd)
                                    Dim tra As System.Data.Common.DbTransaction = cnn.BeginTransaction
                                    cmd.Transaction = tra
                                    Try
                                        cmd.ExecuteNonQuery()
                                        tra.Commit()
                                    Catch ex As Exception
                                        tra.Rollback()
                                        Throw
                                    End Try
                                Else
                                    cmd = cnn.CreateCommand
                                    cmd.CommandText = "UPDATE NestOrd SET OrdPrtCount = (OrdPrtCount + @OrdPrtCount) WHERE OrdFilename = @OrdFilename AND OrdPrtFilename = @OrdPrtFilename AND OrdDataType = @OrdDataType AND OrdAsmFilename = @OrdAsmFilename"
                                    cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdPrtCount", DbType.Int32, _intPrtCount * AsmPrtCount))
                                    cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdFilename", DbType.String, 225, strFilenameNst))
                                    cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdPrtFilename", DbType.String, 225, AsmPrtFilename))
                                    cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdDataType", DbType.Int16, DataType))
                                    cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@OrdAsmFilename", DbType.String, 225, AsmFilename))
                                    clsDbPf.CommandFix(cmd)
                                    Dim tra As System.Data.Common.DbTransaction = cnn.BeginTransaction
                                    cmd.Transaction = tra
                                    Try
                                        cmd.ExecuteNonQuery()
                                        tra.Commit()
                                    Catch ex As Exception
                                        tra.Rollback()
                                        Throw
                                    End Try
                                End If
                            Next
                            If cnn.State = ConnectionState.Open Then cnn.Close()
                        End If
                    End If
                Next
                ' The final step fills the bar, which is then hidden.
                tspBase.Value += 1
                tspBase.Visible = False
                UltraGrid1.EventManager.AllEventsEnabled = True
                Dim bolReturn As Boolean = True
                ' Runs once after all rows are processed, for the order file with the Ord data
                ' type.
                clsNst.NstStatusUpdate(cnn, strFilenameNst, enumCamDataType.Ord)
                ' Shows every part that was skipped for a missing material or thickness, in one
                ' message.
                If strMsg.Length > 0 Then MyMsgBox.Show(Rm.GetString("Msg_InfoNestOrdCheck01", "Parameter überprüfen") & vbCrLf & _
                                                        strMsg.ToString, MsgBoxStyle.Information)
                ' Reloads the owner's order control, when it has one, so the new counts appear
                ' there.
                If CtlOwner._CtlNstOrd IsNot Nothing Then CtlOwner._CtlNstOrd.DataLoad()
                cnn.Dispose()
                Return bolReturn
            Finally
                cnn.Dispose()
            End Try
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        Finally
            UltraGrid1.EventManager.AllEventsEnabled = True
            Me.UseWaitCursor = False
        End Try
    End Function
#Region "UltraGrid Layout"
    ''' <summary>
    ''' Loads the default layout with a dialog. Only when that returns True are the UltraGridInit2
    ''' settings reapplied on top of it.
    ''' </summary>
    Private Sub ResetLayoutUg()
        Try
            If Me.ResetLayoutUg2(True) Then Me.UltraGridInit2()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Passes the shared file and layout keys and the NcData table name to UGrid.DefaultLayoutLoad.
    ''' Load calls it with showDlg False, so the reset happens without a dialog.
    ''' </summary>
    Private Function ResetLayoutUg2(ByVal showDlg As Boolean) As Boolean
        Return UGrid.DefaultLayoutLoad(_UgFilenameT, StU, LayoutSave, StL, UltraGrid1, _UgKeyT, New List(Of String)({_objDs.Tables("NcData").TableName}), showDlg)
    End Function
    ''' <summary>
    ''' Saves under the same keys that ResetLayoutUg2 loads from, so a saved layout becomes the one
    ''' restored by a reset.
    ''' </summary>
    Private Sub SaveLayoutUg()
        Try
            UGrid.DefaultLayoutSave(_UgFilenameT, StU, LayoutSave, StL, UltraGrid1, _UgKeyT, New List(Of String)({_objDs.Tables("NcData").TableName}))
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the DataRow behind the active row through its DataRowView. It returns Nothing when
    ''' no row is active or the active row is not a data row.
    ''' </summary>
    Private Function GetActiveDataRow() As DataRow
        With UltraGrid1
            If Not .ActiveRow Is Nothing AndAlso .ActiveRow.IsDataRow Then
                Return CType(.ActiveRow.ListObject, DataRowView).Row
            End If
        End With
        Return Nothing
    End Function
#End Region

    ''' <summary>
    ''' The timer stops itself, so each DataRefresh yields exactly one update. With no active data
    ''' row, the owner's preview controls are cleared; otherwise a CamData and a CamFiles built from
    ''' the row are passed to the owner.
    ''' </summary>
    Private Sub TimerUpdate_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerUpdate.Tick
        Try
            TimerUpdate.Stop()
            Dim objRow As DataRow = GetActiveDataRow()
            Dim ctl As frmData = CType(Owner, frmData)
            If objRow Is Nothing Then
                ctl.NstCtrlsClear(Rm.GetString("NstOrdSelPrt", "Teil"))
            Else
                Dim camData As New JalleLia.CamData(clsGlobal.Country, objRow)
                Dim camFiles As New JalleLia.CamFiles(camData, Depth, clsGlobal.FileSearchMode)
                ctl.NstCtrlsUpdate(Rm.GetString("NstOrdSelPrt", "Teil"), camData, camFiles)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Does the same as the ToolNstOrdSel tool: it adds to the order, keeps the dialog open and
    ''' ignores the result.
    ''' </summary>
    Private Sub UltraGrid1_DoubleClickRow(sender As System.Object, e As Infragistics.Win.UltraWinGrid.DoubleClickRowEventArgs) Handles UltraGrid1.DoubleClickRow
        Try
            Me.NstOrdAddPrt()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
