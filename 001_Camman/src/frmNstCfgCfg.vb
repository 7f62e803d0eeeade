' Sets up and fills a form that edits nesting settings for the current workstation and user
' (`_WsId`, `_UserId`) in a three-level grid: a root `NestCfg` band with order and sheet child
' bands. `UltraGridInit2` binds `UltraGrid1` to `_objDs`, and `DataLoadAction` later reads bands 1
' and 2 to choose the columns it selects, so the binding must exist before any load. `DataLoad`
' runs in a fixed order: `DataLoad_Before` freezes the grid and clears `_objDs`, `DataLoad_Task`
' runs `DataLoadAction` inside a `MyTask`, and `DataLoad_After` unfreezes the grid.
' `DataLoadAction` fills the tables and also builds the three data adapters (`_objDaNstCfg`,
' `_objDaNstCfgOrd`, `_objDaNstCfgSht`) that are kept for writing edits back.
Imports System.Data.Common
Imports SolmeFen
Imports MelneNor
Imports MelneNor.clsEnum
Imports BrariTro
Imports BrariTro.clsDbPf
Imports GalbeVex.GalbeVexSerializeClass
Imports MelneNorSettings
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports PluginIface

Partial Public Class frmNstCfg
    Inherits System.Windows.Forms.Form
    Implements IFrmData

    ''' <summary>
    ''' Configures the grid's layout, editing and filtering, then binds it and adjusts the child
    ''' bands. The band lookups by key further down only work after `SetDataBinding`, because bands
    ''' are created from the dataset's tables and relations. Errors are shown in a message box and
    ''' not passed to the caller.
    ''' </summary>
    Private Sub UltraGridInit2()
        Try
            With UltraGrid1
                .Dock = DockStyle.Fill
                .Text = ""

                .DisplayLayout.ViewStyle = ViewStyle.MultiBand
                .DisplayLayout.ViewStyleBand = ViewStyleBand.Vertical

                .DisplayLayout.Override.AllowAddNew = AllowAddNew.Yes
                .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.True
                .DisplayLayout.Override.AllowDelete = DefaultableBoolean.True

                .DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.All
                .DisplayLayout.Override.RowSelectors = DefaultableBoolean.True
                .DisplayLayout.Override.RowSelectorHeaderStyle = RowSelectorHeaderStyle.SeparateElement
                .DisplayLayout.Override.SelectTypeCol = SelectType.SingleAutoDrag
                .DisplayLayout.Override.AllowColMoving = AllowColMoving.WithinGroup
                .DisplayLayout.Override.AllowColSizing = AllowColSizing.Free
                .DisplayLayout.Override.AllowColSwapping = AllowColSwapping.NotAllowed

                .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll
                .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.AllowAll
                .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.AllowAll

                .DisplayLayout.Override.HeaderClickAction = HeaderClickAction.SortMulti
                .DisplayLayout.Override.HeaderStyle = HeaderStyle.Standard

                .DisplayLayout.Override.FilterUIType = FilterUIType.FilterRow
                .DisplayLayout.Override.FilterOperandStyle = FilterOperandStyle.Combo
                .DisplayLayout.Override.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Contains
                .DisplayLayout.Override.FilterOperatorDropDownItems = FilterOperatorDropDownItems.Contains
                .DisplayLayout.Override.FilterEvaluationTrigger = FilterEvaluationTrigger.OnCellValueChange

                .DisplayLayout.Override.CellMultiLine = DefaultableBoolean.True

                .DisplayLayout.LoadStyle = LoadStyle.LoadOnDemand 'if LoadStyle we need Hierarchical DataSet XML

                UGrid.DefaultRowAppearance(UltraGrid1, StA)

                .DisplayLayout.UseFixedHeaders = False 'Capture FixedHeaders
                .DisplayLayout.UseScrollWindow = UseScrollWindow.None
                .DisplayLayout.MaxColScrollRegions = 1
                .DisplayLayout.MaxRowScrollRegions = 1

                .UpdateMode = UpdateMode.OnRowChangeOrLostFocus 'Commit Update if every Focus Change
                ' If a row update is cancelled, the user's edited values and the active row are
                ' kept instead of being reverted.
                .RowUpdateCancelAction = RowUpdateCancelAction.RetainDataAndActivation

                '!!!ACHTUNG scheint sonst in ValueList ungebunden und dann stürzt Tabelle eine Ebene höher ab damit geht Bildlaufleiste nicht und es wird alle Nesten eingeblendet
                .DisplayLayout.ValueLists.Clear()

                ' The binding creates band 0 from the `NestCfg` table and child bands named after
                ' the dataset relations, for example `FK_NestCfgOrd_NestCfg`.
                .SetDataBinding(_objDs, "NestCfg")

                Dim b As UltraGridBand
                ' Child bands get a caption from the resource manager with the key `"Camman_" &
                ' band key & "_Caption"`, falling back to the band key itself. For example, band
                ' `FK_NestCfgSheet_NestCfg` looks up `Camman_FK_NestCfgSheet_NestCfg_Caption`.
                For Each b In .DisplayLayout.Bands
                    If b.Index > 0 AndAlso b.Key.ToLower <> "NestCfg" Then
                        b.HeaderVisible = True 'Alle Caption Einrückungen abschalten
                        b.Header.Caption = Rm.GetString("Camman_" & b.Key & "_Caption", b.Key)
                        b.Header.Appearance.TextHAlign = HAlign.Left
                    End If
                Next

                ' Fixed headers are applied after the band headers above are configured.
                UGrid.UseFixedHeaders(UltraGrid1)

                ' The root band allows no row filtering, while the order and sheet bands filter
                ' with combo operands. The alternate row colors `ColorOrd` and `ColorSht` let the
                ' user tell order rows from sheet rows.
                With .DisplayLayout.Bands("NestCfg")
                    .Override.AllowRowFiltering = DefaultableBoolean.False
                    .Override.FilterUIType = FilterUIType.FilterRow
                    .Override.FilterOperandStyle = FilterOperandStyle.None
                End With

                With .DisplayLayout.Bands("FK_NestCfgOrd_NestCfg")
                    .Override.AllowRowFiltering = DefaultableBoolean.True
                    .Override.FilterUIType = FilterUIType.FilterRow
                    .Override.FilterOperandStyle = FilterOperandStyle.Combo
                    .Override.RowAlternateAppearance.BackColor = ColorOrd
                End With

                With .DisplayLayout.Bands("FK_NestCfgSheet_NestCfg")
                    .Override.AllowRowFiltering = DefaultableBoolean.True
                    .Override.FilterUIType = FilterUIType.FilterRow
                    .Override.FilterOperandStyle = FilterOperandStyle.Combo
                    .Override.RowAlternateAppearance.BackColor = ColorSht
                End With
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the window title (falling back to "Nesten"), the toolbar texts under the "Camman"
    ''' prefix, and the dataset's own localized texts.
    ''' </summary>
    Private Sub FormLocalize() '30.10.2019
        Try
            Me.Text = Rm.GetString("frmNstCfg_Text", "Nesten")

            '---UltraToolbarsManager1---
            UTbsMng.Localize(UltraToolbarsManager1, Rm, "Camman")

            _objDs.Localize()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Each call builds a new BrariTroCls and replaces _dbDc, _pf, _cnnStr and _cnn. Exceptions go to the
    ''' caller.
    ''' </summary>
    Public Sub ProviderFactoryInit()
        Try
            _dbDc = New BrariTroCls(CStr(StA("DcCnn")))
            _dbDc.Init()
            _pf = _dbDc.Pf
            _cnnStr = _dbDc.CnnStr
            _cnn = _pf.CreateConnection
            _cnn.ConnectionString = _cnnStr
        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' The task's exceptions are caught inside, so `DataLoad_After` still runs and the grid is
    ''' unfrozen. `_objTask` is also cleared there so the next `DataLoad_Before` does not report a
    ''' leftover task. Errors from `DataLoad_Before` or `DataLoad_After` reach the outer handler,
    ''' which clears the busy flag. `Finally` re-enables grid events even when `DataLoad_After`
    ''' never ran.
    ''' </summary>
    Public Sub DataLoad() Implements IFrmData.DataLoad
        Try
            ' The wait cursor is restored when the `Using` block is disposed, including when an
            ' exception leaves it.
            Using New WaitCursor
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
    ''' A non-empty `_objTask` means an earlier load's task is still registered. This only raises a
    ''' system-modal notice, and the load still goes on. Grid events, painting and row
    ''' synchronization are switched off before `_objDs.Clear` so that emptying the tables does not
    ''' fire per-row grid work.
    ''' </summary>
    Public Sub DataLoad_Before()
        If _objTask IsNot Nothing Then
            MsgBox("DataLoad", MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, "TASK")
        End If

        _InAction = True
        UltraGrid1.EventManager.AllEventsEnabled = False
        UltraGrid1.BeginUpdate()
        UltraGrid1.SuspendRowSynchronization()
        If _bl Is Nothing Then
            _dv.RowFilter = "Filename Is Null"
        Else
            _bl.Index = -1
        End If
        _objDs.Clear()
    End Sub

    ''' <summary>
    ''' Wraps `DataLoadAction` in a `Task` inside a `MyTask` with a localized message and runs it
    ''' under the timeout `clsGlobal.TaskTimeoutDataLoad`.
    ''' </summary>
    Public Sub DataLoad_Task()
        _objTask = New MyTask(Me, MyTask.enumMyTask.mtForm, Rm.GetString("msg_DataLoad", "Daten laden"))
        ' The lambda reads `_objTask` when it runs, so the field must keep pointing at this task
        ' until `Run` returns. It is reset only afterwards; on an exception `DataLoad` resets it
        ' instead.
        _objTask.TaskAdd(New Task(Function() DataLoadAction(_objTask)))
        _objTask.Run(Me, clsGlobal.TaskTimeoutDataLoad)
        _objTask = Nothing
    End Sub

    ''' <summary>
    ''' Undoes `DataLoad_Before` in reverse order and expands every row, including nested ones. The
    ''' machine drop-down is loaded after the busy flag is cleared.
    ''' </summary>
    Public Sub DataLoad_After()
        UltraGrid1.ResumeRowSynchronization()
        UltraGrid1.EndUpdate()
        UltraGrid1.EventManager.AllEventsEnabled = True
        UltraGrid1.Rows.ExpandAll(True)
        _InAction = False

        DataLoadUgDropDownCellMachine()
    End Sub

    ''' <summary>
    ''' Must run inside a `Task`: `Task.CurrentId` is `Nothing` outside one, and `.Value` would then
    ''' throw. The result is only the return value of the last `DataTableLoad` (the sheet table);
    ''' the results of the earlier loads are not combined into it.
    ''' </summary>
    Public Function DataLoadAction(ByVal objMyTask As MyTask) As Boolean 'As Boolean => for Start New Task
        'Brauchen wir hier um neue Connection zu öffnen, alle anderen Connections sind bereits belegt (CAD-RO-Batch)
        'Use des Patterns wie in frm_Load von frmRtl um Column Attribute zu checken
        '-----------------------------------------------------------------------------------------------

        '-- Initialize Progress of MyTask
        Dim intTaskId As Integer = Task.CurrentId.Value
        If objMyTask IsNot Nothing Then
            With objMyTask(intTaskId)
                .ProgressState = SolmeFen.LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText Or SolmeFen.LorvotroProgressChangedEventArgs.ProgressStateType.ProgressValue Or SolmeFen.LorvotroProgressChangedEventArgs.ProgressStateType.ProgressMax
                .ProgressText = "DataLoadAction_" & Name
                .ProgressValue = 0
                .ProgressMax = 100
            End With
        End If

        ' Empties the tables again so the merges and loads below start from no rows.
        _objDs.Clear()

        '-- Open Connection
        ProviderFactoryInit()
        Dim cnn As DbConnection = _dbDc.Pf.CreateConnection
        cnn.ConnectionString = _dbDc.CnnStr
        Try
            If cnn.State = ConnectionState.Closed Then cnn.Open()

            '-- Declare Command
            Dim cmd As DbCommand = Nothing
            Dim strSql As String = ""

            '-- Fill MACHINE Table
            ' damit wird kein DbDataAdapter benötigt!
            _objDs.Tables("MACHINE").Merge(DsNcDataMachine.Tables("MACHINE"))
            _objDs.Tables("MACHINE").AcceptChanges()

            '-- Prüfen ob Record in NESTCFG vorhanden
            strSql = _
                "SELECT COUNT(*) FROM NestCfg " & _
                "WHERE CfgWsId=@CfgWsId AND CfgUserId=@CfgUserId"
            cmd = _dbDc.Pf.CreateCommand
            cmd.CommandText = strSql
            cmd.Connection = cnn
            cmd.Parameters.Add(CreateParameter(cmd, "@CfgWsId", DbType.String, 50, _WsId))
            cmd.Parameters.Add(CreateParameter(cmd, "@CfgUserId", DbType.String, 50, _UserId))
            CommandFix(cmd)
            ' `NZ` turns a DBNull result into 0. With no row for this workstation/user pair, a row
            ' holding only the two keys is inserted, so the select below returns at least one root
            ' row.
            If CInt(clsGlobal.NZ(cmd.ExecuteScalar, 0)) = 0 Then
                strSql = _
                    "INSERT INTO NestCfg (CfgWsId, CfgUserId) " & _
                    "VALUES(@CfgWsId, @CfgUserId)"
                cmd = _dbDc.Pf.CreateCommand
                cmd.CommandText = strSql
                cmd.Connection = cnn
                cmd.Parameters.Add(CreateParameter(cmd, "@CfgWsId", DbType.String, 50, _WsId))
                cmd.Parameters.Add(CreateParameter(cmd, "@CfgUserId", DbType.String, 50, _UserId))
                CommandFix(cmd)
                cmd.ExecuteNonQuery()
            End If

            '------------------------- NESTCFG ------------------------------------------

            '-- SELECT NESTCFG
            strSql = _
                "SELECT " & _objDs.GetStrDataColumns("NESTCFG", "") & " " & _
                "FROM NestCfg " & _
                "WHERE CfgWsId=@CfgWsId AND CfgUserId=@CfgUserId"
            cmd = _dbDc.Pf.CreateCommand
            cmd.CommandText = strSql
            cmd.Connection = cnn
            cmd.Parameters.Add(CreateParameter(cmd, "@CfgWsId", DbType.String, 50, _WsId))
            cmd.Parameters.Add(CreateParameter(cmd, "@CfgUserId", DbType.String, 50, _UserId))
            CommandFix(cmd)
            MyTask.DataTableLoad(objMyTask, cmd, _objDs.Tables("NestCfg"))

            '-- INSERT, UPDATE, DELETE NESTCFG
            Dim cb As DbCommandBuilder = _dbDc.Pf.CreateCommandBuilder
            cb.ConflictOption = clsGlobal.CbConflictOption
            strSql = _
                "SELECT " & _objDs.GetStrDataColumns("NESTCFG", "") & " " & _
                "FROM NestCfg " & _
                "WHERE CfgWsId IS NULL AND CfgUserId IS NULL"
            cmd = _dbDc.Pf.CreateCommand
            cmd.CommandText = strSql
            cmd.Connection = cnn
            _objDaNstCfg = _dbDc.Pf.CreateDataAdapter
            cb.DataAdapter = _objDaNstCfg
            With _objDaNstCfg
                ' `AddWithKey` brings primary key information into any schema the adapter adds.
                .MissingSchemaAction = MissingSchemaAction.AddWithKey
                .SelectCommand = cmd
                .InsertCommand = cb.GetInsertCommand
                .UpdateCommand = cb.GetUpdateCommand
                .DeleteCommand = cb.GetDeleteCommand
            End With

            '------------------------- NESTCFGORD ---------------------------------------

            '-- SELECT NESTCFGORD
            Dim lst As New List(Of String)
            For Each c As UltraGridColumn In UltraGrid1.DisplayLayout.Bands(1).Columns
                If Not c.Key.ToLower.StartsWith("cfg") Then 'Columns Table NestCfgOrd all "CfgOrd..." => Ohne Join nur Sortierinformationen
                    If c.Key.ToLower = "filename" Then
                        lst.Add("d." & c.Key) 'Primary Table of FromTable
                    ElseIf c.Key.ToLower = "machine" Then
                        lst.Add("d." & c.Key) 'Primary Table of FromTable
                    ElseIf c.Key.ToLower = "datatype" Then
                        lst.Add("d." & c.Key) 'Primary Table of FromTable
                    ElseIf c.Key.ToLower = "nestrotation" Then
                        lst.Add("d." & c.Key) 'Primary Table of FromTable
                    ElseIf c.Key.ToLower = "nestmode" Then
                        lst.Add("d." & c.Key) 'Primary Table of FromTable
                    ElseIf c.Key.ToLower = "materialthickness" Then
                        lst.Add("d." & c.Key) 'Primary Table of FromTable
                    ElseIf c.Key.ToLower = "xodate01" Then
                        lst.Add("o." & c.Key.Substring(2) & " as " & c.Key) 'Join Table
                    ElseIf c.Hidden Then
                    ElseIf Not c.Key.ToLower.StartsWith("xo") Then
                        lst.Add("d." & c.Key) 'Primary Table of FromTable
                    Else
                        lst.Add("o." & c.Key.Substring(2) & " as " & c.Key) 'Join Table
                    End If
                End If
            Next
            Dim strSelSub As String = Join(lst.ToArray, ", ")
            ' `d` is the part file's `NcData` row (`CfgOrdPrtFilename`) and `o` is the order
            ' file's row (`CfgOrdFilename`). Both joins are INNER, so an order entry missing
            ' either `NcData` row is not loaded. The `n.` column list comes from
            ' `clsGlobal.DsNcData`, not `_objDs`.
            strSql = _
                "SELECT " & clsGlobal.DsNcData.GetStrDataColumns("NESTCFGORD", "n") & ", " & strSelSub & " " & _
                "FROM (NestCfgOrd AS n INNER JOIN NcData AS d ON n.CfgOrdPrtFilename = d.Filename) INNER JOIN NcData AS o ON n.CfgOrdFilename = o.Filename " & _
                "WHERE (((n.CfgOrdWsId)=@CfgOrdWsId) AND ((n.CfgOrdUserId)=@CfgOrdUserId))"
            cmd = _dbDc.Pf.CreateCommand
            cmd.CommandText = strSql
            cmd.Connection = cnn
            cmd.Parameters.Add(CreateParameter(cmd, "@CfgOrdWsId", DbType.String, 50, _WsId))
            cmd.Parameters.Add(CreateParameter(cmd, "@CfgOrdUserId", DbType.String, 50, _UserId))
            CommandFix(cmd)
            MyTask.DataTableLoad(objMyTask, cmd, _objDs.Tables("NestCfgOrd"))

            '-- INSERT, UPDATE, DELETE NESTCFGORD
            cb = _dbDc.Pf.CreateCommandBuilder
            cb.ConflictOption = clsGlobal.CbConflictOption
            strSql = _
                "SELECT " & clsGlobal.DsNcData.GetStrDataColumns("NESTCFGORD", "") & " " & _
                "FROM NestCfgOrd " & _
                "WHERE CfgOrdWsId IS NULL AND CfgOrdUserId IS NULL"
            cmd = _dbDc.Pf.CreateCommand
            cmd.CommandText = strSql
            cmd.Connection = cnn
            _objDaNstCfgOrd = _dbDc.Pf.CreateDataAdapter
            cb.DataAdapter = _objDaNstCfgOrd
            With _objDaNstCfgOrd
                .MissingSchemaAction = MissingSchemaAction.AddWithKey
                .SelectCommand = cmd
                .InsertCommand = cb.GetInsertCommand
                .UpdateCommand = cb.GetUpdateCommand
                .DeleteCommand = cb.GetDeleteCommand
            End With

            '------------------------- NESTCFGSHEET -------------------------------------

            '-- SELECT NESTCFGSHEET
            lst = New List(Of String)
            For Each c As UltraGridColumn In UltraGrid1.DisplayLayout.Bands(2).Columns
                If Not c.Key.ToLower.StartsWith("cfg") Then 'Columns Table NestCfgSheet all "CfgSheet..." => Ohne Join nur Sortierinformationen
                    If c.Key.ToLower = "filename" Then
                        lst.Add("d." & c.Key) 'Primary Table of FromTable
                    ElseIf c.Key.ToLower = "machine" Then
                        lst.Add("d." & c.Key) 'Primary Table of FromTable
                    ElseIf c.Key.ToLower = "datatype" Then
                        lst.Add("d." & c.Key) 'Primary Table of FromTable
                    ElseIf c.Key.ToLower = "nestshttype" Then
                        lst.Add("d." & c.Key) 'Primary Table of FromTable
                    ElseIf c.Key.ToLower = "nestshtcount" Then
                        lst.Add("d." & c.Key) 'Primary Table of FromTable
                    ElseIf c.Hidden Then
                    Else
                        lst.Add("d." & c.Key) 'Primary Table of FromTable
                    End If
                End If
            Next
            strSelSub = Join(lst.ToArray, ", ")
            ' LEFT JOIN keeps sheet entries whose `CfgSheetFilename` has no `NcData` row; their
            ' `d` columns come back as NULL.
            strSql = _
                "SELECT " & clsGlobal.DsNcData.GetStrDataColumns("NESTCFGSHEET", "s") & ", " & strSelSub & " " & _
                "FROM NestCfgSheet AS s LEFT JOIN NcData AS d ON s.CfgSheetFilename = d.Filename " & _
                "WHERE s.CfgSheetWsId=@CfgSheetWsId AND s.CfgSheetUserId=@CfgSheetUserId"
            cmd = _dbDc.Pf.CreateCommand
            cmd.CommandText = strSql
            cmd.Connection = cnn
            cmd.Parameters.Add(CreateParameter(cmd, "@CfgSheetWsId", DbType.String, 50, _WsId))
            cmd.Parameters.Add(CreateParameter(cmd, "@CfgSheetUserId", DbType.String, 50, _UserId))
            CommandFix(cmd)
            ' Only this load's result becomes the function's return value.
            DataLoadAction = MyTask.DataTableLoad(objMyTask, cmd, _objDs.Tables("NestCfgSheet"))

            '-- INSERT, UPDATE, DELETE NESTCFGSHEET
            cb = _dbDc.Pf.CreateCommandBuilder
            cb.ConflictOption = clsGlobal.CbConflictOption
            strSql = _
                "SELECT " & clsGlobal.DsNcData.GetStrDataColumns("NESTCFGSHEET", "") & " " & _
                "FROM NestCfgSheet " & _
                "WHERE CfgSheetWsId IS NULL AND CfgSheetUserId IS NULL"
            cmd = _dbDc.Pf.CreateCommand
            cmd.CommandText = strSql
            cmd.Connection = cnn
            _objDaNstCfgSht = _dbDc.Pf.CreateDataAdapter
            cb.DataAdapter = _objDaNstCfgSht
            With _objDaNstCfgSht
                .MissingSchemaAction = MissingSchemaAction.AddWithKey
                .SelectCommand = cmd
                .InsertCommand = cb.GetInsertCommand
                .UpdateCommand = cb.GetUpdateCommand
                .DeleteCommand = cb.GetDeleteCommand
            End With

            '-----------------------------------------------------------------------------------------------
            _objDs.AcceptChanges()

        Finally
            '-- Close Connection
            If cnn.State = ConnectionState.Open Then cnn.Close()
        End Try
    End Function

End Class
