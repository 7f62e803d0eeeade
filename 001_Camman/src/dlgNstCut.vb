' Shows the NestCut table in an editable grid inside a dialog. Rows are read through a database
' connection taken from the owning frmNstCfg, and each row insert, update or delete is written
' back in a transaction. On Load the form sets up the toolbar and ribbon, binds the grid to the
' NestCut table of a new DsNcData, styles the columns and builds the status strip. On Shown it
' runs DataLoad, which calls DataLoad_Before, DataLoad_Task and DataLoad_After in that order.
' DataLoadAction stores the data adapter and the connection source in fields, and DataUpdate
' reuses them later, so no save can reach the database before a load has finished. FormClosing
' saves the toolbar and grid layouts to per-user XML files and disposes the dataset.
Option Explicit On
Option Infer Off

Imports SolmeFen
Imports MelneNor
Imports MelneNor.Language
Imports MelneNor.VB6Help
Imports MelneNor.ColorHelp
Imports MelneNor.XmlHelp
Imports MelneNor.COMKernel32
Imports MelneNor.COMUser32
Imports MelneNor.ErrorHandling
Imports GalsaRen
Imports GalsaRen.PropertyGridHelp

Imports MelneNorSettings

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinEditors

Imports System.Threading.Tasks

Imports QuadaVo
Imports PrilaTix
Imports EvteVik

Imports SolmeFen.MyTask

Imports JalleLia

Imports MelneNorSerializable

Public Class dlgNstCut
    ''' <summary>
    ''' Created from UltraToolbarsManager1 as the last step of UltraTbsMngInit, so it only exists
    ''' after the toolbars are fully configured; the field keeps it referenced for the life of the
    ''' form.
    ''' </summary>
    Private _UTbsMngEvent As UTbsMngEvent
    ''' <summary>
    ''' Set only while DataLoad_Task is running and cleared when Run returns or when the task
    ''' throws. If it is still set when DataLoad_Before starts, a message box appears, but the load
    ''' goes ahead anyway.
    ''' </summary>
    Private _objTask As MyTask = Nothing
    ''' <summary>
    ''' Total row count of NestCut, taken from SELECT COUNT(*) at each load. StatusStripText
    ''' compares it with the filtered-in grid row count to choose the status colour and text.
    ''' </summary>
    Private _intRecords As Integer = 0
    ''' <summary>
    ''' Created in Load before either grid init runs, because both bind UltraGrid1 to its NestCut
    ''' table; it also supplies the Machine table for the CutMachine drop-down and is disposed in
    ''' FormClosing.
    ''' </summary>
    Private _objDs As DsNcData = Nothing
    ''' <summary>
    ''' Built in DataLoadAction together with generated insert, update and delete commands;
    ''' DataUpdate points those commands at a fresh connection and transaction, so it is Nothing
    ''' until the first load.
    ''' </summary>
    Private _objDaNstCut As Data.Common.DbDataAdapter = Nothing
    ''' <summary>
    ''' Copied from the owner's dbDc during DataLoadAction; DataUpdate uses its Pf and CnnStr to
    ''' open the connection for saving.
    ''' </summary>
    Private _dbDc As BrariTro.BrariTroCls = Nothing

    ''' <summary>
    ''' File name and key handed to DefaultLayoutLoad and DefaultLayoutSave, which manage the grid's
    ''' named layouts apart from the per-form XML file.
    ''' </summary>
    Private _UgFilenameT As String = "Ug_NstCut"
    Private _UgKeyT As String = "Standard"

    ''' <summary>
    ''' True from DataLoad_Before until DataLoad_After, so DataRefresh does not start TimerUpdate
    ''' during a load. Most code writes the field directly; the property setter is used only by
    ''' DataLoad's outer error handler.
    ''' </summary>
    Private _InAction As Boolean = False

    Private Property InAction() As Boolean
        Get
            Return _InAction
        End Get
        Set(value As Boolean)
            _InAction = value
        End Set
    End Property


    Private Sub dlgNstCut_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' MyForm.LayoutSave always runs first. The toolbar and grid XML files are written only
            ' when bolLayoutRemove is False and LayoutSave is True, under the same names that
            ' UltraTbsMngInit and UltraGridInit read back.
            Call MyForm.LayoutSave(Me, StU, LayoutSave)

            If Not bolLayoutRemove Then
                If LayoutSave Then
                    Dim strFile As String
                    strFile = PathCombine(ComDocsAppUserDir(), Me.Name & "_" & NameOf(UltraToolbarsManager1) & ".xml")
                    UltraToolbarsManager1.SaveAsXml(strFile, True)

                    strFile = PathCombine(ComDocsAppUserDir(), Me.Name & "_" & UltraGrid1.Name & ".xml")
                    UltraGrid1.DisplayLayout.SaveAsXml(strFile)
                    ' The filter row height is stored separately from the grid XML because
                    ' UltraGridInit reapplies it after LoadFromXml, and only when it is greater
                    ' than zero.
                    StU.Item(Me.Name & ".UltraGrid1.RowHeight") = UltraGrid1.DisplayLayout.Rows.FilterRow.Height
                End If
            End If

            ' Disposed only after the grid layout has been written, since the grid is still bound
            ' to this dataset while its layout is saved.
            If _objDs Is Nothing = False Then
                _objDs.Dispose()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub dlgNstCut_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' The second argument of each string lookup is the built-in fallback text used
            ' throughout the form.
            Me.Icon = Rm.GetIcon("TooldlgNstCut")
            Me.Text = Rm.GetString(Me.Name & "_Text", "Schnittdaten")
            OK_Button.Image = Rm.GetImage("Button_Accept", Size16)
            Cancel_Button.Image = Rm.GetImage("Button_Cancel", Size16)

            Call MyForm.LayoutLoad(Me, StU)

            With TimerUpdate
                .Stop()
                ' Interval read from StA with 500 as default. Timer.Interval must be at least 1,
                ' so zero or negative values are raised to 1; for example, a stored 0 gives a 1 ms
                ' interval.
                Dim lngDataTimerUpdateInterval As Integer = CType(StA.Item("DataTimerUpdateInterval", 500), Integer)
                If lngDataTimerUpdateInterval <= 0 Then lngDataTimerUpdateInterval = 1
                .Interval = lngDataTimerUpdateInterval
            End With

            ' The dataset must exist before the grid is initialised, because both UltraGridInit
            ' and UltraGridInit2 call SetDataBinding on its NestCut table.
            _objDs = New DsNcData : _objDs.Localize()

            Call UltraTbsMngInit()

            ' UltraGridInit returns False when no saved layout file exists (it has already built
            ' the default layout by then) or when loading fails. In that case the named default
            ' layout is tried without showing a dialog.
            If UltraGridInit() = False Then ResetLayoutUg2(False)

            ' Runs after binding so that band 0 already holds the NestCut columns to style.
            Call UltraGridColInit()
            Call StatusStripInit()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraTbsMngInit()
        Try
            Dim dic1 As New Dictionary(Of String, cUT)
            ' Each key beginning with "Tool" is a button; the two function-key shortcuts are F4
            ' for customising and F5 for reloading the rows.
            dic1.Add("ToolCustomize", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.F4, buhide:=False, pli:=Nothing))
            dic1.Add("ToolSortOff", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, buhide:=False, pli:=Nothing))
            dic1.Add("ToolPropertyColumns", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, buhide:=False, pli:=Nothing))
            dic1.Add("ToolPropertyGrid", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, buhide:=False, pli:=Nothing))
            dic1.Add("ToolResetLayoutUg", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, buhide:=False, pli:=Nothing))
            dic1.Add("ToolSaveLayoutUg", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.None, buhide:=False, pli:=Nothing))
            dic1.Add("ToolRowsRefresh", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.F5, buhide:=False, pli:=Nothing))

            ' Popup menu keys begin with "Menu", so the loop below leaves them off the docked
            ' toolbar. UltraGrid1_MouseUp opens these menus by key.
            dic1.Add("MenuPopupRows", New cUT(enumToolType.PopupMenuTool, ToolDisplayStyle.ImageAndText, Shortcut.None, buhide:=False, pli:=Nothing))
            dic1.Add("MenuPopupColumn", New cUT(enumToolType.PopupMenuTool, ToolDisplayStyle.ImageAndText, Shortcut.None, buhide:=False, pli:=New List(Of cUTP)(
                {
                    New cUTP("ToolSortOff", DefaultableBoolean.Default)
                })))
            dic1.Add("MenuPopupProperty", New cUT(enumToolType.PopupMenuTool, ToolDisplayStyle.ImageAndText, Shortcut.None, buhide:=False, pli:=New List(Of cUTP)(
                {
                    New cUTP("ToolSortOff", DefaultableBoolean.Default),
                    New cUTP("ToolPropertyColumns", DefaultableBoolean.True),
                    New cUTP("ToolPropertyGrid", DefaultableBoolean.Default),
                    New cUTP("ToolResetLayoutUg", DefaultableBoolean.True),
                    New cUTP("ToolSaveLayoutUg", DefaultableBoolean.Default),
                    New cUTP("ToolRowsRefresh", DefaultableBoolean.True),
                    New cUTP("ToolCustomize", DefaultableBoolean.True)
                })))


            ' Every dic1 key starting with "Tool" goes onto the single toolbar "TbBar", docked
            ' right. That is seven buttons (customize, sort off, column and grid properties,
            ' layout reset and save, refresh) and none of the three popup menus.
            Dim dic2 As New Dictionary(Of String, cUB)
            Dim pl1 As New List(Of cUTP)
            For Each de1 As KeyValuePair(Of String, cUT) In dic1
                If de1.Key.StartsWith("Tool") Then
                    pl1.Add(New cUTP(de1.Key, DefaultableBoolean.False))
                End If
            Next
            dic2.Add("TbBar", New cUB(DockedPosition.Right, 0, 0, False, False, pl1))

            Dim dic3 As Dictionary(Of String, cURT) = UltraTbsMngInitRibbon()
            Dim li1 As New List(Of String)
            ' Same per-user file that FormClosing writes, so a saved toolbar layout is handed to
            ' UTbsMng.Init. li1 is passed empty.
            Dim strFile As String = PathCombine(ComDocsAppUserDir, Me.Name & "_" & NameOf(UltraToolbarsManager1) & ".xml")
            Call UTbsMng.Init(UltraToolbarsManager1, dic1, dic2, dic3, strFile, li1)
            Call UTbsMng.Localize(UltraToolbarsManager1, Rm, "Camman")
            ' Customising is switched on after Init and Localize, and the restore point is created
            ' last so it captures the fully built and localised toolbars.
            UltraToolbarsManager1.ToolbarSettings.AllowCustomize = DefaultableBoolean.True
            UltraToolbarsManager1.CreateRestorePoint()

            Me._UTbsMngEvent = New UTbsMngEvent(UltraToolbarsManager1)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Builds two ribbon tabs. RibbonTabTool has an Edit group with refresh and a Filter group with
    ''' sort off; RibbonTabLayout has Common, Reset, Save and Menu groups. Each of the seven Tool
    ''' buttons appears in exactly one group.
    ''' </summary>
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)
        Dim dic3 As New Dictionary(Of String, cURT)

        Dim dic4 As New Dictionary(Of String, cURTG)
        dic4.Add("RibbonTabTool_Edit", New cURTG(False,
                                                 New List(Of cUTP)(
                                                 {
                                                     New cUTP("ToolRowsRefresh", DefaultableBoolean.False)
                                                 })))
        dic4.Add("RibbonTabTool_Filter", New cURTG(False,
                                                   New List(Of cUTP)(
                                                   {
                                                       New cUTP("ToolSortOff", DefaultableBoolean.False)
                                                   })))
        dic3.Add("RibbonTabTool", New cURT(False, dic4))

        Dim dic5 As New Dictionary(Of String, cURTG)
        dic5.Add("RibbonTabLayout_Common", New cURTG(False,
                                                     New List(Of cUTP)(
                                                     {
                                                         New cUTP("ToolPropertyColumns", DefaultableBoolean.False),
                                                         New cUTP("ToolPropertyGrid", DefaultableBoolean.False)
                                                     })))
        dic5.Add("RibbonTabLayout_Reset", New cURTG(False,
                                                    New List(Of cUTP)(
                                                    {
                                                        New cUTP("ToolResetLayoutUg", DefaultableBoolean.False)
                                                    })))
        dic5.Add("RibbonTabLayout_Save", New cURTG(False,
                                                   New List(Of cUTP)(
                                                   {
                                                       New cUTP("ToolSaveLayoutUg", DefaultableBoolean.False)
                                                   })))
        dic5.Add("RibbonTabLayout_Menu", New cURTG(False,
                                                   New List(Of cUTP)(
                                                   {
                                                       New cUTP("ToolCustomize", DefaultableBoolean.False)
                                                   })))
        dic3.Add("RibbonTabLayout", New cURT(False, dic5))


        Return dic3
    End Function


    ''' <summary>
    ''' Returns True only when the per-user grid layout file exists and loads without error. Without
    ''' the file it builds the default layout through UltraGridInit2 and returns False, so the
    ''' caller knows no saved layout was applied.
    ''' </summary>
    Private Function UltraGridInit() As Boolean
        Try
            Dim strFile As String = PathCombine(ComDocsAppUserDir, Me.Name & "_" & UltraGrid1.Name & ".xml")
            If IO.File.Exists(strFile) = False Then
                Call UltraGridInit2()
                Return False
            End If

            With UltraGrid1
                .Dock = DockStyle.Fill
                .Text = ""

                ' Bound first, then the saved layout is loaded over the bound band.
                .SetDataBinding(_objDs, "NestCut")

                .DisplayLayout.LoadFromXml(strFile)
                ' A stored height of 0 (the default when nothing was saved) leaves the height from
                ' the XML file unchanged.
                Dim RowHeight As Integer = CType(StU.Item(Me.Name & ".UltraGrid1.RowHeight", 0), Integer)
                If RowHeight > 0 Then
                    .DisplayLayout.Rows.FilterRow.Height = RowHeight
                End If
                ' These settings come after LoadFromXml, so they override whatever the file holds:
                ' edits commit on cell change, a fixed add row sits on top, rows can be deleted
                ' and updated, and filters use Contains and are evaluated on every cell value
                ' change.
                .UpdateMode = UpdateMode.OnCellChange
                .RowUpdateCancelAction = RowUpdateCancelAction.RetainDataAndActivation

                .DisplayLayout.Override.AllowAddNew = AllowAddNew.FixedAddRowOnTop
                .DisplayLayout.Override.AllowDelete = DefaultableBoolean.True
                .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.True
                .DisplayLayout.Override.FilterEvaluationTrigger = FilterEvaluationTrigger.OnCellValueChange
                .DisplayLayout.Override.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Contains
                Call DefaultRowAppearanceGeneral(UltraGrid1, StA)
                Call UseFixedHeaders(UltraGrid1)
            End With

            Return True
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Builds the complete default grid layout. It runs when no saved layout file exists and after
    ''' a successful layout reset.
    ''' </summary>
    Private Sub UltraGridInit2()
        Try
            With UltraGrid1
                .Dock = DockStyle.Fill
                .Text = ""

                .DisplayLayout.ViewStyle = ViewStyle.SingleBand
                .DisplayLayout.ViewStyleBand = ViewStyleBand.Vertical

                'Setings Funktion UltraGrid1
                .DisplayLayout.Override.AllowAddNew = AllowAddNew.FixedAddRowOnTop
                .DisplayLayout.Override.AllowDelete = DefaultableBoolean.True
                .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.True
                ' Lets users copy, paste and undo across several selected cells.
                .DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.Copy Or AllowMultiCellOperation.Paste Or AllowMultiCellOperation.Undo
                .DisplayLayout.Override.RowSelectors = DefaultableBoolean.True
                .DisplayLayout.Override.RowSelectorHeaderStyle = RowSelectorHeaderStyle.SeparateElement
                .DisplayLayout.Override.SelectTypeCol = SelectType.SingleAutoDrag
                .DisplayLayout.Override.AllowColMoving = AllowColMoving.WithinGroup
                .DisplayLayout.Override.AllowColSizing = AllowColSizing.Free
                .DisplayLayout.Override.AllowColSwapping = AllowColSwapping.NotAllowed
                .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
                .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.AllowAll
                .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
                ' Clicking headers sorts on several columns. GetSqlOrderBy later turns these
                ' sorted columns into the ORDER BY of the load query.
                .DisplayLayout.Override.HeaderClickAction = HeaderClickAction.SortMulti
                .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard
                .DisplayLayout.Override.AllowRowFiltering = DefaultableBoolean.True
                .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
                .DisplayLayout.Override.FilterOperandStyle = FilterOperandStyle.Edit
                .DisplayLayout.Override.RowFilterAction = Infragistics.Win.UltraWinGrid.RowFilterAction.Default
                .DisplayLayout.Override.FilterClearButtonLocation = Infragistics.Win.UltraWinGrid.FilterClearButtonLocation.RowAndCell
                .DisplayLayout.Override.FilterOperatorLocation = Infragistics.Win.UltraWinGrid.FilterOperatorLocation.WithOperand
                .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains
                ' Rows are created as they are needed for display, not all at once after binding.
                .DisplayLayout.LoadStyle = LoadStyle.LoadOnDemand

                Call DefaultRowAppearance(UltraGrid1, StA)
                .DisplayLayout.UseScrollWindow = UseScrollWindow.None
                .DisplayLayout.MaxColScrollRegions = 1
                .DisplayLayout.MaxRowScrollRegions = 1
                .UpdateMode = UpdateMode.OnCellChange
                .RowUpdateCancelAction = RowUpdateCancelAction.RetainDataAndActivation

                .DisplayLayout.UseFixedHeaders = True
                ' In this path binding comes after all layout settings, whereas UltraGridInit
                ' binds before loading its file.
                .SetDataBinding(_objDs, "NestCut")
                UseFixedHeaders(UltraGrid1)
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' Order matters: DataLoad_After always runs after DataLoad_Before, because task errors are
    ''' caught inside so grid painting and row sync resume. The outer handler clears InAction when
    ''' Before or After throws, and the Finally block re-enables grid events in every case.
    ''' </summary>
    Public Sub DataLoad()
        Try
            Using New WaitCursor()
                Call DataLoad_Before()
                Try
                    Call DataLoad_Task()
                Catch ex As Exception
                    ' Cleared so that the next DataLoad_Before does not report a task that is
                    ' already gone.
                    _objTask = Nothing
                    MsgBox(ex.ToString, MsgBoxStyle.Critical)
                End Try
                Call DataLoad_After()
            End Using
        Catch ex As Exception
            InAction = False
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            UltraGrid1.EventManager.AllEventsEnabled = True
        End Try
    End Sub
    ''' <summary>
    ''' Grid events, painting and row synchronisation are suspended before the dataset is cleared,
    ''' so clearing and refilling does not raise per-row grid events or redraws.
    ''' </summary>
    Public Sub DataLoad_Before()
        If _objTask Is Nothing = False Then
            MsgBox("DataLoad", MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, "TASK")
        End If
        _InAction = True
        UltraGrid1.EventManager.AllEventsEnabled = False
        UltraGrid1.BeginUpdate()
        UltraGrid1.SuspendRowSynchronization()
        _objDs.Clear()
    End Sub
    ''' <summary>
    ''' Wraps DataLoadAction in a Task registered with MyTask and runs it with the
    ''' TaskTimeoutDataLoad limit. The machine drop-down is rebuilt afterwards because it reads the
    ''' Machine table of _objDs, which the load has just refilled.
    ''' </summary>
    Public Sub DataLoad_Task()
        _objTask = New MyTask(Me, MyTask.enumMyTask.mtForm, Rm.GetString("msg_DataLoad", "Daten laden"))
        _objTask.TaskAdd(New Task(Sub() DataLoadAction(_objTask)))
        _objTask.Run(Me, TaskTimeoutDataLoad)
        _objTask = Nothing

        Call DataLoadUgDropDownCellMachine()
    End Sub
    Public Sub DataLoad_After()
        UltraGrid1.ResumeRowSynchronization()
        UltraGrid1.EndUpdate()
        UltraGrid1.EventManager.AllEventsEnabled = True
        UltraGrid1.Rows.ExpandAll(True)

        _InAction = False
    End Sub
    ''' <summary>
    ''' Runs inside the Task created by DataLoad_Task. Task.CurrentId has a value only inside a
    ''' running task, so calling this directly would throw. Returns the result of the adapter fill.
    ''' </summary>
    Function DataLoadAction(objMyTask As MyTask) As Boolean
        Dim tid As Integer = Task.CurrentId.Value
        If objMyTask Is Nothing = False Then
            ' The progress entry for this load is looked up by the current task id.
            With objMyTask.Item(tid)
                .ProgressState = SolmeFen.LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText
                .ProgressText = "DataLoadAction_" & Me.Name
                .ProgressValue = 0
            End With
        End If

        _objDs.Clear()

        ' Owner is converted to frmNstCfg, so the dialog must be shown with such a form as owner;
        ' otherwise the conversion or the dbDc access throws and the load fails.
        Dim dlgParent As frmNstCfg = Owner
        Dim objDc As BrariTro.BrariTroCls = dlgParent.dbDc
        Dim pf As Data.Common.DbProviderFactory = objDc.Pf
        _dbDc = dlgParent.dbDc
        ' A new connection is built from the owner's provider factory and connection string for
        ' each load and closed in the Finally block below.
        Dim cnn As Data.Common.DbConnection = pf.CreateConnection
        cnn.ConnectionString = dlgParent.dbDc.CnnStr
        If cnn.State = ConnectionState.Closed Then
            cnn.Open()
        End If
        Try

            Dim cmdRecordsTemp As Data.Common.DbCommand = Nothing, strRecordsTemp As String = ""
            Dim cmdNstCut As Data.Common.DbCommand = Nothing, strNstCut As String = ""

            ' After merging DsNcDataMachine, AcceptChanges marks the merged rows as unchanged, so
            ' they do not make HasChanges true.
            _objDs.Merge(DsNcDataMachine)
            _objDs.AcceptChanges()

            strRecordsTemp = "SELECT COUNT(*) FROM NestCut"
            cmdRecordsTemp = pf.CreateCommand
            cmdRecordsTemp.CommandText = strRecordsTemp
            cmdRecordsTemp.Connection = cnn
            BrariTro.clsDbPf.CommandFix(cmdRecordsTemp)

            ' Total row count used by the status text to show when the grid holds fewer rows than
            ' the table.
            _intRecords = Val(cmdRecordsTemp.ExecuteScalar)

            ' The column list comes from the dataset schema. An ORDER BY is added only when StA's
            ' SqlOrderBy is True and the grid has at least one sorted column; an empty result adds
            ' no clause.
            strNstCut = "SELECT " & _objDs.GetStrDataColumns("NESTCUT") & " FROM NestCut"
            cmdNstCut = pf.CreateCommand
            If CBool(StA.Item("SqlOrderBy", False)) Then
                ' The provider type is derived from the command's runtime type name, so the sort
                ' clause matches the database in use.
                Dim strOrderBy As String = GetSqlOrderBy(BrariTro.clsDbPf.GetPfType(cmdNstCut.GetType.ToString))
                If strOrderBy.Length > 0 Then
                    strNstCut = strNstCut & " ORDER BY " & strOrderBy
                End If
            End If
            cmdNstCut.CommandText = strNstCut
            cmdNstCut.Connection = cnn
            BrariTro.clsDbPf.CommandFix(cmdNstCut)
            _objDaNstCut = pf.CreateDataAdapter

            ' AddWithKey brings in the primary key. The command builder below needs a key to
            ' generate update and delete commands.
            _objDaNstCut.MissingSchemaAction = MissingSchemaAction.AddWithKey
            _objDaNstCut.SelectCommand = cmdNstCut

            Dim retDaNstCut As Boolean = SolmeFen.MyTask.DataAdapterFill(objMyTask, _objDaNstCut, _objDs.Tables("NestCut"))

            Dim cbNstCut As Data.Common.DbCommandBuilder = pf.CreateCommandBuilder
            ' The conflict option from clsGlobal decides which original values the generated
            ' update and delete commands check in their WHERE clauses.
            cbNstCut.ConflictOption = clsGlobal.CbConflictOption
            cbNstCut.DataAdapter = _objDaNstCut

            With _objDaNstCut
                ' Commands are generated here, while the connection is open. DataUpdate later
                ' attaches them to its own connection and transaction.
                .InsertCommand = cbNstCut.GetInsertCommand
                .UpdateCommand = cbNstCut.GetUpdateCommand
                .DeleteCommand = cbNstCut.GetDeleteCommand
            End With

            ' Marks every loaded row unchanged, so only edits made afterwards reach DataUpdate.
            _objDs.AcceptChanges()
            Return retDaNstCut
        Finally
            ' Closed whether the count, the fill or the command generation succeeds or throws.
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try
    End Function
    ''' <summary>
    ''' Walks band 0's sorted columns in sort order and skips any without an ascending or descending
    ''' indicator. Example: ColA ascending and ColB descending give "ColA ASC NULLS FIRST, ColB DESC
    ''' NULLS LAST" on Oracle and "ColA ASC, ColB DESC" elsewhere. Returns an empty string when
    ''' nothing is sorted.
    ''' </summary>
    Private Function GetSqlOrderBy(ByVal intPfType As BrariTro.EnumPfType) As String
        Dim li As New List(Of String)
        Dim sc As Infragistics.Win.UltraWinGrid.SortedColumnsCollection = UltraGrid1.DisplayLayout.Bands(0).SortedColumns
        Dim ss As Infragistics.Win.UltraWinGrid.SortIndicator
        Dim strOrderBy1 As String
        Dim strOrderBy2 As String
        For Each col As UltraGridColumn In sc
            ss = col.SortIndicator
            If ss = Infragistics.Win.UltraWinGrid.SortIndicator.Ascending Then
                ' For Oracle the null placement is reversed from its default, so nulls come first
                ' in ascending order and last in descending order.
                If intPfType = BrariTro.EnumPfType.Oracle Or intPfType = BrariTro.EnumPfType.OracleManaged Then
                    strOrderBy2 = "ASC NULLS FIRST"
                Else
                    strOrderBy2 = "ASC"
                End If
                ' Column keys are used verbatim as SQL column names, so grid keys must match the
                ' NestCut column names.
                strOrderBy1 = String.Format("{0} {1}", col.Key, strOrderBy2)
                li.Add(strOrderBy1)
            ElseIf ss = Infragistics.Win.UltraWinGrid.SortIndicator.Descending Then
                If intPfType = BrariTro.EnumPfType.Oracle Or intPfType = BrariTro.EnumPfType.OracleManaged Then
                    strOrderBy2 = "DESC NULLS LAST"
                Else
                    strOrderBy2 = "DESC"
                End If
                strOrderBy1 = String.Format("{0} {1}", col.Key, strOrderBy2)
                li.Add(strOrderBy1)
            End If
        Next
        If li.Count = 0 Then
            Return ""
        End If
        Return Join(li.ToArray, ", ")
    End Function

    ''' <summary>
    ''' Every column is editable. CutMachine uses DropDownValidate, so its entries are checked
    ''' against the value list set by DataLoadUgDropDownCellMachine.
    ''' </summary>
    Private Sub UltraGridColInit()
        Try
            For Each uCol As UltraGridColumn In UltraGrid1.DisplayLayout.Bands(0).Columns
                Dim strKey As String = uCol.Key
                Select Case strKey
                    Case "CutMachine"
                        uCol.CellActivation = Activation.AllowEdit
                        uCol.Style = ColumnStyle.DropDownValidate

                    Case Else
                        uCol.CellActivation = Activation.AllowEdit
                        uCol.Style = ColumnStyle.Edit
                End Select
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a one-column table whose primary key is Machine and merges the dataset's Machine
    ''' table into it. MissingSchemaAction.Ignore drops every other column, and the key merges
    ''' duplicate names: source values A, A, B give two list entries.
    ''' </summary>
    Private Sub DataLoadUgDropDownCellMachine()
        Try
            Dim dt As New DataTable("Machine")

            With dt
                .Columns.Add("Machine")

                ' VB array bound 0 means one element, so the key consists of the Machine column
                ' alone.
                Dim PrimaryKeyColumns(0) As DataColumn
                For i As Integer = 0 To PrimaryKeyColumns.Length - 1
                    PrimaryKeyColumns(i) = .Columns(i)
                Next
                .PrimaryKey = PrimaryKeyColumns
            End With

            dt.Merge(_objDs.Tables("Machine"), False, MissingSchemaAction.Ignore)
            dt.AcceptChanges()

            Dim uCol As UltraGridColumn = UltraGrid1.DisplayLayout.Bands(0).Columns("CutMachine")
            Dim udd As UltraDropDown = Nothing

            ' On a reload the existing drop-down is reused and only given a new data source; on
            ' the first load one is created with cell and row borders turned off.
            If IsNothing(uCol.ValueList) Then
                udd = New Infragistics.Win.UltraWinGrid.UltraDropDown
                udd.DisplayLayout.Override.BorderStyleCell = Infragistics.Win.UIElementBorderStyle.None
                udd.DisplayLayout.Override.BorderStyleRow = Infragistics.Win.UIElementBorderStyle.None

            Else
                udd = uCol.ValueList
            End If

            udd.Name = uCol.Key

            udd.DataSource = dt
            udd.ValueMember = "Machine"
            udd.DisplayMember = "Machine"


            udd.DisplayLayout.Bands(0).ColHeadersVisible = False
            udd.DisplayLayout.AutoFitStyle = AutoFitStyle.ExtendLastColumn
            uCol.ValueList = udd
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' UpdateData first commits any pending grid edit to the dataset, so HasChanges sees it.
    ''' Nothing is written when there are no changes. Called after row inserts, updates and deletes,
    ''' on a left click on a row selector and from the ToolSave key.
    ''' </summary>
    Private Sub DataSave()
        Try
            UltraGrid1.UpdateData()

            If _objDs Is Nothing Then Exit Sub
            If _objDs.HasChanges = False Then Exit Sub
            Me.UseWaitCursor = True
            DataUpdate()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
        End Try
    End Sub

    ''' <summary>
    ''' Depends on _objDaNstCut and _dbDc from an earlier DataLoadAction. All three commands share
    ''' one new connection and one transaction. Returns True on success; an early exit leaves the
    ''' Boolean default False, and errors are shown in a message box.
    ''' </summary>
    Public Function DataUpdate() As Boolean
        Try
            If _objDs.HasChanges = False Then Exit Function

            Dim ch As DataTable = Nothing

            If _objDs.Tables("NestCut") Is Nothing Then Exit Function
            ch = _objDs.Tables("NestCut").GetChanges
            If ch Is Nothing = False Then
                Dim cnn As Data.Common.DbConnection = _dbDc.Pf.CreateConnection
                cnn.ConnectionString = _dbDc.CnnStr
                If cnn.State = ConnectionState.Closed Then
                    cnn.Open()
                End If


                With _objDaNstCut
                    .InsertCommand.Connection = cnn
                    .UpdateCommand.Connection = cnn
                    .DeleteCommand.Connection = cnn
                    Dim trans As Data.Common.DbTransaction = cnn.BeginTransaction
                    Try
                        _objDaNstCut.DeleteCommand.Transaction = trans
                        _objDaNstCut.InsertCommand.Transaction = trans
                        _objDaNstCut.UpdateCommand.Transaction = trans

                        ' The adapter receives a GetChanges copy, so the rows in the bound table
                        ' keep their row states until AcceptChanges runs after the commit.
                        _objDaNstCut.Update(_objDs.Tables("NestCut").GetChanges)
                        trans.Commit()
                        ' Accepting after the commit stops the same rows from being sent again by
                        ' the next DataSave.
                        _objDs.Tables("NestCut").AcceptChanges()
                    Catch ex As Exception
                        trans.Rollback()
                        ' On failure the transaction is rolled back and every pending edit in
                        ' NestCut is discarded, not only the failing row. The grid then shows the
                        ' original values again, and the exception goes to the outer handler.
                        _objDs.Tables("NestCut").RejectChanges()
                        Throw
                    Finally
                        If cnn.State = ConnectionState.Open Then
                            cnn.Close()
                        End If
                    End Try
                End With
            End If

            ' Accepts changes across the whole dataset, so pending changes in other tables are
            ' cleared as well.
            _objDs.AcceptChanges()
            Return True
        Catch ex As Exception
            Dim typModule As Type = System.Reflection.MethodBase.GetCurrentMethod().DeclaringType  'get the class of the method
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Function
    Public Sub Clear()
    End Sub
    Public Sub SaveLayout()
        Try
            If bolLayoutRemove = False AndAlso LayoutSave Then
                Dim strFile As String
                strFile = PathCombine(
                        ComDocsAppUserDir(),
                        String.Format("{0}_{1}.xml", Me.Name, "UltraDockManager1"))
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Runs only when CharacterCasingCount is not zero. It finds the column's LayCol row through
    ''' clsNst.GetLayColName and applies that row's CharacterCasing to the cell value. Columns with
    ''' no matching row are left alone, and exceptions are swallowed so an edit is never
    ''' interrupted.
    ''' </summary>
    Private Sub UltraGrid1_AfterCellUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellUpdate
        Try
            If CharacterCasingCount = 0 Then Return
            Dim uk As String = clsNst.GetLayColName(e.Cell.Column.Key)
            Dim dr As DataRow = clsGlobal.DsLayCols.Tables("LayCol").Rows.Find(uk)
            If IsNothing(dr) Then Return
            Dim cc As CharacterCasing = CType(dr.Item("CharacterCasing"), CharacterCasing)
            CellValueCharacterCasing(e.Cell, cc)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Inserts and deletes are written to the database immediately through DataSave.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowInsert(sender As Object, e As RowEventArgs) Handles UltraGrid1.AfterRowInsert
        Call DataSave()
    End Sub
    Private Sub UltraGrid1_AfterRowsDeleted(sender As Object, e As EventArgs) Handles UltraGrid1.AfterRowsDeleted
        Call DataSave()
    End Sub

    Private Sub UltraGrid1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UltraGrid1.KeyUp
        Try
            ' VB evaluates the comparison before And, so this means Ctrl held and key A: select
            ' all rows. F3 goes to the filter row.
            If e.Control And e.KeyCode = Keys.A Then
                SelectAll(UltraGrid1)
            ElseIf e.KeyCode = Keys.F3 Then
                FilterRowF3(UltraGrid1)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' Hit-tests the last element the mouse entered. A click outside any cell leaves edit mode, and
    ''' a data cell still in edit mode ends processing. Otherwise right clicks open the property,
    ''' row or column popup depending on where they land, and a left click on a row selector saves.
    ''' </summary>
    Private Sub UltraGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseUp
        Try
            Dim ug As UltraGrid = CType(sender, UltraGrid)
            Dim uie As Infragistics.Win.UIElement = ug.DisplayLayout.UIElement.LastElementEntered

            If uie Is Nothing Then Exit Sub

            Dim ch As ColumnHeader = CType(uie.GetContext(GetType(ColumnHeader)), ColumnHeader)

            Dim uce As UltraGridCell
            uce = CType(uie.GetContext(GetType(UltraGridCell)), UltraGridCell)
            If uce Is Nothing = True Then
                ug.PerformAction(UltraGridAction.ExitEditMode)
            End If

            If IsNothing(ug.ActiveCell) = False Then
                If ug.ActiveCell.IsDataCell AndAlso ug.ActiveCell.IsInEditMode Then
                    ' Datenzelle?
                    Exit Sub
                End If
            End If
            ' The row selector header or the corner where the row and column regions meet opens
            ' the property menu.
            If TypeOf uie Is RowSelectorHeaderUIElement Or TypeOf uie Is RowColRegionIntersectionUIElement Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    UltraToolbarsManager1.ShowPopup("MenuPopupProperty")
                End If
            ElseIf TypeOf (uie) Is RowSelectorUIElement Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    ' Rechte Maustaste
                    Dim ur As UltraGridRow = ug.ActiveRow
                    If ur Is Nothing Then Exit Sub
                    ' The rows menu appears only for band 0 rows.
                    If ur.Band.Index = 0 Then
                        UltraToolbarsManager1.ShowPopup("MenuPopupRows")
                    End If
                ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
                    Call DataSave()
                End If

            ElseIf TypeOf (uie) Is TextUIElement And ch Is Nothing = False Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    ' Rechte Maustaste
                    UltraToolbarsManager1.ShowPopup("MenuPopupColumn")
                End If

            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Dispatches on the tool key. ToolRowsRefresh reloads through DataLoad, which clears _objDs
    ''' first, so edits not yet written by DataUpdate are lost. Keys with no branch are shown in a
    ''' message box.
    ''' </summary>
    Private Sub UltraToolbarsManager1_ToolClick(sender As Object, e As ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            If e.Tool.Key = "" Then
            ElseIf e.Tool.Key = "ToolCustomize" Then
                UltraToolbarsManager1.Customize()

            ElseIf e.Tool.Key = "ToolEdit" Then

            ElseIf e.Tool.Key = "ToolSave" Then
                Call DataSave()
            ElseIf e.Tool.Key = "ToolSortOff" Then
                UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Clear()

            ElseIf e.Tool.Key = "ToolPropertyColumns" Then
                ShowPropertyColumns(UltraGrid1, UGrid.enumGridLayoutMode.Table, 0)
            ElseIf e.Tool.Key = "ToolPropertyGrid" Then
                ShowPropertyGrid(UltraGrid1, UGrid.enumGridLayoutMode.Table, False, -1, StU, LayoutSave)
            ElseIf e.Tool.Key = "ToolResetLayoutUg" Then
                ResetLayoutUg()
            ElseIf e.Tool.Key = "ToolSaveLayoutUg" Then
                SaveLayoutUg()
            ElseIf e.Tool.Key = "ToolRowsRefresh" Then
                DataLoad()
            Else
                MsgBox(e.Tool.Key)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' StatusStrip Initialisierung
    ''' </summary>
    Private Sub StatusStripInit()
        ' Adds six items named Status, Progress, Select, Filter, Sort and Space; StatusStripText
        ' finds them by these names. Status springs to fill the spare width, Progress starts
        ' hidden, and Space keeps a fixed width of 155.
        Try
            Dim stb As System.Windows.Forms.ToolStripStatusLabel = Nothing
            stb = New ToolStripStatusLabel
            stb.Name = "Status"
            stb.Spring = True
            stb.TextAlign = ContentAlignment.MiddleLeft
            stb.Text = ""
            StatusStrip1.Items.Add(stb)

            Dim stb1 As New ToolStripProgressBar
            stb1.Name = "Progress"
            stb1.Visible = False
            StatusStrip1.Items.Add(stb1)

            stb = New ToolStripStatusLabel
            stb.Name = "Select"
            stb.TextAlign = ContentAlignment.MiddleLeft
            stb.Text = ""
            stb.BorderSides = ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(stb)

            stb = New ToolStripStatusLabel
            stb.Name = "Filter"
            stb.TextAlign = ContentAlignment.MiddleLeft
            stb.Text = ""
            stb.BorderSides = ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(stb)

            stb = New ToolStripStatusLabel
            stb.Name = "Sort"
            stb.TextAlign = ContentAlignment.MiddleLeft
            stb.Text = ""
            stb.BorderSides = ToolStripStatusLabelBorderSides.Left
            StatusStrip1.Items.Add(stb)

            stb = New ToolStripStatusLabel
            stb.Name = "Space"
            stb.TextAlign = ContentAlignment.MiddleLeft
            stb.Text = ""
            stb.BorderSides = ToolStripStatusLabelBorderSides.Left
            stb.AutoSize = False
            stb.Width = 155
            StatusStrip1.Items.Add(stb)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Row number is the active row's visible index plus one, or 0 without an active row. Example:
    ''' 120 rows in the table and 80 filtered in gives the tomato-coloured text with 80 and 120;
    ''' once all 120 are shown the normal colour and shorter text are used. The Filter item shows
    ''' True whenever the total and filtered-in counts differ.
    ''' </summary>
    Private Sub StatusStripText()
        Try
            Dim li_rad As Integer = 0
            If Not UltraGrid1.ActiveRow Is Nothing Then
                li_rad = UltraGrid1.ActiveRow.VisibleIndex + 1
            End If
            With StatusStrip1
                'Status melden
                If UltraGrid1.Rows.FilteredInRowCount < _intRecords Then
                    .Items("Status").ForeColor = Color.Tomato
                    .Items("Status").Text = Rm.GetString("Status_Status_FillCancel", "Datensatz: {0} von {1} abgerufenen von {2}!", li_rad, UltraGrid1.Rows.FilteredInRowCount, _intRecords)
                Else
                    .Items("Status").ForeColor = SystemColors.ControlText
                    .Items("Status").Text = Rm.GetString("Status_Status", "Datensatz: {0} von {1}", li_rad, UltraGrid1.Rows.FilteredInRowCount)
                End If

                .Items("Select").Text = Rm.GetString("Status_Select", "Markiert: {0}", UltraGrid1.Selected.Rows.Count)
                .Items("Filter").Text = Rm.GetString("Status_Filter", "Gefilter: {0}", Not UltraGrid1.Rows.Count - UltraGrid1.Rows.FilteredInRowCount = 0)
                .Items("Sort").Text = Rm.GetString("Status_Sort", "Sortiert: {0}", UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Count)
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Updates the status strip, then restarts TimerUpdate only when no load is in progress.
    ''' Stopping first means each call begins a full new interval.
    ''' </summary>
    Private Sub DataRefresh()
        Try
            Call StatusStripText()
            With TimerUpdate
                .Stop()
                If _InAction = False Then .Start()
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub UltraGrid1_AfterRowActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.AfterRowActivate
        Try
            Dim ug As UltraGrid = CType(sender, UltraGrid)
            Call ChangeActiveRowAppearance(ug, StA)
            ' The active-row appearance and the status text are refreshed on each row activation.
            sender = ug
            Call DataRefresh()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Invalid cell input raises no error dialog and the cell goes back to its original value.
    ''' </summary>
    Private Sub UltraGrid1_CellDataError(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellDataErrorEventArgs) Handles UltraGrid1.CellDataError
        e.RaiseErrorEvent = False
        e.RestoreOriginalValue = True
    End Sub
    Private Sub dlgNstCut_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Try
            ' Paints the form before DataLoad runs, so the dialog appears fully drawn while the
            ' rows load.
            Update()
            Call DataLoad()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        Try
            ' Cancel and OK both just set DialogResult and close; saving has already happened row
            ' by row.
            Me.DialogResult = DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub OK_Button_Click(sender As Object, e As EventArgs) Handles OK_Button.Click
        Try
            Me.DialogResult = DialogResult.OK
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub ResetLayoutUg()
        Try
            ' The default grid layout is rebuilt only when ResetLayoutUg2 returns True.
            If ResetLayoutUg2(True) Then UltraGridInit2()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Function ResetLayoutUg2(showDlg As Boolean) As Boolean
        ' The list holds only the NestCut table name; the dialog flag is passed on to
        ' DefaultLayoutLoad.
        Dim lit1 As New List(Of String) From {_objDs.Tables("NestCut").TableName}
        Return DefaultLayoutLoad(_UgFilenameT, StU, LayoutSave, StL, UltraGrid1, _UgKeyT, lit1, showDlg)
    End Function

    Private Sub SaveLayoutUg()
        Try
            ' Saves the grid under the same file name and key that ResetLayoutUg2 loads from.
            Dim lit1 As New List(Of String) From {_objDs.Tables("NestCut").TableName}
            DefaultLayoutSave(_UgFilenameT, StU, LayoutSave, StL, UltraGrid1, _UgKeyT, lit1)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Returns the DataRow behind the active grid row through its DataRowView, or Nothing when
    ''' there is no active row or it is not a data row.
    ''' </summary>
    Private Function GetActiveDataRow() As DataRow

        With UltraGrid1
            If .ActiveRow Is Nothing = False AndAlso .ActiveRow.IsDataRow Then
                Dim dv As DataRowView = .ActiveRow.ListObject
                Return dv.Row
            End If
        End With
        Return Nothing
    End Function

    Private Sub TimerUpdate_Tick(sender As Object, e As EventArgs) Handles TimerUpdate.Tick
        Try
            ' Each tick just stops the timer, so after a DataRefresh it fires only once.
            TimerUpdate.Stop()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_AfterRowUpdate(sender As Object, e As RowEventArgs) Handles UltraGrid1.AfterRowUpdate
        ' Each row the grid commits to the dataset is written to the database at once.
        Call DataSave()
    End Sub

    Private Sub UltraGrid1_AfterSelectChange(sender As Object, e As AfterSelectChangeEventArgs) Handles UltraGrid1.AfterSelectChange
        Try
            Dim ug As UltraGrid = CType(sender, UltraGrid)
            ' Selection changes refresh the active-row appearance and the status counts in the
            ' same way as row activation.
            Call ChangeActiveRowAppearance(ug, StA)
            sender = ug
            Call DataRefresh()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
