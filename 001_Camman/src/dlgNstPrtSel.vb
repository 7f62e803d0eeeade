' Lists part-type NcData rows from the owner's database in a read-only grid, and writes or
' increments NestAsm rows that pair each selected row's Filename with the owner's current file
' name. Load builds the toolbar, the ribbon, the grid layout (from a saved XML file or from
' defaults) and the status strip; Shown then calls DataLoad. DataLoad freezes the grid, runs
' DataLoadAction inside a MyTask, and unfreezes it. DataLoadAction also counts the matching
' records, and StatusStripText compares that count with the visible rows. Activating a row
' restarts TimerUpdate, whose tick passes the active row to the owner's controls. OK, double-click
' and the ToolNstPrtSel tool all run NstPrtAddOrd, but only OK closes the dialog.
Imports MelneNor
Imports EvteVik.EvteVik
Imports JalleLia
Imports GalbeVex
Imports MelneNorResources.MelneNorResources
Imports MelneNorSettings
Imports SolmeFen
Imports BrariTro.clsDbPf
Imports System.Data.Common
Imports BrariTro
Imports System.IO
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid

''' <summary>
''' Selection dialog over Prt NcData records. It must be shown with a frmData owner,
''' because loading, adding and the timer update all cast Owner to frmData.
''' </summary>
Public Class dlgNstPrtSel
  ''' <summary>
  ''' Created at the end of UltraTbsMngInit around UltraToolbarsManager1 and held in this field for
  ''' the life of the form.
  ''' </summary>
  Private _UTbsMngEvent As UTbsMngEvent
  ''' <summary>
  ''' Set only while DataLoad_Task runs. DataLoad_Before warns if it is still set, and DataLoad
  ''' clears it when the task throws, so the next load starts clean.
  ''' </summary>
  Private _objTask As MyTask = Nothing
  ''' <summary>
  ''' Comes from a separate COUNT(*) query that runs before the fill, so it can be larger than the
  ''' number of rows the grid actually holds.
  ''' </summary>
  Private _intRecords As Integer = 0       ' Anzahl Datensätze im NcData
  ''' <summary>
  ''' Created once in Load. Every DataLoadAction clears and refills it, and the grid stays bound to
  ''' its NcData table throughout.
  ''' </summary>
  Private _objDs As DsNcData = Nothing     ' Zeiger auf Dataset

  Private _Filename As String
  ''' <summary>
  ''' Read from StA at the end of Load. A value of 0 loads every Prt record; any other value
  ''' restricts both queries to DataArchive = 0.
  ''' </summary>
  Private _NstSelFlagPrtAsm As Integer = 0
  ''' <summary>
  ''' Prefills the count prompt in NstPrtAddOrd and is replaced by each accepted entry, so the next
  ''' prompt offers the last count used.
  ''' </summary>
  Private _intPrtCount As Integer = 1

  ''' <summary>
  ''' This file name and _UgKeyT are passed unchanged to DefaultLayoutLoad and DefaultLayoutSave, so
  ''' reset and save address the same stored layout.
  ''' </summary>
  Private _UgFilenameT As String = "Ug_NstPrtSel"
  Private _UgKeyT As String = "Standard"

  ''' <summary>
  ''' True from DataLoad_Before until DataLoad_After, or until DataLoad's outer catch. While it is
  ''' set, DataRefresh leaves TimerUpdate stopped.
  ''' </summary>
  Private Property InAction As Boolean = False

#Region "Form"
  ''' <summary>
  ''' Nothing is written when bolLayoutRemove is set or LayoutSave is off, so the files from the
  ''' previous session stay in place. The file names follow the pattern FormName_ControlName.xml,
  ''' which is the same pattern UltraTbsMngInit and UltraGridInit read at the next Load.
  ''' </summary>
  Private Sub dlgNstPrtSel_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    Try
      MyForm.LayoutSave(Me, StU, LayoutSave)
      If bolLayoutRemove OrElse Not LayoutSave Then Return

      Dim strIniFile As String

      ' UltraToolbarsManager
      strIniFile = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraToolbarsManager1"))
      UltraToolbarsManager1.SaveAsXml(strIniFile, True)

      ' UltraGridBand
      strIniFile = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, UltraGrid1.Name))
      UltraGrid1.DisplayLayout.SaveAsXml(strIniFile)
      ' The filter row height is stored apart from the XML under this key. UltraGridInit reads it
      ' back and applies it only when the value is greater than 0.
      StU(Me.Name & ".UltraGrid1.RowHeight") = UltraGrid1.DisplayLayout.Rows.FilterRow.Height
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' The order matters. The dataset must exist before UltraGridInit binds the grid to it, and the
  ''' toolbar and grid are set up here, but the data itself is loaded only in Shown.
  ''' </summary>
  Private Sub dlgNstPrtSel_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
    Try
      Me.Icon = Rm.GetIcon("ToolNstPrtSel")
      Me.Text = Rm.GetString(Me.Name & "_Text", "Zusammenbau wählen")

      OK_Button.Image = Rm.GetImage("Button_Accept", Size16)
      Cancel_Button.Image = Rm.GetImage("Button_Cancel", Size16)

      MyForm.LayoutLoad(Me, StU)
      With TimerUpdate
        .Stop()
        Dim intIntervall As Integer = CType(StA("DataTimerUpdateInterval", 500), Integer)
        ' A Windows Forms timer rejects an Interval below 1, so a setting of 0 or a negative value
        ' becomes 1 ms instead of raising an error.
        If intIntervall <= 0 Then intIntervall = 1
        .Interval = intIntervall
      End With

      _objDs = New DsNcData()
      _objDs.Localize()

      UltraTbsMngInit()

      ' UltraGridInit returns False both when no saved layout file exists (after UltraGridInit2
      ' has applied the defaults) and when it throws. In either case the stored default layout is
      ' loaded without showing a dialog.
      If Not UltraGridInit() Then
        ResetLayoutUg2(False)
      End If

      StatusStripInit()

      ' DataLoadAction reads this flag. That method runs from Shown, which comes after Load, so
      ' the value is always set before the first query.
      _NstSelFlagPrtAsm = CType(StA("NstSelFlagPrtAsm", 0), Integer)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Every key that starts with "Tool" becomes a tool and is also placed on the dock bar, while the
  ''' "MenuPopup" keys become popups built from tool keys. For example, ToolCustomize lands on TbBar
  ''' but MenuPopupRows does not. UTbsMng.Init then combines these with the ribbon groups and the
  ''' saved XML path.
  ''' </summary>
  Private Sub UltraTbsMngInit()
    Try
      ' UltraToolbarManager: Initialisierung der Tools:
      Dim dicUTbs As New Dictionary(Of String, cUT)
      With dicUTbs
        ' Only ToolCustomize (F4) and ToolRowsRefresh (F5) get a shortcut. All other tools use the
        ' default cUT settings.
        .Add("ToolCustomize", New cUT(, , Shortcut.F4))

        .Add("ToolSortOff", New cUT)
        .Add("ToolPropertyColumns", New cUT)
        .Add("ToolPropertyGrid", New cUT)
        .Add("ToolResetLayoutUg", New cUT)
        .Add("ToolSaveLayoutUg", New cUT)

        .Add("ToolNstPrtSel", New cUT)
        .Add("ToolRowsRefresh", New cUT(, , Shortcut.F5))

        ' Popups
        Dim dicPopupTools = New List(Of cUTP) From {New cUTP("ToolNstPrtSel", DefaultableBoolean.True)}
        .Add("MenuPopupRows", New cUT(enumToolType.ToolPopup, , , , dicPopupTools))

        dicPopupTools = New List(Of cUTP) From {New cUTP("ToolSortOff", DefaultableBoolean.Default)}
        .Add("MenuPopupColumn", New cUT(enumToolType.ToolPopup, , , , dicPopupTools))

        dicPopupTools = New List(Of cUTP) From {New cUTP("ToolSortOff", DefaultableBoolean.Default),
                                                New cUTP("ToolPropertyColumns", DefaultableBoolean.True),
                                                New cUTP("ToolPropertyGrid", DefaultableBoolean.Default),
                                                New cUTP("ToolResetLayoutUg", DefaultableBoolean.True),
                                                New cUTP("ToolSaveLayoutUg", DefaultableBoolean.Default),
                                                New cUTP("ToolRowsRefresh", DefaultableBoolean.True),
                                                New cUTP("ToolCustomize", DefaultableBoolean.True)}
        .Add("MenuPopupProperty", New cUT(enumToolType.ToolPopup, , , , dicPopupTools))
      End With

      ' Dockbar
      Dim dicUTbsBar As New Dictionary(Of String, cUB)
      Dim lstBarTools As New List(Of cUTP)
      For Each kvpTool As KeyValuePair(Of String, cUT) In dicUTbs
        ' This prefix test decides which entries go on the bar. A new tool whose key does not
        ' start with "Tool" would be left off the bar.
        If kvpTool.Key.StartsWith("Tool") Then
          lstBarTools.Add(New cUTP(kvpTool.Key, DefaultableBoolean.False))
        End If
      Next
      dicUTbsBar.Add("TbBar", New cUB(, , , , , lstBarTools))

      ' Gruppen
      Dim dicUTsG = UltraTbsMngInitRibbon()

      ' LayoutTools
      Dim lstLayoutTools As New List(Of String)

      ' This is the same path that FormClosing writes to, so toolbar customizations carry over
      ' from one session to the next.
      Dim strUTbsIniFile As String = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraToolbarsManager1"))
      UTbsMng.Init(UltraToolbarsManager1, dicUTbs, dicUTbsBar, dicUTsG, strUTbsIniFile, lstLayoutTools)

      UTbsMng.Localize(UltraToolbarsManager1, Rm, "Camman")

      UltraToolbarsManager1.ToolbarSettings.AllowCustomize = Infragistics.Win.DefaultableBoolean.True
      ' Takes the restore point only after the tools are built, localized and made customizable,
      ' so a restore returns to this initialized state.
      UltraToolbarsManager1.CreateRestorePoint()

      _UTbsMngEvent = New UTbsMngEvent(UltraToolbarsManager1)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Builds three ribbon tabs whose groups refer to tool keys added in UltraTbsMngInit. The second
  ''' argument of each cUTP entry is False throughout this method.
  ''' </summary>
  Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)
    Dim dic As New Dictionary(Of String, cURT)

    ' Tab: RibbonTabTool
    Dim dicUTsG As New Dictionary(Of String, cURTG)

    dicUTsG.Add("RibbonTabTool_Edit", New cURTG(, New List(Of cUTP) From {New cUTP("ToolRowsRefresh", DefaultableBoolean.False)}))
    dicUTsG.Add("RibbonTabTool_Filter", New cURTG(, New List(Of cUTP) From {New cUTP("ToolSortOff", DefaultableBoolean.False)}))
    dic.Add("RibbonTabTool", New cURT(, dicUTsG))

    ' Tab: RibbonTabNst
    dicUTsG = New Dictionary(Of String, cURTG)
    dicUTsG.Add("RibbonTabNst_Common", New cURTG(, New List(Of cUTP) From {New cUTP("ToolNstPrtSel", DefaultableBoolean.False)}))
    dic.Add("RibbonTabNst", New cURT(, dicUTsG))

    ' Tab: RibbonTabLayout
    dicUTsG = New Dictionary(Of String, cURTG)
    dicUTsG.Add("RibbonTabLayout_Common", New cURTG(, New List(Of cUTP) From {New cUTP("ToolPropertyColumns", DefaultableBoolean.False),
                                                                              New cUTP("ToolPropertyGrid", DefaultableBoolean.False)}))
    dicUTsG.Add("RibbonTabLayout_Reset", New cURTG(, New List(Of cUTP) From {New cUTP("ToolResetLayoutUg", DefaultableBoolean.False)}))
    dicUTsG.Add("RibbonTabLayout_Save", New cURTG(, New List(Of cUTP) From {New cUTP("ToolSaveLayoutUg", DefaultableBoolean.False)}))
    dicUTsG.Add("RibbonTabLayout_Menu", New cURTG(, New List(Of cUTP) From {New cUTP("ToolCustomize", DefaultableBoolean.False)}))
    dic.Add("RibbonTabLayout", New cURT(, dicUTsG))

    Return dic
  End Function

  ''' <summary>
  ''' Uses the saved layout only when its file exists. The grid is bound first so the XML applies to
  ''' the bound band's columns. The edit and filter overrides are then set again, so they win over
  ''' anything stored in the file. Returns True only on this path.
  ''' </summary>
  Private Function UltraGridInit() As Boolean
    Try
      Dim strIniFile As String = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, UltraGrid1.Name))
      If File.Exists(strIniFile) Then
        With UltraGrid1
          .Dock = DockStyle.Fill
          .Text = ""

          .SetDataBinding(_objDs, "NcData")

          .DisplayLayout.LoadFromXml(strIniFile)

          ' The default of 0 means no height was stored, and in that case the filter row height
          ' from the XML is kept.
          Dim intHeight As Integer = CType(StU(Me.Name & ".UltraGrid1.RowHeight", 0), Integer)
          If intHeight > 0 Then
            .DisplayLayout.Rows.FilterRow.Height = intHeight
          End If

          .UpdateMode = UpdateMode.OnUpdate
          .RowUpdateCancelAction = RowUpdateCancelAction.RetainDataAndActivation

          ' Set again after LoadFromXml, so a saved layout cannot turn on adding, deleting or
          ' editing in this grid.
          .DisplayLayout.Override.AllowAddNew = AllowAddNew.No
          .DisplayLayout.Override.AllowDelete = DefaultableBoolean.False
          .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.False

          .DisplayLayout.Override.FilterEvaluationTrigger = FilterEvaluationTrigger.OnCellValueChange
          .DisplayLayout.Override.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Contains

          DefaultRowAppearanceGeneral(UltraGrid1, StA)
          UseFixedHeaders(UltraGrid1)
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
  ''' Defines the default layout. It is used when no saved file exists and after a layout reset. The
  ''' grid gets a single band, no editing, a filter row matching on Contains, and multi-column
  ''' sorting by header click. Binding comes last, after the settings are in place.
  ''' </summary>
  Private Sub UltraGridInit2()
    Try
      With UltraGrid1
        .Dock = DockStyle.Fill
        .Text = ""

        ' ViewStyle: Single
        .DisplayLayout.ViewStyle = ViewStyle.SingleBand
        .DisplayLayout.ViewStyleBand = ViewStyleBand.Vertical

        ' keine Eintrage hinzufügen, Loeschen, und editieren
        .DisplayLayout.Override.AllowAddNew = AllowAddNew.No
        .DisplayLayout.Override.AllowDelete = DefaultableBoolean.False
        .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.False

        ' Copying with headers and undo or redo are the only multi-cell operations allowed. The
        ' grid itself stays read-only.
        .DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.CopyWithHeaders Or AllowMultiCellOperation.Undo Or AllowMultiCellOperation.Redo

        .DisplayLayout.Override.RowSelectors = DefaultableBoolean.True
        .DisplayLayout.Override.RowSelectorHeaderStyle = RowSelectorHeaderStyle.SeparateElement

        ' SelectTypeCol
        .DisplayLayout.Override.SelectTypeCol = SelectType.SingleAutoDrag

        ' AllowColMoving
        .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinGroup

        ' AllowColSizing
        .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Free

        ' AllowColSwapping
        .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed

        ' AllowRowLayoutCellSpanSizing
        .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.None

        ' AllowRowLayoutColMoving
        .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.None

        ' AllowRowLayoutLabelSpanSizing
        .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.None

        ' HeaderClickAction
        .DisplayLayout.Override.HeaderClickAction = HeaderClickAction.SortMulti

        ' HeaderStyle
        .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard

        ' RowFiltering
        .DisplayLayout.Override.AllowRowFiltering = DefaultableBoolean.True
        .DisplayLayout.Override.FilterUIType = FilterUIType.FilterRow
        .DisplayLayout.Override.FilterOperandStyle = FilterOperandStyle.DropDownList
        .DisplayLayout.Override.RowFilterAction = RowFilterAction.HideFilteredOutRows
        .DisplayLayout.Override.FilterClearButtonLocation = FilterClearButtonLocation.RowAndCell
        .DisplayLayout.Override.FilterOperatorLocation = FilterOperatorLocation.WithOperand
        .DisplayLayout.Override.FilterEvaluationTrigger = FilterEvaluationTrigger.OnCellValueChange
        .DisplayLayout.Override.FilterOperatorDefaultValue = FilterOperatorDefaultValue.Contains

        ' LoadStyle
        .DisplayLayout.LoadStyle = LoadStyle.LoadOnDemand

        ' Row height
        DefaultRowAppearance(UltraGrid1, StA)

        ' UseScrollWindows
        .DisplayLayout.UseScrollWindow = UseScrollWindow.None

        .DisplayLayout.MaxColScrollRegions = 1
        .DisplayLayout.MaxRowScrollRegions = 1

        .UpdateMode = UpdateMode.OnUpdate
        .RowUpdateCancelAction = RowUpdateCancelAction.RetainDataAndActivation
        .DisplayLayout.UseFixedHeaders = True

        ' Because UltraGridInit2 binds to _objDs, the dataset must already exist whenever this
        ' method runs, both from Load and from a reset.
        .SetDataBinding(_objDs, "NcData")
        UseFixedHeaders(UltraGrid1)
      End With
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' The inner try catches task failures, so DataLoad_After still runs and resumes painting and row
  ''' synchronization. The outer catch handles failures in DataLoad_Before or DataLoad_After, and
  ''' Finally turns grid events back on in every case.
  ''' </summary>
  Public Sub DataLoad()
    Try
      Using New WaitCursor
        DataLoad_Before()
        Try
          DataLoad_Task()
        Catch ex As Exception
          ' Cleared here because DataLoad_Task does not reach its own reset when Run throws.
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
  ''' Turns grid events off, then calls BeginUpdate, then SuspendRowSynchronization. DataLoad_After
  ''' undoes these in reverse order, so every call here must be followed by DataLoad_After.
  ''' </summary>
  Public Sub DataLoad_Before()
    If _objTask IsNot Nothing Then MsgBox("DataLoad", MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, "TASK")
    InAction = True
    UltraGrid1.EventManager.AllEventsEnabled = False
    UltraGrid1.BeginUpdate()
    UltraGrid1.SuspendRowSynchronization()
  End Sub
  ''' <summary>
  ''' The lambda reads the _objTask field when the task body runs, not when the lambda is created.
  ''' DataLoadAction therefore receives whatever the field holds at that moment, and Run is given
  ''' TaskTimeoutDataLoad.
  ''' </summary>
  Public Sub DataLoad_Task()
    _objTask = New MyTask(Me, MyTask.enumMyTask.mtForm, Rm.GetString("msg_DataLoad", "Daten laden"))
    _objTask.TaskAdd(New Task(Function() DataLoadAction(_objTask)))
    _objTask.Run(Me, TaskTimeoutDataLoad)
    _objTask = Nothing
  End Sub
  ''' <summary>
  ''' FirstVisibleRowActivate runs after events are enabled again, so any row activation it causes
  ''' reaches AfterRowActivate, which then updates the status strip and the timer.
  ''' </summary>
  Public Sub DataLoad_After()
    UltraGrid1.ResumeRowSynchronization()
    UltraGrid1.EndUpdate()
    UltraGrid1.EventManager.AllEventsEnabled = True
    InAction = False

    FirstVisibleRowActivate(UltraGrid1)
  End Sub


  Public Function DataLoadAction(ByVal objMyTask As MyTask) As Boolean
    ' The current task's id picks the MyTask entry that receives the progress text below.
    Dim intTaskId As Integer = Task.CurrentId
    If objMyTask IsNot Nothing Then
      With objMyTask(intTaskId)
        .ProgressState = SolmeFen.LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText
        .ProgressText = String.Format("DataLoadAction_{0}", Me.Name)
        .ProgressValue = 0
      End With
    End If

    ' Dataset leeren
    _objDs.Clear()

    ' Filename auslesen
    Dim frmData As frmData = DirectCast(Me.Owner, frmData)
    _Filename = frmData.FilenameGet

    ' IO-Verbindung
    Dim pf As DbProviderFactory = frmData.DbPf
    Dim cnn As DbConnection = pf.CreateConnection
    cnn.ConnectionString = frmData.dbDc.CnnStr
    Dim blnOk As Boolean
    Try
      ' The connection is newly created above, so in practice this opens it every time.
      If cnn.State = ConnectionState.Closed Then cnn.Open()

      ' SQL Abfragen
      Dim c As DbCommand = Nothing
      Dim strCntCmd As String = ""
      Dim adp As DbCommand = Nothing
      Dim strAdpCmd As String = ""

      '' DataMachine: Merge
      _objDs.Merge(clsGlobal.DsNcDataMachine)
      _objDs.AcceptChanges()

      ' DataAdd
      Dim strCols As String = GetSqlCols()
      If _NstSelFlagPrtAsm = 0 Then
        strCntCmd = "SELECT COUNT(*) FROM NcData WHERE DataType = @DataType"
        strAdpCmd = "SELECT " & strCols & " FROM NcData WHERE DataType = @DataType"
      Else
        strCntCmd = "SELECT COUNT(*) FROM NcData WHERE DataType = @DataType AND DataArchive = 0"
        strAdpCmd = "SELECT " & strCols & " FROM NcData WHERE DataType = @DataType AND DataArchive = 0"
      End If
      c = pf.CreateCommand
      c.CommandText = strCntCmd
      ' Both commands filter on the same Prt value, but each one gets its own parameter object,
      ' because ADO.NET parameters belong to a single command's collection.
      c.Parameters.Add(clsDbPf.CreateParameter(pf, "@DataType", DbType.Int16, enumCamDataType.Prt))
      c.Connection = cnn
      CommandFix(c)
      ' Val accepts the scalar whatever numeric type the provider returns. For example, a count of
      ' 120 sets _intRecords to 120 even if only 40 rows end up in the grid.
      _intRecords = CInt(Val(c.ExecuteScalar))

      adp = pf.CreateCommand

      ' SqlOrderBy
      If CBool(StA("SqlOrderBy", False)) Then
        ' The provider type is worked out from the runtime type name of a command created by the
        ' same factory.
        Dim strSqlOrderBy As String = GetSqlOrderBy(GetPfType(adp.GetType.ToString))
        If strSqlOrderBy.Length > 0 Then
          strAdpCmd &= " ORDER BY " & strSqlOrderBy
        End If
      End If

      adp.CommandText = strAdpCmd
      adp.Parameters.Add(clsDbPf.CreateParameter(pf, "@DataType", DbType.Int16, enumCamDataType.Prt))

      adp.Connection = cnn
      CommandFix(adp)
      Dim da As DbDataAdapter = pf.CreateDataAdapter
      da.SelectCommand = adp
      ' The fill result becomes the return value. An exception from the count or the fill passes
      ' through the Finally below and reaches DataLoad.
      blnOk = MyTask.DataAdapterFill(objMyTask, da, _objDs.Tables("NcData"))

      ' Conection schließen
    Finally
      ' Runs on both success and failure, so the connection is never left open. The AcceptChanges
      ' call and the control setup that follow run only when no exception occurred.
      If cnn.State = ConnectionState.Open Then cnn.Close()
      cnn.Dispose()
    End Try
    _objDs.AcceptChanges()

    ' Icons und Strings initialisieren
    frmData.UltraGridColInitCtl(UltraGrid1, _objDs.Tables("NcData"))

    ' DropDown
    frmData.DataLoadUgDropDown(UltraGrid1)

    Return blnOk
  End Function

  ''' <summary>
  ''' Walks band 0's sorted columns in sort order and skips any column without an indicator. For
  ''' example, on POSTGRES, Filename ascending then Machine descending gives "Filename ASC NULLS
  ''' FIRST, Machine DESC NULLS LAST". Other provider types get plain ASC or DESC.
  ''' </summary>
  Private Function GetSqlOrderBy(ByVal intPfType As BrariTro.EnumPfType) As String
    Dim lst As New List(Of String)
    For Each col As UltraGridColumn In UltraGrid1.DisplayLayout.Bands(0).SortedColumns
      If col.SortIndicator = SortIndicator.Ascending Then
        If intPfType = BrariTro.EnumPfType.SQLSERVER Or intPfType = BrariTro.EnumPfType.POSTGRES Then
          lst.Add(String.Format("{0} {1}", col.Key, "ASC NULLS FIRST"))
        Else
          lst.Add(String.Format("{0} {1}", col.Key, "ASC"))
        End If
      ElseIf col.SortIndicator = SortIndicator.Descending Then
        If intPfType = BrariTro.EnumPfType.SQLSERVER Or intPfType = BrariTro.EnumPfType.POSTGRES Then
          lst.Add(String.Format("{0} {1}", col.Key, "DESC NULLS LAST"))
        Else
          lst.Add(String.Format("{0} {1}", col.Key, "DESC"))
        End If
      End If
    Next

    ' Nichts
    If lst.Count = 0 Then Return ""

    Return Join(lst.ToArray(), ", ")
  End Function
  ''' <summary>
  ''' Adds Filename, Machine and DataType even when hidden (matched case-insensitively), plus every
  ''' visible column. NstPrtAddOrd reads the Filename and DataType cells later. For example,
  ''' Filename hidden, Material visible and Note hidden gives "Filename, Material". A band with no
  ''' columns gives "*".
  ''' </summary>
  Private Function GetSqlCols() As String
    Dim lst As New List(Of String)
    For Each col As UltraGridColumn In UltraGrid1.DisplayLayout.Bands(0).Columns
      If col.Key.ToLower = "filename" Then
        lst.Add(col.Key)
      ElseIf col.Key.ToLower = "machine" Then
        lst.Add(col.Key)
      ElseIf col.Key.ToLower = "datatype" Then
        lst.Add(col.Key)
      Else
        If col.Hidden Then Continue For
        lst.Add(col.Key)
      End If
    Next
    If lst.Count = 0 Then Return "*"

    Return Join(lst.ToArray(), ", ")
  End Function

  Public Sub Clear()
  End Sub

  Public Sub SaveLayout()
    Try
      ' Uses the same guard as FormClosing, so nothing layout-related runs when saving is off.
      If bolLayoutRemove OrElse Not LayoutSave Then Return

      Dim strIniFile As String

      ' UltraDockManager
      strIniFile = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraDockManager1"))

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub UltraGrid1_AfterCellUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellUpdate
    Try
      ' When CharacterCasingCount is 0 the lookups below are skipped entirely.
      If CharacterCasingCount = 0 Then Return

      Dim strLayoutColKey As String = clsNst.GetLayColName(e.Cell.Column.Key)
      ' DataRowCollection.Find requires the LayCol table to have a primary key. It returns Nothing
      ' when the mapped name has no row, and the method then stops.
      Dim objDataRow As DataRow = clsGlobal.DsLayCols.Tables("LayCol").Rows.Find(strLayoutColKey)
      If IsNothing(objDataRow) Then Return

      ' The stored number is cast directly to CharacterCasing, so it must be one of that enum's
      ' values.
      Dim intCharacterCasing As System.Windows.Forms.CharacterCasing = CType(objDataRow("CharacterCasing"), System.Windows.Forms.CharacterCasing)
      CellValueCharacterCasing(e.Cell, intCharacterCasing)

    Catch ex As Exception
    End Try
  End Sub

  Private Sub UltraGrid1_AfterSelectChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles UltraGrid1.AfterSelectChange
    ' Selektionsfarben einstellen
    Try
      ChangeActiveRowAppearance(sender, StA)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub UltraGrid1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UltraGrid1.KeyUp
    Try
      ' Ctrl+A returns right after selecting all, so the F3 check is skipped for that key press.
      If e.Control And e.KeyCode = Keys.A Then
        ' strg-A: Alles markieren
        SelectAll(UltraGrid1)
        Return
      End If
      If e.KeyCode = Keys.F3 Then
        ' F3: Toggle Filter
        FilterRowF3(UltraGrid1)
      End If

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Uses the element last under the mouse. A click that is not on a cell ends edit mode. While a
  ''' data cell is still being edited, no popup appears. Otherwise a right-click shows a popup that
  ''' depends on the area clicked: the row-selector header or region intersection, a row selector,
  ''' or a header caption.
  ''' </summary>
  Private Sub UltraGrid1_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles UltraGrid1.MouseUp
    Try
      Dim ultraGrid As UltraGrid = DirectCast(sender, UltraGrid)

      Dim element As Infragistics.Win.UIElement = ultraGrid.DisplayLayout.UIElement.LastElementEntered
      If element Is Nothing Then Return

      ' context menu - if the cursor is over a column header, column's cell,
      ' summary or the area below the rows, display our context menu instead
      ' of default one
      Dim columnHeader As Infragistics.Win.UltraWinGrid.ColumnHeader = CType(element.GetContext(GetType(Infragistics.Win.UltraWinGrid.ColumnHeader)), Infragistics.Win.UltraWinGrid.ColumnHeader)

      '' Cell Edit Mode (and only if cursor is over cell but not column header)
      If CType(element.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridCell)), Infragistics.Win.UltraWinGrid.UltraGridCell) Is Nothing Then
        ultraGrid.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
      End If

      If Not IsNothing(ultraGrid.ActiveCell) AndAlso ultraGrid.ActiveCell.IsDataCell AndAlso ultraGrid.ActiveCell.IsInEditMode Then
        Return
      End If

      ' The VB Or evaluates both type tests. Either element kind shows the property popup.
      If TypeOf element Is Infragistics.Win.UltraWinGrid.RowSelectorHeaderUIElement Or
         TypeOf element Is Infragistics.Win.UltraWinGrid.RowColRegionIntersectionUIElement Then
        '' Rechte Maustaste: Popup-Property-Menu
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
          UltraToolbarsManager1.ShowPopup("MenuPopupProperty")
        End If
      ElseIf TypeOf element Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement Then
        '' Rechte Maustaste: Popup-Rows-Menu
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
          Dim objRowSelector As UltraGridRow = ultraGrid.ActiveRow
          If objRowSelector Is Nothing Then Return

          ' Only band 0 rows get the rows popup. A band 1 row selector matches the empty case and
          ' shows nothing.
          Select Case objRowSelector.Band.Index
            Case 0 ' Rows
              UltraToolbarsManager1.ShowPopup("MenuPopupRows")
            Case 1 ' Verfahren
          End Select
        ElseIf e.Button = System.Windows.Forms.MouseButtons.Left Then
          ' Linke Maustaste: Nichts
        End If
      ElseIf TypeOf element Is Infragistics.Win.TextUIElement And columnHeader IsNot Nothing Then
        '' Rechte Maustaste: Popup-Column-Menu
        If e.Button = System.Windows.Forms.MouseButtons.Right Then
          UltraToolbarsManager1.ShowPopup("MenuPopupColumn")
        End If
      Else
        ' UltraGrid
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' The keys "", ToolEdit and ToolSave return without action. Any key not listed is shown in a
  ''' message box. ToolNstPrtSel runs NstPrtAddOrd but leaves the dialog open whatever the result,
  ''' unlike the OK button.
  ''' </summary>
  Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
    Try
      Select Case e.Tool.Key
        Case "" : Return
        Case "ToolCustomize" : UltraToolbarsManager1.Customize()
        Case "ToolEdit" : Return
        Case "ToolSave" : Return

          '' Fenster
        Case "ToolSortOff"
          ' Clears only the grid sort. With SqlOrderBy on, the next load then sends no ORDER BY.
          UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Clear()
        Case "ToolPropertyColumns"
          ShowPropertyColumns(UltraGrid1, UGrid.enumGridLayoutMode.Table, 0)
        Case "ToolPropertyGrid"
          ShowPropertyGrid(UltraGrid1, UGrid.enumGridLayoutMode.Table, False, -1, StU, LayoutSave)
        Case "ToolResetLayoutUg"
          ResetLayoutUg()
        Case "ToolSaveLayoutUg"
          SaveLayoutUg()

        Case "ToolNstPrtSel"
          If NstPrtAddOrd() Then

          End If

          '' Sonstige
        Case "ToolRowsRefresh" : DataLoad()

        Case Else : MsgBox(e.Tool.Key)
      End Select
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region

#Region "Status und Title"
  ' StatusStrip
  Private Sub StatusStripInit()
    Try
      Dim objToolStripStatusLabel As ToolStripStatusLabel = Nothing

      ' Status
      objToolStripStatusLabel = New System.Windows.Forms.ToolStripStatusLabel
      objToolStripStatusLabel.Name = "Status"
      objToolStripStatusLabel.Spring = True
      objToolStripStatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
      objToolStripStatusLabel.Text = ""
      StatusStrip1.Items.Add(objToolStripStatusLabel)

      ' Progress
      Dim objToolStripProgressBar As New ToolStripProgressBar
      objToolStripProgressBar.Name = "Progress"
      ' Stays hidden until NstPrtAddOrd shows it during a run.
      objToolStripProgressBar.Visible = False
      StatusStrip1.Items.Add(objToolStripProgressBar)

      ' Selected
      objToolStripStatusLabel = New System.Windows.Forms.ToolStripStatusLabel
      objToolStripStatusLabel.Name = "Select"
      objToolStripStatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
      objToolStripStatusLabel.Text = ""
      objToolStripStatusLabel.BorderSides = ToolStripStatusLabelBorderSides.Left
      StatusStrip1.Items.Add(objToolStripStatusLabel)

      ' Filter
      objToolStripStatusLabel = New System.Windows.Forms.ToolStripStatusLabel
      objToolStripStatusLabel.Name = "Filter"
      objToolStripStatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
      objToolStripStatusLabel.Text = ""
      objToolStripStatusLabel.BorderSides = ToolStripStatusLabelBorderSides.Left
      StatusStrip1.Items.Add(objToolStripStatusLabel)

      ' Sort
      objToolStripStatusLabel = New System.Windows.Forms.ToolStripStatusLabel
      objToolStripStatusLabel.Name = "Sort"
      objToolStripStatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
      objToolStripStatusLabel.Text = ""
      objToolStripStatusLabel.BorderSides = ToolStripStatusLabelBorderSides.Left
      StatusStrip1.Items.Add(objToolStripStatusLabel)

      ' Space
      objToolStripStatusLabel = New System.Windows.Forms.ToolStripStatusLabel
      objToolStripStatusLabel.Name = "Space"
      objToolStripStatusLabel.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
      objToolStripStatusLabel.Text = ""
      objToolStripStatusLabel.BorderSides = ToolStripStatusLabelBorderSides.Left
      objToolStripStatusLabel.AutoSize = False
      objToolStripStatusLabel.Width = 155
      StatusStrip1.Items.Add(objToolStripStatusLabel)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
  Private Sub StatusStripText()
    Try
      Dim intRow As Integer = 0
      ' VisibleIndex is zero-based, so the first visible row shows as 1. With no active row the
      ' number stays 0.
      If Not UltraGrid1.ActiveRow Is Nothing Then intRow = UltraGrid1.ActiveRow.VisibleIndex + 1

      With Me.StatusStrip1
        ' Fewer visible rows than counted records shows the three-number text in tomato, whether a
        ' filter or an incomplete load caused it. Example: active row 5, 40 shown, 120 counted
        ' gives "Datensatz: 5 von 40 abgerufenen von 120!".
        If UltraGrid1.Rows.FilteredInRowCount < Me._intRecords Then
          .Items("Status").ForeColor = Color.Tomato
          .Items("Status").Text = Rm.GetString("Status_Status_FillCancel", "Datensatz: {0} von {1} abgerufenen von {2}!", intRow, UltraGrid1.Rows.FilteredInRowCount, Me._intRecords)
        Else
          .Items("Status").ForeColor = SystemColors.ControlText
          .Items("Status").Text = Rm.GetString("Status_Status", "Datensatz: {0} von {1}", intRow, UltraGrid1.Rows.FilteredInRowCount)
        End If

        .Items("Select").Text = Rm.GetString("Status_Select", "Markiert: {0}", UltraGrid1.Selected.Rows.Count)
        ' Shows a Boolean rather than a count. For example, 120 rows with 40 passing the filter
        ' shows True, and no filtered rows shows False.
        .Items("Filter").Text = Rm.GetString("Status_Filter", "Gefilter: {0}",
                                             (UltraGrid1.Rows.Count - UltraGrid1.Rows.FilteredInRowCount) <> 0)
        .Items("Sort").Text = Rm.GetString("Status_Sort", "Sortiert: {0}",
                                           UltraGrid1.DisplayLayout.Bands(0).SortedColumns.Count)
      End With
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
  ''' <summary>
  ''' Each call stops the timer and starts it again, so rapid row changes give only one tick, one
  ''' interval (500 ms by default) after the last change. While InAction is set, the timer stays
  ''' stopped.
  ''' </summary>
  Private Sub DataRefresh()
    Try
      StatusStripText()

      With TimerUpdate
        .Stop()
        If Not InAction Then .Start()
      End With
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
  Private Sub UltraGrid1_AfterRowActivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.AfterRowActivate
    Try
      ChangeActiveRowAppearance(sender, StA)
      DataRefresh()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

#End Region

#Region "DataChanged"
  Private Sub dlgNstPrtSel_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
    Try
      ' Paints the form before the blocking load starts, so the dialog is visible while data
      ' loads.
      Me.Update()
      DataLoad()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
    Try
      Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
      Me.Close()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
    Try
      ' NstPrtAddOrd also returns True when no rows are visible or none can be selected, so OK
      ' closes the dialog in those cases too.
      If NstPrtAddOrd() Then
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.Close()
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Adds each selected Prt row as an assembly of the owner's current file. The NestAsm pair is
  ''' AsmFilename (the row's Filename) and AsmPrtFilename (the owner's file name); a new pair is
  ''' inserted and an existing pair has the entered count added to it. Rows are skipped when the
  ''' owner has no Material or no MaterialThickness above 0, and they are listed in a message
  ''' afterwards. Returns False on cancel, on a missing owner file name or on an error.
  ''' </summary>
  Private Function NstPrtAddOrd() As Boolean
    Dim cnn As DbConnection = Nothing
    Try
      If UltraGrid1.Rows.FilteredInRowCount = 0 Then Return True

      If UltraGrid1.Selected.Rows.Count = 0 Then
        ' Nothing selected means the active row is used. If that leaves the selection empty, the
        ' method returns True without doing anything.
        SelectActiveRow(UltraGrid1)
      End If
      If UltraGrid1.Selected.Rows.Count = 0 Then Return True

      Me.UseWaitCursor = True

      Dim frmData As frmData = DirectCast(Me.Owner, frmData)

      Dim strFilename As String = frmData.FilenameGet

      ' An empty owner file name stops here with False, so the dialog stays open.
      If strFilename.Length = 0 Then
        MyMsgBox.Show(Rm.GetString("Msg_InfoNestDataMissing", "Es existiert kein Datensatz, dem die gewählten Datensätze zugewiesen werden können!"), MsgBoxStyle.Information)
        Return False
      End If

      ' Daten Questions
      Dim vv As Integer
      Dim DataEditMode = frmData.DataEditMode
      Dim DataReadOnly = frmData.DataReadOnly
      Dim DataArchive As Integer = CType(frmData.objCamData.GetVal("DataArchive", 0), Integer)
      Dim Material As String = CType(frmData.objCamData.GetVal("Material", ""), String)
      Dim MaterialThickness As Double = CType(frmData.objCamData.GetVal("MaterialThickness", 0), Double)

      ' Sicherheitsabfrage
      Dim sb As New System.Text.StringBuilder

      ' Archiv
      If (DataReadOnly And Not DataEditMode = clsPGAllUsersSettings.enumDataEditMode.FreeEdit) Or
         (DataArchive = 1 And DataEditMode = clsPGAllUsersSettings.enumDataEditMode.FreeEdit) Then
        If MyMsgBox.Show(Rm.GetString("Msg_InfoNestDataLocked", "Datensatz ist gesperrt!" & vbNewLine & "Datensatz entsperren?"),
                         MsgBoxStyle.YesNo + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2) = MsgBoxResult.Yes Then
          frmData.DataReadOnlyOff()
        Else
          Return False
        End If
      End If

      ' Einen Eintrag in die DB hinzufügen
      vv = 0
      ' Any result other than OK cancels before the database is touched. An accepted value is also
      ' kept as the default for the next prompt.
      If MyInputBox.Show(MelneNor.enumInputBoxType.Numeric, Rm.GetString("Msg_InfoNstPrtSel_Prompt", "Anzahl"),
                  Rm.GetString("Msg_InfoNstPrtSel_Title", "Zusammenbauten zum Teil hinzufügen"), _intPrtCount.ToString, vv,
                  Rm.GetImage("Button_Accept", Size16), Rm.GetImage("Button_Cancel", Size16)) <> Windows.Forms.DialogResult.OK Then
        Return False
      End If

      _intPrtCount = vv

      Dim pf As DbProviderFactory = frmData.DbPf
      cnn = pf.CreateConnection
      cnn.ConnectionString = frmData.dbDc.CnnStr

      Dim prog As ToolStripProgressBar = CType(StatusStrip1.Items("Progress"), ToolStripProgressBar)
      ' Events are off so that activating each row below does not fire AfterRowActivate and the
      ' timer. They come back on after the loop and again in Finally.
      UltraGrid1.EventManager.AllEventsEnabled = False
      prog.Value = 0
      prog.Minimum = 0
      ' The maximum is the selected count plus 1. Each selected row adds one step in the loop and
      ' one more step follows it. For example, 3 selected rows give Maximum 4 and end exactly at
      ' 4.
      prog.Maximum = UltraGrid1.Selected.Rows.Count + 1
      prog.Visible = True
      Me.StatusStrip1.Refresh()

      UltraGrid1.DisplayLayout.Override.AllowDelete = DefaultableBoolean.False

      UltraGrid1.Selected.Rows.Sort() ' necessary to make sure that last row is the last in the collection

      ' The loop walks a fixed copy of the selection, and rows that are no longer selected when
      ' reached are skipped.
      Dim selectedrows(UltraGrid1.Selected.Rows.Count - 1) As UltraGridRow

      UltraGrid1.Selected.Rows.CopyTo(selectedrows, 0)
      For Each objUltraGridRow As UltraGridRow In selectedrows
        If Not objUltraGridRow.Selected Then Continue For
        objUltraGridRow.Activate()
        prog.Value += 1
        ' Only Prt rows get a part entry. Other rows still advance the progress bar.
        If CInt(NZ(objUltraGridRow.Cells("DataType").Value, 0)) <> enumCamDataType.Prt Then
          Continue For
        End If

        Dim strAsmFile As String = CType(NZ(objUltraGridRow.Cells("Filename").Value, ""), String)
        ' A. Part
        If Material.Length > 0 And MaterialThickness > 0 Then
          ' NST
          If (cnn.State = ConnectionState.Closed) Then cnn.Open()

          Dim cmdCnt As DbCommand = cnn.CreateCommand
          cmdCnt.CommandText = "SELECT COUNT(*) FROM NestAsm WHERE AsmFilename = @AsmFilename AND AsmPrtFilename = @AsmPrtFilename"
          cmdCnt.Parameters.Add(clsDbPf.CreateParameter(pf, "@AsmFilename", DbType.String, 225, strAsmFile))
          cmdCnt.Parameters.Add(clsDbPf.CreateParameter(pf, "@AsmPrtFilename", DbType.String, 225, strFilename))
          CommandFix(cmdCnt)
          ' The COUNT decides between insert and update. For example, an existing AsmPrtCount of 2
          ' with 3 entered becomes 5, while a new pair is inserted with 3.
          If CInt(cmdCnt.ExecuteScalar) = 0 Then
            Dim cmd As DbCommand = cnn.CreateCommand
            cmd.CommandText = "INSERT INTO NestAsm (AsmFilename, AsmPrtFilename, AsmPrtCount, AsmPrtMaterial) VALUES(@AsmFilename, @AsmPrtFilename, @AsmPrtCount, @AsmPrtMaterial)"
            cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@AsmFilename", DbType.String, 225, strAsmFile))
            cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@AsmPrtFilename", DbType.String, 225, strFilename))
            cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@AsmPrtCount", DbType.Int32, _intPrtCount))
            cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@AsmPrtMaterial", DbType.String, 50, Material))
            CommandFix(cmd)

            ' Each write has its own transaction. A failure rolls back only that row and rethrows
            ' to the outer catch, so rows written earlier stay committed and the method returns
            ' False.
            Dim trans As DbTransaction = cnn.BeginTransaction
            cmd.Transaction = trans
            Try
              cmd.ExecuteNonQuery()
              trans.Commit()
            Catch ex As Exception
              trans.Rollback()
              Throw
            End Try

          Else
            Dim cmd As DbCommand = cnn.CreateCommand
            cmd.CommandText = "UPDATE NestAsm SET AsmPrtCount = (AsmPrtCount + @AsmPrtCount) WHERE AsmFilename = @AsmFilename AND AsmPrtFilename = @AsmPrtFilename"
            cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@AsmPrtCount", DbType.Int32, _intPrtCount))
            cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@AsmFilename", DbType.String, 225, strAsmFile))
            cmd.Parameters.Add(clsDbPf.CreateParameter(pf, "@AsmPrtFilename", DbType.String, 225, strFilename))
            CommandFix(cmd)
            Dim trans As DbTransaction = cnn.BeginTransaction
            cmd.Transaction = trans
            Try
              cmd.ExecuteNonQuery()
              trans.Commit()
            Catch ex As Exception
              trans.Rollback()
              Throw
            End Try
          End If
          If cnn.State = ConnectionState.Open Then cnn.Close()

          ' Status: Informieren?
          clsNst.NstStatusUpdate(cnn, strAsmFile, enumCamDataType.Asm)
        Else
          sb.AppendLine(Rm.GetString("Msg_InfoNestPrtAsmCheck01", " - Zusammenbau: {0}; Material: {1}; Dicke: {2}", strAsmFile, Material, MaterialThickness))
        End If
      Next

      prog.Value += 1
      prog.Visible = False
      UltraGrid1.EventManager.AllEventsEnabled = True

      '' Gemeinsamkeiten prüfen und ggf. Wnd.Information einblenden
      Dim blnOk As Boolean = True
      ' The message lists the rows skipped for missing material or thickness. blnOk stays True
      ' either way, so OK still closes the dialog.
      If sb.Length > 0 Then
        MyMsgBox.Show(Rm.GetString("Msg_InfoNestPrtCheck01", "Parameter überprüfen") & vbNewLine & sb.ToString, MsgBoxStyle.Information)
      End If

      ' The owner's part control is reloaded only when it exists, so it shows the new or changed
      ' NestAsm rows.
      If frmData._CtlNstPrt IsNot Nothing Then
        frmData._CtlNstPrt.DataLoad()
      End If

      cnn.Dispose()

      Return blnOk

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
      Return False
    Finally
      ' Runs on every exit, including the early returns, and restores grid events and the cursor
      ' even when the method stopped before changing them.
      If cnn IsNot Nothing Then cnn.Dispose()
      UltraGrid1.EventManager.AllEventsEnabled = True
      Me.UseWaitCursor = False
    End Try
  End Function

#End Region

#Region "Ug Layout"
  ''' <summary>
  ''' The defaults from UltraGridInit2 are applied only when ResetLayoutUg2 reports success, and
  ''' here it shows its dialog.
  ''' </summary>
  Private Sub ResetLayoutUg()
    Try
      If Not ResetLayoutUg2(True) Then Return
      UltraGridInit2()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
  Private Function ResetLayoutUg2(Optional ByVal showDlg As Boolean = True) As Boolean
    ' The single band name passed on is the NcData table's name, so the stored layout matches the
    ' grid's one band.
    Dim lstBand As New List(Of String) From {_objDs.Tables("NcData").TableName}
    Return DefaultLayoutLoad(_UgFilenameT, StU, LayoutSave, StL, UltraGrid1, _UgKeyT, lstBand, showDlg)
  End Function

  Private Sub SaveLayoutUg()
    Try
      Dim lstBand As New List(Of String) From {_objDs.Tables("NcData").TableName}
      DefaultLayoutSave(_UgFilenameT, StU, LayoutSave, StL, UltraGrid1, _UgKeyT, lstBand)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region

#Region "Timer"
  ''' <summary>
  ''' Returns the DataRow behind the active row when that row is a data row. The grid is bound to a
  ''' DataSet table, so its ListObject is a DataRowView. For any other active row, or none, it
  ''' returns Nothing.
  ''' </summary>
  Private Function GetActiveDataRow() As DataRow
    With UltraGrid1
      If Not .ActiveRow Is Nothing AndAlso .ActiveRow.IsDataRow Then
        Return CType(.ActiveRow.ListObject, System.Data.DataRowView).Row
      End If
    End With
    Return Nothing
  End Function

  Private Sub TimerUpdate_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerUpdate.Tick
    Try
      ' Stopped first so each DataRefresh produces at most one update.
      TimerUpdate.Stop()

      Dim objRow As DataRow = GetActiveDataRow()

      Dim frmData As frmData = DirectCast(Me.Owner, frmData)
      ' With no data row active, the owner's controls are cleared. Otherwise CamData and CamFiles
      ' are built from the row and passed to the owner.
      If objRow Is Nothing Then
        frmData.NstCtrlsClear(Rm.GetString("NstPrtSelAsm", "Zusammenbau"))
      Else
        Dim objCamData As CamData = New CamData(Country, objRow)
        Dim objCamFiles As New CamFiles(objCamData, Depth, FileSearchMode)
        frmData.NstCtrlsUpdate(Rm.GetString("NstPrtSelAsm", "Zusammenbau"), objCamData, objCamFiles)
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region

  Private Sub UltraGrid1_DoubleClickRow(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickRowEventArgs) Handles UltraGrid1.DoubleClickRow
    Try
      ' A double-click runs the same add as OK but never closes the dialog, whatever the result.
      NstPrtAddOrd()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
End Class
