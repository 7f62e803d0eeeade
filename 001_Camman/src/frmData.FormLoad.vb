' Form loading for frmData sets up everything the data window needs, in this order: the form type
' with its layout keys, icon and help topic, then the database connection, plugin services, timers
' and filter options from settings. After that it builds the dataset with its binding and view,
' the toolbars, the grid and its columns, the filter state saved per user, the row-filter dataset
' from XML, and finally the dock layout. ProviderFactoryInit and UltraDockManagerInit report back
' to the load handler: the first passes errors up, the second returns whether a saved layout was
' found. Any error in the load handler is shown in a message box and skips every later step.
#Region "Imports"

Imports System.IO
Imports System.Data.Common

Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinDock

Imports JalleLia
Imports JalleLia.UGridCam

Imports MelneNor
Imports EvteVik.EvteVik
Imports MelneNor.UGrid
Imports MelneNor.UDockMng

#End Region

#Region "frmData"

Partial Public Class frmData
  Inherits System.Windows.Forms.Form
  Implements PluginIface.IFrmData

#Region "Declarations"

  'Explizite Tooltips am UltraGrid

  'Border colors für gefilterte Zellen, Borderstyle für bearbeitbare Zellen

  'clsPGAllUsersSettings

  'Daten




  'Aktueller Filter der Toolbar Zeile

  'Aktueller Filter aus frmNcDataFilterEx

  'Aktueller Filter aus ctlFilterOverColumns

  'PreSelection Initialisieren aus 2.20.3 damit index file ausgewählt wird vorher nur alle anzeigen 3.12.1016
  'PreSelection wird bei Form erstellung auch nach RowFilter und CtlFilterOverColums neu gefüllt, allerdings die Werte unten

  Private WithEvents _bm As BindingManagerBase
#End Region ' Declarations

#Region "Form Events"
  ''' <summary>
  ''' Runs once when the form loads. The order matters: the form type must be known before the icon
  ''' and help are chosen, and the dataset must exist before the toolbars and grid are set up. One
  ''' Try covers the whole body, so a failure at any step leaves the remaining steps undone.
  ''' </summary>
  Private Sub frmData_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Try

      Me.WindowState = FormWindowState.Maximized
      Me.UltraGrid1.Text = ""

      ' Sets _objNcDataFormType, which the icon name and the help topic below depend on.
      Me.SetNcDataFormType()
      ' Resetting to Nothing clears any earlier values before each layout key is set to its
      ' "Standard_" name; _strucUgKeyT and _strucUgKeyD start out identical.
      _strucUgKeyT = Nothing
      _strucUgKeyT.All = "Standard_All"
      _strucUgKeyT.Asm = "Standard_Asm"
      _strucUgKeyT.Elc = "Standard_Elc"
      _strucUgKeyT.Ord = "Standard_Ord"
      _strucUgKeyT.Prg = "Standard_Prg"
      _strucUgKeyT.Prt = "Standard_Prt"
      _strucUgKeyT.Sht = "Standard_Sht"
      _strucUgKeyD = Nothing
      _strucUgKeyD.All = "Standard_All"
      _strucUgKeyD.Asm = "Standard_Asm"
      _strucUgKeyD.Elc = "Standard_Elc"
      _strucUgKeyD.Ord = "Standard_Ord"
      _strucUgKeyD.Prg = "Standard_Prg"
      _strucUgKeyD.Prt = "Standard_Prt"
      _strucUgKeyD.Sht = "Standard_Sht"

      ' The icon resource name is "ToolfrmData" followed by the form type name, e.g. type Asm
      ' gives "ToolfrmDataAsm".
      Me.Icon = clsGlobal.Rm.GetIcon("ToolfrmData".ToString & Me._objNcDataFormType.ToString)
      ' Each known data type gets its own help topic; any other type falls through to the general
      ' "All" topic.
      If Me._objNcDataFormType = enumCamDataType.Asm Then
        Me.HelpProvider1.SetHelpKeyword(Me, "1340_Camman_frmData_Asm.htm#Camman.frmData_Asm")
      ElseIf Me._objNcDataFormType = enumCamDataType.Elc Then
        Me.HelpProvider1.SetHelpKeyword(Me, "1300_Camman_frmData_Elc.htm#Camman.frmData_Elc")
      ElseIf Me._objNcDataFormType = enumCamDataType.Ord Then
        Me.HelpProvider1.SetHelpKeyword(Me, "1380_Camman_frmData_Ord.htm#Camman.frmData_Ord")
      ElseIf Me._objNcDataFormType = enumCamDataType.Prg Then
        Me.HelpProvider1.SetHelpKeyword(Me, "1400_Camman_frmData_Prg.htm#Camman.frmData_Prg")
      ElseIf Me._objNcDataFormType = enumCamDataType.Prt Then
        Me.HelpProvider1.SetHelpKeyword(Me, "1320_Camman_frmData_Prt.htm#Camman.frmData_Prt")
      ElseIf Me._objNcDataFormType = enumCamDataType.Sht Then
        Me.HelpProvider1.SetHelpKeyword(Me, "1360_Camman_frmData_Sht.htm#Camman.frmData_Sht")
      Else
        Me.HelpProvider1.SetHelpKeyword(Me, "1100_Camman_frmData_All.htm#Camman.frmData_All")
      End If
      Me.HelpProvider1.SetHelpNavigator(Me, HelpNavigator.Topic)
      Me.HelpProvider1.SetShowHelp(Me, True)

      ' Must run before any data access: it sets _pf, _cnnStr and _bolIsTable, which later queries
      ' rely on.
      Me.ProviderFactoryInit()

      'Plugins initialisieren
      Me._pluginCtlServices = New PluginCtlServices
      ' All three plugin services are filled with the same list {1, 2}.
      Me._pluginCtlServices.FillPluginCtlInfos(New List(Of Integer)(New Integer() {1, 2}))
      Me._pluginDllServices = New PluginDllServices
      Me._pluginDllServices.FillPluginDllInfos(New List(Of Integer)(New Integer() {1, 2}))
      Me._pluginExeServices = New PluginExeServices
      Me._pluginExeServices.FillPluginExeInfos(New List(Of Integer)(New Integer() {1, 2}))

      'Timer initialisieren
      With Me.TimerUpdate
        .Stop()
        Dim intInterval As Int32
        ' Default 500 ms; a setting of zero or less is raised to 1, because a Windows Forms Timer
        ' rejects intervals below 1.
        intInterval = CInt(clsGlobal.StA("DataTimerUpdateInterval", 500))
        If intInterval <= 0 Then intInterval = 1
        .Interval = intInterval
      End With
      Me._TimerWebBrowserInterval = CInt(clsGlobal.StA("WebBrowserTimerInterval", 900))
      With Me.TimerWebBrowser
        .Stop()
        .Tag = 0
        ' A setting of zero or less keeps the interval set in the designer rather than raising an
        ' error.
        If Me._TimerWebBrowserInterval > 0 Then .Interval = Me._TimerWebBrowserInterval
      End With
      Me._WebBrowserFileCopyTimeout = CInt(clsGlobal.StA("WebBrowserFileCopyTimeout", 2000))

      Me._SapDbs = CType(clsGlobal.StA("SapDbs", ""), String)
      ' The default of 0 leaves TimerSap at its designer interval through the check below.
      Me._SapTimerInterval = CInt(clsGlobal.StA("SapTimerInterval", 0))
      With Me.TimerSap
        .Stop()
        If Me._SapTimerInterval > 0 Then .Interval = Me._SapTimerInterval
      End With
      With Me.RowFilterTimer
        .Stop()
        If clsGlobal.RowFilterTimerInterval > 0 Then .Interval = clsGlobal.RowFilterTimerInterval
      End With


      ' The wildcard mode is stored as an integer and cast back to the enum; it defaults to
      ' frwBoth.
      Me._FrmNcDataFilterRowWildcardMode = CType(CInt(clsGlobal.StA("FrmNcDataFilterRowWildcardMode", clsPGAllUsersSettings.enumFilterRowWildcard.frwBoth)), clsPGAllUsersSettings.enumFilterRowWildcard)
      Me._FrmNcDataFilterSpecialCharFields = CType(clsGlobal.StA("FrmNcDataFilterSpecialCharFields", ""), String)
      Me._FrmNcDataFilterSpecialCharMaxResultCount = CInt(clsGlobal.StA("FrmNcDataFilterSpecialCharMaxResultCount", 30))
      Me._FrmNcDataFilterRowDlg = CBool(clsGlobal.StA("FrmNcDataFilterRowDlg", False))

      Me._objDs = New DsNcData
      Me._objDs.Localize()
      Me._objDsDropDown = New DataSet() '11.2.2015 für dropDown 
      Me._colUDropDown = New Control.ControlCollection(Me)

      ' The member as the grid binds it: Mono's BindingContext tells members apart by case.
      Me._bm = Me.BindingContext(Me._objDs, "NcData")
      ' The table lookup ignores case when only one table matches, so "NCDATA" reaches the same
      ' table the binding names "NcData". The initial RowFilter lets through only rows whose
      ' Filename is null.
      Me._dv = New DataView(Me._objDs.Tables("NCDATA"))
      Me._dv.RowFilter = "Filename Is Null"

      ' The toolbars must exist before the saved ribbon tab (default "RibbonTabTool") can be
      ' selected and the tools shown, enabled and given F1 help.
      Me.UltraTbsMngInit()
      Dim strRibbonSelectedTab As String = CType(clsGlobal.StU(Me.Name & ".UltraDockManager1.Ribbon.SelectedTab", "RibbonTabTool"), String)
      UTbsMng.SetRibbonSelectedTab(Me.UltraToolbarsManager1, strRibbonSelectedTab)
      Me.UltraTbsMngToolsVisible()
      Me.UltraTbsMngToolsEnabledDc()
      Me.UltraTbsMngToolsSetShowHelpF1()
      Me.StatusStripInit()

      ' The draw filter is attached before grid init so the grid is drawn with it from the start.
      Me._UGridUIElementDrawFilter = New UGridUIElementDrawFilter
      Me.UltraGrid1.DrawFilter = Me._UGridUIElementDrawFilter

      ' When UltraGridInit returns False, the grid layout is reset; the tooltip and column setup
      ' then run on whichever layout is in place.
      If Not Me.UltraGridInit() Then ResetLayoutUg2(False)
      Me._UGridToolTip = New UGridToolTip(Me.UltraGrid1)
      Me.UltraGridColInit()
      LoadColCellApperance(Me.UltraGrid1, clsGlobal.DsLayCols.DicLay)
      ColumnsMultilineInit(clsGlobal.DsLayCols.Tables("LayCol"))

      ' Restores the three filter states from user settings, with keys built as form name plus
      ' field name: R for the toolbar row, F for frmNcDataFilterEx, C for ctlFilterOverColumns.
      ' Missing keys give Nothing, which converts to False for Booleans and to 0 for Integer and
      ' enum values.
      Me.SettingUpdate()
      With clsGlobal.StU
        Me._strFilterRowR = CType(.Item(Me.Name & "._strFilterRowR", Nothing), String)
        Me._strFilterSqlR = CType(.Item(Me.Name & "._strFilterSqlR", Nothing), String)
        Me._dicFilterParR = CType(.Item(Me.Name & "._dicFilterParR", Nothing), MelneNorSerializable.SerializableDictionary(Of String, Object))
        Me._bolFilterOnR = CType(.Item(Me.Name & "._bolFilterOnR", Nothing), Boolean)
        Me._strFilterRowF = CType(.Item(Me.Name & "._strFilterRowF", Nothing), String)
        Me._strFilterSqlF = CType(.Item(Me.Name & "._strFilterSqlF", Nothing), String)
        Me._dicFilterParF = CType(.Item(Me.Name & "._dicFilterParF", Nothing), MelneNorSerializable.SerializableDictionary(Of String, Object))
        Me._bolFilterOnF = CType(.Item(Me.Name & "._bolFilterOnF", Nothing), Boolean)
        Me._strFilterKeyF = CType(.Item(Me.Name & "._strFilterKeyF", Nothing), String)
        Me._bolFilterVisibleC = CType(.Item(Me.Name & "._bolFilterVisibleC", Nothing), Boolean)
        Me._intFilterWildcardModeC = CType(.Item(Me.Name & "._intFilterWildcardModeC", Nothing), clsPGAllUsersSettings.enumFilterRowWildcard)
        Me._intFilterModeC = CType(.Item(Me.Name & "._intFilterModeC", Nothing), Integer)
        Me._strFilterTextC = CType(.Item(Me.Name & "._strFilterTextC", Nothing), String)
        Me._lstFilterColumnsC = CType(.Item(Me.Name & "._lstFilterColumnsC", Nothing), List(Of String))
        Me._strFilterRowC = CType(.Item(Me.Name & "._strFilterRowC", Nothing), String)
        Me._strFilterSqlC = CType(.Item(Me.Name & "._strFilterSqlC", Nothing), String)
        Me._dicFilterParC = CType(.Item(Me.Name & "._dicFilterParC", Nothing), MelneNorSerializable.SerializableDictionary(Of String, Object))
        Me._bolFilterOnC = CType(.Item(Me.Name & "._bolFilterOnC", Nothing), Boolean)

        ' Each pre-filter value comes first from the per-user setting, then from the application
        ' setting, then from a built-in default. A day count below 1 becomes 30, and first/last
        ' counts below 1 become _DemoCount.
        Me._PreFilterMode = CType(.Item(Me.Name & "._PreFilterMode", clsGlobal.StA("PreFilterMode", clsPGAllUsersSettings.enumPreFilter.XDaysAgo)), clsPGAllUsersSettings.enumPreFilter)
        Me._PreFilterXDaysAgo = CType(.Item(Me.Name & "._PreFilterXDaysAgo", clsGlobal.StA("PreFilterXDaysAgo", 30)), Int32)
        If Me._PreFilterXDaysAgo < 1 Then Me._PreFilterXDaysAgo = 30
        Me._PreFilterLastX = CType(.Item(Me.Name & "._PreFilterLastX", clsGlobal.StA("PreFilterLastX", _DemoCount)), Int32)
        If Me._PreFilterLastX < 1 Then Me._PreFilterLastX = _DemoCount
        Me._PreFilterFirtsX = CType(.Item(Me.Name & "._PreFilterFirtsX", clsGlobal.StA("PreFilterFirtsX", _DemoCount)), Int32)
        If Me._PreFilterFirtsX < 1 Then Me._PreFilterFirtsX = _DemoCount
      End With
      ' Runs after the C filter fields are restored so the control can be set up from them.
      Me.CtlFilterOverColumnsInit()

      Me._DsRowFilter = New clsDsRowFilter
      ' Per-form file in the user directory, e.g. "frmData_RowFilter.xml" for a form named
      ' frmData.
      Dim fi As String = PathCombine(ComDocsAppUserDir, Me.Name & "_RowFilter.xml")
      If File.Exists(fi) Then
        Try
          Me._DsRowFilter.ReadXml(fi)
        Catch ex As System.Data.ConstraintException
          clsGlobal.DsConstraintExceptionClear(Me._DsRowFilter)
        End Try
      End If

      ' The dock layout comes last; False means no saved layout was found, so the layout is reset.
      If Not Me.UltraDockManagerInit Then ResetLayout(False)

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try

  End Sub
#End Region ' Form Events

#Region "DataProviderFactory, Connection, TablesOrViews"

#Region "Init Database Connection Objects"
  ''' <summary>
  ''' Opens the data connection from the "DcCnn" application setting (empty by default) and copies
  ''' its factory, connection string and table-or-view flag into the form. Errors are rethrown, so
  ''' the load handler shows them and skips the rest of loading.
  ''' </summary>
  Private Sub ProviderFactoryInit()
    Try
      Dim strDcCnn As String = CType(clsGlobal.StA("DcCnn", ""), String)
      Me._dbDc = New BrariTro.BrariTroCls(strDcCnn)

      'PepsCamServer wird für Abfrage von Pepsdaten auf "Ja" gesetzt
      clsPeps.SetPepsCamStatus(True, Me._dbDc)

      Me._pf = Me._dbDc.Pf
      Me._cnnStr = Me._dbDc.CnnStr
      Me._bolIsTable = _dbDc.NcDataIsTable

    Catch ex As Exception
      Throw
    End Try
  End Sub
#End Region

#End Region ' DataProvider, Connection, TableOrView

#Region "UDockMng"
  ''' <summary>
  ''' Returns True when the layout was loaded from the user's saved XML and False when a default
  ''' layout was built. On an error it shows the message and returns True, so the caller does not
  ''' also reset the layout. The Finally block always pairs EndUpdate with BeginUpdate.
  ''' </summary>
  Private Function UltraDockManagerInit() As Boolean
    Try
      SuspendSTAThreadWarning(Me.UltraDockManager1)
      Me.UltraDockManager1.BeginUpdate()
      ' e.g. "frmData_UltraDockManager1.xml" in the user directory.
      Dim strFilePath As String = PathCombine(ComDocsAppUserDir, String.Format("{0}_{1}.xml", Me.Name, "UltraDockManager1"))
      If File.Exists(strFilePath) Then
        Me.UltraDockManager1.LoadFromXML(strFilePath)
        Return True
      Else
        Me.UltraDockManager1.DragWindowStyle = Infragistics.Win.UltraWinDock.DragWindowStyle.LayeredWindowWithIndicators
        UltraDockManagerInitLayout()
        Return False
      End If

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
      Return True
    Finally
      Me.UltraDockManager1.EndUpdate()
    End Try
  End Function

  ''' <summary>
  ''' Horz und vert anteile der Panels gleich
  ''' </summary>
  ''' <remarks></remarks>
  Private Sub UltraDockManagerInitLayout()
    ' Clearing the panes and areas first means the default layout is rebuilt from scratch every
    ' time, even if a layout already exists.
    With Me.UltraDockManager1

      .ControlPanes.Clear()
      .DockAreas.Clear()

      Dim sizeForm As Size
      ' Sizes come from the containing form's client area when there is one, otherwise from this
      ' form's own.
      If Me.ParentForm Is Nothing Then
        sizeForm = New Size(Me.ClientSize)
      Else
        sizeForm = New Size(Me.ParentForm.ClientSize)
      End If

      Dim dapUnten As DockAreaPane = .DockAreas.Add(DockedLocation.DockedBottom, "DockAreaBottom")
      dapUnten.ChildPaneStyle = ChildPaneStyle.HorizontalSplit
      ' Every area and group pane starts closed, so the default layout shows no docked panels
      ' until they are opened.
      dapUnten.Closed = True
      ' Example: for a 1200x900 client area, the bottom area is 1200x300 and the right area is
      ' 300x600.
      dapUnten.Size = New Size(sizeForm.Width, CInt(sizeForm.Height * 1.0R / 3.0R))

      Dim dapRechts As DockAreaPane = .DockAreas.Add(DockedLocation.DockedRight, "DockAreaRight")
      dapRechts.ChildPaneStyle = ChildPaneStyle.VerticalSplit
      dapRechts.Closed = True
      dapRechts.Size = New Size(CInt(sizeForm.Width * 1.0R / 4.0R), CInt(sizeForm.Height * 2.0R / 3.0R))

      Dim dgpBLT As New DockableGroupPane("TabGroupBottomLeft")
      dgpBLT.ChildPaneStyle = ChildPaneStyle.TabGroup
      dgpBLT.Closed = True
      ' With 1200x900, the bottom-left group is 800x360 and each of the three bottom-right groups
      ' is 400x180.
      dgpBLT.Size = New Size(CInt(sizeForm.Width * 2.0R / 3.0R), CInt(sizeForm.Height * 2.0R / 5.0R))

      Dim dgpBRT1 As New DockableGroupPane("TabGroupBottomRight1")
      dgpBRT1.ChildPaneStyle = ChildPaneStyle.TabGroup
      dgpBRT1.Closed = True
      dgpBRT1.Size = New Size(CInt(sizeForm.Width * 1.0R / 3.0R), CInt(sizeForm.Height * 1.0R / 5.0R))

      Dim dgpBRT2 As New DockableGroupPane("TabGroupBottomRight2")
      dgpBRT2.ChildPaneStyle = ChildPaneStyle.TabGroup
      dgpBRT2.Closed = True
      dgpBRT2.Size = New Size(CInt(sizeForm.Width * 1.0R / 3.0R), CInt(sizeForm.Height * 1.0R / 5.0R))

      Dim dgpBRT3 As New DockableGroupPane("TabGroupBottomRight3")
      dgpBRT3.ChildPaneStyle = ChildPaneStyle.TabGroup
      dgpBRT3.Closed = True
      dgpBRT3.Size = New Size(CInt(sizeForm.Width * 1.0R / 3.0R), CInt(sizeForm.Height * 1.0R / 5.0R))

      Dim dgpRT As New DockableGroupPane("TabGroupRightTop")
      dgpRT.ChildPaneStyle = ChildPaneStyle.TabGroup
      dgpRT.Closed = True
      ' Both right groups take the right area's own size, e.g. 300x600 for 1200x900.
      dgpRT.Size = New Size(CInt(sizeForm.Width * 1.0R / 4.0R), CInt(sizeForm.Height * 2.0R / 3.0R))

      Dim dgpRB As New DockableGroupPane("TabGroupRightBottom")
      dgpRB.ChildPaneStyle = ChildPaneStyle.TabGroup
      dgpRB.Closed = True
      dgpRB.Size = New Size(CInt(sizeForm.Width * 1.0R / 4.0R), CInt(sizeForm.Height * 2.0R / 3.0R))

      'Add the control pane to the dockAreaPane1 dock area
      dapUnten.Panes.Add(dgpBLT)
      ' The bottom area holds four tab groups and the right area holds two, all empty until panes
      ' are docked into them.
      dapUnten.Panes.Add(dgpBRT1)
      dapUnten.Panes.Add(dgpBRT2)
      dapUnten.Panes.Add(dgpBRT3)

      dapRechts.Panes.Add(dgpRT)
      dapRechts.Panes.Add(dgpRB)

    End With

  End Sub
#End Region ' UDockMng

End Class

#End Region ' frmData
