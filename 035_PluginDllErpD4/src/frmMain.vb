' Shows a log table in an Infragistics grid and lets the user copy one log row onto the host's
' current CAM data row. The log is read from the Memo01 text of the NcData record that matches the
' host's current file name. Load creates the settings, builds the toolbars and ribbon and
' configures the grid before DataLoad queries the database, fills _objDs and activates a matching
' row. The ToolRowActivate tool calls RowActivate, which can also tidy an edited log and write it
' back, then saves drD through DataUpdateToDb and closes the form. On closing, settings and
' layouts are saved unless Ctrl+Alt+F4 asked for a layout reset, in which case Disposed deletes
' the layout files instead.
Imports System.Text
Imports MelneNor
Imports BrariTro
Imports Infragistics.Win.UltraWinToolbars
Imports JalleLia
Imports Infragistics.Win
Imports Infragistics.Win.Layout
Imports Infragistics.Win.UltraWinGrid
Imports PluginIface.PluginDllIface
Imports Infragistics.Win.UltraWinMaskedEdit

''' <summary>
''' The Plugin property has to be assigned before the form is shown, because Load calls DataLoad,
''' which reads myPlugin.Parent straight away.
''' </summary>
Public Class frmMain

#Region "Private Member"

    Private myHost As IPluginHost = Nothing
    ''' <summary>
    ''' Every data access goes through myPlugin.Parent: objCamData with its row drD, the provider
    ''' factory DbPf, the connection string in dbDc, and DataUpdateToDb.
    ''' </summary>
    Private myPlugin As IPlugin = Nothing

    ''' <summary>
    ''' Held in a field so the object built at the end of UltraTbsMngInit stays referenced for as
    ''' long as the form exists.
    ''' </summary>
    Private _UTbsMngEvent As UTbsMngEvent

    ''' <summary>
    ''' Holds the log: DataLoad fills Tables(0) from Memo01, the grid binds to that table, and
    ''' RowActivate reads it back.
    ''' </summary>
    Private _objDs As clsDsErpCam = Nothing
    ''' <summary>
    ''' Row count recorded at the end of DataLoad. RowActivate compares it with the current count to
    ''' detect deleted rows; for example, 5 rows loaded and 1 deleted gives 4, which marks the log
    ''' as changed.
    ''' </summary>
    Private _iRows As Int32 = 0
    ''' <summary>
    ''' Read from the all-user setting "LogAllowUpdate", which defaults to False. When True it
    ''' enables row deletion in the grid and the write-back of the edited log into Memo01.
    ''' </summary>
    Private _LogAllowUpdate As Boolean = False

#End Region ' Private Member

#Region "Public Property"

    Public Property PluginHost() As IPluginHost
        Set(ByVal Value As IPluginHost)
            myHost = Value
        End Set
        Get
            Return (myHost)
        End Get
    End Property


    Public Property Plugin() As IPlugin
        Set(ByVal Value As IPlugin)
            myPlugin = Value
        End Set
        Get
            Return (myPlugin)
        End Get
    End Property

#End Region ' Public Property

#Region "Form Events"

    ''' <summary>
    ''' Runs after FormClosing. When a reset was requested, FormClosing skipped the layout saves,
    ''' and here the files are removed so that the next start builds the default grid layout in
    ''' UltraGrid1Init.
    ''' </summary>
    Private Sub frmMain_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles Me.Disposed
        Try
            If clsGlobal.bolLayoutRemove = True Then
                ' Lists files in ComDocsAppUserDir whose names start with AsmName and that end in
                ' .xml or .dat. This takes in the toolbar and grid layout files that FormClosing
                ' writes under that prefix.
                Dim astrFilesDelete As List(Of String) = EvteVik.EvteVik.GetFileListSearchPatternLike(EvteVik.EvteVik.ComDocsAppUserDir, EvteVik.enumFilePathStyle.FileName,
                                                                EvteVik.enumFileSearchMode.Patterns, EvteVik.EvteVik.AsmName & "*.*", "*.xml;*.dat")
                EvteVik.EvteVik.FilesDelete(astrFilesDelete, False, False, False, Nothing)
            End If
        Catch ex As Exception
            ' Error Message
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub frmMain_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) _
        Handles Me.FormClosing

        Try

            ' The all-user settings are saved on every close, including when a layout reset is
            ' pending.
            clsGlobal.StA.Save()

            MyForm.LayoutSave(Me, clsGlobal.StU, clsGlobal.LayoutSave)


            ' When a reset is pending, neither user settings nor layout XML are written, since
            ' Disposed deletes them right afterwards.
            If clsGlobal.bolLayoutRemove = False Then
                clsGlobal.StU.Save()
                If clsGlobal.LayoutSave = True Then
                    ' save the layout for the toolbars manager to an XML file
                    Dim strAppLayoutUltraToolbarsManager1 As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", EvteVik.EvteVik.AsmName, Me.Name, "UltraToolbarsManager1"))
                    Me.UltraToolbarsManager1.SaveAsXml(strAppLayoutUltraToolbarsManager1, True)

                    ' save the layout for the ultragrid to an XML file
                    Dim _strAppLayoutUltraGrid As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", EvteVik.EvteVik.AsmName, Me.Name, Me.UltraGrid1.Name))
                    Me.UltraGrid1.DisplayLayout.SaveAsXml(_strAppLayoutUltraGrid)
                End If

            End If

            clsGlobal.RmI.SaveMissingStrResources()
        Catch ex As Exception
            ' Error Message
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    Private Sub frmMain_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
        Handles Me.KeyDown

        Try
            ' Ctrl+Alt+F4 sets the shared reset flag before closing, so FormClosing skips the
            ' saves and Disposed deletes the layout files. Esc closes normally and keeps the
            ' layout.
            If e.KeyCode = Keys.F4 And e.Alt = True And e.Control = True Then
                clsGlobal.bolLayoutRemove = True
                Me.Close()
            ElseIf e.KeyCode = Keys.Escape Then
                Me.Close()
            End If
        Catch ex As Exception
            ' Error Message
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' StA and StACam both open the all-user settings file. Defaults are applied to StA
            ' before "LogAllowUpdate" is read from it, and StACam is later passed to
            ' UGrid.DefaultRowAppearance.
            clsGlobal.StA = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile)
            clsAllUserSettings.SettingsDefault(clsGlobal.StA)

            clsGlobal.StU = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.UserSettingsFile)

            clsGlobal.StACam = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile)

            _LogAllowUpdate = CBool(clsGlobal.StA("LogAllowUpdate", False))

            Me.Text = clsGlobal.RmI.GetString(Me.Name & "_Text", "Protokoll")
            Me.Icon = My.Resources.icPlugin
            ' The flag lives on clsGlobal, so it is cleared on every load; otherwise a reset
            ' requested in an earlier session would carry over.
            clsGlobal.bolLayoutRemove = False

            MyForm.LayoutLoad(Me, clsGlobal.StU)

            ' Must exist before UltraGrid1Init, which binds Tables(0) and configures its columns
            ' Import, F1, F6 and F9 by name. Those columns therefore have to be present before
            ' DataLoad has filled any rows.
            _objDs = New clsDsErpCam()
            _objDs.Localize()

            ' Order matters: toolbars first, then the grid with its columns, then DataLoad, which
            ' activates a grid row.
            UltraTbsMngInit()
            UltraGrid1Init()

            DataLoad()
        Catch ex As Exception
            ' Error Message
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region ' Form Events

#Region "Control Events"

    ''' <summary>
    ''' Describes each tool, the right-docked toolbar, the popup menu and the ribbon as dictionaries
    ''' keyed by tool key, then hands them and the layout file path to UTbsMng.Init. The keys used
    ''' here must match the cases in UltraToolbarsManager1_ToolClick and the key "MenuPopupRows"
    ''' used in UltraGrid1_MouseUp.
    ''' </summary>
    Private Sub UltraTbsMngInit()

        Try

            Dim dicTools As New Dictionary(Of String, cUT)
            dicTools.Add("ToolCustomize", New cUT(enumToolType.UltraToolbarsManager, ToolDisplayStyle.DefaultForToolType, System.Windows.Forms.Shortcut.F4, False, Nothing))
            dicTools.Add("ToolRowsRefresh", New cUT(enumToolType.UltraToolbarsManager, ToolDisplayStyle.DefaultForToolType, System.Windows.Forms.Shortcut.None, False, Nothing))
            dicTools.Add("ToolExit", New cUT(enumToolType.UltraToolbarsManager, ToolDisplayStyle.DefaultForToolType, System.Windows.Forms.Shortcut.None, False, Nothing))
            dicTools.Add("ToolRowActivate", New cUT(enumToolType.UltraToolbarsManager, ToolDisplayStyle.DefaultForToolType, System.Windows.Forms.Shortcut.None, False, Nothing))

            ' Dictionary UTbsCol
            Dim dicBars As New Dictionary(Of String, cUB)
            dicBars.Add("TbBar", New cUB(DockedPosition.Right, -1, -1, False, False,
                                          New List(Of cUTP)({New cUTP("ToolCustomize", DefaultableBoolean.Default),
                                                             New cUTP("ToolRowsRefresh", DefaultableBoolean.Default),
                                                             New cUTP("ToolExit", DefaultableBoolean.Default)})))

            ' The popup is registered as a tool so that UltraGrid1_MouseUp can show it by key; its
            ' only entry is ToolRowActivate.
            dicTools.Add("MenuPopupRows", New cUT(enumToolType.UltraPopupMenu, ToolDisplayStyle.DefaultForToolType, System.Windows.Forms.Shortcut.None, False,
                                                    New List(Of cUTP)({New cUTP("ToolRowActivate", DefaultableBoolean.True)})))

            ' Ribbon
            Dim dicRibbon As Dictionary(Of String, cURT) = UltraTbsMngInitRibbon()

            ' Layoutdatei
            Dim astrFilesExcept As New List(Of String)
            Dim _strAppLayoutUltraToolbarsManager1 As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", EvteVik.EvteVik.AsmName, Me.Name, "UltraToolbarsManager1"))
            UTbsMng.Init(Me.UltraToolbarsManager1, dicTools, dicBars, dicRibbon, _strAppLayoutUltraToolbarsManager1, astrFilesExcept)

            ''' Resource Manager Localize
            UTbsMng.Localize(Me.UltraToolbarsManager1, clsGlobal.RmI, "PluginDllErpD4")

            ''Customize
            Me.UltraToolbarsManager1.ToolbarSettings.AllowCustomize = DefaultableBoolean.True
            ' Taken after customizing has been enabled, so the restore point captures the toolbar
            ' state built here.
            Me.UltraToolbarsManager1.CreateRestorePoint()


            _UTbsMngEvent = New UTbsMngEvent(Me.UltraToolbarsManager1)

        Catch ex As Exception
            ' Error Message
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Builds three ribbon tabs, File, Tool and Layout, with one group each. Every tool key listed
    ''' here refers to a tool already added to dicTools in UltraTbsMngInit.
    ''' </summary>
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)

        Dim dicRibbon As New Dictionary(Of String, cURT)

        Dim dicTabFile As New Dictionary(Of String, cURTG)
        dicTabFile.Add("RibbonTabFile_Common", New cURTG(False, New List(Of cUTP)({New cUTP("ToolExit", DefaultableBoolean.False)})))
        dicRibbon.Add("RibbonTabFile", New cURT(False, dicTabFile))

        Dim dicRibbonTabTool As New Dictionary(Of String, cURTG)
        dicRibbonTabTool.Add("RibbonTabTool_Edit", New cURTG(False, New List(Of cUTP)({New cUTP("ToolRowsRefresh", DefaultableBoolean.False),
                                                                                       New cUTP("ToolRowActivate", DefaultableBoolean.False)})))
        dicRibbon.Add("RibbonTabTool", New cURT(False, dicRibbonTabTool))

        Dim dicRibbonTabLayout As New Dictionary(Of String, cURTG)
        dicRibbonTabLayout.Add("RibbonTabLayout_Menu", New cURTG(False, New List(Of cUTP)({New cUTP("ToolCustomize", DefaultableBoolean.False)})))
        dicRibbon.Add("RibbonTabLayout", New cURT(False, dicRibbonTabLayout))

        Return dicRibbon

    End Function


    ''' <summary>
    ''' With a saved layout file, the grid binds, loads that XML and then forces add, delete and
    ''' update off again. Without one, it sets a full default layout and binds last. Both paths then
    ''' apply the AllowDelete rule and the column masks, so those always override whatever a saved
    ''' layout contains.
    ''' </summary>
    Private Sub UltraGrid1Init()
        Try
            ' Layoutdatei der Columns
            Dim _strAppLayoutColumns As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", EvteVik.EvteVik.AsmName, Me.Name, Me.UltraGrid1.Name))

            If IO.File.Exists(_strAppLayoutColumns) = True Then
                With Me.UltraGrid1
                    ' binding the datasource and set layout
                    .Dock = DockStyle.Fill
                    .Text = ""
                    .DataSource = _objDs.Tables(0)
                    .DisplayLayout.LoadFromXml(_strAppLayoutColumns)

                    ' Checks
                    .DisplayLayout.Override.AllowAddNew = AllowAddNew.No
                    .DisplayLayout.Override.AllowDelete = DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.False
                End With
            Else
                With Me.UltraGrid1


                    ' binding the datasource and set layout
                    .Dock = DockStyle.Fill
                    .Text = ""

                    ' viewstyle
                    .DisplayLayout.ViewStyle = ViewStyle.SingleBand
                    .DisplayLayout.ViewStyleBand = ViewStyleBand.Vertical

                    ' set the ErrorInfo property and tooltip to display error info
                    ' set the cell appearance to red
                    .DisplayLayout.Override.SupportDataErrorInfo = Infragistics.Win.UltraWinGrid.SupportDataErrorInfo.RowsAndCells
                    ' With RowsAndCells, data errors on a row or cell show up through the red cell
                    ' text and red row selector set here.
                    .DisplayLayout.Override.DataErrorCellAppearance.ForeColor = Color.Red
                    .DisplayLayout.Override.DataErrorRowSelectorAppearance.BackColor = Color.Red

                    ' Checks
                    .DisplayLayout.Override.AllowAddNew = AllowAddNew.No
                    .DisplayLayout.Override.AllowDelete = DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.False

                    ' appearance 
                    .DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.All
                    .DisplayLayout.Override.RowAlternateAppearance.BackColor = SystemColors.Control
                    .DisplayLayout.Override.RowAlternateAppearance.ForeColor = Color.Black

                    ' row selectors
                    .DisplayLayout.Override.RowSelectors = DefaultableBoolean.True
                    .DisplayLayout.Override.RowSelectorHeaderStyle = RowSelectorHeaderStyle.ColumnChooserButton
                    .DisplayLayout.Override.RowSizing = RowSizing.AutoFree


                    ' select type column
                    .DisplayLayout.Override.SelectTypeCol = SelectType.Extended


                    ' column headers and column sizing
                    .DisplayLayout.Override.AllowColMoving = AllowColMoving.WithinGroup
                    .DisplayLayout.Override.AllowColSizing = AllowColSizing.Free
                    .DisplayLayout.Override.AllowColSwapping = AllowColSwapping.WithinGroup
                    .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = GridBagLayoutAllowSpanSizing.AllowAll
                    .DisplayLayout.Override.AllowRowLayoutColMoving = GridBagLayoutAllowMoving.AllowAll
                    .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = GridBagLayoutAllowSpanSizing.AllowAll

                    .DisplayLayout.Override.HeaderClickAction = HeaderClickAction.SortMulti
                    .DisplayLayout.Override.HeaderStyle = HeaderStyle.Standard

                    ' filtering  
                    .DisplayLayout.Override.AllowRowFiltering = DefaultableBoolean.True
                    ' A filter row with Contains as its default and only operator filters on every
                    ' cell change, so typing part of a value narrows the rows at once.
                    .DisplayLayout.Override.FilterUIType = FilterUIType.FilterRow
                    .DisplayLayout.Override.FilterOperandStyle = FilterOperandStyle.Combo
                    .DisplayLayout.Override.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Contains
                    .DisplayLayout.Override.FilterOperatorDropDownItems = FilterOperatorDropDownItems.Contains
                    .DisplayLayout.Override.FilterEvaluationTrigger = FilterEvaluationTrigger.OnCellValueChange

                    ' cells
                    .DisplayLayout.LoadStyle = LoadStyle.LoadOnDemand

                    ' Font
                    Call UGrid.UseFixedHeaders(Me.UltraGrid1)
                    Call UGrid.DefaultRowAppearance(Me.UltraGrid1, clsGlobal.StACam)

                    .DisplayLayout.MaxColScrollRegions = 1
                    .DisplayLayout.MaxRowScrollRegions = 1

                    ' Checkboxes - wichtiger punkt!
                    .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnCellChange
                    .RowUpdateCancelAction = RowUpdateCancelAction.RetainDataAndActivation
                    .DisplayLayout.Override.ColumnSizingArea = ColumnSizingArea.EntireColumn

                    ' Bound at the end so that all Override settings are already in place when the
                    ' band is created.
                    .DataSource = _objDs.Tables(0)
                End With
            End If

            With Me.UltraGrid1
                ' Applied after both branches, so the LogAllowUpdate setting takes precedence over
                ' the AllowDelete=False set above. Deleting rows is the only edit the grid allows.
                If _LogAllowUpdate = True Then
                    .DisplayLayout.Override.AllowDelete = DefaultableBoolean.True
                Else
                    .DisplayLayout.Override.AllowDelete = DefaultableBoolean.False
                End If
                ' Import
                .DisplayLayout.Bands(0).Columns("Import").MaskInput = "{date} {longtime}"
                .DisplayLayout.Bands(0).Columns("Import").MaskDataMode = MaskMode.Raw
                .DisplayLayout.Bands(0).Columns("Import").MaskDisplayMode = MaskMode.IncludeBoth
                ' F6
                .DisplayLayout.Bands(0).Columns("F6").CellMultiLine = DefaultableBoolean.True
                .DisplayLayout.Bands(0).Columns("F6").VertScrollBar = True
                ' F1
                .DisplayLayout.Bands(0).Columns("F1").MaskInput = "{date} {longtime}"
                .DisplayLayout.Bands(0).Columns("F1").MaskDataMode = MaskMode.Raw
                .DisplayLayout.Bands(0).Columns("F1").MaskDisplayMode = MaskMode.IncludeBoth
                ' F9
                .DisplayLayout.Bands(0).Columns("F9").MaskInput = "{date} {longtime}"
                .DisplayLayout.Bands(0).Columns("F9").MaskDataMode = MaskMode.Raw
                .DisplayLayout.Bands(0).Columns("F9").MaskDisplayMode = MaskMode.IncludeBoth
            End With

        Catch ex As Exception
            ' Error Message
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Every tool click first commits the active grid row so that pending edits are in _objDs
    ''' before the action runs. An empty key is ignored, and an unknown key is shown in a message
    ''' box.
    ''' </summary>
    Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) _
            Handles UltraToolbarsManager1.ToolClick
        Try
            UltraGrid1.PerformAction(UltraGridAction.CommitRow)

            If e.Tool.Key <> "" Then

                If e.Tool.Key = "ToolCustomize" Then
                    Me.UltraToolbarsManager1.Customize()

                ElseIf e.Tool.Key = "ToolRowsRefresh" Then
                    DataLoad()

                ElseIf e.Tool.Key = "ToolExit" Then
                    Me.Close()

                ElseIf e.Tool.Key = "ToolRowActivate" Then
                    ' The form closes only when RowActivate returns True; it returns False only
                    ' after it has shown an exception.
                    If RowActivate() = True Then
                        Me.Close()
                    End If

                Else
                    MsgBox(e.Tool.Key)
                End If
            End If
        Catch ex As Exception
            ' Error Message
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        Try
            ' Ctrl+A selects every grid row through UGrid.SelectAll.
            If e.Control = True And e.KeyCode = Keys.A Then
                Call UGrid.SelectAll(Me.UltraGrid1)
            End If
        Catch ex As Exception
            ' Error Message
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Reads Memo01 and the order, drawing and part numbers from the NcData row whose FILENAME
    ''' equals the host's current file. It rebuilds _objDs from Memo01, copies captions from drD's
    ''' table and activates a matching row. When objCamData is Nothing nothing happens, and the
    ''' title keeps the text set in Load.
    ''' </summary>
    Private Sub DataLoad()
        Try

            If Not myPlugin.Parent.objCamData Is Nothing Then

                Dim strFileName As String = myPlugin.Parent.objCamData.Filename
                Me.Text = clsGlobal.RmI.GetString(Me.Name & "_Text", "Protokoll") & " - [" & strFileName & "]"

                ' Study Connection

                Dim _objDbConn As System.Data.Common.DbConnection = _
                            myPlugin.Parent.DbPf.CreateConnection()
                ' The Finally block disposes the connection even when the query or the dataset
                ' work throws; the outer Catch then shows the error.
                Try
                    _objDbConn.ConnectionString = myPlugin.Parent.dbDc.CnnStr
                    If (_objDbConn.State <> ConnectionState.Open) Then
                        _objDbConn.Open()
                    End If

                    Dim _objCom As System.Data.Common.DbCommand = _objDbConn.CreateCommand
                    _objCom.CommandText = "SELECT DrawingNumber, OrderNumber, PartNumber, Memo01 FROM NcData WHERE FILENAME=@FILENAME"

                    ' das kann man als kopiervorlage verwenden, die DB-Funktionen auch
                    Dim _objParam As System.Data.Common.DbParameter = clsDbPf.CreateParameter(_objCom, "@FILENAME", DbType.String, 225, strFileName)
                    _objCom.Parameters.Add(_objParam)
                    clsDbPf.CommandFix(_objCom)

                    Dim dtNcData As New DataTable("NcData")
                    dtNcData.Load(_objCom.ExecuteReader)


                    Dim strOrderNumber As String = String.Empty
                    Dim strDrawingNumber As String = String.Empty
                    Dim strPartNumber As String = String.Empty
                    Dim strMemo01 As String = String.Empty
                    Dim drNcData As DataRow

                    ' Only the first returned row is used because of Exit For. With no matching
                    ' row all four strings stay empty, so DsFromString receives an empty Memo01
                    ' and the row filter is built from empty values.
                    For Each drNcData In dtNcData.Rows
                        strOrderNumber = drNcData.Item("OrderNumber").ToString
                        strDrawingNumber = drNcData.Item("DrawingNumber").ToString
                        strPartNumber = drNcData.Item("PartNumber").ToString
                        strMemo01 = drNcData.Item("Memo01").ToString
                        Exit For
                    Next drNcData

                    ' Closed as soon as the reader has been consumed, because the remaining work
                    ' uses only in-memory tables.
                    If _objDbConn.State <> ConnectionState.Closed Then
                        _objDbConn.Close()
                    End If

                    Call _objDs.DsFromString(strMemo01)

                    ' Columnname
                    ' Caption einsetzen
                    Dim dtD As DataTable = myPlugin.Parent.objCamData.drD.Table
                    For Each col As DataColumn In _objDs.Tables(0).Columns

                        Dim strDataColumnName As String = String.Empty
                        Select Case col.ColumnName
                            Case "F1"
                                strDataColumnName = "Date01"
                            Case "F2"
                                strDataColumnName = "Ordernumber"
                            Case "F3"
                                strDataColumnName = "Adresstext"
                            Case "F4"
                                strDataColumnName = "Integer02"
                            Case "F5"
                                strDataColumnName = "Filename"
                            Case "F6"
                                strDataColumnName = "DataComment"
                            Case "F7"
                                strDataColumnName = "Integer03"
                            Case "F8"
                                strDataColumnName = "Integer04"
                            Case "F9"
                                strDataColumnName = "Date02"
                            Case "F6_1"
                                strDataColumnName = "ProjectNumber"
                            Case "F6_2"
                                strDataColumnName = "Name"
                            Case "F6_3"
                                strDataColumnName = "DrawingNumber"
                            Case "F6_4"
                                strDataColumnName = "PartNumber"
                            Case "F6_5"
                                strDataColumnName = "Text01"
                            Case Else
                                strDataColumnName = String.Empty
                        End Select
                        If strDataColumnName.Length > 0 Then
                            If dtD.Columns.Contains(strDataColumnName) = True Then
                                col.Caption = dtD.Columns(strDataColumnName).Caption
                            End If
                        End If
                    Next

                    ' Baseline for the deleted-row check in RowActivate.
                    _iRows = _objDs.Tables(0).Rows.Count

                    'Activate Row
                    Dim iRowIndex As Integer = 0
                    ' Matches F2, F6_3 and F6_4 against the order, drawing and part numbers
                    ' through clsErp.DbNullString2 and sorts by IMPORT descending, so the first
                    ' match has the highest Import value. With no match, iRowIndex stays 0 and the
                    ' first row is activated.
                    Dim adrSelectNew() As DataRow = _objDs.Tables(0).Select(String.Format("F2 {0} AND F6_3 {1} AND F6_4 {2}", clsErp.DbNullString2(strOrderNumber), clsErp.DbNullString2(strDrawingNumber), clsErp.DbNullString2(strPartNumber)), "IMPORT DESC")
                    If adrSelectNew.Count > 0 Then
                        iRowIndex = _objDs.Tables(0).Rows.IndexOf(adrSelectNew(0))
                    End If
                    UGrid.RowIndexActivate(Me.UltraGrid1, iRowIndex)
                Finally
                    _objDbConn.Dispose()
                End Try
            End If

        Catch ex As Exception
            ' Error Message
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' LastElementEntered is used as the clicked element. A right click on a row selector shows
    ''' MenuPopupRows for the active band-0 row, and any other click on a row selector pushes
    ''' pending edits with UpdateData.
    ''' </summary>
    Private Sub UltraGrid1_MouseUp(sender As Object, e As MouseEventArgs) Handles UltraGrid1.MouseUp
        Try
            Dim ugrid As UltraGrid = DirectCast(sender, UltraGrid)

            'Return off selection objects 
            Dim uiElem As UIElement = ugrid.DisplayLayout.UIElement.LastElementEntered

            If uiElem Is Nothing Then
                'There is no UI element with the point 
                Exit Sub
            End If

            'Otherwise 
            Dim hitColumn As Infragistics.Win.UltraWinGrid.ColumnHeader = CType(uiElem.GetContext(GetType(Infragistics.Win.UltraWinGrid.ColumnHeader)), Infragistics.Win.UltraWinGrid.ColumnHeader)
            Dim hitCell As UltraGridCell = CType(uiElem.GetContext(GetType(UltraGridCell)), UltraGridCell)

            'If right button is pressed and if it is a header element show 
            'customized context menu 
            If (TypeOf uiElem Is RowSelectorHeaderUIElement) Or (TypeOf uiElem Is RowColRegionIntersectionUIElement) Or (TypeOf uiElem Is RowCellAreaUIElement) Then
                If e.Button = MouseButtons.Right Then
                    'If you want customize context menu for 
                    'hitcolumn header do it here. 
                End If

            ElseIf TypeOf uiElem Is RowSelectorUIElement Then
                If e.Button = MouseButtons.Right Then
                    'If you want customize context menu for 
                    'rowselector do it here 
                    Dim activeGridRow As UltraGridRow = ugrid.ActiveRow
                    ' The popup acts on the grid's active row, so without one no menu is shown.
                    If (activeGridRow Is Nothing) Then
                        Exit Sub
                    End If

                    'If you want to show menu only for specific band than put the condition here. 
                    If (activeGridRow.Band.Index = 0) Then
                        UltraToolbarsManager1.ShowPopup("MenuPopupRows")
                    End If
                Else
                    UltraGrid1.UpdateData()
                End If
            End If
        Catch ex As Exception
            ' Error Message
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


#End Region ' Control Events

#Region "Private Functions"

    ''' <summary>
    ''' When LogAllowUpdate is on, pending edits are committed first and the log is tidied, with any
    ''' change recorded in bolHasLogChanges. Without an active data row, only Memo01 can be written.
    ''' Otherwise the row's F fields are parsed and only the values that differ are copied onto drD.
    ''' DataUpdateToDb runs at most once per call, and only if something changed. Returns True on
    ''' success and False after an exception has been shown.
    ''' </summary>
    Private Function RowActivate() As Boolean
        Try
            Dim bolDrFix As Boolean = False

            Dim bolHasLogChanges As Boolean = False

            Dim drLog As DataRow = Nothing

            If _LogAllowUpdate = True Then

                ' Both calls push grid edits into _objDs so that HasChanges on the next line sees
                ' them.
                UltraGrid1.PerformAction(UltraGridAction.CommitRow)
                UltraGrid1.UpdateData()

                ' HasChanges is captured before AcceptChanges clears it. From here on, the
                ' line-break and ID changes made in this method are tracked through
                ' bolHasLogChanges alone.
                bolHasLogChanges = _objDs.HasChanges
                _objDs.AcceptChanges()

                ' AcceptChanges removes rows the user deleted, so a count below _iRows marks the
                ' log as changed.
                If _objDs.Tables(0).Rows.Count <> _iRows Then
                    bolHasLogChanges = True
                End If

                If _objDs.Tables(0).Rows.Count > 0 Then
                    Dim strF6 As String = String.Empty
                    For Each drLog In _objDs.Tables(0).Rows
                        strF6 = drLog("F6").ToString
                        ' Only values that contain a bare LF and no CrLf are rewritten, so "A" LF
                        ' "B" becomes "A" CrLf "B". A value that already contains a CrLf is left
                        ' as it is.
                        If strF6.IndexOf(ControlChars.CrLf) = -1 Then
                            If strF6.IndexOf(ControlChars.Lf) > -1 Then
                                drLog("F6") = MelneNor.Text.Vb6Replace(strF6, ControlChars.Lf, ControlChars.CrLf, 1, -1, StringComparison.CurrentCulture)
                                bolHasLogChanges = True
                            End If
                        End If
                    Next
                    _objDs.AcceptChanges()

                    ' ID da wenn neue Zeile ggf. Falsch
                    Dim iID As Integer = CInt((From dr In _objDs.Tables(0) Select dr("ID")).Max)
                    If iID <> _objDs.Tables(0).Rows.Count Then
                        For Each drLog In _objDs.Tables(0).Rows
                            iID = iID + 1
                            drLog("ID") = iID
                        Next
                        _objDs.AcceptChanges()

                        iID = 0
                        For Each drLog In _objDs.Tables(0).Rows
                            iID = iID + 1
                            drLog("ID") = iID
                        Next
                        _objDs.AcceptChanges()

                        bolHasLogChanges = True
                    End If

                End If

                _objDs.AcceptChanges()
            End If

            Dim strMemo01 As String = String.Empty

            ' Without an active row, or when the active row is not a data row, no field is copied,
            ' but the edited log may still be saved.
            Dim drCell As UltraGridRow = Me.UltraGrid1.ActiveRow
            If drCell Is Nothing OrElse Not drCell.IsDataRow Then
                If _LogAllowUpdate = True Then
                    If bolHasLogChanges = True AndAlso _LogAllowUpdate = True Then
                        If bolHasLogChanges = True Then
                            If bolHasLogChanges = True Then

                                ' An empty table is stored as an empty Memo01 instead of a
                                ' serialized empty dataset.
                                If _objDs.Tables(0).Rows.Count = 0 Then
                                    strMemo01 = String.Empty
                                Else
                                    ' Xml
                                    strMemo01 = _objDs.DsToString
                                End If

                                ' drD is written, and the database updated, only when the
                                ' converted text differs from the current Memo01. The method
                                ' returns True in every case, which closes the form.
                                If myPlugin.Parent.objCamData.drD("Memo01").Equals(clsErp.DbNullString(strMemo01)) = False Then
                                    myPlugin.Parent.objCamData.drD("Memo01") = clsErp.DbNullString(strMemo01)
                                    bolDrFix = True
                                End If

                                If bolDrFix = True Then
                                    myPlugin.Parent.DataUpdateToDb()
                                End If
                            End If

                        End If
                    End If
                End If

                Return True
            End If

            ' The grid row's ListObject is a DataRowView, whose Row is the underlying DataRow in
            ' _objDs.Tables(0).
            drLog = CType(drCell.ListObject, DataRowView).Row

            ' Werte
            Dim dtDate01 As DateTime = DateTime.MinValue 'F1
            Dim strOrdernumber As String = String.Empty 'F2' bis 2000
            Dim strAdresstext As String = String.Empty 'F3
            Dim shtInteger02 As Int16 = 0 'F4
            Dim shtFilename As String = String.Empty 'F5
            Dim strDataComment As String = String.Empty 'F6
            Dim strProjectNumber As String = String.Empty 'F6
            Dim strName As String = String.Empty 'F6
            Dim strDrawingNumber As String = String.Empty 'F6
            Dim strPartNumber As String = String.Empty 'F6
            Dim strText01 As String = String.Empty 'F6
            Dim shtInteger03 As Int16 = 0 'F7
            Dim shtInteger04 As Int16 = 0 'F8
            Dim dtDate02 As DateTime = DateTime.MinValue 'F9

            Dim strTemp As String = String.Empty

            ' An unparsable F1 leaves dtDate01 at DateTime.MinValue, because a failed TryParse
            ' sets its output to that value.
            strTemp = drLog("F1").ToString.Trim
            DateTime.TryParse(strTemp, dtDate01)
            strOrdernumber = drLog("F2").ToString
            strAdresstext = drLog("F3").ToString
            strTemp = drLog("F4").ToString
            ' The Int16 is passed ByRef to Integer.TryParse, so the parsed Integer is converted
            ' back on return. "40000" parses, but the conversion back throws OverflowException,
            ' and the Catch then makes RowActivate return False.
            If (Integer.TryParse(strTemp, shtInteger02)) = False Then shtInteger02 = 0
            shtFilename = drLog("F5").ToString
            strDataComment = drLog("F6").ToString
            ' ProjectNumber, Name, DrawingNumber, PartNumber and Text01 all come from the F6 text
            ' through clsErp.F6Split, matching the F6_1 to F6_5 captions set in DataLoad.
            Call clsErp.F6Split(strDataComment, strProjectNumber, strName, strDrawingNumber, strPartNumber, strText01)

            strTemp = drLog("F7").ToString
            If (Integer.TryParse(strTemp, shtInteger03)) = False Then shtInteger03 = 0

            strTemp = drLog("F8").ToString
            If (Integer.TryParse(strTemp, shtInteger04)) = False Then shtInteger04 = 0

            strTemp = drLog("F9").ToString.Trim
            DateTime.TryParse(strTemp, dtDate02)

            ' Each field follows the same pattern: compare the drD value with the converted new
            ' value, assign it only when they differ, and record that a change happened. drD then
            ' stays unmodified when nothing differs, and DataUpdateToDb is skipped.
            If myPlugin.Parent.objCamData.drD("Date01").Equals(clsErp.DbNullDateTime(dtDate01)) = False Then
                myPlugin.Parent.objCamData.drD("Date01") = clsErp.DbNullDateTime(dtDate01)
                bolDrFix = True
            End If

            If myPlugin.Parent.objCamData.drD("OrderNumber").Equals(clsErp.DbNullString(strOrdernumber)) = False Then
                myPlugin.Parent.objCamData.drD("OrderNumber") = clsErp.DbNullString(strOrdernumber)
                bolDrFix = True
            End If

            If myPlugin.Parent.objCamData.drD("Adresstext").Equals(clsErp.DbNullString(strAdresstext)) = False Then
                myPlugin.Parent.objCamData.drD("Adresstext") = clsErp.DbNullString(strAdresstext)
                bolDrFix = True
            End If

            If myPlugin.Parent.objCamData.drD("Integer02").Equals(shtInteger02) = False Then
                myPlugin.Parent.objCamData.drD("Integer02") = shtInteger02
                bolDrFix = True
            End If

            If myPlugin.Parent.objCamData.drD("DataComment").Equals(clsErp.DbNullString(strDataComment)) = False Then
                myPlugin.Parent.objCamData.drD("DataComment") = clsErp.DbNullString(strDataComment)
                bolDrFix = True
            End If

            If myPlugin.Parent.objCamData.drD("ProjectNumber").Equals(clsErp.DbNullString(strProjectNumber)) = False Then
                myPlugin.Parent.objCamData.drD("ProjectNumber") = clsErp.DbNullString(strProjectNumber)
                bolDrFix = True
            End If

            If myPlugin.Parent.objCamData.drD("Name").Equals(clsErp.DbNullString(strName)) = False Then
                myPlugin.Parent.objCamData.drD("Name") = clsErp.DbNullString(strName)
                bolDrFix = True
            End If

            If myPlugin.Parent.objCamData.drD("DrawingNumber").Equals(clsErp.DbNullString(strDrawingNumber)) = False Then
                myPlugin.Parent.objCamData.drD("DrawingNumber") = clsErp.DbNullString(strDrawingNumber)
                bolDrFix = True
            End If

            If myPlugin.Parent.objCamData.drD("PartNumber").Equals(clsErp.DbNullString(strPartNumber)) = False Then
                myPlugin.Parent.objCamData.drD("PartNumber") = clsErp.DbNullString(strPartNumber)
                bolDrFix = True
            End If

            If myPlugin.Parent.objCamData.drD("Text01").Equals(clsErp.DbNullString(strText01)) = False Then
                myPlugin.Parent.objCamData.drD("Text01") = clsErp.DbNullString(strText01)
                bolDrFix = True
            End If

            If myPlugin.Parent.objCamData.drD("Integer03").Equals(shtInteger03) = False Then
                myPlugin.Parent.objCamData.drD("Integer03") = shtInteger03
                bolDrFix = True
            End If

            If myPlugin.Parent.objCamData.drD("Integer04").Equals(shtInteger04) = False Then
                myPlugin.Parent.objCamData.drD("Integer04") = shtInteger04
                bolDrFix = True
            End If

            If myPlugin.Parent.objCamData.drD("Date02").Equals(clsErp.DbNullDateTime(dtDate02)) = False Then
                myPlugin.Parent.objCamData.drD("Date02") = clsErp.DbNullDateTime(dtDate02)
                bolDrFix = True
            End If

            ' Unlike the branch without an active row, an empty log here is still serialized
            ' through DsToString.
            If _LogAllowUpdate = True Then
                If bolHasLogChanges = True Then
                    ' Xml
                    strMemo01 = _objDs.DsToString
                    If myPlugin.Parent.objCamData.drD("Memo01").Equals(clsErp.DbNullString(strMemo01)) = False Then
                        myPlugin.Parent.objCamData.drD("Memo01") = clsErp.DbNullString(strMemo01)
                        bolDrFix = True
                    End If
                End If
            End If

            ' One database update covers all the field changes and Memo01 together.
            If bolDrFix = True Then
                myPlugin.Parent.DataUpdateToDb()
            End If

            Return True
        Catch ex As Exception
            ' Error Message
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            ' False keeps the form open after the error message.
            Return False
        End Try
    End Function

#End Region ' Private Functions

End Class
