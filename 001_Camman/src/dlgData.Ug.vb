' Sets up the data dialog's toolbar, popup menus and ribbon, and loads machine and NC data rows
' from the connected database into the form's dataset. UltraTbsMngInit describes every tool, menu,
' docked bar and ribbon tab as keyed dictionaries. It passes them first to the plugin helper and
' then to the toolbar helper, which also uses a per-user XML layout file. DataLoad freezes the
' grid, resolves the connection, sets the window title and runs DataLoadAction through a MyTask
' before releasing the grid again. DataLoadAction builds the NCDATA query from the column and row
' filters, the prefilter mode and the ordering settings, counts the matching rows to size the
' progress, and fills the NcData table.
Imports System.Data.Common
Imports SolmeFen
Imports MelneNor
Imports JalleLia
Imports BrariTro
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars

Partial Public Class dlgData
    Inherits System.Windows.Forms.Form
    Implements PluginIface.IFrmData


    ''' <summary>
    ''' Builds the tool definitions, the docked toolbar and the ribbon tabs as dictionaries keyed by
    ''' tool name. It registers them with the plugin services and the toolbar manager, then
    ''' localizes the tools and enables user customization. Any exception is shown in a critical
    ''' message box, so a failed setup leaves the form open with whatever tools were created before
    ''' the error.
    ''' </summary>
    Private Sub UltraTbsMngInit()
        Try
            ' The keys here are the tool keys that the menu, toolbar and ribbon entries below
            ' refer to through cUTP. Each referenced key must exist in this dictionary. Adding the
            ' same key twice makes Dictionary.Add throw.
            Dim dicUtbtNew As New Dictionary(Of String, cUT)
            ' Only the customize tool (F4) and the rows refresh tool (F5) get keyboard shortcuts;
            ' every other tool uses Shortcut.None.
            dicUtbtNew.Add("ToolCustomize", New cUT(enumToolType.TOOL, ToolDisplayStyle.ImageAndText, Shortcut.F4, False))
            dicUtbtNew.Add("ToolDbOpen", New cUT(enumToolType.TOOL, ToolDisplayStyle.ImageAndText, Shortcut.None, False))
            dicUtbtNew.Add("ToolRowsRefresh", New cUT(enumToolType.TOOL, ToolDisplayStyle.ImageAndText, Shortcut.F5, False))
            dicUtbtNew.Add("ToolFiles", New cUT(enumToolType.TOOL, ToolDisplayStyle.ImageAndText, Shortcut.None, False))
            dicUtbtNew.Add("ToolPropertyColumns", New cUT(enumToolType.TOOL, ToolDisplayStyle.ImageAndText, Shortcut.None, False))
            dicUtbtNew.Add("ToolPropertyGrid", New cUT(enumToolType.TOOL, ToolDisplayStyle.ImageAndText, Shortcut.None, False))
            dicUtbtNew.Add("ToolResetLayoutUg", New cUT(enumToolType.TOOL, ToolDisplayStyle.ImageAndText, Shortcut.None, False))
            dicUtbtNew.Add("ToolSaveLayoutUg", New cUT(enumToolType.TOOL, ToolDisplayStyle.ImageAndText, Shortcut.None, False))
            dicUtbtNew.Add("ToolFilterCell", New cUT(enumToolType.TOOL, ToolDisplayStyle.ImageAndText, Shortcut.None, False))
            dicUtbtNew.Add("ToolFilterCellDlg", New cUT(enumToolType.TOOL, ToolDisplayStyle.ImageAndText, Shortcut.None, False))
            dicUtbtNew.Add("ToolFilterOverColumns", New cUT(enumToolType.TOOL, ToolDisplayStyle.ImageAndText, Shortcut.None, False))
            dicUtbtNew.Add("ToolPreFilter", New cUT(enumToolType.TOOL, ToolDisplayStyle.ImageAndText, Shortcut.None, False))
            dicUtbtNew.Add("ToolSortOff", New cUT(enumToolType.TOOL, ToolDisplayStyle.ImageAndText, Shortcut.None, False))
            dicUtbtNew.Add("ToolRowFilterClear", New cUT(enumToolType.TOOL, ToolDisplayStyle.ImageAndText, Shortcut.None, False))
            ' A MENU entry carries its own ordered list of child tool keys. The DefaultableBoolean
            ' on each cUTP is passed to the helper as given.
            dicUtbtNew.Add("MenuPopupColumn", New cUT(enumToolType.MENU, ToolDisplayStyle.ImageAndText, Shortcut.None, False, New List(Of cUTP)(New cUTP() {
                                      New cUTP("ToolPreFilter", DefaultableBoolean.False),
                                      New cUTP("ToolFilterOverColumns", DefaultableBoolean.False),
                                      New cUTP("ToolSortOff", DefaultableBoolean.True)})))
            ' The property popup reuses the column popup's first three entries and then adds
            ' filter clearing, the property tools and the grid layout reset and save tools.
            dicUtbtNew.Add("MenuPopupProperty", New cUT(enumToolType.MENU, ToolDisplayStyle.ImageAndText, Shortcut.None, False, New List(Of cUTP)(New cUTP() {
                                      New cUTP("ToolPreFilter", DefaultableBoolean.False),
                                      New cUTP("ToolFilterOverColumns", DefaultableBoolean.False),
                                      New cUTP("ToolSortOff", DefaultableBoolean.True),
                                      New cUTP("ToolRowFilterClear", DefaultableBoolean.False),
                                      New cUTP("ToolPropertyColumns", DefaultableBoolean.True),
                                      New cUTP("ToolPropertyGrid", DefaultableBoolean.Default),
                                      New cUTP("ToolResetLayoutUg", DefaultableBoolean.True),
                                      New cUTP("ToolSaveLayoutUg", DefaultableBoolean.Default)})))
            ' Docked bar definitions keyed by bar name. The single bar "TbBar" is docked at the
            ' top, and its list fixes the order of its tools.
            Dim dicUtbbNew As New Dictionary(Of String, cUB)
            dicUtbbNew.Add("TbBar", New cUB(DockedPosition.Top, 0, 0, False, False, New List(Of cUTP)(New cUTP() {
                                New cUTP("ToolDbOpen", DefaultableBoolean.True),
                                New cUTP("ToolRowsRefresh", DefaultableBoolean.True),
                                New cUTP("ToolFiles", DefaultableBoolean.True),
                                New cUTP("ToolFilterCell", DefaultableBoolean.True),
                                New cUTP("ToolFilterCellDlg", DefaultableBoolean.False),
                                New cUTP("ToolRowFilterClear", DefaultableBoolean.False),
                                New cUTP("ToolFilterOverColumns", DefaultableBoolean.True),
                                New cUTP("ToolCustomize", DefaultableBoolean.True)})))

            ' Ribbon tabs are built separately so the same tool keys can appear both on the docked
            ' bar and in ribbon groups.
            Dim dicUtbRnew As Dictionary(Of String, cURT) = UltraTbsMngInitRibbon()

            ' The plugin helper receives the same three dictionaries together with
            ' _pluginCtlServices. It is called before the toolbar manager is initialized from
            ' them.
            clsUTbsMng.PluginInit(dicUtbtNew, dicUtbbNew, dicUtbRnew, _pluginCtlServices, Nothing, Nothing, 1, Nothing, Nothing, Nothing)

            Dim lstToolKeys As New List(Of String)(New String() {})
            ' The layout file goes in the user's application documents folder and is named from
            ' the form name plus the manager name. For a form named dlgData this gives
            ' "dlgData_UltraToolbarsManager1.xml".
            Dim strLayoutFile As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, "UltraToolbarsManager1"))
            ' lstToolKeys is passed empty.
            MelneNor.UTbsMng.Init(Me.UltraToolbarsManager1, dicUtbtNew, dicUtbbNew, dicUtbRnew, strLayoutFile, lstToolKeys)

            ' Captions are localized from the "Camman" resources first, and then the plugin
            ' services localize the same manager.
            MelneNor.UTbsMng.Localize(Me.UltraToolbarsManager1, clsGlobal.Rm, "Camman")
            clsUTbsMng.PluginLocalize(Me.UltraToolbarsManager1, _pluginCtlServices, Nothing, Nothing)

            Me.UltraToolbarsManager1.ToolbarSettings.AllowCustomize = DefaultableBoolean.True

            ' The restore point is created only after all tools, bars and captions exist, so a
            ' reset returns to this fully localized setup.
            Me.UltraToolbarsManager1.CreateRestorePoint()

            ' The event wrapper is attached last, after the manager is complete.
            _UTbsMngEvent = New UTbsMngEvent(Me.UltraToolbarsManager1)
        Catch ex As Exception
            ' Errors are reported to the user and not rethrown, so the caller continues as if
            ' setup succeeded.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub
    ''' <summary>
    ''' View Init (Ribbon Menue)
    ''' 02.01.2023 1 von 3
    ''' </summary>
    ''' <returns></returns>
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)
        ' Tab key mapped to a cURT, and each cURT holds its group keys mapped to cURTG tool lists.
        ' Every tool key used here is one of the keys defined in UltraTbsMngInit.
        Dim dicUtbRnew As New Dictionary(Of String, cURT)

        Dim dicUtbRgFile As New Dictionary(Of String, cURTG)
        dicUtbRgFile.Add("RibbonTabFile_Common", New cURTG(False, New List(Of cUTP)(New cUTP() {
                                              New cUTP("ToolDbOpen", DefaultableBoolean.False)})))
        dicUtbRnew.Add("RibbonTabFile", New cURT(False, dicUtbRgFile))

        Dim dicUtbRgTools As New Dictionary(Of String, cURTG)
        dicUtbRgTools.Add("RibbonTabTool_Edit", New cURTG(False, New List(Of cUTP)(New cUTP() {
                                              New cUTP("ToolRowsRefresh", DefaultableBoolean.False)})))
        ' The filter group collects all six filter and sort tools in one ribbon group, in the
        ' order the user sees them.
        dicUtbRgTools.Add("RibbonTabTool_Filter", New cURTG(False, New List(Of cUTP)(New cUTP() {
                                              New cUTP("ToolPreFilter", DefaultableBoolean.False),
                                              New cUTP("ToolFilterCell", DefaultableBoolean.False),
                                              New cUTP("ToolFilterCellDlg", DefaultableBoolean.False),
                                              New cUTP("ToolRowFilterClear", DefaultableBoolean.False),
                                              New cUTP("ToolFilterOverColumns", DefaultableBoolean.False),
                                              New cUTP("ToolSortOff", DefaultableBoolean.False)})))
        dicUtbRnew.Add("RibbonTabTool", New cURT(False, dicUtbRgTools))

        Dim dicUtbRgView As New Dictionary(Of String, cURTG)
        dicUtbRgView.Add("RibbonTabView_Ctl", New cURTG(False, New List(Of cUTP)(New cUTP() {
                                              New cUTP("ToolFiles", DefaultableBoolean.False)})))
        dicUtbRnew.Add("RibbonTabView", New cURT(False, dicUtbRgView))

        Dim dicUtbRgViewOptions As New Dictionary(Of String, cURTG)
        ' The layout tab is built from four groups: property tools, layout reset, layout save and
        ' menu customization.
        dicUtbRgViewOptions.Add("RibbonTabLayout_Common", New cURTG(False, New List(Of cUTP)(New cUTP() {
                                              New cUTP("ToolPropertyColumns", DefaultableBoolean.False),
                                              New cUTP("ToolPropertyGrid", DefaultableBoolean.False)})))
        dicUtbRgViewOptions.Add("RibbonTabLayout_Reset", New cURTG(False, New List(Of cUTP)(New cUTP() {
                                              New cUTP("ToolResetLayoutUg", DefaultableBoolean.False)})))
        dicUtbRgViewOptions.Add("RibbonTabLayout_Save", New cURTG(False, New List(Of cUTP)(New cUTP() {
                                              New cUTP("ToolSaveLayoutUg", DefaultableBoolean.False)})))
        dicUtbRgViewOptions.Add("RibbonTabLayout_Menu", New cURTG(False, New List(Of cUTP)(New cUTP() {
                                              New cUTP("ToolCustomize", DefaultableBoolean.False)})))
        dicUtbRnew.Add("RibbonTabLayout", New cURT(False, dicUtbRgViewOptions))
        Return dicUtbRnew
    End Function
    ''' <summary>
    ''' Reloads the whole dataset while the grid is frozen. It disables grid events, begins an
    ''' update and suspends row synchronization so the grid does not react to the cleared and
    ''' refilled tables. The Finally block undoes all three and clears the task and busy flag on
    ''' every exit, including the early Exit Sub paths after a missing or failed connection.
    ''' </summary>
    Private Sub DataLoad() Implements PluginIface.IFrmData.DataLoad
        Try
            Using New WaitCursor
                ' A non-Nothing _objTask here means an earlier load did not finish. The code only
                ' shows a system-modal notice and then goes on to load anyway.
                If _objTask IsNot Nothing Then
                    MsgBox("DataLoad", MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, "TASK")
                End If
                ' _InAction marks the form as busy for the length of the load. It is reset in the
                ' normal path, in the Catch block and in Finally.
                _InAction = True
                _objDs.Clear()

                Me.UltraGrid1.EventManager.AllEventsEnabled = False
                Me.UltraGrid1.BeginUpdate()
                Me.UltraGrid1.SuspendRowSynchronization()

                ' Without a binding list, the view is filtered on "Filename Is Null" while the
                ' data is replaced. With one, the current position is cleared by setting Index to
                ' -1.
                If _bl Is Nothing Then
                    _dv.RowFilter = "Filename Is Null"
                Else
                    _bl.Index = -1
                End If

                ProviderFactoryInit()

                ' DB-connect and check tables
                If _dbDc Is Nothing Then Exit Sub
                ' CheckCnnTables(True) must succeed before any query runs. If it fails, the method
                ' leaves early and the grid stays empty, with its state restored by Finally.
                If Not _dbDc.CheckCnnTables(True) Then Exit Sub
                _DcKey = _dbDc.DataCnnKey
                ' An empty key from the instance connection falls back to the key of dbDc.
                If _DcKey.Length = 0 Then _DcKey = dbDc.DataCnnKey

                ' _Add selects which localized title is shown. Both titles show the connection key
                ' followed by the browsable connection string in parentheses.
                If _Add Then
                    Me.Text = clsGlobal.Rm.GetString(Me.Name & "_Text_Add", "Daten & Datei(en) hinzufügen aus Datenbank - [{0}]",
                                           New Object() {_DcKey & " - (" & _dbDc.CnnStrBrowsable & ")"})
                Else
                    Me.Text = clsGlobal.Rm.GetString(Me.Name & "_Text", "Datei(en) hinzufügen aus Datenbank- [{0}]",
                                           New Object() {_DcKey & " - (" & _dbDc.CnnStrBrowsable & ")"})
                End If

                ' Start Task
                _objTask = New MyTask(Me, MyTask.enumMyTask.mtForm, clsGlobal.Rm.GetString("msg_DataLoad", "Daten laden"))
                ' The lambda captures the _objTask field, not a local copy. DataLoadAction
                ' therefore reads whatever the field holds when the task runs, which is why
                ' _objTask is set to Nothing only after Run returns.
                _objTask.TaskAdd(New Task(Sub()
                                              DataLoadAction(_objTask)
                                          End Sub))
                ' One extra task is queued for each column in the first band whose style is a
                ' drop-down list or a validating drop-down. It opens a DataView over the table
                ' named by the column's value list key.
                For Each col As Infragistics.Win.UltraWinGrid.UltraGridColumn In UltraGrid1.DisplayLayout.Bands(0).Columns
                    If col.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList Or
                            col.Style = ColumnStyle.DropDownValidate Then
                        _objTask.TaskAdd(New Task(New Action(Sub()
                                                                 Dim dscb As New DataView(_objDs.Tables(col.ValueList.Key))
                                                             End Sub)))
                    End If
                Next
                ' Run blocks DataLoad until the queued tasks finish or
                ' clsGlobal.TaskTimeoutDataLoad is reached.
                _objTask.Run(Me, clsGlobal.TaskTimeoutDataLoad)
                _objTask = Nothing

                ' The grid is released here so the caption and first-row activation below work on
                ' the refilled grid, not a frozen one.
                Me.UltraGrid1.ResumeRowSynchronization()
                Me.UltraGrid1.EndUpdate()
                Me.UltraGrid1.EventManager.AllEventsEnabled = True
                _InAction = False

                UGrid.CaptionAppearance(Me.UltraGrid1, clsGlobal.StA, _DcKey)
                UGrid.FirstVisibleRowActivate(Me.UltraGrid1)
            End Using
        Catch ex As Exception
            _InAction = False
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            ' These restores repeat the ones in the normal path. They also cover the Exit Sub and
            ' exception paths, which skip that block.
            _objTask = Nothing
            _InAction = False
            Me.UltraGrid1.ResumeRowSynchronization()
            Me.UltraGrid1.EndUpdate()
            Me.UltraGrid1.EventManager.AllEventsEnabled = True
            Me.UseWaitCursor = False
        End Try
    End Sub
    ''' <summary>
    ''' Returns the result of MyTask.DataAdapterFill. It can run directly or inside a MyTask, and
    ''' when objMyTask is Nothing no progress is reported. The Machine table is loaded in full
    ''' first, then NcData is filled through a data adapter. The connection is created from the
    ''' provider factory of _dbDc and is disposed in Finally whatever happens.
    ''' </summary>
    Function DataLoadAction(objMyTask As MyTask) As Boolean
        ' Connect to db
        ' Create sql
        ' Load from db
        '
        ' (a) DataLoad() ------------------------> DataLoadAction()
        ' (b) DataLoad() -> TaskRun -> DataLoadAction()
        '
        '   MyTask/objMyTask(ProgressChanged) -> dlgProgress.ProgressChanged(Task...)
        '   DataAdapterFill(MyTask/objMyTask -> Events.


        Dim taskId As Int32 = Threading.Tasks.Task.CurrentId


        ' (a) Without Task
        ' (b) With Task
        _objDs.Clear()

        ' Using the provider factory lets the same code run against Oracle, SQL Server or the
        ' providers handled by the Case Else branches below.
        Dim dbCn As DbConnection = _dbDc.Pf.CreateConnection
        Try
            dbCn.ConnectionString = _dbDc.CnnStr
            If dbCn.State = ConnectionState.Closed Then dbCn.Open()

            Dim dbCmd As DbCommand = Nothing
            Dim strSql As String = ""
            ' Machine rows are read with the column list that the dataset itself produces for
            ' "MACHINE". BeginLoadData and EndLoadData suspend constraint checking and index
            ' upkeep during the bulk Load.
            strSql = "SELECT " & _objDs.GetStrDataColumns("MACHINE", "") & " FROM MACHINE"
            dbCmd = dbCn.CreateCommand()
            dbCmd.CommandText = strSql
            dbCmd.Connection = dbCn
            Dim dtMachine As DataTable = _objDs.Tables("Machine")
            dtMachine.BeginLoadData()
            dtMachine.Load(dbCmd.ExecuteReader)
            dtMachine.EndLoadData()

            ' Filter (Soll-Ist-Vergleich)
            strSql = "SELECT * FROM NCDATA"
            dbCmd = dbCn.CreateCommand()
            dbCmd.CommandText = strSql
            dbCmd.Connection = dbCn
            ' This schema-only reader does not fetch rows. The command it uses is kept and becomes
            ' the command for both the count query and the final select, so any parameters added
            ' below stay attached to it.
            Dim drNcData As DbDataReader = dbCmd.ExecuteReader(CommandBehavior.SchemaOnly Or CommandBehavior.KeyInfo)
            ' Get db-schema table
            Dim dtScheme As DataTable = drNcData.GetSchemaTable
            drNcData.Close()

            ' Create Bool- und datestring
            Dim arlFilter As New List(Of String)
            Dim arlSql As New List(Of String)
            ' The column filter is switched off, and _bolFilterOnC is written back as False,
            ' unless it is visible and both its row filter text and its SQL text are non-empty.
            If Not _bolFilterVisibleC OrElse _strFilterRowC Is Nothing OrElse _strFilterSqlC Is Nothing OrElse _strFilterRowC.Length = 0 OrElse _strFilterSqlC.Length = 0 Then
                _bolFilterOnC = False
            End If
            ' Each active filter adds its SQL text in parentheses, with its named parameters taken
            ' from the matching dictionary. Parentheses keep any OR inside one filter from mixing
            ' with the AND that joins the filters.
            If _bolFilterOnC Then
                arlFilter.Add(String.Format("({0})", _strFilterRowC))
                arlSql.Add(String.Format("({0})", _strFilterSqlC))
                For Each kvp In _dicFilterParC
                    Dim dbParam As DbParameter = dbCmd.CreateParameter
                    dbParam.ParameterName = kvp.Key
                    dbParam.Value = kvp.Value
                    dbCmd.Parameters.Add(dbParam)
                Next
            End If
            If _bolFilterOnR Then
                arlFilter.Add(String.Format("({0})", _strFilterRowR))
                arlSql.Add(String.Format("({0})", _strFilterSqlR))
                For Each kvp In _dicFilterParR
                    Dim dbParam As DbParameter = dbCmd.CreateParameter
                    dbParam.ParameterName = kvp.Key
                    dbParam.Value = kvp.Value
                    dbCmd.Parameters.Add(dbParam)
                Next
            End If

            ' 20220816
            strSql = "SELECT * FROM NCDATA"

            ' Active filters are joined with AND. For example, "(A = @p)" and "(B > @q)" give
            ' "SELECT * FROM NCDATA WHERE (A = @p) AND (B > @q)".
            If arlSql.Count > 0 Then
                strSql = "SELECT * FROM NCDATA WHERE " & Join(arlSql.ToArray, " AND ")
            End If
            dbCmd.CommandText = strSql
            dbCmd.Connection = dbCn


            ' strSql keeps the text with "*", so later steps can still replace the "*" with the
            ' column list after the command text is changed to a count.
            strSql = dbCmd.CommandText
            ' Replace acts on every "*" in the text. "SELECT * FROM NCDATA WHERE (x)" becomes
            ' "SELECT COUNT(*) FROM NCDATA WHERE (x)".
            dbCmd.CommandText = strSql.Replace("*", "COUNT(*)")
            clsDbPf.CommandFix(dbCmd)
            ' The count is taken before the prefilter is applied, so _intRecords can be larger
            ' than the number of rows actually loaded under a LastX, FirtsX or XDaysAgo prefilter.
            _intRecords = Val(dbCmd.ExecuteScalar())

            ' The full column list is replaced by GetSqlCols only when the
            ' "SqlSelectVisibleColumns" setting is true. Its default is False.
            Dim strCols As String = "*"
            If CType(clsGlobal.StA.Item("SqlSelectVisibleColumns", False), Boolean) Then
                strCols = GetSqlCols(enumCamDataType.All)
            End If
            strSql = strSql.Replace("*", strCols)

            'Prefilter
            If _PreFilterMode <> clsPGAllUsersSettings.enumPreFilter.Off AndAlso Not _bolFilterOnR Then
                ' AND RowFilter !!! 20220208 sonst werden beim Converter zu viele Files eingetragen
                Dim strWhereAnd As String = If(arlSql.Count > 0, " AND ", " WHERE ")
                ' A prefilter applies only when the row filter R is off. Ordering by the
                ' "SqlOrderBy" setting is used only when no prefilter applies.
                If _PreFilterMode = clsPGAllUsersSettings.enumPreFilter.XDaysAgo Then
                    ' The cutoff is midnight of today minus the configured days. With a value of
                    ' 7, every row whose later of LastEditDate and CreateDate falls within the
                    ' last seven calendar days plus today is kept.
                    Dim dtmCutOff As Date = DateTime.Now.Date.AddDays(-_PreFilterXDaysAgo)
                    Dim dbtype As EnumPfType = clsDbPf.GetPfType(dbCmd.GetType.ToString)
                    Select Case dbtype
                        ' Oracle and SQL Server compare the later of the two dates with a CASE
                        ' expression. The Case Else branch uses IIF for the other providers, but
                        ' all three bind the cutoff through the same @LastEditDate parameter.
                        Case EnumPfType.Oracle, EnumPfType.OracleManaged
                            strSql += strWhereAnd & "(CASE WHEN LastEditDate > CreateDate THEN LastEditDate ELSE CreateDate END) >= @LastEditDate"
                            Dim dbParam As DbParameter = dbCmd.CreateParameter
                            dbParam.ParameterName = "@LastEditDate"
                            dbParam.Value = dtmCutOff
                            dbCmd.Parameters.Add(dbParam)
                        Case EnumPfType.SqlClient
                            strSql += strWhereAnd & "(CASE WHEN LastEditDate > CreateDate THEN LastEditDate ELSE CreateDate END) >= @LastEditDate"
                            Dim dbParam As DbParameter = dbCmd.CreateParameter
                            dbParam.ParameterName = "@LastEditDate"
                            dbParam.Value = dtmCutOff
                            dbCmd.Parameters.Add(dbParam)
                        Case Else
                            strSql += strWhereAnd & "IIF(LastEditDate > CreateDate, LastEditDate, CreateDate) >= @LastEditDate"
                            Dim dbParam As DbParameter = dbCmd.CreateParameter
                            dbParam.ParameterName = "@LastEditDate"
                            dbParam.Value = dtmCutOff
                            dbCmd.Parameters.Add(dbParam)
                    End Select
                    dbCmd.CommandText = strSql
                ElseIf _PreFilterMode = clsPGAllUsersSettings.enumPreFilter.LastX Then
                    Dim dbtype As EnumPfType = clsDbPf.GetPfType(dbCmd.GetType.ToString)
                    Select Case dbtype
                        Case EnumPfType.Oracle, EnumPfType.OracleManaged
                            ' Oracle gives out ROWNUM before ORDER BY is applied, so the ordered
                            ' query is wrapped and the newest _PreFilterLastX rows are limited
                            ' outside it.
                            strSql = "SELECT * FROM (" & strSql & " ORDER BY (CASE WHEN LastEditDate > CreateDate THEN LastEditDate ELSE CreateDate END) DESC) WHERE ROWNUM <= " & _PreFilterLastX.ToString
                        Case EnumPfType.SqlClient
                            ' TOP is added by replacing "SELECT ", which acts on every occurrence
                            ' in the text. The newest rows are those whose later of the two dates
                            ' is greatest.
                            strSql = strSql.Replace("SELECT ", "SELECT TOP " & _PreFilterLastX.ToString & " ") & " ORDER BY (CASE WHEN lasteditdate > CreateDate THEN lasteditdate ELSE CreateDate END) DESC"
                        Case Else
                            strSql = strSql.Replace("SELECT ", "SELECT TOP " & _PreFilterLastX.ToString & " ") & " ORDER BY IIF(lasteditdate > CreateDate, lasteditdate, CreateDate) DESC"
                    End Select
                    dbCmd.CommandText = strSql
                ElseIf _PreFilterMode = clsPGAllUsersSettings.enumPreFilter.FirtsX Then
                    Dim dbtype As EnumPfType = clsDbPf.GetPfType(dbCmd.GetType.ToString)
                    Select Case dbtype
                        Case EnumPfType.Oracle, EnumPfType.OracleManaged
                            ' Oracle limits the first rows with a ROWNUM condition joined by WHERE
                            ' or AND. The other providers add TOP with no ORDER BY, so which rows
                            ' come first depends on the database.
                            strSql = strSql & strWhereAnd & "ROWNUM <= " & _PreFilterFirtsX.ToString
                        Case EnumPfType.SqlClient
                            strSql = strSql.Replace("SELECT ", "SELECT TOP " & _PreFilterFirtsX.ToString & " ")
                        Case Else
                            strSql = strSql.Replace("SELECT ", "SELECT TOP " & _PreFilterFirtsX.ToString & " ")
                    End Select
                End If
            ElseIf CType(clsGlobal.StA.Item("SqlOrderBy", False), Boolean) Then
                ' GetSqlOrderBy gets the provider type so it can produce provider-specific text.
                ' An empty result adds no ORDER BY.
                Dim strOrderBy As String = GetSqlOrderBy(clsDbPf.GetPfType(dbCmd.GetType.ToString))
                If strOrderBy.Length > 0 Then
                    strSql += " ORDER BY " & strOrderBy
                End If
            End If
            ' The command text is set once more here because the FirtsX and SqlOrderBy branches
            ' change strSql without setting it.
            dbCmd.CommandText = strSql

            Dim dbDa As DbDataAdapter = _dbDc.Pf.CreateDataAdapter
            ' CommandFix is applied again because the command text changed after the count query
            ' was prepared.
            clsDbPf.CommandFix(dbCmd)
            dbDa.SelectCommand = dbCmd
            ' Progress is tied to the current task id and sized by the earlier row count.
            ' ProgressValue then advances as DataAdapterFill reports progress.
            If objMyTask IsNot Nothing Then
                With objMyTask(taskId)
                    .ProgressState = 19
                    .ProgressText = "DataLoadAction_" & Me.Name
                    .ProgressValue = 0
                    .ProgressMax = _intRecords
                End With
            End If
            ' Only the NcData table is filled by the adapter, through MyTask so the fill can
            ' report progress.
            Dim bolRetVal As Boolean = MyTask.DataAdapterFill(objMyTask, dbDa, _objDs.Tables("NcData"))

            If dbCn.State = ConnectionState.Open Then dbCn.Close()
            ' AcceptChanges marks every loaded row as unchanged, so the loaded data is not seen as
            ' pending edits.
            _objDs.AcceptChanges()

            Return bolRetVal
        Finally
            ' Disposal runs even when a query or fill throws, and the exception still goes up to
            ' the caller.
            dbCn.Dispose()
        End Try
    End Function
End Class
