' Shows the NcData records linked to the document open in the parent frmData in an UltraGrid
' grouped by the DataType column. Init must run first: it clones the empty NcData schema into _dt,
' builds toolbar, ribbon and popup menus, restores the per-user grid layout or builds a default
' one, and adds the status labels. DataLoad then clears _dt, derives a column list from the grid's
' current columns and, depending on the open document's type, runs four joined queries over the
' NestAsm, NestOrd, NestPrg and NestPrgPrt tables. It appends their rows to the same bound table.
' Mouse, toolbar and key events then drive popups, sorting, layout save and reset, status texts
' and input filtering.
Imports MelneNor
Imports JalleLia
Imports BrariTro
Imports EvteVik
Imports MelneNorSettings
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports System.Data.Common

Public Class ctlNstRel
    ''' <summary>
    ''' Created at the very end of UltraTbsMngInit, after the toolbar manager holds all its tools,
    ''' bars and ribbon tabs, and kept here for the life of the control.
    ''' </summary>
    Private _UTbsMngEvent As UTbsMngEvent    ' Toolbar
    Private _DisplayMode As Integer = 0
    ''' <summary>
    ''' Empty copy of the NcData schema made in Init. It is the grid's DataSource and the target of
    ''' every DataLoad query, so it must exist before UltraGridInit, UltraGridInit2 or DataLoad run.
    ''' DataLoad clears and refills this same instance rather than assigning a new table, so the
    ''' grid binding stays intact between loads.
    ''' </summary>
    Private _dt As DataTable = Nothing
    ''' <summary>
    ''' Name and key under which MelneNor.UGrid stores and loads the shared default layout (see
    ''' ResetLayoutUg2 and SaveLayoutUg).
    ''' </summary>
    Private _UgFilenameT As String = "Ug_NstRel"
    Private _UgKeyT As String = "Standard"
    Private _Filename As String
    ''' <summary>
    ''' Type of the open document. It decides which block of four queries DataLoad runs; any other
    ''' value runs none and leaves the grid empty.
    ''' </summary>
    Private _NcDataType As JalleLia.enumCamDataType
    ''' <summary>
    ''' Parent form, looked up on first use by DataLoad or DataLoadUgDropDownCell and cached. It
    ''' supplies the filename, the CAM data object, the provider factory and the connection string.
    ''' </summary>
    Private _frmData1 As frmData = Nothing
    Private _InAction As Boolean = False

    Private Property InAction() As Boolean
        Get
            Return _InAction
        End Get
        Set(ByVal value As Boolean)
            _InAction = value
        End Set
    End Property

    ''' <summary>
    ''' Must be called once before DataLoad. The order matters: _dt has to exist before the grid is
    ''' bound in UltraGridInit, and the toolbar must exist before grid events can open its popup
    ''' menus.
    ''' </summary>
    Public Sub Init()
        Dim dtDs As DsNcData
        Try
            ' DataSet standardmäßig
            dtDs = New DsNcData
            dtDs.Localize()

            ' Clone copies columns, constraints and the table name but no rows. That table name is
            ' later passed as the only entry of the table list to the shared default-layout load
            ' and save.
            _dt = dtDs.Tables("NcData").Clone

            ' Init Toolbar
            Call UltraTbsMngInit()

            ' Init Grid
            If UltraGridInit() = False Then
                ' UltraGridInit returns False when no per-user layout file exists or setup failed,
                ' after it has already built the default grid. The shared default layout is then
                ' loaded with showDlg False, so no dialog appears during startup, and the result
                ' is ignored.
                Call ResetLayoutUg2(False)
            End If

            ' Init StatusStrip
            Call StatusStripInit()

        Catch ex As Exception
            ' Init reports any error and returns normally, so the control may be left with only
            ' part of its toolbar, grid or status strip set up.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Sub SettingUpdate()

    End Sub

#Region "UltraTbsMng"
    ''' <summary>
    ''' Describes every tool, popup menu, docked bar and ribbon tab as plain dictionaries and lets
    ''' UTbsMng.Init create them on UltraToolbarsManager1. It then localizes the tools and accepts
    ''' the result as the restore point before event wiring is attached.
    ''' </summary>
    Private Sub UltraTbsMngInit()

        Dim ts As Dictionary(Of String, cUT)
        Dim tsb As Dictionary(Of String, cUB)
        Dim tsp As List(Of cUTP)
        Dim tsr As Dictionary(Of String, cURT)
        Dim Lockeditems As List(Of String)
        Dim XMLFilename As String

        Try

            ' UltraToolbarsManager
            ts = New Dictionary(Of String, cUT)
            ' Each key here must match the keys used in the popup lists below, in
            ' UltraTbsMngInitRibbon, in UltraToolbarsManager1_ToolClick and in the ShowPopup calls
            ' of UltraGrid1_MouseUp. F4 opens customizing and F5 reloads the rows.
            ts.Add("ToolCustomize", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.TextOnlyInMenus, Shortcut.F4, False, Nothing))
            ts.Add("ToolSortOff", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.TextOnlyInMenus, Shortcut.None, False, Nothing))
            ts.Add("ToolPropertyColumns", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.TextOnlyInMenus, Shortcut.None, False, Nothing))
            ts.Add("ToolPropertyGrid", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.TextOnlyInMenus, Shortcut.None, False, Nothing))
            ts.Add("ToolResetLayoutUg", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.TextOnlyInMenus, Shortcut.None, False, Nothing))
            ts.Add("ToolSaveLayoutUg", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.TextOnlyInMenus, Shortcut.None, False, Nothing))
            ts.Add("ToolRowsRefresh", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.TextOnlyInMenus, Shortcut.F5, False, Nothing))
            ' The three popup menus are opened by key from UltraGrid1_MouseUp: rows menu from the
            ' row selector, column menu from a header and property menu from the row-selector
            ' header corner. Each lists already defined tool keys, so a tool added to a menu must
            ' also be added to ts.
            ts.Add("MenuPopupRows", New cUT(enumToolType.PopupMenu, ToolDisplayStyle.TextOnlyInMenus, Shortcut.None, False, New List(Of cUTP)((New cUTP() {New cUTP("ToolRowsRefresh", DefaultableBoolean.True)}))))
            ts.Add("MenuPopupColumn", New cUT(enumToolType.PopupMenu, ToolDisplayStyle.TextOnlyInMenus, Shortcut.None, False, New List(Of cUTP)((New cUTP() {New cUTP("ToolSortOff", DefaultableBoolean.Default)}))))
            ts.Add("MenuPopupProperty", New cUT(enumToolType.PopupMenu, ToolDisplayStyle.TextOnlyInMenus, Shortcut.None, False, New List(Of cUTP)((New cUTP() {New cUTP("ToolSortOff", DefaultableBoolean.Default),
                                                                                                                                                              New cUTP("ToolPropertyColumns", DefaultableBoolean.True),
                                                                                                                                                              New cUTP("ToolPropertyGrid", DefaultableBoolean.Default),
                                                                                                                                                              New cUTP("ToolResetLayoutUg", DefaultableBoolean.True),
                                                                                                                                                              New cUTP("ToolSaveLayoutUg", DefaultableBoolean.Default),
                                                                                                                                                              New cUTP("ToolRowsRefresh", DefaultableBoolean.True),
                                                                                                                                                              New cUTP("ToolCustomize", DefaultableBoolean.True)}))))

            ' UltraToolbarsManager Dock
            tsb = New Dictionary(Of String, cUB)

            ' UltraToolbarsManager Dock TbBar
            tsp = New List(Of cUTP)
            ' Only keys starting with "Tool" go on the docked bar. Of the ten entries in ts, the
            ' seven tools are added and the three MenuPopup entries are left out.
            For Each kvp As KeyValuePair(Of String, cUT) In ts
                If kvp.Key.StartsWith("Tool") Then tsp.Add(New cUTP(kvp.Key, DefaultableBoolean.False))
            Next
            ' The single docked bar, keyed "TbBar", sits on the right edge of the control.
            tsb.Add("TbBar", New cUB(DockedPosition.Right, 0, 0, False, False, tsp))

            ' UltraToolbarsManager Ribbon
            tsr = UltraTbsMngInitRibbon()

            ' UltraToolbarsManager LockedItems
            Lockeditems = New List(Of String)

            ' UltraToolbarsManager XMLFilename
            XMLFilename = PathCombine(ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Name, "UltraToolbarsManager1"))
            ' The per-user XML path is built from the control's Name. For example, a control named
            ' ctlNstRel gives ctlNstRel_UltraToolbarsManager1.xml in the user documents folder, so
            ' two instances with the same Name share one file.
            UTbsMng.Init(UltraToolbarsManager1, ts, tsb, tsr, XMLFilename, Lockeditems)

            ' Lokalisieren
            UTbsMng.Localize(UltraToolbarsManager1, Rm, "Camman")

            ' Customizing is switched on here so that the ToolCustomize button and its F4
            ' shortcut, which call Customize in ToolClick, have an effect.
            UltraToolbarsManager1.ToolbarSettings.AllowCustomize = DefaultableBoolean.True

            ' Alle gemachten Änderungen akzeptieren
            UltraToolbarsManager1.CreateRestorePoint()

            ' Events
            _UTbsMngEvent = New UTbsMngEvent(UltraToolbarsManager1)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Builds two ribbon tabs, Tool and Layout, each holding named groups of tools. The tool keys
    ''' must already exist in the ts dictionary of UltraTbsMngInit, which passes the result on to
    ''' UTbsMng.Init.
    ''' </summary>
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)

        Dim UTbsMngTs As New Dictionary(Of String, cURT)

        ' Tabs/Groups Init
        Dim UTbsMngTsT As Dictionary(Of String, cURTG)    ' Tab

        ' Tab Tool
        UTbsMngTsT = New Dictionary(Of String, cURTG)()
        UTbsMngTsT.Add("RibbonTabTool_Edit", New cURTG(False, New List(Of cUTP)(New cUTP() {New cUTP("ToolRowsRefresh", DefaultableBoolean.False)})))
        UTbsMngTsT.Add("RibbonTabTool_Filter", New cURTG(False, New List(Of cUTP)(New cUTP() {New cUTP("ToolSortOff", DefaultableBoolean.False)})))
        UTbsMngTs.Add("RibbonTabTool", New cURT(False, UTbsMngTsT))

        ' Tab Layout
        UTbsMngTsT = New Dictionary(Of String, cURTG)()
        UTbsMngTsT.Add("RibbonTabLayout_Common", New cURTG(False, New List(Of cUTP)(New cUTP() {New cUTP("ToolPropertyColumns", DefaultableBoolean.False),
                                                                                               New cUTP("ToolPropertyGrid", DefaultableBoolean.False)})))
        UTbsMngTsT.Add("RibbonTabLayout_Reset", New cURTG(False, New List(Of cUTP)(New cUTP() {New cUTP("ToolResetLayoutUg", DefaultableBoolean.False)})))
        UTbsMngTsT.Add("RibbonTabLayout_Save", New cURTG(False, New List(Of cUTP)(New cUTP() {New cUTP("ToolSaveLayoutUg", DefaultableBoolean.False)})))
        UTbsMngTsT.Add("RibbonTabLayout_Menu", New cURTG(False, New List(Of cUTP)(New cUTP() {New cUTP("ToolCustomize", DefaultableBoolean.False)})))
        UTbsMngTs.Add("RibbonTabLayout", New cURT(False, UTbsMngTsT))

        ' Return
        Return UTbsMngTs
    End Function
#End Region

#Region "Toolbar Grid"

    ''' <summary>
    ''' Returns True only when a per-user layout file was found and applied. Otherwise it builds the
    ''' default grid through UltraGridInit2 and returns False, and also returns False after a
    ''' reported error. Init uses a False result to load the shared default layout.
    ''' </summary>
    Private Function UltraGridInit() As Boolean
        Dim filename As String
        UltraGridInit = True
        Try
            ' The same path is written by SaveLayout. For a control named ctlNstRel it is
            ' ctlNstRel_UltraGrid1.xml in the user documents folder.
            filename = PathCombine(ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Name, UltraGrid1.Name))
            If System.IO.File.Exists(filename) Then
                With Me.UltraGrid1
                    ' Ultra Grid
                    .Dock = DockStyle.Fill
                    .Text = ""
                    ' The table is bound before the XML is loaded, so the saved layout is applied
                    ' to a band whose columns come from the NcData schema.
                    .DataSource = _dt
                    ' Layout
                    .DisplayLayout.LoadFromXml(filename)
                    ' SaveLayout stores the filter-row height under the same key. The default 0
                    ' means nothing was stored, and only a positive value is applied.
                    Dim Height As Integer = CInt(clsGlobal.StU(Me.Name & ".UltraGrid1.RowHeight", 0))
                    If Height > 0 Then .DisplayLayout.Rows.FilterRow.Height = Height

                    ' fix
                    .UpdateMode = UpdateMode.OnUpdate
                    .RowUpdateCancelAction = RowUpdateCancelAction.RetainDataAndActivation

                    ' These overrides are set after LoadFromXml, so values stored in a user's XML
                    ' file cannot turn adding, deleting or updating back on or change the filter
                    ' behaviour.
                    .DisplayLayout.Override.AllowAddNew = AllowAddNew.No
                    .DisplayLayout.Override.AllowDelete = DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.False
                    .DisplayLayout.Override.FilterEvaluationTrigger = FilterEvaluationTrigger.OnCellValueChange
                    .DisplayLayout.Override.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Contains
                    MelneNor.UGrid.DefaultRowAppearanceGeneral(UltraGrid1, clsGlobal.StA)
                    MelneNor.UGrid.UseFixedHeaders(UltraGrid1)
                    .DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.Copy

                    ' SelectedAppearance u.a. von alter Version
                    .DisplayLayout.Override.SelectedAppearancesEnabled = DefaultableBoolean.True
                    .DisplayLayout.Override.ActiveAppearancesEnabled = DefaultableBoolean.False

                End With
            Else
                ' No per-user file exists, so the complete default setup runs instead and the
                ' caller is told to load the shared default layout.
                Call UltraGridInit2()
                Return False
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Complete default grid setup, used when no per-user layout file exists and again by
    ''' ResetLayoutUg. It ends by binding _dt and grouping the rows by DataType, which is what
    ''' produces the group-by rows coloured in InitializeGroupByRow.
    ''' </summary>
    Private Sub UltraGridInit2()
        With UltraGrid1
            Try
                .Dock = DockStyle.Fill
                .Text = ""
                .DisplayLayout.ViewStyle = ViewStyle.SingleBand
                .DisplayLayout.ViewStyleBand = ViewStyleBand.Vertical
                .DisplayLayout.Override.AllowAddNew = AllowAddNew.No
                .DisplayLayout.Override.AllowDelete = DefaultableBoolean.False
                .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.False
                .DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.Copy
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
                .DisplayLayout.Override.AllowRowFiltering = DefaultableBoolean.True
                .DisplayLayout.Override.FilterUIType = FilterUIType.FilterRow
                .DisplayLayout.Override.FilterOperandStyle = FilterOperandStyle.Combo
                ' With AppearancesOnly, rows that fail a filter stay in the grid and only change
                ' appearance rather than being hidden.
                .DisplayLayout.Override.RowFilterAction = RowFilterAction.AppearancesOnly
                .DisplayLayout.Override.FilterClearButtonLocation = FilterClearButtonLocation.RowAndCell
                .DisplayLayout.Override.FilterOperatorLocation = FilterOperatorLocation.WithOperand
                .DisplayLayout.Override.FilterEvaluationTrigger = FilterEvaluationTrigger.OnCellValueChange
                .DisplayLayout.Override.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Contains
                ' LoadOnDemand creates grid rows only as they come into view, which keeps large
                ' result sets cheap to display.
                .DisplayLayout.LoadStyle = LoadStyle.LoadOnDemand
                MelneNor.UGrid.DefaultRowAppearance(UltraGrid1, clsGlobal.StA)
                ' SelectedAppearance u.a. von alter Version
                .DisplayLayout.Override.SelectedAppearancesEnabled = DefaultableBoolean.True
                .DisplayLayout.Override.ActiveAppearancesEnabled = DefaultableBoolean.False
                .DisplayLayout.Override.GroupByRowAppearance.BackGradientStyle = GradientStyle.None
                .DisplayLayout.UseScrollWindow = UseScrollWindow.None
                .DisplayLayout.MaxColScrollRegions = 1
                .DisplayLayout.MaxRowScrollRegions = 1
                ' Fix
                .UpdateMode = UpdateMode.OnUpdate
                .RowUpdateCancelAction = RowUpdateCancelAction.RetainDataAndActivation
                .DisplayLayout.UseFixedHeaders = True
                ' The DataSource must be set before Bands(0).Columns is used below, because only
                ' after binding does the band carry the NcData columns, including DataType.
                .DataSource = _dt
                MelneNor.UGrid.UseFixedHeaders(UltraGrid1)

                .DisplayLayout.Override.SelectTypeGroupByRow = SelectType.None
                .DisplayLayout.ViewStyleBand = ViewStyleBand.OutlookGroupBy
                .DisplayLayout.GroupByBox.Hidden = True
                ' Adds DataType to the sorted columns as ascending with groupBy True, which groups
                ' the rows by type under OutlookGroupBy. With the group-by box hidden the user
                ' cannot drag in other grouping columns. If the schema has no DataType column, the
                ' lookup throws and the error is shown.
                .DisplayLayout.Bands(0).SortedColumns.Add(.DisplayLayout.Bands(0).Columns("DataType"), False, True)
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Critical)
            End Try
        End With
    End Sub
#End Region

#Region "DataLoad"

    ''' <summary>
    ''' Reloads all related records for the open document. In each branch it queries the four
    ''' document types other than the open one, appending each result to _dt. It then applies the
    ''' parent form's and this control's column setup, expands all groups and activates the first
    ''' visible row. Called from outside and by the ToolRowsRefresh tool.
    ''' </summary>
    Public Sub DataLoad()
        Dim cnn As DbConnection = Nothing
        Try

            ' Clearing first means an early exit or a failed query leaves an empty or partial
            ' table rather than rows from the previous document.
            _dt.Clear()

            If _frmData1 Is Nothing Then _frmData1 = GetParentForm(Me)
            _Filename = _frmData1.FilenameGet
            ' Without CAM data there is nothing to relate, so the grid stays empty. The Finally
            ' block still runs, with cnn still Nothing.
            If IsNothing(_frmData1.objCamData) Then Exit Sub
            _NcDataType = _frmData1.objCamData.NcDataType

            Dim lst As List(Of String) = New List(Of String)
            Dim ugCol As UltraGridColumn

            ' The query columns follow the grid: Filename, Machine and DataType are always
            ' selected, because grouping and the sheet queries need them, and other columns only
            ' when visible. For example, with columns Filename, Machine (hidden), DataType,
            ' Material (visible) and Remark (hidden), the list becomes "d.Filename, d.Machine,
            ' d.DataType, d.Material". Column keys are used unquoted as SQL column names.
            For Each ugCol In UltraGrid1.DisplayLayout.Bands(0).Columns
                If ugCol.Key.ToLower = "filename" Then
                    lst.Add("d." & ugCol.Key)
                ElseIf ugCol.Key.ToLower = "machine" Then
                    lst.Add("d." & ugCol.Key)
                ElseIf ugCol.Key.ToLower = "datatype" Then
                    lst.Add("d." & ugCol.Key)
                ElseIf ugCol.Hidden = False Then
                    lst.Add("d." & ugCol.Key)
                End If
            Next

            Dim columns As String = String.Join(", ", lst.ToArray)

            'Init Command
            Dim SelectCommand As String
            ' A new connection comes from the parent form's provider factory on every load and is
            ' disposed in Finally, whatever branch ran.
            cnn = _frmData1.DbPf.CreateConnection

            cnn.ConnectionString = _frmData1.dbDc.CnnStr
            SelectCommand = ""
            Dim com As DbCommand = Nothing

            ' Only the five document types handled below produce rows. Each branch opens the
            ' connection once and runs its four queries on it in sequence.
            If _NcDataType = enumCamDataType.Prt Then

                If cnn.State = ConnectionState.Closed Then cnn.Open()
                ' NcData rows whose Filename appears as AsmFilename in NestAsm entries that list
                ' the open file as AsmPrtFilename. The DISTINCT subquery keeps a file that occurs
                ' in several entries from producing duplicate rows.
                SelectCommand = "SELECT " & columns & " FROM NcData AS d INNER JOIN (SELECT DISTINCT a.AsmFilename FROM NestAsm AS a WHERE a.AsmPrtFilename=@Filename) AS t ON d.Filename = t.AsmFilename"
                com = cnn.CreateCommand()
                com.CommandText = SelectCommand
                ' Each command is created fresh, so the @Filename parameter is added to every
                ' command again.
                com.Parameters.Add(clsDbPf.CreateParameter(com, "@Filename", DbType.String, 225, _Filename))
                clsDbPf.CommandFix(com)
                With _dt
                    ' BeginLoadData suspends notifications, index upkeep and constraint checks
                    ' while the reader's rows are appended. EndLoadData turns them back on and can
                    ' throw if the appended rows break a constraint of the cloned schema.
                    .BeginLoadData()
                    .Load(com.ExecuteReader())
                    .EndLoadData()
                End With

                ' A RIGHT JOIN keeps sheet filenames from NestPrg that have no NcData row; for
                ' those, every d column is null. Filename is therefore taken from the join side:
                ' "d.Filename, d.Machine" becomes "t.PrgShtFilename as Filename, d.Machine". The
                ' replacement only matches when d.Filename is followed by another column in the
                ' list.
                SelectCommand = "SELECT " & columns.Replace("d.Filename, ", "t.PrgShtFilename as Filename, ") & " FROM NcData AS d RIGHT JOIN (SELECT DISTINCT p.PrgShtFilename FROM NestPrg AS p WHERE p.PrgPrtFilename=@Filename) AS t ON d.Filename = t.PrgShtFilename"
                com = cnn.CreateCommand()
                com.CommandText = SelectCommand
                com.Parameters.Add(clsDbPf.CreateParameter(com, "@Filename", DbType.String, 225, _Filename))
                clsDbPf.CommandFix(com)
                With _dt
                    .BeginLoadData()
                    .Load(com.ExecuteReader())
                    .EndLoadData()
                End With

                ' NcData rows for the OrdFilename values of NestOrd entries whose OrdPrtFilename
                ' is the open file.
                SelectCommand = "SELECT " & columns & " FROM NcData AS d INNER JOIN (SELECT DISTINCT o.OrdFilename FROM NestOrd AS o WHERE o.OrdPrtFilename=@Filename) AS t ON d.Filename = t.OrdFilename"
                com = cnn.CreateCommand()
                com.CommandText = SelectCommand
                com.Parameters.Add(clsDbPf.CreateParameter(com, "@Filename", DbType.String, 225, _Filename))
                clsDbPf.CommandFix(com)
                With _dt
                    .BeginLoadData()
                    .Load(com.ExecuteReader())
                    .EndLoadData()
                End With

                ' NcData rows for the PrgFilename values of NestPrg entries whose PrgPrtFilename
                ' is the open file.
                SelectCommand = "SELECT " & columns & " FROM NcData  AS d INNER JOIN (SELECT DISTINCT p.PrgFilename FROM NestPrg AS p WHERE p.PrgPrtFilename=@Filename) AS t ON d.Filename = t.PrgFilename"
                com = cnn.CreateCommand()
                com.CommandText = SelectCommand
                com.Parameters.Add(clsDbPf.CreateParameter(com, "@Filename", DbType.String, 225, _Filename))
                clsDbPf.CommandFix(com)
                With _dt
                    .BeginLoadData()
                    .Load(com.ExecuteReader())
                    .EndLoadData()
                End With

                _dt.AcceptChanges()

                If cnn.State = ConnectionState.Open Then cnn.Close()

            ElseIf _NcDataType = enumCamDataType.Asm Then

                If cnn.State = ConnectionState.Closed Then cnn.Open()

                ' For an open assembly the rows come from the AsmPrtFilename values of its NestAsm
                ' entries.
                SelectCommand = "SELECT " & columns & " FROM NcData AS d INNER JOIN (SELECT DISTINCT a.AsmPrtFilename FROM NestAsm AS a WHERE a.AsmFilename=@Filename) AS t ON d.Filename = t.AsmPrtFilename"
                com = cnn.CreateCommand()
                com.CommandText = SelectCommand
                com.Parameters.Add(clsDbPf.CreateParameter(com, "@Filename", DbType.String, 225, _Filename))
                clsDbPf.CommandFix(com)
                With _dt
                    .BeginLoadData()
                    .Load(com.ExecuteReader())
                    .EndLoadData()
                End With

                ' Sheets are found through NestPrgPrt entries for this assembly, matched to
                ' NestPrg on both PrgPrtFilename and PrgFilename. The RIGHT JOIN and the Filename
                ' replacement work as in the part branch, so sheets without an NcData row still
                ' appear.
                SelectCommand = "SELECT " & columns.Replace("d.Filename, ", "t.PrgShtFilename as Filename, ") & " FROM NcData AS d RIGHT JOIN (SELECT DISTINCT p.PrgShtFilename FROM NestPrg AS p INNER JOIN NestPrgPrt AS p2 ON (p.PrgPrtFilename = p2.PrgPrtFilename) AND (p.PrgFilename = p2.PrgFilename) WHERE p2.PrgAsmFilename=@Filename) AS t ON d.Filename = t.PrgShtFilename"
                com = cnn.CreateCommand()
                com.CommandText = SelectCommand
                com.Parameters.Add(clsDbPf.CreateParameter(com, "@Filename", DbType.String, 225, _Filename))
                clsDbPf.CommandFix(com)
                With _dt
                    .BeginLoadData()
                    .Load(com.ExecuteReader())
                    .EndLoadData()
                End With

                ' NcData rows for the PrgOrdFilename values of NestPrgPrt entries whose
                ' PrgAsmFilename is the open file.
                SelectCommand = "SELECT " & columns & " FROM NcData AS d INNER JOIN (SELECT DISTINCT p2.PrgOrdFilename FROM NestPrgPrt AS p2 WHERE p2.PrgAsmFilename=@Filename) AS t ON d.Filename = t.PrgOrdFilename"
                com = cnn.CreateCommand()
                com.CommandText = SelectCommand
                com.Parameters.Add(clsDbPf.CreateParameter(com, "@Filename", DbType.String, 225, _Filename))
                clsDbPf.CommandFix(com)
                With _dt
                    .BeginLoadData()
                    .Load(com.ExecuteReader())
                    .EndLoadData()
                End With

                ' NcData rows for the PrgFilename values of NestPrgPrt entries whose
                ' PrgAsmFilename is the open file.
                SelectCommand = "SELECT " & columns & " FROM NcData AS d INNER JOIN (SELECT DISTINCT p2.PrgFilename FROM NestPrgPrt AS p2 WHERE p2.PrgAsmFilename=@Filename) AS t ON d.Filename = t.PrgFilename"
                com = cnn.CreateCommand()
                com.CommandText = SelectCommand
                com.Parameters.Add(clsDbPf.CreateParameter(com, "@Filename", DbType.String, 225, _Filename))
                clsDbPf.CommandFix(com)
                With _dt
                    .BeginLoadData()
                    .Load(com.ExecuteReader())
                    .EndLoadData()
                End With

                If cnn.State = ConnectionState.Open Then cnn.Close()

            ElseIf _NcDataType = enumCamDataType.Sht Then

                If cnn.State = ConnectionState.Closed Then cnn.Open()

                ' For an open sheet no sheet query runs. The first query returns the
                ' PrgPrtFilename values of NestPrg entries that use this sheet.
                SelectCommand = "SELECT " & columns & " FROM NcData AS d INNER JOIN (SELECT DISTINCT p.PrgPrtFilename FROM NestPrg AS p WHERE p.PrgShtFilename=@Filename) AS t ON d.Filename = t.PrgPrtFilename"
                com = cnn.CreateCommand()
                com.CommandText = SelectCommand
                com.Parameters.Add(clsDbPf.CreateParameter(com, "@Filename", DbType.String, 225, _Filename))
                clsDbPf.CommandFix(com)
                With _dt
                    .BeginLoadData()
                    .Load(com.ExecuteReader())
                    .EndLoadData()
                End With

                ' The PrgAsmFilename values reach the sheet only through NestPrg, joined to
                ' NestPrgPrt on both part and program filename, and filtered by PrgShtFilename.
                SelectCommand = "SELECT " & columns & " FROM NcData AS d INNER JOIN (SELECT DISTINCT p2.PrgAsmFilename FROM NestPrg AS p INNER JOIN NestPrgPrt AS p2 ON (p.PrgPrtFilename = p2.PrgPrtFilename) AND (p.PrgFilename = p2.PrgFilename) WHERE p.PrgShtFilename=@Filename) AS t ON d.Filename = t.PrgAsmFilename"
                com = cnn.CreateCommand()
                com.CommandText = SelectCommand
                com.Parameters.Add(clsDbPf.CreateParameter(com, "@Filename", DbType.String, 225, _Filename))
                clsDbPf.CommandFix(com)
                With _dt
                    .BeginLoadData()
                    .Load(com.ExecuteReader())
                    .EndLoadData()
                End With

                ' The PrgOrdFilename values use the same NestPrg-to-NestPrgPrt join as the query
                ' above, filtered by the open sheet.
                SelectCommand = "SELECT " & columns & " FROM NcData AS d INNER JOIN (SELECT DISTINCT p2.PrgOrdFilename FROM NestPrg AS p INNER JOIN NestPrgPrt AS p2 ON (p.PrgPrtFilename = p2.PrgPrtFilename) AND (p.PrgFilename = p2.PrgFilename) WHERE p.PrgShtFilename=@Filename) AS t ON d.Filename = t.PrgOrdFilename"
                com = cnn.CreateCommand()
                com.CommandText = SelectCommand
                com.Parameters.Add(clsDbPf.CreateParameter(com, "@Filename", DbType.String, 225, _Filename))
                clsDbPf.CommandFix(com)
                With _dt
                    .BeginLoadData()
                    .Load(com.ExecuteReader())
                    .EndLoadData()
                End With

                ' NcData rows for the PrgFilename values of NestPrg entries whose PrgShtFilename
                ' is the open file.
                SelectCommand = "SELECT " & columns & " FROM NcData AS d INNER JOIN (SELECT DISTINCT p.PrgFilename FROM NestPrg AS p WHERE p.PrgShtFilename=@Filename) AS t ON d.Filename = t.PrgFilename"
                com = cnn.CreateCommand()
                com.CommandText = SelectCommand
                com.Parameters.Add(clsDbPf.CreateParameter(com, "@Filename", DbType.String, 225, _Filename))
                clsDbPf.CommandFix(com)
                With _dt
                    .BeginLoadData()
                    .Load(com.ExecuteReader())
                    .EndLoadData()
                End With

                If cnn.State = ConnectionState.Open Then cnn.Close()

            ElseIf _NcDataType = enumCamDataType.Ord Then

                If cnn.State = ConnectionState.Closed Then cnn.Open()

                ' For an open order the rows come from the OrdPrtFilename values of its NestOrd
                ' entries.
                SelectCommand = "SELECT " & columns & " FROM NcData AS d INNER JOIN (SELECT DISTINCT o.OrdPrtFilename FROM NestOrd AS o WHERE o.OrdFilename=@Filename) AS t ON d.Filename = t.OrdPrtFilename"
                com = cnn.CreateCommand()
                com.CommandText = SelectCommand
                com.Parameters.Add(clsDbPf.CreateParameter(com, "@Filename", DbType.String, 225, _Filename))
                clsDbPf.CommandFix(com)
                With _dt
                    .BeginLoadData()
                    .Load(com.ExecuteReader())
                    .EndLoadData()
                End With

                ' NcData rows for the OrdAsmFilename values of NestOrd entries whose OrdFilename
                ' is the open file.
                SelectCommand = "SELECT " & columns & " FROM NcData AS d INNER JOIN (SELECT DISTINCT o.OrdAsmFilename FROM NestOrd AS o WHERE o.OrdFilename=@Filename) AS t ON d.Filename = t.OrdAsmFilename"
                com = cnn.CreateCommand()
                com.CommandText = SelectCommand
                com.Parameters.Add(clsDbPf.CreateParameter(com, "@Filename", DbType.String, 225, _Filename))
                clsDbPf.CommandFix(com)
                With _dt
                    .BeginLoadData()
                    .Load(com.ExecuteReader())
                    .EndLoadData()
                End With

                ' Sheets are found through NestPrgPrt entries whose PrgOrdFilename is the open
                ' file, joined to NestPrg on part and program filename. The RIGHT JOIN keeps
                ' sheets without an NcData row, with Filename taken from t.
                SelectCommand = "SELECT " & columns.Replace("d.Filename, ", "t.PrgShtFilename as Filename, ") & " FROM NcData AS d RIGHT JOIN (SELECT DISTINCT p.PrgShtFilename FROM NestPrg AS p INNER JOIN NestPrgPrt AS p2 ON (p.PrgPrtFilename = p2.PrgPrtFilename) AND (p.PrgFilename = p2.PrgFilename) WHERE p2.PrgOrdFilename=@Filename) AS t ON d.Filename = t.PrgShtFilename"
                com = cnn.CreateCommand()
                com.CommandText = SelectCommand
                com.Parameters.Add(clsDbPf.CreateParameter(com, "@Filename", DbType.String, 225, _Filename))
                clsDbPf.CommandFix(com)
                With _dt
                    .BeginLoadData()
                    .Load(com.ExecuteReader())
                    .EndLoadData()
                End With

                ' NcData rows for the PrgFilename values reached through the same
                ' NestPrg-to-NestPrgPrt join, filtered by PrgOrdFilename.
                SelectCommand = "SELECT " & columns & " FROM NcData AS d INNER JOIN (SELECT DISTINCT p.PrgFilename FROM NestPrg AS p INNER JOIN NestPrgPrt AS p2 ON (p.PrgPrtFilename = p2.PrgPrtFilename) AND (p.PrgFilename = p2.PrgFilename) WHERE p2.PrgOrdFilename=@Filename) AS t ON d.Filename = t.PrgFilename"
                com = cnn.CreateCommand()
                com.CommandText = SelectCommand
                com.Parameters.Add(clsDbPf.CreateParameter(com, "@Filename", DbType.String, 225, _Filename))
                clsDbPf.CommandFix(com)
                With _dt
                    .BeginLoadData()
                    .Load(com.ExecuteReader())
                    .EndLoadData()
                End With

                If cnn.State = ConnectionState.Open Then cnn.Close()

            ElseIf _NcDataType = enumCamDataType.Prg Then

                If cnn.State = ConnectionState.Closed Then cnn.Open()

                ' For an open program the rows come from the PrgPrtFilename values of NestPrg
                ' entries whose PrgFilename is the open file.
                SelectCommand = "SELECT " & columns & " FROM NcData AS d INNER JOIN (SELECT DISTINCT p.PrgPrtFilename FROM NestPrg AS p WHERE p.PrgFilename=@Filename) AS t ON d.Filename = t.PrgPrtFilename"
                com = cnn.CreateCommand()
                com.CommandText = SelectCommand
                com.Parameters.Add(clsDbPf.CreateParameter(com, "@Filename", DbType.String, 225, _Filename))
                clsDbPf.CommandFix(com)
                With _dt
                    .BeginLoadData()
                    .Load(com.ExecuteReader())
                    .EndLoadData()
                End With

                ' NcData rows for the PrgAsmFilename values of NestPrgPrt entries whose
                ' PrgFilename is the open file.
                SelectCommand = "SELECT " & columns & " FROM NcData AS d INNER JOIN (SELECT DISTINCT p2.PrgAsmFilename FROM NestPrgPrt AS p2 WHERE p2.PrgFilename=@Filename) AS t ON d.Filename = t.PrgAsmFilename"
                com = cnn.CreateCommand()
                com.CommandText = SelectCommand
                com.Parameters.Add(clsDbPf.CreateParameter(com, "@Filename", DbType.String, 225, _Filename))
                clsDbPf.CommandFix(com)
                With _dt
                    .BeginLoadData()
                    .Load(com.ExecuteReader())
                    .EndLoadData()
                End With

                ' The RIGHT JOIN keeps the program's sheets even when they have no NcData row,
                ' with Filename taken from t.PrgShtFilename.
                SelectCommand = "SELECT " & columns.Replace("d.Filename, ", "t.PrgShtFilename as Filename, ") & " FROM NcData AS d RIGHT JOIN (SELECT DISTINCT p.PrgShtFilename FROM NestPrg AS p WHERE p.PrgFilename=@Filename) AS t ON d.Filename = t.PrgShtFilename"
                com = cnn.CreateCommand()
                com.CommandText = SelectCommand
                com.Parameters.Add(clsDbPf.CreateParameter(com, "@Filename", DbType.String, 225, _Filename))
                clsDbPf.CommandFix(com)
                With _dt
                    .BeginLoadData()
                    .Load(com.ExecuteReader())
                    .EndLoadData()
                End With

                ' NcData rows for the PrgOrdFilename values of NestPrgPrt entries whose
                ' PrgFilename is the open file.
                SelectCommand = "SELECT " & columns & " FROM NcData AS d INNER JOIN (SELECT DISTINCT p2.PrgOrdFilename FROM NestPrgPrt AS p2 WHERE p2.PrgFilename=@Filename) AS t ON d.Filename = t.PrgOrdFilename"
                com = cnn.CreateCommand()
                com.CommandText = SelectCommand
                com.Parameters.Add(clsDbPf.CreateParameter(com, "@Filename", DbType.String, 225, _Filename))
                clsDbPf.CommandFix(com)
                With _dt
                    .BeginLoadData()
                    .Load(com.ExecuteReader())
                    .EndLoadData()
                End With

                If cnn.State = ConnectionState.Open Then cnn.Close()

            End If

            ' Set DropDown
            _frmData1.UltraGridColInitCtl(UltraGrid1, _dt)
            ' The parent form's column and drop-down setup runs first. This control's
            ' UltraGridColInitCtl runs afterwards, so its activation and style settings win for
            ' the columns it handles.
            _frmData1.DataLoadUgDropDown(UltraGrid1)
            Me.UltraGridColInitCtl(UltraGrid1, _dt)

            ' Passing True expands recursively, so every DataType group is opened and all loaded
            ' records are visible right after a load.
            UltraGrid1.Rows.ExpandAll(True)
            MelneNor.UGrid.FirstVisibleRowActivate(UltraGrid1)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            ' Disposing here covers the normal path, an early Exit Sub (when cnn is still Nothing)
            ' and a failed query.
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Sub

    Public Sub Clear()
    End Sub

#End Region

#Region "Save Layout"

    ''' <summary>
    ''' Writes the per-user grid layout and filter-row height that UltraGridInit reads back at the
    ''' next Init. Nothing is written when bolLayoutRemove is True or LayoutSave is False.
    ''' </summary>
    Public Sub SaveLayout()
        Dim filename As String
        Try
            If bolLayoutRemove = False Then
                If LayoutSave Then
                    filename = PathCombine(ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Name, UltraGrid1.Name))
                    ' Same file name as in UltraGridInit. Saving overwrites any earlier per-user
                    ' layout for a control with this Name.
                    UltraGrid1.DisplayLayout.SaveAsXml(filename)
                    ' Stored under the same key that UltraGridInit reads, so the filter-row height
                    ' survives apart from the XML layout.
                    clsGlobal.StU(Me.Name & ".UltraGrid1.RowHeight", Nothing) = UltraGrid1.DisplayLayout.Rows.FilterRow.Height
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "Grid Events"

    ''' <summary>
    ''' Applies the character casing configured for the edited column's layout entry. It returns
    ''' early when CharacterCasingCount is 0 and ignores every exception silently.
    ''' </summary>
    Private Sub UltraGrid1_AfterCellUpdate(ByVal sender As Object, _
                                           ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) _
                                           Handles UltraGrid1.AfterCellUpdate
        Try
            If CharacterCasingCount = 0 Then Exit Sub
            ' The grid column key is mapped to a layout-column name, which is then found by
            ' primary key in the LayCol table. Columns without an entry keep their value
            ' unchanged.
            Dim LayColName As String = clsNst.GetLayColName(e.Cell.Column.Key)
            Dim LayCol As DataRow = clsGlobal.DsLayCols.Tables("LayCol").Rows().Find(LayColName)
            If IsNothing(LayCol) Then Exit Sub
            ' The stored number is converted to the CharacterCasing enum, so it must match one of
            ' that enum's values.
            Dim CharacterCasing As CharacterCasing = CType(CInt(LayCol("CharacterCasing")), CharacterCasing)
            MelneNor.UGrid.CellValueCharacterCasing(e.Cell, CharacterCasing)
        Catch
            Exit Sub
        End Try
    End Sub

    Private Sub UltraGrid1_AfterSelectChange(ByVal sender As Object, _
                                             ByVal e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) _
                                             Handles UltraGrid1.AfterSelectChange
        Try
            ' Updates the active-row appearance whenever the selection changes, using the same
            ' call as AfterRowActivate.
            MelneNor.UGrid.ChangeActiveRowAppearance(sender, clsGlobal.StA)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' Runs for each DataType group created by the grouping set up in UltraGridInit2. It colours
    ''' the group row by document type and writes its caption.
    ''' </summary>
    Private Sub UltraGrid1_InitializeGroupByRow(ByVal sender As Object, e As Infragistics.Win.UltraWinGrid.InitializeGroupByRowEventArgs) _
                                                Handles UltraGrid1.InitializeGroupByRow

        Try
            Dim NcDataType As JalleLia.enumCamDataType = NZ(e.Row.Value, JalleLia.enumCamDataType.Sht)
            If NcDataType = enumCamDataType.Asm Then
                e.Row.Appearance.BackColor = ColorAsm
            ElseIf NcDataType = enumCamDataType.Ord Then
                e.Row.Appearance.BackColor = ColorOrd
            ElseIf NcDataType = enumCamDataType.Prg Then
                e.Row.Appearance.BackColor = ColorPrg
            ElseIf NcDataType = enumCamDataType.Prt Then
                e.Row.Appearance.BackColor = ColorPrt
            ElseIf NcDataType = enumCamDataType.Sht Then
                e.Row.Appearance.BackColor = ColorSht
            End If

            ' The enum name forms the resource key, for example "enumCamDataType_Asm". The plain
            ' name is the fallback text when no entry exists.
            Dim value As String = System.Enum.GetName(GetType(enumCamDataType), NcDataType)
            value = Rm.GetString("enumCamDataType_" + value, value)

            ' The result reads "caption: type (count)". For example, with header DataType and four
            ' rows it is "DataType: Asm (4)", where the count is the number of rows inside the
            ' group.
            e.Row.Description = String.Format("{0}: {1} ({2})", e.Row.Column.Header.Caption, value, e.Row.Rows.Count)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_InitializeRow(sender As Object, e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs) Handles UltraGrid1.InitializeRow
        Dim ColorAsm As Drawing.Color = Drawing.Color.LightSkyBlue
        Dim ColorOrd As Drawing.Color = Drawing.Color.Coral

        Try
            Dim row As UltraGridRow = e.Row

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Decides, from the UI element under the mouse when the button is released, whether one of the
    ''' three popup menus of UltraTbsMngInit is shown.
    ''' </summary>
    Private Sub UltraGrid1_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseUp

        Try
            Dim ug As UltraGrid = CType(sender, UltraGrid)
            ' LastElementEntered is the element the mouse was last over. Without one, no context
            ' can be found and nothing happens.
            Dim ue As Infragistics.Win.UIElement = ug.DisplayLayout.UIElement.LastElementEntered
            If ue Is Nothing Then Exit Sub

            ' Both contexts are resolved from the same element: the header tells a header click
            ' from other text elements, and the cell decides whether the active cell is released.
            Dim ch As Infragistics.Win.UltraWinGrid.ColumnHeader = CType(ue.GetContext(GetType(Infragistics.Win.UltraWinGrid.ColumnHeader)), Infragistics.Win.UltraWinGrid.ColumnHeader)
            Dim c As Infragistics.Win.UltraWinGrid.UltraGridCell = CType(ue.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridCell)), Infragistics.Win.UltraWinGrid.UltraGridCell)

            ' A release outside any cell deactivates the active cell. Once deactivated, the
            ' edit-mode check below no longer blocks the popups.
            If c Is Nothing Then ug.PerformAction(UltraGridAction.DeactivateCell)

            ' While a data cell is being edited, no popup is shown, so the right click stays with
            ' the editor.
            If Not IsNothing(ug.ActiveCell) Then
                If ug.ActiveCell.IsDataCell Then
                    If ug.ActiveCell.IsInEditMode Then Exit Sub
                End If
            End If

            ' The row-selector header and the region intersection both open the property menu with
            ' sorting, layout and customize tools.
            If TypeOf ue Is RowSelectorHeaderUIElement Or TypeOf ue Is Infragistics.Win.UltraWinGrid.RowColRegionIntersectionUIElement Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    UltraToolbarsManager1.ShowPopup("MenuPopupProperty")
                End If
            ElseIf TypeOf ue Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    ' The rows menu depends on the active row, not on the row under the mouse, and
                    ' appears only for a row of band 0.
                    Dim ugRow As UltraGridRow = ug.ActiveRow
                    If ugRow Is Nothing Then Exit Sub
                    If ugRow.Band.Index = 0 Then
                        UltraToolbarsManager1.ShowPopup("MenuPopupRows")
                    End If
                ElseIf e.Button = Windows.Forms.MouseButtons.Left Then
                End If
            ElseIf TypeOf ue Is Infragistics.Win.TextUIElement And Not ch Is Nothing Then
                ' Text inside a column header opens the column menu.
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    UltraToolbarsManager1.ShowPopup("MenuPopupColumn")
                End If
            End If


        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "Toolstrip Grid"

    Private Sub UltraToolbarsManager1_BeforeToolDropdown(sender As Object, e As BeforeToolDropdownEventArgs) Handles UltraToolbarsManager1.BeforeToolDropdown
        Dim MenuPopupTool As PopupMenuTool
        Try
            If clsMdi.IsFormOpen("CustomizeDialog") Then Exit Sub

            MenuPopupTool = CType(e.Tool, PopupMenuTool)
            If e.Tool.Key.ToLower = "MenuPopupRows".ToLower Then
                If Not UltraGrid1.ActiveRow Is Nothing Then
                    If UltraGrid1.ActiveRow.IsDataRow Then

                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Dispatches toolbar, ribbon and popup clicks by tool key, so the keys here must match those
    ''' created in UltraTbsMngInit.
    ''' </summary>
    Private Sub UltraToolbarsManager1_ToolClick(sender As Object, e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Dim value As String
        Try
            ' A tool without a key is ignored.
            If e.Tool.Key = "" Then Exit Sub
            If e.Tool.Key = "ToolCustomize" Then
                UltraToolbarsManager1.Customize()
            ElseIf e.Tool.Key = "ToolSortOff" Then
                ' The DataType grouping is added through SortedColumns in UltraGridInit2, so
                ' clearing this collection removes the grouping together with the sorting.
                UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Clear()
            ElseIf e.Tool.Key = "ToolPropertyColumns" Then
                MelneNor.UGrid.ShowPropertyColumns(UltraGrid1, MelneNor.UGrid.enumGridLayoutMode.Table, 0)
            ElseIf e.Tool.Key = "ToolPropertyGrid" Then
                MelneNor.UGrid.ShowPropertyGrid(UltraGrid1, MelneNor.UGrid.enumGridLayoutMode.Table, False, -1, clsGlobal.StU, clsGlobal.LayoutSave)
            ElseIf e.Tool.Key = "ToolResetLayoutUg" Then
                Call ResetLayoutUg()
            ElseIf e.Tool.Key = "ToolSaveLayoutUg" Then
                Call SaveLayoutUg()
            ElseIf e.Tool.Key = "ToolRowsRefresh" Then
                ' Refresh is a full DataLoad: the table is cleared and all queries run again for
                ' the current document.
                Call DataLoad()
            Else
                ' Any other key is shown in a message box.
                value = e.Tool.Key
                MsgBox(value)
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "Statusstrip"

    ''' <summary>
    ''' Adds the status labels. StatusStripText finds them by the Name given here, so a renamed
    ''' label makes that lookup fail and the error message appear.
    ''' </summary>
    Private Sub StatusStripInit()
        Try
            With Me.StatusStrip1
                Dim StatusStripStatus As ToolStripStatusLabel = Nothing

                ' Datensatz
                StatusStripStatus = New ToolStripStatusLabel
                StatusStripStatus.Name = "Status"
                ' Spring lets the record label take the width the other items leave free.
                StatusStripStatus.Spring = True
                StatusStripStatus.TextAlign = ContentAlignment.MiddleLeft
                StatusStripStatus.Text = ""
                .Items.Add(StatusStripStatus)
                Dim StatusStripProgress As ToolStripProgressBar = New ToolStripProgressBar
                StatusStripProgress.Name = "Progress"
                ' The progress bar is added hidden.
                StatusStripProgress.Visible = False
                .Items.Add(StatusStripProgress)

                ' Markiert
                StatusStripStatus = New ToolStripStatusLabel
                StatusStripStatus.Name = "Select"
                StatusStripStatus.TextAlign = ContentAlignment.MiddleLeft
                StatusStripStatus.Text = ""
                StatusStripStatus.BorderSides = ToolStripStatusLabelBorderSides.Left
                .Items.Add(StatusStripStatus)

                ' Filter
                StatusStripStatus = New ToolStripStatusLabel
                StatusStripStatus.Name = "Filter"
                StatusStripStatus.TextAlign = ContentAlignment.MiddleLeft
                StatusStripStatus.Text = ""
                StatusStripStatus.BorderSides = ToolStripStatusLabelBorderSides.Left
                .Items.Add(StatusStripStatus)

                ' Sort
                StatusStripStatus = New ToolStripStatusLabel
                StatusStripStatus.Name = "Sort"
                StatusStripStatus.TextAlign = ContentAlignment.MiddleLeft
                StatusStripStatus.Text = ""
                StatusStripStatus.BorderSides = ToolStripStatusLabelBorderSides.Left
                .Items.Add(StatusStripStatus)

                ' End
                StatusStripStatus = New ToolStripStatusLabel
                ' The last label has AutoSize off and a fixed width, so the strip ends with a
                ' block of constant size.
                StatusStripStatus.Name = "Space"
                StatusStripStatus.TextAlign = ContentAlignment.MiddleLeft
                StatusStripStatus.Text = ""
                StatusStripStatus.BorderSides = ToolStripStatusLabelBorderSides.Left
                StatusStripStatus.AutoSize = False
                StatusStripStatus.Width = 155
                .Items.Add(StatusStripStatus)

            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the status labels from the grid's active row, selection, filter state and sort
    ''' columns. It runs from DataRefresh, which here is called only when a row is activated.
    ''' </summary>
    Private Sub StatusStripText()
        Try
            Dim visibleindex As Integer = 0
            If Not UltraGrid1.ActiveRow Is Nothing Then
                visibleindex = UltraGrid1.ActiveRow.VisibleIndex + 1
            End If
            With StatusStrip1
                ' VisibleIndex is zero-based, so 1 is added; 0 when no row is active. The top-level Rows
                ' of a grouped grid are the group-by rows, so "von {1}" counts groups, e.g. 3 when
                ' parts, sheets and programs were found.
                .Items.Item("Status").Text = Rm.GetString("Status_Status", "Datensatz: {0} von {1}", visibleindex, CType(UltraGrid1.Rows, Infragistics.Win.UltraWinGrid.RowsCollection).FilteredInRowCount)
                ' Counts only selected rows, not selected cells or columns.
                .Items.Item("Select").Text = Rm.GetString("Status_Select", "Markiert: {0}", UltraGrid1.Selected.Rows.Count)
                ' Shows True or False rather than a number: True when the top-level row count
                ' differs from the count of rows that pass the filter.
                .Items.Item("Filter").Text = Rm.GetString("Status_Filter", "Gefilter: {0}", CType(UltraGrid1.Rows, Infragistics.Win.UltraWinGrid.RowsCollection).Count <> CType(UltraGrid1.Rows, Infragistics.Win.UltraWinGrid.RowsCollection).FilteredInRowCount)

                ' Group-by columns are part of SortedColumns, so with the default grouping by
                ' DataType this shows at least 1.
                .Items.Item("Sort").Text = Rm.GetString("Status_Sort", "Sortiert: {0}", UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Count)

            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub DataRefresh()
        Try
            StatusStripText()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "DisplayModeRefresh"

    ''' <summary>
    ''' Updates the active-row appearance and then the status texts. This is the only place in this
    ''' control where the status strip is refreshed.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowActivate(sender As Object, e As System.EventArgs) Handles UltraGrid1.AfterRowActivate
        Try
            ' Datensatz
            MelneNor.UGrid.ChangeActiveRowAppearance(sender, clsGlobal.StA)
            DataRefresh()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region


#Region "Layout Ug"

    ''' <summary>
    ''' User-triggered reset. The shared default layout is loaded with a dialog, and the full
    ''' default setup of UltraGridInit2 is applied again only when that load reports True.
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
    ''' Shared by the reset tool and Init. The table list holds only _dt's name, which is "NcData"
    ''' because Init cloned that table. showDlg is True for the tool and False at startup.
    ''' </summary>
    Private Function ResetLayoutUg2(showDlg As Boolean) As Boolean
        Dim tables As List(Of String) = New List(Of String)({_dt.TableName})
        Return MelneNor.UGrid.DefaultLayoutLoad(_UgFilenameT, clsGlobal.StU, clsGlobal.LayoutSave, clsGlobal.StL, UltraGrid1, _UgKeyT, tables, showDlg)
    End Function

    ''' <summary>
    ''' Stores the current grid layout as the shared default under _UgFilenameT and _UgKeyT, which
    ''' ResetLayoutUg2 later loads back.
    ''' </summary>
    Private Sub SaveLayoutUg()
        Try
            Dim tables As List(Of String) = New List(Of String)({_dt.TableName})
            Call MelneNor.UGrid.DefaultLayoutSave(_UgFilenameT, clsGlobal.StU, clsGlobal.LayoutSave, clsGlobal.StL, UltraGrid1, _UgKeyT, tables)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the DataRow behind the active grid row, or Nothing when no row is active or the
    ''' active row is a DataType group row.
    ''' </summary>
    Private Function GetActiveDataRow() As DataRow
        With Me.UltraGrid1
            If Not .ActiveRow Is Nothing Then
                If .ActiveRow.IsDataRow Then
                    ' Data rows of a DataTable-bound grid are DataRowView objects, and Row gives
                    ' the underlying DataRow of _dt.
                    Return CType(.ActiveRow.ListObject, System.Data.DataRowView).Row
                End If
            End If
            Return Nothing
        End With
    End Function

#End Region


#Region "DataLoad DropDown"

    ''' <summary>
    ''' Makes every column of band 0 read-only except AsmPrtMaterial, which becomes a validated
    ''' drop-down filled from NcData, and AsmPrtCount, which stays a plain editable cell. Runs after
    ''' the parent form's own column setup in DataLoad.
    ''' </summary>
    Public Sub UltraGridColInitCtl(ByRef ugGrid As UltraGrid, ByRef dt As DataTable)
        Dim ugCol As UltraGridColumn

        Try

            ' Keys are compared case-sensitively here, unlike the lower-cased comparison in
            ' DataLoadUgDropDownCell.
            For Each ugCol In ugGrid.DisplayLayout.Bands(0).Columns
                Select Case ugCol.Key
                    Case "AsmFilename", "AsmPrtFilename"
                        ugCol.CellActivation = Activation.NoEdit
                    ' DropDownValidate must be set before the call below, because
                    ' DataLoadUgDropDownCell only builds a list for drop-down styles.
                    Case "AsmPrtMaterial"
                        ugCol.CellActivation = Activation.AllowEdit
                        ugCol.Style = ColumnStyle.DropDownValidate
                        DataLoadUgDropDownCell(ugCol)
                    ' AsmPrtCount keeps the Default style, so KeyPress checks numeric input for it
                    ' when its data type is Int16, Integer or Double and no Format is set.
                    Case "AsmPrtCount"
                        ugCol.CellActivation = Activation.AllowEdit
                        ugCol.Style = ColumnStyle.Default
                    ' Every other column, including Filename and the assembly filenames, is
                    ' view-only.
                    Case Else
                        ugCol.CellActivation = Activation.NoEdit
                End Select
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Builds or refreshes the UltraDropDown attached to a drop-down column. Columns with any other
    ''' style lose their value list. Only the AsmPrtMaterial key gets data: the distinct non-null
    ''' Material values of NcData.
    ''' </summary>
    Private Sub DataLoadUgDropDownCell(ByVal ugCol As UltraGridColumn)
        'Init Command
        Dim cnn As DbConnection = Nothing
        Dim com As DbCommand
        Dim SelectCommand As String
        Dim dt As DataTable
        Dim DisplayMember As String
        Dim ValueMember As String
        Dim AllowDBNull As Boolean = True
        Dim ugdd As UltraDropDown

        Try

            ' Only the three drop-down styles get a list; any other style falls through to
            ' clearing ValueList.
            If ugCol.Style = ColumnStyle.DropDown _
          Or ugCol.Style = ColumnStyle.DropDownList _
          Or ugCol.Style = ColumnStyle.DropDownValidate Then

                ' Same lazy lookup and caching of the parent form as in DataLoad.
                If _frmData1 Is Nothing Then _frmData1 = clsGlobal.GetParentForm(Me)

                With _frmData1.DbPf
                    cnn = .CreateConnection
                    cnn.ConnectionString = _frmData1.dbDc.CnnStr
                    com = .CreateCommand()
                End With
                SelectCommand = ""
                dt = Nothing
                DisplayMember = ""
                ValueMember = ""
                AllowDBNull = False

                ' Column
                If ugCol.Key.ToLower <> "" Then
                    ' Keys are lower-cased, so the comparison is case-insensitive. Any key other
                    ' than AsmPrtMaterial runs no query and leaves dt Nothing.
                    Select Case ugCol.Key.ToLower

                        Case "AsmPrtMaterial".ToLower
                            DisplayMember = ugCol.Key
                            ValueMember = ugCol.Key

                            AllowDBNull = False

                            DisplayMember = ugCol.Key
                            ValueMember = ugCol.Key

                            dt = New DataTable
                            ' Material values are aliased to the column key, so the drop-down
                            ' column matches ValueMember. For example: "SELECT DISTINCT Material
                            ' as AsmPrtMaterial FROM NcData WHERE NOT(Material IS NULL) ORDER BY
                            ' Material".
                            SelectCommand = String.Format("SELECT DISTINCT {0} as {1} FROM NcData WHERE NOT({0} IS NULL) ORDER BY {0}", "Material", ValueMember)
                            com = cnn.CreateCommand
                            com.CommandType = CommandType.Text
                            com.CommandText = SelectCommand
                            com.Connection = cnn
                            If cnn.State = ConnectionState.Closed Then cnn.Open()
                            clsDbPf.CommandFix(com)
                            Dim dr1 As DbDataReader
                            dr1 = com.ExecuteReader
                            ' The reader is closed even if loading fails; the connection is closed
                            ' afterwards and disposed in Finally.
                            Try
                                dt.Load(dr1)
                            Finally
                                dr1.Close()
                            End Try
                            If cnn.State = ConnectionState.Open Then cnn.Close()

                    End Select

                    If AllowDBNull And (ugCol.Style = ColumnStyle.DropDownList Or ugCol.Style = ColumnStyle.DropDownValidate) Then
                        Dim dataView As DataView = dt.DefaultView
                        dataView.RowFilter = ValueMember & " IS NULL"
                        If dataView.Count = 0 Then
                            For Each d As DataColumn In dt.Columns
                                If Not d.AllowDBNull Then d.AllowDBNull = AllowDBNull
                            Next
                            ' Add a blank
                            If clsDbPf.IsSqlOrderByDesc(SelectCommand) Then
                                dt.Rows.Add(dt.NewRow())
                            Else
                                dt.Rows.InsertAt(dt.NewRow(), 0)
                            End If
                        End If
                        dataView.RowFilter = Nothing
                    End If

                    ' Define and Fill Combo
                    ugdd = Nothing
                    ' A column that already has a value list reuses its UltraDropDown, so repeated
                    ' DataLoad calls rebind the same control instead of creating a new one each
                    ' time.
                    If IsNothing(ugCol.ValueList) Then
                        ugdd = New Infragistics.Win.UltraWinGrid.UltraDropDown
                        With ugdd
                            .DisplayLayout.Override.BorderStyleCell = UIElementBorderStyle.None
                            .DisplayLayout.Override.BorderStyleRow = UIElementBorderStyle.None
                        End With
                    Else
                        ugdd = CType(ugCol.ValueList, Infragistics.Win.UltraWinGrid.UltraDropDown)
                    End If


                    ugdd.Name = ugCol.Key

                    ' Binding the freshly loaded table means the list always reflects the current
                    ' Material values in NcData.
                    ugdd.DataSource = dt
                    ugdd.ValueMember = ValueMember
                    ugdd.DisplayMember = DisplayMember

                    ugdd.DisplayLayout.Bands(0).ColHeadersVisible = False
                    ' When value and display are the same column, as for AsmPrtMaterial, that
                    ' single column must stay visible, otherwise the list would show nothing.
                    If ValueMember.ToLower = DisplayMember.ToLower Then
                        ugdd.DisplayLayout.Bands(0).Columns(ValueMember).Hidden = False
                    Else
                        ugdd.DisplayLayout.Bands(0).Columns(ValueMember).Hidden = True
                    End If
                    ugdd.DisplayLayout.AutoFitStyle = AutoFitStyle.ExtendLastColumn

                Else
                    ' An empty column key keeps the existing value list untouched.
                    ugdd = CType(ugCol.ValueList, Infragistics.Win.UltraWinGrid.UltraDropDown)
                End If

                ugCol.ValueList = ugdd
            Else
                ugCol.ValueList = Nothing
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            ' Disposes the connection on every path, including the non-drop-down case, where it is
            ' still Nothing.
            If cnn IsNot Nothing Then cnn.Dispose()
        End Try
    End Sub

#End Region

#Region "Init DataGridView1"

    ''' <summary>
    ''' Filters typing in data cells before the character reaches the editor. A key is swallowed
    ''' (Handled True) when the resulting text would match no drop-down entry, or would not parse as
    ''' the column's number type.
    ''' </summary>
    Private Sub UltraGrid1_KeyPress(sender As Object, e As KeyPressEventArgs) Handles UltraGrid1.KeyPress

#Region "DropDown Validate"

        Try
            Dim newText As String
            Dim ug As UltraGrid = CType(sender, UltraGrid)
            Dim ugc As UltraGridCell
            Dim ugColumn As UltraGridColumn
            ugc = ug.ActiveCell
            ' Only data cells with an active cell are checked; group-by rows are skipped.
            If ugc Is Nothing Then Exit Sub
            If Not ugc.Row.IsDataRow Then Exit Sub
            ' Control characters such as Backspace are always allowed, so text can still be
            ' deleted.
            If Char.IsControl(e.KeyChar) Then Exit Sub

            ugColumn = ugc.Column
            ' Only DropDownValidate columns and Default-style columns of type Int16, Integer or
            ' Double are checked; every other column accepts any key.
            If Not ((ugColumn.Style = ColumnStyle.DropDownValidate) _
              Or (ugColumn.Style = ColumnStyle.Default _
          And (ugColumn.DataType Is GetType(Int16) Or ugColumn.DataType Is GetType(Integer) Or ugColumn.DataType Is GetType(Double)))) Then
                Exit Sub
            End If

            ' Ermittle Start
            newText = ug.ActiveCell.EditorResolved.CurrentEditText.ToString()
            ' Builds the text as it would be after the key press: the selected part is removed and
            ' the typed character is inserted at the selection start. For example, "Steel" with
            ' start 2 and length 3 becomes "St", then "Sta".
            newText = newText.Remove(ug.ActiveCell.EditorResolved.SelectionStart, ug.ActiveCell.EditorResolved.SelectionLength)
            newText = newText.Insert(ug.ActiveCell.EditorResolved.SelectionStart, e.KeyChar.ToString())
            ' Ermittle Ende

            If ugColumn.Style = ColumnStyle.DropDownValidate Then
                ' The list is the UltraDropDown set up in DataLoadUgDropDownCell, whose DataSource
                ' is a DataTable.
                Dim ugdd As UltraDropDown = CType(ugc.ValueListResolved, UltraDropDown)
                Dim dt As DataTable = CType(ugdd.DataSource, DataTable)
                ' Rows whose display value is null are skipped; others match when their text
                ' starts with the new text, ignoring case under the current culture.
                Dim items = From row As DataRow In dt
                            Where Not row.IsNull(ugdd.DisplayMember)
                            Where row.Field(Of Object)(ugdd.DisplayMember).ToString().StartsWith(newText, StringComparison.CurrentCultureIgnoreCase)
                            Select row
                ' With no match the key is swallowed. For example, typing "x" after "St" is
                ' rejected if no material starts with "Stx".
                e.Handled = items.Count <= 0

            ElseIf ugColumn.Style = ColumnStyle.Default Then


                ' Only unformatted columns are checked, and only when the new text is not empty.
                If IsNothing(ugColumn.Format) And newText.Length > 0 Then
                    ' Parsing uses the column's exact type, so range matters: in an Int16 column,
                    ' "3276" followed by "8" gives 32768, which is above Short.MaxValue, so
                    ' TryParse fails and the key is swallowed.
                    If ugColumn.DataType Is GetType(Int16) Then
                        Dim b As Short
                        e.Handled = Not Short.TryParse(newText, b)
                    ElseIf ugColumn.DataType Is GetType(Integer) Then
                        Dim b As Integer
                        e.Handled = Not Integer.TryParse(newText, b)
                    ElseIf ugColumn.DataType Is GetType(Double) Then
                        Dim b As Double
                        e.Handled = Not Double.TryParse(newText, b)
                    End If
                End If

            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
#End Region


    End Sub

#End Region

End Class
