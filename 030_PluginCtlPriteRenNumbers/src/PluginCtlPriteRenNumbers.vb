' Shows and edits a three-level list (tables T1, T2 and T3, joined by the relations FK_T2_T1 and
' FK_T3_T2) that is stored as an XML memo in the Memo01 column of the parent form's current
' record. The host calls Init and then LoadLayout, which binds Text to that column so each
' record's memo is read into _objDs and shown in UltraGrid1. Grid edits, drag and drop, the edit
' dialog and sorting change _objDs, and DataUpdate writes it back to the memo as XML. Assigning
' Filename looks up records with the same file name in the other configured database connections.
' After_DataUpdate copies the memo into them when exactly one such record was found. SaveLayout
' persists the toolbar layout, the grid layout and the expand mode.
Imports System.IO
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Text.RegularExpressions
Imports PluginIface.PluginCtlIface
Imports SolmeFen
Imports SolmeFen.MyTask

<System.ComponentModel.DefaultBindingProperty("Text")> Partial Public Class PluginCtlPriteRenNumbers
    Inherits System.Windows.Forms.UserControl
    Implements INotifyPropertyChanged

#Region "Declarations"
    Private myHost As PluginIface.PluginCtlIface.IPluginHost = Nothing
    Private myPlugin As PluginIface.PluginCtlIface.IPlugin = Nothing
    ''' <summary>
    ''' Holds the event helper built at the end of UltraTbsMngInit, so the helper stays referenced
    ''' after that method returns.
    ''' </summary>
    Private _UTbsMngEvent As MelneNor.UTbsMngEvent
    Private _Filename As String = String.Empty
    Private _DisplayMode As Integer = 0
    ''' <summary>
    ''' While True, assignments to Filename are ignored, so no lookup or caption update runs.
    ''' </summary>
    Private _InActionDelete As Boolean = False
    ''' <summary>
    ''' Filter expression taken from the first entry of the all-user setting lstFilterValues, or
    ''' "$(Filename)=@(Filename)" when that list is empty. Init sets it and DataLoadFromDb sets it
    ''' again. The caption shows its text form.
    ''' </summary>
    Private _Filter As String = String.Empty
    ''' <summary>
    ''' Icon cache with case-insensitive keys. LoadLayout creates it once and fills only the "Dir"
    ''' entry, taken from the system directory's small icon.
    ''' </summary>
    Private _dicBmp As Dictionary(Of String, System.Drawing.Bitmap) = Nothing
    ''' <summary>
    ''' The task runner of the lookup or update in progress. The Filename setter checks it to cancel
    ''' a busy run. Both runs reset it to Nothing when they finish.
    ''' </summary>
    Private _objTask As MyTask = Nothing
    Private _lockThisDs As New Object()
    Private _fileQueue As String = ""
    Private _fileQueueBgw As String = ""
    ''' <summary>
    ''' The three-table dataset behind UltraGrid1. The Text setter fills it from the memo XML.
    ''' DataUpdate serialises it back, and the drag and drop, edit and sort code change it in place.
    ''' </summary>
    Private _objDs As clsDsPriteRenNumbers3 = Nothing
    Private _Parameter As String
    Private _Id As String
    ''' <summary>
    ''' Key of the parent's own connection, built the same way as the per-connection keys in
    ''' DataLoadFromDb: source and catalog for OLE, source and user for SQL, otherwise the data
    ''' file. The lookup skips connections whose key equals it, ignoring case. An empty key means no
    ''' connection is searched.
    ''' </summary>
    Private _DataCnnKey1 As String = String.Empty
    Private _frmName As String = ""
    Private _ComDocsAppUserDir As String = ""
    ''' <summary>
    ''' Parent form, resolved by GetParentForm in LoadLayout. Binding, lookup, captions and the
    ''' Button1 actions all go through it, so LoadLayout must have run first.
    ''' </summary>
    Private _pluginParent As PluginIface.IFrmData = Nothing
    Private _NodeExpandMode As PluginIface.EnumNodeExpandMode
    ''' <summary>
    ''' Read from the camera settings by SettingUpdate. Only FreeEdit leaves the grid editable and
    ''' makes Button1 save.
    ''' </summary>
    Private _dataEditMode As PluginIface.enumDataEditMode
    ''' <summary>
    ''' When set, a left click on Button1 outside FreeEdit toggles the parent's read-only state.
    ''' </summary>
    Private _dataLeftMouseClickEdit As Boolean
#End Region

#Region "Initialize & Properties"
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Property PluginHost() As PluginIface.PluginCtlIface.IPluginHost
        Get
            Return Me.myHost
        End Get
        Set(ByVal value As PluginIface.PluginCtlIface.IPluginHost)
            Me.myHost = value
        End Set
    End Property

    Public Property Plugin() As PluginIface.PluginCtlIface.IPlugin
        Get
            Return Me.myPlugin
        End Get
        Set(ByVal value As PluginIface.PluginCtlIface.IPlugin)
            Me.myPlugin = value
        End Set
    End Property

    Public Property Filename() As String
        Get
            Return _Filename
        End Get
        Set(ByVal value As String)
            ' The assigned value is not used. The file name is always read again from the parent
            ' through FilenameGet.
            If Not _InActionDelete Then
                _Filename = _pluginParent.FilenameGet
                If _Filename.Length > 0 Then
                    ' A lookup still running from an earlier assignment is cancelled and reported
                    ' before the new lookup starts.
                    If Not _objTask Is Nothing Then
                        If _objTask.IsBusy Then
                            _objTask.Cts.Cancel()
                            MsgBox("xxx", MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical)
                        End If
                    End If
                    ' A non-empty name starts the lookup in the other connections. An empty name
                    ' only refreshes the caption, which then shows the counters from the last
                    ' lookup.
                    DataLoadFromDb(_Filename)
                Else
                    SetPluginParentCtrlCaption()
                End If
            End If
        End Set
    End Property

    Public Property Parameter() As String
        Get
            Return _Parameter
        End Get
        Set(ByVal value As String)
            _Parameter = value
        End Set
    End Property

    Public Property Id() As String
        Get
            Return _Id
        End Get
        Set(ByVal value As String)
            _Id = value
        End Set
    End Property

    Private Sub PluginCtlPriteRenNumbers_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            SuspendLayout()
            ResumeLayout()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Handles mouse-up on the grid. It first makes the grid the active control, then finds the
    ''' element the pointer last entered and chooses a popup menu, a commit or an expand toggle from
    ''' the element's type and the mouse button.
    ''' </summary>
    Private Sub UltraGrid_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseUp
        Try
            Dim ug As Infragistics.Win.UltraWinGrid.UltraGrid = sender
            Me.ActiveControl = ug
            Dim uiElement As Infragistics.Win.UIElement = ug.DisplayLayout.UIElement.LastElementEntered  'This will get the last UIElement the mouse was over. It will usually be the deepest most element UNDER the mouse...sort of
            Dim row As Infragistics.Win.UltraWinGrid.UltraGridRow
            Dim cell As Infragistics.Win.UltraWinGrid.UltraGridCell
            Dim band As Infragistics.Win.UltraWinGrid.UltraGridBand
            If uiElement Is Nothing Then Exit Sub
            Dim x As Infragistics.Win.UltraWinGrid.ColumnHeader = uiElement.GetContext(GetType(Infragistics.Win.UltraWinGrid.ColumnHeader))
            cell = DirectCast(uiElement.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridCell)), Infragistics.Win.UltraWinGrid.UltraGridCell)
            ' A click that lands on no cell ends any cell edit, so the pending value is committed
            ' before a menu opens.
            If IsNothing(cell) Then
                ug.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
            End If

            'Note:  You usually want to select the cell, row or whatever before showing the context menu. This way when the user uses your context menu
            '       and something happens to the grid, the affected object is the one that was right clicked on and not the last one that was selected or clicked on.
            Dim index = Integer.Parse(ug.Name.Replace("UltraGrid", ""))
            ' The popup key ends with the number taken from the grid's name: UltraGrid1 gives 1,
            ' so "MenuPopupProperty1" is shown, which holds only ToolReportXlsx. A name without a
            ' number makes Integer.Parse throw, and the catch shows the error. A data cell that is
            ' still being edited keeps the mouse-up for itself, so no menu opens.
            If Not IsNothing(ug.ActiveCell) AndAlso ug.ActiveCell.IsDataCell AndAlso ug.ActiveCell.IsInEditMode Then Exit Sub

            ' Row selector header, the corner where row and column headers meet, and the cell
            ' area: a right click opens the same popup menu.
            If TypeOf uiElement Is Infragistics.Win.UltraWinGrid.RowSelectorHeaderUIElement _
                  Or TypeOf uiElement Is Infragistics.Win.UltraWinGrid.RowColRegionIntersectionUIElement _
                  Or TypeOf uiElement Is Infragistics.Win.UltraWinGrid.RowCellAreaUIElement Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    Dim uiE As Infragistics.Win.UIElement
                    uiE = ug.DisplayLayout.UIElement.ElementFromPoint(e.Location)
                    If Not uiE Is Nothing Then
                        band = uiE.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridBand))
                    End If
                    UltraToolbarsManager1.ShowPopup("MenuPopupProperty" & index)
                End If

                'This one gives you the row object when a row selector is clicked
            ElseIf TypeOf uiElement Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement Then
                ' A right click on a row selector opens the popup for a row of band 0 or band 1.
                ' Rows of deeper bands get no menu, and so does a click with no active row.
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    row = ug.ActiveRow
                    If IsNothing(row) Then Exit Sub
                    If row.Band.Index = 0 Then
                        UltraToolbarsManager1.ShowPopup("MenuPopupProperty" & index)
                    ElseIf row.Band.Index = 1 Then
                        UltraToolbarsManager1.ShowPopup("MenuPopupProperty" & index)
                    End If
                Else
                    ' Any other button on a row selector commits pending grid edits to _objDs.
                    ug.UpdateData()
                End If

                'This one gives you a column, when the column header is clicked
            ElseIf TypeOf uiElement Is Infragistics.Win.TextUIElement And Not x Is Nothing Then
                ' Column header text: x is non-null only when the element sits inside a column
                ' header, so plain cell text does not open the menu here.
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    UltraToolbarsManager1.ShowPopup("MenuPopupProperty" & index)
                End If

            ElseIf TypeOf uiElement Is Infragistics.Win.UltraWinGrid.ExpansionIndicatorUIElement Then
                ' Expansion indicator: the middle button and the right button pass 0 and 1 to
                ' GetExpandToggle for the clicked row. The left button is left to the grid's own
                ' expand behaviour.
                If e.Button = Windows.Forms.MouseButtons.Middle Then
                    MelneNor.UGrid.GetExpandToggle(UltraGrid1, CType(uiElement, Infragistics.Win.UltraWinGrid.ExpansionIndicatorUIElement).Row, 0)
                ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                    MelneNor.UGrid.GetExpandToggle(UltraGrid1, CType(uiElement, Infragistics.Win.UltraWinGrid.ExpansionIndicatorUIElement).Row, 1)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Any cell change sets DataEdit, which swaps the row selector and Button1 images to their
    ''' editing form. Errors are ignored.
    ''' </summary>
    Private Sub UltraGrid_AfterCellUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellUpdate
        Try
            DataEdit = True
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Deleting rows, cancelling a row edit and finishing a row edit all call DataUpdate(False). A
    ''' failure is then shown in a message box and not thrown into the grid's event.
    ''' </summary>
    Private Sub UltraGrid_AfterRowsDeleted(ByVal sender As Object, ByVal e As EventArgs) Handles UltraGrid1.AfterRowsDeleted
        Try
            DataUpdate(False)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub UltraGrid_AfterRowCancelUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles UltraGrid1.AfterRowCancelUpdate
        Try
            DataUpdate(False)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub UltraGrid_AfterRowUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles UltraGrid1.AfterRowUpdate
        Try
            DataUpdate(False)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Must run before LoadLayout. It stores the form name and the user directory that later make
    ''' up the layout file names. It loads the all-user, user and camera settings into clsGlobal,
    ''' fills in the all-user defaults and reads the data load timeout. It then picks the filter
    ''' with the same first-entry rule that DataLoadFromDb uses.
    ''' </summary>
    Public Sub Init(ByVal strFrmName As String, ByVal strComDocsAppUserDir As String)
        Try
            _frmName = strFrmName
            _ComDocsAppUserDir = strComDocsAppUserDir
            EvteVik.EvteVik.AllUserSettingsFile()

            clsGlobal.StA = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile())
            clsAllUserSettings.SettingsDefault(clsGlobal.StA)
            clsGlobal.StU = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.UserSettingsFile())
            clsGlobal.StACam = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFileCam())
            ' A missing TaskTimeoutDataLoad setting gives 0. This value is passed to every task
            ' run in this control.
            clsGlobal.TaskTimeoutDataLoad = CInt(clsGlobal.StACam("TaskTimeoutDataLoad", 0))
            Dim lstFilterValues As ObservableCollection(Of String) = clsGlobal.StA("lstFilterValues", New ObservableCollection(Of String))
            Dim idx As Integer = 0
            Dim strFilter = "$(Filename)=@(Filename)"
            If lstFilterValues.Count > 0 Then
                If idx < lstFilterValues.Count Then strFilter = lstFilterValues(idx)
            End If
            _Filter = strFilter
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Sub LoadLayout()
        Try
            ' The parent form is resolved first because SetDataBinding binds to its DV and every
            ' later data call uses it.
            _pluginParent = GetParentForm()
            If _dicBmp Is Nothing Then
                _dicBmp = New Dictionary(Of String, System.Drawing.Bitmap)(StringComparer.OrdinalIgnoreCase)
                _dicBmp.Add("Dir", MelneNor.MyIcon.GetSmallIcon(Environment.SystemDirectory).ToBitmap)
            End If

            ' The dataset must exist before SetDataBinding. Adding the binding sets Text at once,
            ' and the Text setter reads the memo into _objDs.
            _objDs = New clsDsPriteRenNumbers3
            _objDs.Localize()
            SetDataBinding()

            ' The toolbars are built before the grid setup and SettingUpdate. DataReadOnly, which
            ' SettingUpdate sets, enables and disables tools of UltraToolbarsManager1.
            UltraTbsMngInit()
            UltraGrid1Init()

            SettingUpdate()
            ' The stored expand mode, 0 when missing, goes through the NodeExpandMode setter. That
            ' setter also syncs the toolbar toggle and expands or collapses the rows already
            ' loaded.
            Me.NodeExpandMode = CType(CInt(clsGlobal.StU(String.Format("{0}_{1}_NodeExpandMode", _frmName, Me.Name), 0)), PluginIface.EnumNodeExpandMode)
            ' This runs after SettingUpdate, so the panel always starts read-only, even when
            ' DataEditMode is FreeEdit.
            Me.DataReadOnly = True
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Must use the same file names and directories as UltraTbsMngInit and UltraGrid1Init: toolbars
    ''' under _ComDocsAppUserDir, grid layout under EvteVik.ComDocsAppUserDir. StU is saved even
    ''' when LayoutSave is False.
    ''' </summary>
    Public Sub SaveLayout()
        Try
            If clsGlobal.LayoutSave Then
                clsGlobal.StU(String.Format("{0}_{1}_NodeExpandMode", _frmName, Me.Name)) = Me.NodeExpandMode
                Dim strPath = ""
                strPath = System.IO.Path.Combine(_ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", _frmName, Me.Name, "UltraToolbarsManager1"))
                UltraToolbarsManager1.SaveAsXml(strPath, True)
                strPath = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", _frmName, Me.Name, UltraGrid1.Name))
                UltraGrid1.DisplayLayout.SaveAsXml(strPath)
                ' The key is the control name plus ".UltraGrid1.RowHeight". UltraGrid1Init builds
                ' it from UltraGrid1.Name, so the two match only while the grid keeps that name.
                ' In both places the value is the filter row height.
                clsGlobal.StU(Me.Name & ".UltraGrid1.RowHeight") = UltraGrid1.DisplayLayout.Rows.FilterRow.Height
            End If
            clsGlobal.StU.Save()
            clsGlobal.RmI.SaveMissingStrResources()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "UltraToolbarsManager"
    ''' <summary>
    ''' Describes every tool, popup, docked bar and ribbon group by key, then passes them to
    ''' MelneNor.UTbsMng.Init together with the layout file path under _ComDocsAppUserDir, the same
    ''' path SaveLayout writes. The tools are localised under the section
    ''' "PluginCtlPriteRenNumbers". The tool keys here must match the keys handled in
    ''' UltraToolbarsManager1_ToolClick and in UltraTbsMngToolsEnabled.
    ''' </summary>
    Private Sub UltraTbsMngInit()
        Try
            'Tools
            Dim dicUTs As New Dictionary(Of String, MelneNor.cUT)
            dicUTs.Add("ToolCustomize", New MelneNor.cUT(MelneNor.enumToolType.Button, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Windows.Forms.Shortcut.F4, False, Nothing))
            dicUTs.Add("ToolEdit", New MelneNor.cUT(MelneNor.enumToolType.Button, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Windows.Forms.Shortcut.None, False, Nothing))
            dicUTs.Add("ToolSort", New MelneNor.cUT(MelneNor.enumToolType.Button, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Windows.Forms.Shortcut.None, False, Nothing))
            dicUTs.Add("ToolNodeExpandMode", New MelneNor.cUT(MelneNor.enumToolType.Check, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Windows.Forms.Shortcut.None, False, Nothing))
            dicUTs.Add("ToolReportXlsx", New MelneNor.cUT(MelneNor.enumToolType.Button, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Windows.Forms.Shortcut.None, False, Nothing))
            'Popup
            dicUTs.Add("MenuPopupProperty1", New MelneNor.cUT(MelneNor.enumToolType.Popup, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Windows.Forms.Shortcut.None, False, New List(Of MelneNor.cUTP)({New MelneNor.cUTP("ToolReportXlsx", Infragistics.Win.DefaultableBoolean.Default)})))
            ' MenuPopupProperty2 and MenuPopupProperty3 are opened only by grids whose name ends
            ' in 2 or 3, using the numbering in UltraGrid_MouseUp. ToolEdit and ToolSort start a
            ' new group inside the menu. ToolEdit and ToolSort are shared with the bar and the
            ' ribbon, so disabling them in UltraTbsMngToolsEnabled affects every place they
            ' appear.
            dicUTs.Add("MenuPopupProperty2", New MelneNor.cUT(MelneNor.enumToolType.Popup, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Windows.Forms.Shortcut.None, False, New List(Of MelneNor.cUTP)({New MelneNor.cUTP("ToolNodeExpandMode", Infragistics.Win.DefaultableBoolean.Default), New MelneNor.cUTP("ToolEdit", Infragistics.Win.DefaultableBoolean.True), New MelneNor.cUTP("ToolSort", Infragistics.Win.DefaultableBoolean.True), New MelneNor.cUTP("ToolReportXlsx", Infragistics.Win.DefaultableBoolean.Default)})))
            dicUTs.Add("MenuPopupProperty3", New MelneNor.cUT(MelneNor.enumToolType.Popup, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Windows.Forms.Shortcut.None, False, New List(Of MelneNor.cUTP)({New MelneNor.cUTP("ToolSort", Infragistics.Win.DefaultableBoolean.True), New MelneNor.cUTP("ToolReportXlsx", Infragistics.Win.DefaultableBoolean.Default)})))

            'Bars
            Dim dicUBs As New Dictionary(Of String, MelneNor.cUB)
            ' One bar docked on the left, holding the expand toggle, edit, sort and Excel report,
            ' each tool after the first starting a group.
            dicUBs.Add("TbBar", New MelneNor.cUB(Infragistics.Win.UltraWinToolbars.DockedPosition.Left, 0, 0, False, False, New List(Of MelneNor.cUTP)({New MelneNor.cUTP("ToolNodeExpandMode", Infragistics.Win.DefaultableBoolean.Default), New MelneNor.cUTP("ToolEdit", Infragistics.Win.DefaultableBoolean.True), New MelneNor.cUTP("ToolSort", Infragistics.Win.DefaultableBoolean.True), New MelneNor.cUTP("ToolReportXlsx", Infragistics.Win.DefaultableBoolean.True)})))

            'RibbonTabs
            Dim dicURTs As Dictionary(Of String, MelneNor.cURT) = UltraTbsMngInitRibbon()

            'FilterAndSearch
            Dim lstSearch As New List(Of String)(New String() {})
            Dim strPath = System.IO.Path.Combine(_ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", _frmName, Me.Name, "UltraToolbarsManager1"))
            MelneNor.UTbsMng.Init(UltraToolbarsManager1, dicUTs, dicUBs, dicURTs, strPath, lstSearch)

            'Toolbars and Tools Localized
            MelneNor.UTbsMng.Localize(UltraToolbarsManager1, clsGlobal.RmI, "PluginCtlPriteRenNumbers")

            ' Customisation is switched on after the saved layout has been applied. The restore
            ' point is then taken from the layout just built, so it includes any loaded user
            ' changes.
            UltraToolbarsManager1.ToolbarSettings.AllowCustomize = Infragistics.Win.DefaultableBoolean.True
            UltraToolbarsManager1.CreateRestorePoint()

            _UTbsMngEvent = New MelneNor.UTbsMngEvent(UltraToolbarsManager1)

        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Builds three ribbon tabs. Each group key is the tab key followed by an underscore and a
    ''' suffix, which the project's own comment requires. The tabs hold edit and sort, customise and
    ''' the expand toggle, and the Excel report.
    ''' </summary>
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, MelneNor.cURT)
        Dim dicURTs As New Dictionary(Of String, MelneNor.cURT)

        'Tool (RibbonTab !!!Keyaufbau: Prefix + RbTab.key )
        Dim dicURTGT As New Dictionary(Of String, MelneNor.cURTG)
        dicURTGT.Add("RibbonTabTool_Edit", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)({New MelneNor.cUTP("ToolEdit", Infragistics.Win.DefaultableBoolean.False), New MelneNor.cUTP("ToolSort", Infragistics.Win.DefaultableBoolean.False)})))
        dicURTs.Add("RibbonTabTool", New MelneNor.cURT(False, dicURTGT))

        'Layout (RibbonTab !!!Keyaufbau: Prefix + RbTab.key )
        Dim dicURTGLayout As New Dictionary(Of String, MelneNor.cURTG)
        dicURTGLayout.Add("RibbonTabLayout_Menu", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)({New MelneNor.cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.False)})))
        dicURTGLayout.Add("RibbonTabLayout_Service", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)({New MelneNor.cUTP("ToolNodeExpandMode", Infragistics.Win.DefaultableBoolean.False)})))
        dicURTs.Add("RibbonTabLayout", New MelneNor.cURT(False, dicURTGLayout))

        'Extras (RibbonTab !!!Keyaufbau: Prefix + RbTab.key )
        Dim dicURTGExtras As New Dictionary(Of String, MelneNor.cURTG)
        dicURTGExtras.Add("RibbonTabExtras_Report", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP)({New MelneNor.cUTP("ToolReportXlsx", Infragistics.Win.DefaultableBoolean.False)})))
        dicURTs.Add("RibbonTabExtras", New MelneNor.cURT(False, dicURTGExtras))
        Return dicURTs
    End Function
#End Region

#Region "UltraGrid Tabelle"
    ''' <summary>
    ''' Sets up UltraGrid1. With a saved layout file under EvteVik.ComDocsAppUserDir, the grid is
    ''' bound to table T1 of _objDs and the layout is loaded over it, followed by a few fixed
    ''' settings. Without one, the full three-band layout is built in code. Both paths then set the
    ''' update mode and null handling, because these are applied after either layout.
    ''' </summary>
    Private Sub UltraGrid1Init()
        Try
            With UltraGrid1
                Dim strPath As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", _frmName, Me.Name, .Name))
                If System.IO.File.Exists(strPath) Then
                    With UltraGrid1
                        .Dock = DockStyle.Fill
                        .Text = ""
                        ' Binding comes before LoadFromXml, so the loaded layout is matched to
                        ' bands and columns that already exist.
                        .SetDataBinding(_objDs, "T1")
                        .DisplayLayout.LoadFromXml(strPath)
                        ' A missing or zero stored height keeps the layout's own filter row
                        ' height.
                        Dim rowHeight = CInt(clsGlobal.StU(Me.Name & "." & UltraGrid1.Name & ".RowHeight", 0))
                        If rowHeight > 0 Then
                            .DisplayLayout.Rows.FilterRow.Height = rowHeight
                        End If

                        MelneNor.UGrid.DefaultRowAppearance(UltraGrid1, clsGlobal.StACam)
                        MelneNor.UGrid.UseFixedHeaders(UltraGrid1)
                        .DisplayLayout.Override.CellMultiLine = Infragistics.Win.DefaultableBoolean.False
                        .DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn

                        .DisplayLayout.Override.RowSelectorAppearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Stretched
                    End With
                Else
                    With UltraGrid1
                        .Dock = DockStyle.Fill
                        .Text = ""

                        ' Multi-band vertical view shows T1 rows with their T2 children and T3
                        ' grandchildren nested below them, which the drag and drop code depends
                        ' on.
                        .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.MultiBand
                        .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical

                        .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.FixedAddRowOnTop
                        .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.True
                        .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
                        .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.All
                        .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
                        .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.SeparateElement
                        .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.SingleAutoDrag

                        .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinGroup
                        .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Free

                        .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
                        .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Width
                        .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.NotAllowed
                        .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Width

                        .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
                        .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard

                        MelneNor.UGrid.DefaultRowAppearance(UltraGrid1, clsGlobal.StACam)

                        .DisplayLayout.Override.CellMultiLine = Infragistics.Win.DefaultableBoolean.False
                        .DisplayLayout.AutoFitStyle = Infragistics.Win.UltraWinGrid.AutoFitStyle.ExtendLastColumn

                        .DisplayLayout.Override.RowSelectorAppearance.ImageBackgroundStyle = Infragistics.Win.ImageBackgroundStyle.Stretched
                        .DisplayLayout.Override.ExpansionIndicator = Infragistics.Win.UltraWinGrid.ShowExpansionIndicator.CheckOnExpand
                        .DisplayLayout.MaxColScrollRegions = 1
                        .DisplayLayout.MaxRowScrollRegions = 1

                        ' The band keys used below are the table name T1 and the relation names
                        ' FK_T2_T1 and FK_T3_T2. They exist only once the grid is bound.
                        .SetDataBinding(_objDs, "T1")
                        MelneNor.UGrid.UseFixedHeaders(UltraGrid1)

                        Dim clr1 = Color.FromArgb(227, 217, 132)
                        Dim clr2 = Color.FromArgb(135, 211, 124)
                        Dim clr3 = Color.FromArgb(159, 199, 212)
                        Dim clr4 = Color.FromArgb(159, 199, 212)

                        ' The U1, U2 and U3 key columns are upper-cased while typing and shown
                        ' with an edit button, which opens the picker in
                        ' UltraGrid1_ClickCellButton. Each band gets its own header colour.
                        Dim band = .DisplayLayout.Bands("T1")
                        band.Columns("U1").CharacterCasing = CharacterCasing.Upper
                        band.Override.HeaderAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
                        band.Override.HeaderAppearance.BackColor = clr1
                        band.Override.RowSelectorAppearance.BackColor = clr1
                        band.Override.RowAlternateAppearance.BackColor = SystemColors.Control
                        band.Columns("U1").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.EditButton

                        ' In the child bands the parent key columns are hidden, because each child
                        ' row repeats its parent's key values.
                        band = .DisplayLayout.Bands("FK_T2_T1")
                        band.Columns("U1").Hidden = True
                        band.Columns("U2").CharacterCasing = CharacterCasing.Upper
                        band.Override.HeaderAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
                        band.Override.HeaderAppearance.BackColor = clr2
                        band.Override.RowSelectorAppearance.BackColor = clr2
                        band.Override.RowAlternateAppearance.BackColor = SystemColors.Control
                        band.Columns("U2").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.EditButton

                        band = .DisplayLayout.Bands("FK_T3_T2")
                        band.Columns("U1").Hidden = True
                        band.Columns("U2").Hidden = True
                        band.Columns("U3").CharacterCasing = CharacterCasing.Upper
                        band.Override.HeaderAppearance.FontData.Bold = Infragistics.Win.DefaultableBoolean.True
                        band.Override.HeaderAppearance.BackColor = clr3
                        band.Override.RowSelectorAppearance.BackColor = clr3
                        band.Override.RowAlternateAppearance.BackColor = SystemColors.Control
                        band.Columns("U3").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.EditButton
                    End With
                End If
                With UltraGrid1
                    ' OnCellChange pushes each cell edit to _objDs immediately, so AfterCellUpdate
                    ' and DataUpdate see the current values.
                    .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnCellChange
                    ' Clearing a key cell stores a database null rather than an empty string.
                    .DisplayLayout.Bands("T1").Columns("U1").Nullable = Infragistics.Win.UltraWinGrid.Nullable.Null
                    With .DisplayLayout.Bands("FK_T2_T1")
                        .Columns("U1").Nullable = Infragistics.Win.UltraWinGrid.Nullable.Null
                        .Columns("U2").Nullable = Infragistics.Win.UltraWinGrid.Nullable.Null
                    End With
                    With .DisplayLayout.Bands("FK_T3_T2")
                        .Columns("U1").Nullable = Infragistics.Win.UltraWinGrid.Nullable.Null
                        .Columns("U2").Nullable = Infragistics.Win.UltraWinGrid.Nullable.Null
                        .Columns("U3").Nullable = Infragistics.Win.UltraWinGrid.Nullable.Null
                    End With
                End With

            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' A row-level error on the template add-row, with no cell involved, discards that new row.
    ''' Cancelling the event stops the grid from showing its own error dialog for any data error.
    ''' </summary>
    Private Sub UltraGrid1_Error(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.ErrorEventArgs) Handles UltraGrid1.Error
        Try
            If e.DataErrorInfo.Cell Is Nothing AndAlso Not e.DataErrorInfo.Row Is Nothing AndAlso e.DataErrorInfo.Row.IsAddRow Then e.DataErrorInfo.Row.CancelUpdate()
            e.Cancel = True
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "EventHandlers"
    ''' <summary>
    ''' Dispatches toolbar, menu and ribbon clicks by tool key. An empty key and unknown keys do
    ''' nothing.
    ''' </summary>
    Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            If e.Tool.Key <> "" Then
                If e.Tool.Key = "ToolCustomize" Then
                    UltraToolbarsManager1.Customize()
                ElseIf e.Tool.Key = "ToolNodeExpandMode" Then
                    ' The toggle flips between Collapsed and Expanded. Any other value is treated
                    ' as not Collapsed and becomes Collapsed.
                    If _NodeExpandMode = PluginIface.EnumNodeExpandMode.Collapsed Then
                        Me.NodeExpandMode = PluginIface.EnumNodeExpandMode.Expanded
                    Else
                        Me.NodeExpandMode = PluginIface.EnumNodeExpandMode.Collapsed
                    End If
                ElseIf e.Tool.Key = "ToolEdit" Then
                    DsEdit()
                ElseIf e.Tool.Key = "ToolSort" Then
                    DsSort()
                ElseIf e.Tool.Key = "ToolReportXlsx" Then
                    Dim ug = GetActiveUg()
                    If Not ug Is Nothing Then ExcelReport(ug)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message & vbNewLine & ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Besides storing the mode, the setter keeps the ToolNodeExpandMode state button in step
    ''' through InitializeChecked, changing it only when the state differs, and reapplies the mode
    ''' to the grid rows.
    ''' </summary>
    Public Property NodeExpandMode() As PluginIface.EnumNodeExpandMode
        Get
            Return _NodeExpandMode

        End Get
        Set(value As PluginIface.EnumNodeExpandMode)
            _NodeExpandMode = value
            If _NodeExpandMode = PluginIface.EnumNodeExpandMode.Expanded Then
                Dim ts = CType(UltraToolbarsManager1.Tools("ToolNodeExpandMode"), Infragistics.Win.UltraWinToolbars.StateButtonTool)
                If Not ts.Checked Then ts.InitializeChecked(True)
                NodeExpand()
            Else
                Dim ts = CType(UltraToolbarsManager1.Tools("ToolNodeExpandMode"), Infragistics.Win.UltraWinToolbars.StateButtonTool)
                If ts.Checked Then ts.InitializeChecked(False)
                NodeExpand()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Expands or collapses all rows of every band recursively, following the current mode. Called
    ''' again after each data reload, edit or sort, so that new rows follow the chosen mode.
    ''' </summary>
    Private Sub NodeExpand()
        With UltraGrid1
            If _NodeExpandMode = PluginIface.EnumNodeExpandMode.Expanded Then
                .Rows.ExpandAll(True)
            Else
                .Rows.CollapseAll(True)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Single place that chooses the grid for the report. Here it is always UltraGrid1.
    ''' </summary>
    Private Function GetActiveUg() As Infragistics.Win.UltraWinGrid.UltraGrid
        Return UltraGrid1
    End Function

    ''' <summary>
    ''' Copies the command text and each parameter's name, type and value onto a command created by
    ''' another connection. This lets one template command run against connections of different
    ''' providers. Existing parameters on the target are removed first.
    ''' </summary>
    Private Sub CmdClone(ByRef dbCmdSrc As System.Data.IDbCommand, ByRef dbCmdDst As System.Data.IDbCommand)
        dbCmdDst.CommandText = dbCmdSrc.CommandText
        dbCmdDst.Parameters.Clear()
        For Each p1 As System.Data.IDataParameter In dbCmdSrc.Parameters
            Dim p2 As System.Data.IDataParameter = dbCmdDst.CreateParameter()
            p2.ParameterName = p1.ParameterName
            p2.DbType = p1.DbType
            p2.Value = p1.Value
            dbCmdDst.Parameters.Add(p2)
        Next
    End Sub

    ''' <summary>
    ''' Exports the given grid to an .xlsx file in the temp folder and opens it with the shell's
    ''' default program.
    ''' </summary>
    Private Sub ExcelReport(ug As Infragistics.Win.UltraWinGrid.UltraGrid)
        Try
            ' The timestamp goes down to milliseconds. A file that already has the same name is
            ' deleted first, so the export can create it again.
            Dim strNow As String = Now.ToString("yyyyMMddHHmmssfff")
            Dim strExportFile As String = IO.Path.Combine(IO.Path.GetTempPath, "Report_" & strNow & ".xlsx")
            If IO.File.Exists(strExportFile) Then
                IO.File.Delete(strExportFile)
            End If
            Me.UltraGridExcelExporter1.Export(ug, strExportFile, Infragistics.Documents.Excel.WorkbookFormat.Excel2007)
            clsGlobal.ShellExecute(strExportFile)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the host's parent form when it implements IFrmData, otherwise that form's owner,
    ''' otherwise Nothing.
    ''' </summary>
    Private Function GetParentForm() As PluginIface.IFrmData
        If Not Me.myPlugin.MainInterface.ParentForm Is Nothing AndAlso TypeOf Me.myPlugin.MainInterface.ParentForm Is PluginIface.IFrmData Then
            Return Me.myPlugin.MainInterface.ParentForm
        ElseIf Not Me.myPlugin.MainInterface.ParentForm.Owner Is Nothing Then
            Return Me.myPlugin.MainInterface.ParentForm.Owner
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Row used to turn the filter into text. It is the parent's current camera data row, or, when
    ''' there is none, a new row in a schema-only clone of the DV table filled with a new Object and
    ''' "NULL".
    ''' </summary>
    Private Function GetParentFormDr() As DataRow
        If Not _pluginParent.objCamData Is Nothing Then
            Return _pluginParent.objCamData.drD
        Else
            Return _pluginParent.DV.Table.Clone.Rows.Add(New Object() {New Object(), "NULL"})
        End If
    End Function

    ''' <summary>
    ''' Caption format is plugin caption, then brackets holding the row counts from the last lookup
    ''' and the filter text. For counts "1 + 0" it reads "Caption - [(1 + 0) x (filter)]".
    ''' </summary>
    Private Sub SetPluginParentCtrlCaption()
        If Not _pluginParent Is Nothing Then
            _pluginParent.CtrlCaption(myPlugin.Id, String.Format("{0} - [({2}) x ({1})]", myPlugin.Caption, JalleLia.NcDataFilter.GetFilterToString(GetParentFormDr, _Filter), _strDsUpdate))
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Any DataEditMode other than FreeEdit makes the panel read-only.
    ''' DataLeftMouseClickEdit is used by Button1.
    ''' </summary>
    Public Sub SettingUpdate()
        Try
            ' A missing DataEditMode setting converts to the enum's zero value.
            _dataEditMode = CType(clsGlobal.StACam("DataEditMode", Nothing), PluginIface.enumDataEditMode)
            _dataLeftMouseClickEdit = CBool(clsGlobal.StACam("DataLeftMouseClickEdit", False))
            If _dataEditMode = PluginIface.enumDataEditMode.FreeEdit Then
                Me.DataReadOnly = False
            Else
                Me.DataReadOnly = True
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#Region "Dataset, xml-Format"
    ''' <summary>
    ''' Last memo XML seen by this control. The binding sets it through Text, and DataUpdate sets it
    ''' directly before writing back. DataUpdateToDb sends it to the other databases.
    ''' </summary>
    Private _Text As String = Nothing

    ''' <summary>
    ''' Bound to the memo column by SetDataBinding. Setting a new value parses the XML into _objDs
    ''' and raises PropertyChanged. Setting an unchanged value does nothing, so the grid is not
    ''' reloaded.
    ''' </summary>
    Public Overrides Property Text() As String
        Get
            ' Nothing until a memo is bound; a window text must not be Nothing.
            Return If(_Text, "")
        End Get
        Set(ByVal value As String)
            If Not Object.Equals(_Text, value) Then
                _Text = value
                _objDs.ReadXmlString(value)
                RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Text"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Shadows Control.Update and only repaints the grid. It writes no data; any exception is
    ''' ignored.
    ''' </summary>
    Public Sub Update()
        Try
            Me.UltraGrid1.Update()
        Catch ex As Exception
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' While False, DataUpdate and DataExitEditMode return at once. SetDataBinding clears it during
    ''' binding, and hosts can set it through EventsEnabled.
    ''' </summary>
    Private _EventsEnabled As Boolean = True
    ''' <summary>
    ''' Name of the memo column. The binding, and the UPDATE statement built in
    ''' DataUpdateToDbAction, both use it.
    ''' </summary>
    Private _DataMember As String = "Memo01"

    Public Property EventsEnabled() As Boolean
        Get
            Return _EventsEnabled
        End Get
        Set(ByVal value As Boolean)
            _EventsEnabled = value
        End Set
    End Property

    Public ReadOnly Property DataMember() As String
        Get
            Return _DataMember
        End Get
    End Property

    ''' <summary>
    ''' Binds Text to the parent's DV column named by _DataMember, with formatting enabled. Adding
    ''' the binding reads the current record's memo into Text at once, which loads _objDs.
    ''' _EventsEnabled is False meanwhile so DataUpdate cannot write back during setup. Only the
    ''' first call adds a binding. Only DataUpdate's WriteValue writes the column: Mono's binding would write the unchanged
    ''' Text back whenever the pane loses the focus.
    ''' </summary>
    Private Sub SetDataBinding()
        If Me.DataBindings.Count = 0 Then
            Me.DataBindings.Clear()
            _EventsEnabled = False
            With _pluginParent
                If Me.DataBindings.Count = 0 Then
                    Me.DataBindings.Add("Text", .DV, _DataMember, True, DataSourceUpdateMode.Never)
                ElseIf Me.DataBindings(0).BindingMemberInfo.BindingMember <> _DataMember Then
                    Me.DataBindings.Clear()
                    Me.DataBindings.Add("Text", .DV, _DataMember, True, DataSourceUpdateMode.Never)
                End If
            End With
            _EventsEnabled = True
        End If
    End Sub

    ''' <summary>
    ''' Left click in FreeEdit mode saves the list and asks the parent to save its record.
    ''' In other modes it toggles the parent's read-only state, but only when DataLeftMouseClickEdit
    ''' is set. Right click is ignored.
    ''' </summary>
    Private Sub Button1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Button1.MouseUp
        Try
            If e.Button = Windows.Forms.MouseButtons.Right Then
            Else
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    If _dataEditMode = PluginIface.enumDataEditMode.FreeEdit Then
                        DataUpdate(False)
                        _pluginParent.DataUpdate()
                    Else
                        If _dataLeftMouseClickEdit Then
                            If _pluginParent.DataReadOnly Then
                                _pluginParent.DataReadOnlyOff()
                            Else
                                _pluginParent.DataReadOnlyOn()
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Commits grid edits and writes _objDs back to the bound memo column. It does nothing when
    ''' events are disabled, when the control is read-only or when no binding exists. With
    ''' RaiseError True an error is rethrown to the caller. With False it is shown as a message.
    ''' </summary>
    Public Sub DataUpdate(Optional RaiseError As Boolean = True)
        Try
            If Not _EventsEnabled Then Exit Sub
            If DataReadOnly Then Exit Sub
            If Me.DataBindings.Count = 0 Then Exit Sub

            With UltraGrid1
                ' A cell still in edit mode is closed first, so its value reaches _objDs before
                ' UpdateData and before the change check.
                If ((.CurrentState And Infragistics.Win.UltraWinGrid.UltraGridState.InEdit) = Infragistics.Win.UltraWinGrid.UltraGridState.InEdit) Then
                    .PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
                End If
                .UpdateData()
            End With

            'Übernahme der Daten in die Db
            If _objDs.HasChanges Then
                Try
                    ' Changes are accepted before serialising, so the XML holds current values
                    ' without pending row states.
                    _objDs.AcceptChanges()
                    Dim strXml As String = _objDs.WriteXmlString
                    ' _Text is set before WriteValue. The binding then reads this XML back through
                    ' the Text getter and pushes it into the parent's DV column. When the XML
                    ' equals _Text, nothing is written.
                    If Not Object.Equals(_Text, strXml) Then
                        _Text = strXml
                        Me.DataBindings(0).WriteValue()
                    End If
                    ' Ends the parent's current edit so the new column value is committed to the
                    ' DV row.
                    Me.DataBindings(0).BindingManagerBase.EndCurrentEdit()
                Catch ex As Exception
                    ' On a failed write the dataset changes are rejected, the grid is redrawn and
                    ' the parent's pending edit is cancelled.
                    _objDs.RejectChanges()
                    UltraGrid1.Refresh()
                    Me.DataBindings(0).BindingManagerBase.CancelCurrentEdit()
                End Try
            End If

            ' Reloads the grid rows from _objDs and raises InitializeRow for each, so the grid
            ' reflects the committed data.
            UltraGrid1.Rows.Refresh(Infragistics.Win.UltraWinGrid.RefreshRow.ReloadData)
            UltraGrid1.Rows.Refresh(Infragistics.Win.UltraWinGrid.RefreshRow.FireInitializeRow)

        Catch ex As Exception
            If RaiseError Then
                Throw ex
            Else
                MsgBox(ex.Message, MsgBoxStyle.Critical)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Called by the host after it has saved its own record. It passes the memo on to the matching
    ''' records in the other databases through DataUpdateToDb.
    ''' </summary>
    Public Sub After_DataUpdate()
        Try
            DataUpdateToDb()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private _dataEdit As Boolean = False

    ''' <summary>
    ''' Only swaps images: while editing, the active row shows "RowEditOn" and Button1 shows
    ''' "RowEdit". When cleared, the active row shows "RowEditOff" and Button1 keeps its image.
    ''' Images are changed only when clsGlobal.Rm exists. The flag is stored even then.
    ''' </summary>
    Public Property DataEdit() As Boolean
        Get
            Try
                Return _dataEdit
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Critical)
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                If value Then
                    'Alle Zeilen die DataChanged sind und aktiv
                    With UltraGrid1.DisplayLayout
                        If Not IsNothing(clsGlobal.Rm) Then
                            .RowSelectorImages.ActiveAndDataChangedImage = clsGlobal.Rm.GetImage("RowEdit", clsGlobal.Size12)
                            .RowSelectorImages.ActiveRowImage = clsGlobal.Rm.GetImage("RowEditOn", clsGlobal.Size12)
                            Button1.Image = clsGlobal.Rm.GetImage("RowEdit", clsGlobal.Size12)
                        End If
                    End With
                Else
                    With UltraGrid1.DisplayLayout
                        If Not IsNothing(clsGlobal.Rm) Then
                            .RowSelectorImages.ActiveAndDataChangedImage = clsGlobal.Rm.GetImage("RowEdit", clsGlobal.Size12)
                            .RowSelectorImages.ActiveRowImage = clsGlobal.Rm.GetImage("RowEditOff", clsGlobal.Size12)
                        End If
                    End With
                End If
                _dataEdit = value
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Critical)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Closes an open cell edit under the same guards as DataUpdate, but writes nothing to the
    ''' memo.
    ''' </summary>
    Public Sub DataExitEditMode()
        If _EventsEnabled Then
            If DataReadOnly Then Exit Sub
            If Me.DataBindings.Count = 0 Then Exit Sub
            With UltraGrid1
                If ((.CurrentState And Infragistics.Win.UltraWinGrid.UltraGridState.InEdit) = Infragistics.Win.UltraWinGrid.UltraGridState.InEdit) Then
                    .PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
                End If
            End With
        End If
    End Sub

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Private _dataReadOnly As Boolean = False

    ''' <summary>
    ''' True turns off add, delete, update and dropping onto the grid, shows read-only images and
    ''' disables ToolEdit and ToolSort. False restores the fixed add-row on top, delete, update and
    ''' dropping. Grid settings are assigned only when they differ.
    ''' </summary>
    Public Property DataReadOnly() As Boolean
        Get
            Return _dataReadOnly
        End Get
        Set(ByVal value As Boolean)
            If value Then
                With UltraGrid1.DisplayLayout
                    If Not .Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No Then .Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                    If Not .Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False Then .Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                    If Not .Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False Then .Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
                    .RowSelectorImages.ActiveAndDataChangedImage = clsGlobal.Rm.GetImage("RowEdit", clsGlobal.Size12)
                    .RowSelectorImages.ActiveRowImage = clsGlobal.Rm.GetImage("RowReadOnly", clsGlobal.Size12)
                End With
                UltraGrid1.AllowDrop = False
                Button1.Image = clsGlobal.Rm.GetImage("RowReadOnly", clsGlobal.Size12)
                UltraTbsMngToolsEnabled(False)
            Else
                With UltraGrid1.DisplayLayout
                    If Not .Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.FixedAddRowOnTop Then .Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.FixedAddRowOnTop
                    If Not .Override.AllowDelete = Infragistics.Win.DefaultableBoolean.True Then .Override.AllowDelete = Infragistics.Win.DefaultableBoolean.True
                    If Not .Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True Then .Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
                    .RowSelectorImages.ActiveAndDataChangedImage = clsGlobal.Rm.GetImage("RowEdit", clsGlobal.Size12)
                    .RowSelectorImages.ActiveRowImage = clsGlobal.Rm.GetImage("RowEditOff", clsGlobal.Size12)
                End With
                UltraGrid1.AllowDrop = True
                Button1.Image = clsGlobal.Rm.GetImage("RowEditOff", clsGlobal.Size12)
                UltraTbsMngToolsEnabled(True)
            End If
            _dataReadOnly = value
        End Set
    End Property

    ''' <summary>
    ''' Enables or disables only ToolEdit and ToolSort. The Excel report and layout tools stay
    ''' usable in read-only mode, and missing tools are skipped.
    ''' </summary>
    Public Sub UltraTbsMngToolsEnabled(value As Boolean)
        Try
            With UltraToolbarsManager1
                For Each s In New String() {"ToolEdit", "ToolSort"}
                    If .Tools.Exists(s) Then .Tools(s).SharedProps.Enabled = value
                Next
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Result of the last lookup: an Item table with one row per searched connection, plus the
    ''' matching records. DataUpdateToDb uses it for its targets.
    ''' </summary>
    Private _objDsUpdate As clsDsNcDatas = New clsDsNcDatas
    ''' <summary>
    ''' Lookup result code: 0 means no connection returned exactly one row and none returned more, 1
    ''' means exactly one match was found, and 2 means some connection returned several rows. Only 1
    ''' allows DataUpdateToDb.
    ''' </summary>
    Private _intDsUpdate As Integer = 0
    ''' <summary>
    ''' Row counts per searched connection joined with " + ", for example "1 + 0 + 3". It is shown
    ''' in the caption.
    ''' </summary>
    Private _strDsUpdate As String = String.Empty

    ''' <summary>
    ''' Looks up strFilename in every configured connection except the parent's own. It resets the
    ''' previous result and builds one filtered query template. One task per other connection loads
    ''' rows into its own dataset, and the results are merged and counted. Button1's colour then
    ''' shows the outcome, and the caption is refreshed in every case, even after an error.
    ''' </summary>
    Private Sub DataLoadFromDb(strFilename As String)
        Try
            _DataCnnKey1 = String.Empty
            _intDsUpdate = 0
            _strDsUpdate = String.Empty
            _objDsUpdate.Clear()

            Dim dbConnection As System.Data.Common.DbConnection = _pluginParent.DbPf.CreateConnection()

            With _pluginParent.dbDc
                dbConnection.ConnectionString = .CnnStr
                ' The parent's connection key is built with the same rule as in the loop below.
                ' Comparing the two keys is what excludes the parent's own database.
                If .DataProviderType = BrariTro.enumDcPfType.Ole Then
                    _DataCnnKey1 = .DataSource & ";" & .InitialCatalog
                ElseIf .DataProviderType = BrariTro.enumDcPfType.Sql Then
                    _DataCnnKey1 = .DataSource & ";" & .UserId
                Else
                    _DataCnnKey1 = .DataSourceFile
                End If
            End With

            ' lstDcs is the list of all configured connections. The filter comes from the first
            ' lstFilterValues entry, as in Init.
            Dim lstDc As ObservableCollection(Of BrariTro.BrariTroCls) = clsGlobal.StA("lstDcs", New ObservableCollection(Of BrariTro.BrariTroCls))
            Dim lstFilterValues As ObservableCollection(Of String) = clsGlobal.StA("lstFilterValues", New ObservableCollection(Of String))
            Dim idx As Integer = 0
            Dim strFilter = "$(Filename)=@(Filename)"
            If lstFilterValues.Count > 0 Then
                If idx < lstFilterValues.Count Then strFilter = lstFilterValues(idx)
            End If
            _Filter = strFilter
            Dim strFilterMember = ""

            ' The query selects only the columns named in the filter, with Filename added in front
            ' when it is missing. For a filter naming only Part, the select list becomes
            ' "Filename, Part".
            Dim lstCol As List(Of String) = JalleLia.NcDataFilter.GetLstCol(strFilter)
            If lstCol.FindIndex(Function(s As String) As Boolean
                                    Return s.Equals("Filename", StringComparison.CurrentCultureIgnoreCase)
                                End Function) = -1 Then
                lstCol.Insert(0, "Filename")
            End If
            Dim strCol = String.Join(", ", lstCol.ToArray())

            Dim dbCmdDTpl As System.Data.IDbCommand = JalleLia.NcDataFilter.GetFilterCommand(_pluginParent.dbDc, strFilename, strFilter, strFilterMember, lstDc)
            ' The column list replaces every "*" in the generated command text.
            dbCmdDTpl.CommandText = dbCmdDTpl.CommandText.Replace("*", strCol)
            ' Each task gets its own dataset, kept in lstDs in connection order, so the results
            ' can be merged after the run without sharing state between tasks.
            _objTask = New SolmeFen.MyTask(_pluginParent, SolmeFen.MyTask.enumMyTask.mtForm, clsGlobal.Rm.GetString("msg_DataLoad", "Daten laden"))
            Dim lstDs As New List(Of DataSet)
            For Each dbDc In lstDc
                If _DataCnnKey1.Length > 0 Then
                    Dim strCnnKey As String = String.Empty
                    If dbDc.DataProviderType = BrariTro.enumDcPfType.Ole Then
                        strCnnKey = dbDc.DataSource & ";" & dbDc.InitialCatalog
                    ElseIf dbDc.DataProviderType = BrariTro.enumDcPfType.Sql Then
                        strCnnKey = dbDc.DataSource & ";" & dbDc.UserId
                    Else
                        strCnnKey = dbDc.DataSourceFile
                    End If
                    ' Keys are compared ignoring case. The parent's own database gets no task and
                    ' no result dataset.
                    If Not _DataCnnKey1.ToLower = strCnnKey.ToLower Then
                        Dim objDsUpdate As New clsDsNcDatas
                        lstDs.Add(objDsUpdate)
                        _objTask.TaskAdd(New Task(Sub() DataLoadFromDbAction(_objTask, dbDc, dbCmdDTpl, objDsUpdate)))
                    End If
                End If
            Next

            ' Run waits for all tasks, owned by the parent form's window and limited by the
            ' configured timeout. Errors gathered from the tasks are shown in a single message.
            _objTask.Run(New MelneNor.WindowWrapper(_pluginParent.FrmHandle), clsGlobal.TaskTimeoutDataLoad)
            If _objTask.ErrMsg.Length > 0 Then
                MsgBox(_objTask.ErrMsg, MsgBoxStyle.OkOnly, Nothing)
            End If
            _objTask = Nothing

            Dim intDsRowCnt As Integer = 0
            For Each dsLoad In lstDs
                _objDsUpdate.Merge(dsLoad)
                ' Counts the second table of each result. For counts 1 and 0 the code ends at 1.
                ' For counts 1 and 3 it ends at 2. A count above 1 always yields 2, and a later
                ' count of 1 never lowers it.
                intDsRowCnt = dsLoad.Tables(1).Rows.Count
                If _strDsUpdate.Length = 0 Then
                    _strDsUpdate = intDsRowCnt.ToString
                Else
                    _strDsUpdate = _strDsUpdate & " + " & intDsRowCnt.ToString
                End If
                If _intDsUpdate = 0 AndAlso intDsRowCnt = 1 Then
                    _intDsUpdate = 1
                ElseIf intDsRowCnt > 1 Then
                    _intDsUpdate = 2
                End If
            Next

            ' Accepting changes after merging leaves the lookup data unchanged, so later copies
            ' start from a clean state.
            _objDsUpdate.AcceptChanges()
            NodeExpand()

            ' The button colour shows the result code: one colour for 1, another for 2, and the
            ' system control colour for 0.
            If _intDsUpdate = 1 Then
                Button1.BackColor = Color.FromArgb(135, 211, 124)
            ElseIf _intDsUpdate = 2 Then
                Button1.BackColor = Color.FromArgb(215, 80, 91)
            Else
                Button1.BackColor = SystemColors.Control
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
        Finally
            SetPluginParentCtrlCaption()
        End Try
    End Sub

    Private Sub DataLoadFromDbAction(objMyTask As SolmeFen.MyTask, dbDc As BrariTro.BrariTroCls, dbCmdDTpl As System.Data.IDbCommand, objDs As DataSet)
        ' Runs inside a task. The current task id selects the progress entry that MyTask created
        ' for this task.
        Dim taskId As Integer = Task.CurrentId.Value
        Dim progressData As SolmeFen.LorvotroProgressChangedEventArgs = Nothing
        If Not objMyTask Is Nothing Then
            progressData = objMyTask.Item(taskId)
            progressData.ProgressState = 17
            progressData.ProgressText = clsGlobal.Rm.GetString("msg_DataLoad", "Daten laden")
            progressData.ProgressValue = 0
            progressData.ProgressMax = 1
        End If

        'Connection öffnen
        Dim dbConnection As System.Data.IDbConnection = dbDc.Pf.CreateConnection()
        dbConnection.ConnectionString = dbDc.CnnStr
        Dim strCnnKey = String.Empty
        If dbDc.DataProviderType = BrariTro.enumDcPfType.Ole Then
            strCnnKey = dbDc.DataSource & ";" & dbDc.InitialCatalog
        ElseIf dbDc.DataProviderType = BrariTro.enumDcPfType.Sql Then
            strCnnKey = dbDc.DataSource & ";" & dbDc.UserId
        Else
            strCnnKey = dbDc.DataSourceFile
        End If

        'Schreiben in ds.Item
        Dim dr As DataRow = objDs.Tables("Item").NewRow
        ' Writes one Item row for this connection with its key, provider, source and connection
        ' string. DataUpdateToDbAction later rebuilds the connection from these values.
        For Each dc As DataColumn In objDs.Tables("Item").Columns
            If dc.ColumnName = "Key" Then
                dr(dc.ColumnName) = strCnnKey
            ElseIf dc.ColumnName = "DataProvider" Then
                dr(dc.ColumnName) = dbDc.DataProvider
            ElseIf dc.ColumnName = "DataSource" Then
                dr(dc.ColumnName) = dbDc.DataSource
            ElseIf dc.ColumnName = "ConnectionString" Then
                dr(dc.ColumnName) = dbDc.CnnStr
            End If
        Next
        objDs.Tables("Item").Rows.Add(dr)

        ' The template command is copied onto a command of this connection's own provider, then
        ' CommandFix adjusts it for the provider before the query runs.
        If dbConnection.State = ConnectionState.Closed Then dbConnection.Open()
        Dim dbCommand As System.Data.IDbCommand = dbConnection.CreateCommand
        CmdClone(dbCmdDTpl, dbCommand)
        BrariTro.clsDbPf.CommandFix(dbCommand)

        'DT Einlesen
        Dim dtItem As New DataTable("NCDATA")
        ' Loads the query result through MyTask, then closes the connection before the rows are
        ' copied.
        SolmeFen.MyTask.DataTableLoad(objMyTask, dbCommand, dtItem)
        If dbConnection.State = ConnectionState.Open Then dbConnection.Close()

        progressData.ProgressValue += 1
        If Not progressData Is Nothing Then
            progressData.ProgressState = 19 'Daten einlesen
            progressData.ProgressValue = 0
            progressData.ProgressMax = dtItem.Rows.Count
        End If
        'Schreibe DT und Ds
        For Each drItem As DataRow In dtItem.Rows
            progressData.ProgressValue += 1

            Dim dr2 As DataRow = objDs.Tables("NcData").NewRow
            ' Each result row becomes an NcData row carrying this connection's key. Only columns
            ' that exist in both tables are copied, so columns that are only in the query are
            ' dropped.
            For Each dc As DataColumn In objDs.Tables("NcData").Columns
                If dc.ColumnName = "Key" Then
                    dr2(dc.ColumnName) = strCnnKey
                ElseIf dtItem.Columns.Contains(dc.ColumnName) Then
                    dr2(dc.ColumnName) = drItem(dc.ColumnName)
                End If
            Next
            objDs.Tables("NcData").Rows.Add(dr2)
        Next
    End Sub

#Region "DataUpdateToDb (Task)"
    ''' <summary>
    ''' Runs only after a lookup that found exactly one match, and only when a memo column name is
    ''' set. It starts one task that writes the current memo text into every found record. Errors
    ''' from the task are shown in a message.
    ''' </summary>
    Private Sub DataUpdateToDb()
        Try
            If _intDsUpdate = 1 AndAlso _DataMember.Trim.Length > 0 Then
                Dim strText = _Text
                Dim objDs As clsDsNcDatas = _objDsUpdate.Copy
                Using WaitCursor As MelneNor.WaitCursor = New MelneNor.WaitCursor()
                    _objTask = New SolmeFen.MyTask(_pluginParent, SolmeFen.MyTask.enumMyTask.mtForm, clsGlobal.RmI.GetString("msg_Update", "Datensätze aktualisieren"))
                    _objTask.TaskAdd(New Task(Sub() DataUpdateToDbAction(_objTask, _objDsUpdate, strText)))
                    _objTask.Run(Me, clsGlobal.TaskTimeoutDataLoad)
                    If _objTask.ErrMsg.Length > 0 Then
                        MsgBox(_objTask.ErrMsg, MsgBoxStyle.OkOnly, Nothing)
                    End If
                    _objTask = Nothing
                End Using
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
        End Try
    End Sub

    ''' <summary>
    ''' Connects to each searched database again from its Item row and sets the memo column of each
    ''' child record, selected by Filename, to strText, or to a database null when strText is empty.
    ''' Cancellation is checked after each record. A cancel is rethrown as a cancellation, and any
    ''' other error is rethrown unchanged. Progress counts records across all connections.
    ''' </summary>
    Private Function DataUpdateToDbAction(objMyTask As MyTask, ds As DataSet, strText As String) As Boolean
        Dim taskId As Integer = Task.CurrentId.Value

        Dim progressData As SolmeFen.LorvotroProgressChangedEventArgs = Nothing
        If Not objMyTask Is Nothing Then
            progressData = objMyTask.Item(taskId)
            progressData.ProgressState = 19 'Datensätze aktualisieren
            progressData.ProgressText = clsGlobal.RmI.GetString("msg_Update", "Datensätze aktualisieren")
            progressData.ProgressValue = 0
            progressData.ProgressMax = ds.Tables(1).Rows.Count
        End If

        Dim dr As DataRow = Nothing
        Dim strKey = String.Empty
        Dim strDataSource As String = String.Empty
        Dim strDataProvider As String = String.Empty
        Dim strConnectionString As String = String.Empty
        Dim intDataRowIdx As Integer = 0

        Try
            For Each drItem As DataRow In ds.Tables(0).Rows
                strDataSource = drItem("DataSource").ToString
                strDataProvider = drItem("DataProvider").ToString
                strConnectionString = drItem("ConnectionString").ToString
                ' The first relation links an Item row to the records loaded from its connection.
                Dim drDatas() = drItem.GetChildRows(ds.Relations(0).RelationName)
                Dim dbDc As New BrariTro.BrariTroCls(strDataSource, strDataProvider, strConnectionString)

                'Vorbereitung aller Konstanten und Variablen für UPDATE vor der DbConnection() 

                Dim dbConnection As System.Data.IDbConnection = dbDc.Pf.CreateConnection()
                dbConnection.ConnectionString = dbDc.CnnStr
                Dim dbCommand As System.Data.IDbCommand = dbConnection.CreateCommand()
                ' A single command is reused for all records of this connection. Only the
                ' @Filename value changes from one execution to the next.
                dbCommand.CommandText = String.Format("UPDATE NCDATA SET {0} = @{0} WHERE FILENAME = @Filename", _DataMember)
                Dim par1 As System.Data.Common.DbParameter = dbCommand.CreateParameter()
                par1.ParameterName = "@" & _DataMember
                If strText.Length = 0 Then
                    par1.Value = DBNull.Value
                Else
                    par1.Value = strText
                End If
                dbCommand.Parameters.Add(par1)
                Dim par2 As System.Data.Common.DbParameter = dbCommand.CreateParameter()
                par2.ParameterName = "@Filename"
                par2.Value = String.Empty
                dbCommand.Parameters.Add(par2)

                'DbConnection
                dbConnection.Open()
                BrariTro.clsDbPf.CommandFix(dbCommand)

                For Each dr In drDatas
                    intDataRowIdx += 1
                    If Not progressData Is Nothing Then progressData.ProgressValue = intDataRowIdx
                    DirectCast(dbCommand.Parameters(1), System.Data.Common.DbParameter).Value = dr("Filename")
                    SolmeFen.MyTask.CommandExecuteNonQuery(objMyTask, dbCommand)
                    If objMyTask.Cts.Token.IsCancellationRequested Then
                        objMyTask.Cts.Token.ThrowIfCancellationRequested()
                    End If
                Next
                dbConnection.Close()
            Next
        Catch ex As Exception
            If objMyTask.Cts.Token.IsCancellationRequested Then
                objMyTask.Cts.Token.ThrowIfCancellationRequested()
            Else
                Throw
            End If
        End Try
        Return True
    End Function
#End Region

#Region "UltraGrid Drag & Drop"
    ''' <summary>
    ''' Starts a move drag of the selected rows. Open edits are committed first, so the dragged data
    ''' rows hold their current values.
    ''' </summary>
    Private Sub UltraGrid_SelectionDrag(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles UltraGrid1.SelectionDrag
        Try
            UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
            UltraGrid1.UpdateData()

            Dim ugr As Infragistics.Win.UltraWinGrid.UltraGrid = sender
            ugr.DoDragDrop(ugr.Selected.Rows, DragDropEffects.Move)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Decides whether the rows being dragged may drop on the row under the pointer and shows
    ''' where. The grid scrolls by one line when the pointer is within 20 pixels of the top or
    ''' bottom. Rows may drop onto another row of their own band, or onto a row of the parent band:
    ''' T2 rows onto a T1 row, and T3 rows onto a T2 row. Ctrl marks the drop as before the row
    ''' instead of after.
    ''' </summary>
    Private Sub UltraGrid_DragOver(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles UltraGrid1.DragOver
        Try
            e.Effect = DragDropEffects.None
            Dim bInsertAfter As Boolean = True
            ' KeyState bit 8 is the Ctrl key.
            If (e.KeyState And _CTRL) = _CTRL Then
                bInsertAfter = False
            End If
            Dim ugr As Infragistics.Win.UltraWinGrid.UltraGrid = TryCast(sender, Infragistics.Win.UltraWinGrid.UltraGrid)

            Dim MousePtClient As Point = ugr.PointToClient(New Point(e.X, e.Y))
            If MousePtClient.Y < 20 Then
                ugr.ActiveRowScrollRegion.Scroll(Infragistics.Win.UltraWinGrid.RowScrollAction.LineUp)
            ElseIf MousePtClient.Y > ugr.Height - 20 Then
                ugr.ActiveRowScrollRegion.Scroll(Infragistics.Win.UltraWinGrid.RowScrollAction.LineDown)
            End If

            'Wurden Zeilen selektiert?
            Dim ugrCollection As Infragistics.Win.UltraWinGrid.SelectedRowsCollection = Nothing
            ' Data that is not a grid row selection ends the check with no effect set, so other
            ' drags are refused.
            Try
                ugrCollection = e.Data.GetData(GetType(Infragistics.Win.UltraWinGrid.SelectedRowsCollection))
            Catch ex As Exception
                Return
            End Try
            If ugrCollection Is Nothing Then Return

            Dim uiElement As Infragistics.Win.UIElement
            uiElement = ugr.DisplayLayout.UIElement.ElementFromPoint(MousePtClient)

            Dim ugrOver As Infragistics.Win.UltraWinGrid.UltraGridRow
            If uiElement IsNot Nothing Then

                ugrOver = TryCast(uiElement.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridRow), True), Infragistics.Win.UltraWinGrid.UltraGridRow)

                If ugrOver IsNot Nothing AndAlso ugrOver.IsDataRow Then
                    Dim BandKey As String = String.Empty
                    Dim drCurrent As DataRow
                    If Not ugrOver Is Nothing Then
                        drCurrent = DirectCast(ugrOver.ListObject, System.Data.DataRowView).Row
                        BandKey = ugrOver.Band.Key
                    Else
                        e.Effect = DragDropEffects.None
                        Exit Sub
                    End If
                    Dim drCollectionBandKey As String = ugrCollection(0).Band.Key
                    Dim drCollection1 As DataRow = DirectCast(ugrCollection(0).ListObject, System.Data.DataRowView).Row

                    ' When the pointer moves to a new row, the old highlight is cleared and the
                    ' new row is remembered. A row of another band is expanded so its children are
                    ' visible as targets.
                    If Not ugrOver.Equals(_ugrOver) Then
                        Me.UgrOverHighlight(bInsertAfter) = False
                        _ugrOver = ugrOver
                        If Not BandKey = drCollectionBandKey Then
                            If Not ugrOver.Expanded Then
                                ugrOver.Expanded = True
                            End If
                        End If
                    End If

                    ' A row from the dragged selection cannot be its own target.
                    If BandKey = drCollectionBandKey Then
                        'Same Band. Zeile uebergeben = Move auf sich selbst
                        If ugrCollection.IndexOf(ugrOver) > -1 Then
                            e.Effect = DragDropEffects.None
                            Exit Sub
                        End If
                    Else
                        If Not (BandKey = "T1" And drCollectionBandKey = "FK_T2_T1" Or BandKey = "FK_T2_T1" And drCollectionBandKey = "FK_T3_T2") Then
                            e.Effect = DragDropEffects.None
                            Exit Sub
                        End If
                    End If
                    Me.UgrOverHighlight(bInsertAfter) = True
                    ' Both branches allow Move, with or without Shift.
                    If (e.KeyState And _SHIFT) = _SHIFT AndAlso (e.AllowedEffect And Windows.Forms.DragDropEffects.Move) = Windows.Forms.DragDropEffects.Move Then
                        e.Effect = Windows.Forms.DragDropEffects.Move
                    Else
                        e.Effect = Windows.Forms.DragDropEffects.Move
                    End If
                    Exit Sub
                End If
            End If
            Me.UgrOverHighlight(bInsertAfter) = False
            e.Effect = DragDropEffects.None
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Clears the highlight when the drag leaves the grid.
    ''' </summary>
    Private Sub UltraGrid_DragLeave(sender As Object, e As System.EventArgs) Handles UltraGrid1.DragLeave
        Me.UgrOverHighlight(False) = False
    End Sub

    ''' <summary>
    ''' Performs the drop. It copies the dragged rows, together with the parent rows they need and
    ''' their descendants, into a fresh dataset. With a Move effect it deletes the originals. It
    ''' then inserts the copies next to the target or under it, taking the target's keys for
    ''' re-parented rows and skipping keys that already exist. Finally it selects the inserted rows.
    ''' </summary>
    Private Sub UltraGrid_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles UltraGrid1.DragDrop
        Try
            'Bisherige Zeile aufheben
            Me.UgrOverHighlight(False) = False
            Dim ugr As Infragistics.Win.UltraWinGrid.UltraGrid = TryCast(sender, Infragistics.Win.UltraWinGrid.UltraGrid)

            'Wurde eine Zeile selektiert?
            Dim ugrOver As Infragistics.Win.UltraWinGrid.UltraGridRow = Nothing
            Dim uiElement As Infragistics.Win.UIElement = ugr.DisplayLayout.UIElement.ElementFromPoint(UltraGrid1.PointToClient(New Point(e.X, e.Y)))
            If uiElement IsNot Nothing Then
                ugrOver = TryCast(uiElement.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridRow), True), Infragistics.Win.UltraWinGrid.UltraGridRow)
            End If

            'Wurden Zeilen selektiert?
            Dim ugrCollection As Infragistics.Win.UltraWinGrid.SelectedRowsCollection = e.Data.GetData(GetType(Infragistics.Win.UltraWinGrid.SelectedRowsCollection))
            ' A drop with no target row, or one onto a row that is itself selected, changes
            ' nothing.
            If ugrCollection.Count = 0 Then Exit Sub

            'Cell
            Dim dr_target As DataRow = Nothing
            Dim strKey As String = String.Empty
            If Not ugrOver Is Nothing Then
                dr_target = DirectCast(ugrOver.ListObject, System.Data.DataRowView).Row
                strKey = ugrOver.Band.Key
            Else
                Exit Sub
            End If
            If ugrOver.Selected Then Exit Sub

            'Band
            Dim strBandKey As String = ugrCollection(0).Band.Key

            Dim bInsertAfter As Boolean = True
            ' Ctrl held means insert before.
            If (e.KeyState And _CTRL) = _CTRL Then
                bInsertAfter = False
            End If

            'Datarows
            Dim aryDr(ugrCollection.Count - 1) As DataRow
            ' The underlying DataRows are captured before any deletion, because the grid rows are
            ' invalid once the data changes.
            For idx = 0 To ugrCollection.Count - 1
                aryDr(idx) = DirectCast(ugrCollection(idx).ListObject, System.Data.DataRowView).Row
            Next

            'Dictionary um die moved rows zu selektieren
            Dim lst1 As New List(Of String)   'Neue Daten
            Dim lst2 As New List(Of String)
            Dim lst3 As New List(Of String)
            Dim dsNew As New clsDsPriteRenNumbers3
            ' Dragging T1 rows copies each row with all its T2 children and their T3 children, and
            ' records each U1 key for the later insert.
            If strBandKey = "T1" Then
                'Ganzes DataSet kopieren
                For Each dr2 As DataRow In aryDr
                    lst1.Add(String.Format("{0}", dr2.Item("U1").ToString))
                    dsNew.Tables("T1").Rows.Add(dr2.ItemArray)
                    ' GetChildRows looks the relation up by name on the row's own table; dsNew
                    ' only supplies the name. This works because both datasets are
                    ' clsDsPriteRenNumbers3 with the same relation names.
                    For Each dr3 As DataRow In dr2.GetChildRows(dsNew.Relations("FK_T2_T1").RelationName)
                        dsNew.Tables("T2").Rows.Add(dr3.ItemArray)
                        For Each dr4 As DataRow In dr3.GetChildRows(dsNew.Relations("FK_T3_T2").RelationName)
                            dsNew.Tables("T3").Rows.Add(dr4.ItemArray)
                        Next
                    Next
                Next
            ElseIf strBandKey = "FK_T2_T1" Then
                For Each dr2 As DataRow In aryDr
                    lst2.Add(String.Format("{0}|{1}", dr2.Item("U1").ToString, dr2.Item("U2").ToString))
                    Dim drParent1 = dr2.GetParentRow(dsNew.Relations("FK_T2_T1").RelationName)
                    ' A T2 row needs its T1 parent in dsNew for the relation. The parent is added
                    ' only once, found by primary key, when several siblings are dragged.
                    If dsNew.Tables("T1").Rows.Find(drParent1.Item("U1")) Is Nothing Then dsNew.Tables("T1").Rows.Add(drParent1.ItemArray)
                    dsNew.Tables("T2").Rows.Add(dr2.ItemArray)
                    For Each dr3 As DataRow In dr2.GetChildRows(dsNew.Relations("FK_T3_T2").RelationName)
                        dsNew.Tables("T3").Rows.Add(dr3.ItemArray)
                    Next
                Next
            ElseIf strBandKey = "FK_T3_T2" Then
                For Each dr2 As DataRow In aryDr
                    lst3.Add(String.Format("{0}|{1}|{2}", dr2.Item("U1").ToString, dr2.Item("U2").ToString, dr2.Item("U3").ToString))
                    Dim drParent1 = dr2.GetParentRow(dsNew.Relations("FK_T3_T2").RelationName)
                    Dim drParent2 = drParent1.GetParentRow(dsNew.Relations("FK_T2_T1").RelationName)
                    If dsNew.Tables("T1").Rows.Find(drParent2.Item("U1")) Is Nothing Then dsNew.Tables("T1").Rows.Add(drParent2.ItemArray)
                    ' A T3 row needs both ancestors. Each one is added only if it is missing,
                    ' looked up by its primary key: U1 for T1, and U1 with U2 for T2.
                    If dsNew.Tables("T2").Rows.Find(New Object() {drParent1.Item("U1"), drParent1.Item("U2")}) Is Nothing Then dsNew.Tables("T2").Rows.Add(drParent1.ItemArray)
                    dsNew.Tables("T3").Rows.Add(dr2.ItemArray)
                Next
            End If
            ' dsNew is only a source of values, so its rows are accepted and then read back
            ' through ItemArray.
            dsNew.AcceptChanges()

            UltraGrid1.SuspendLayout()
            UltraGrid1.BeginUpdate()

            ' The effect is the one left by the last DragOver, which is Move for any allowed drop.
            If e.Effect = Windows.Forms.DragDropEffects.Move Then
                For Each dr1 As DataRow In aryDr
                    dr1.Delete()
                Next
            End If
            ' Accepting changes removes the deleted rows from the tables, so the key lists and
            ' target index below describe the remaining data.
            _objDs.AcceptChanges()

            Dim lst1New As New List(Of String)   'Neue Daten
            Dim lst2New As New List(Of String)
            Dim lst3New As New List(Of String)

            ' Composite keys of all remaining rows: "U1" for T1, "U1|U2" for T2 and "U1|U2|U3" for
            ' T3. A copy whose key is already present is skipped.
            For Each dr1 As Object In _objDs.Tables("T1").Rows
                lst1New.Add(String.Format("{0}", dr1.Item("U1").ToString))
            Next
            For Each dr2 As Object In _objDs.Tables("T2").Rows
                lst2New.Add(String.Format("{0}|{1}", dr2.Item("U1").ToString, dr2.Item("U2").ToString))
            Next
            For Each dr3 As Object In _objDs.Tables("T3").Rows
                lst3New.Add(String.Format("{0}|{1}|{2}", dr3.Item("U1").ToString, dr3.Item("U2").ToString, dr3.Item("U3").ToString))
            Next

            ' The target row is read again, and its index is taken in the table of its own band
            ' after the deletion. A target that is not found gives -1, which makes the inserts
            ' append instead.
            Dim intDrIdx As Integer = -1
            dr_target = DirectCast(ugrOver.ListObject, System.Data.DataRowView).Row
            Dim strU1 As String = String.Empty
            Dim strU2 As String = String.Empty
            Dim strU3 As String = String.Empty
            If strKey = "T1" Then
                intDrIdx = _objDs.Tables("T1").Rows.IndexOf(dr_target)
                strU1 = dr_target.Item("U1")
            ElseIf strKey = "FK_T2_T1" Then
                intDrIdx = _objDs.Tables("T2").Rows.IndexOf(dr_target)
                strU1 = dr_target.Item("U1")
                strU2 = dr_target.Item("U2")
            ElseIf strKey = "FK_T3_T2" Then
                intDrIdx = _objDs.Tables("T3").Rows.IndexOf(dr_target)
                strU1 = dr_target.Item("U1")
                strU2 = dr_target.Item("U2")
                strU3 = dr_target.Item("U3")
            End If

            Dim lstSel1 As New HashSet(Of String)
            Dim lstSel2 As New HashSet(Of String)
            Dim lstSel3 As New HashSet(Of String)
            Dim strKey2 As String = String.Empty
            ' T1 rows are inserted only when the target is a T1 row. Their T2 and T3 descendants
            ' are appended with their own keys unchanged.
            If lst1.Count > 0 Then
                '+++DataSet einlesen
                If strKey = "T1" Then
                    For Each drItem As DataRow In dsNew.Tables("T1").Rows
                        Dim drValue() As Object = drItem.ItemArray
                        strKey2 = String.Format("{0}", drValue(0).ToString)
                        If Not lst1New.Contains(strKey2) Then
                            lst1New.Add(strKey2)
                            lstSel1.Add(strKey2)

                            If intDrIdx = -1 Then
                                _objDs.Tables("T1").Rows.Add(drValue)
                            Else
                                ' Insert position trace with the target at index 4. After: index 5
                                ' is inserted first, and the next row goes to 6. Before: the first
                                ' row goes in at 4 and pushes the target to 5, the index becomes
                                ' 5, and the next row goes there. Either way the dropped rows keep
                                ' their order.
                                Dim drT1 As DataRow = _objDs.Tables("T1").NewRow
                                drT1.ItemArray = drValue
                                'InsertAfter 
                                If bInsertAfter Then intDrIdx += 1
                                _objDs.Tables("T1").Rows.InsertAt(drT1, intDrIdx)
                                'InsertBevor 
                                If Not bInsertAfter Then intDrIdx += 1
                            End If
                        End If
                    Next

                    'T2
                    'Vater in Ds vohanden
                    For Each drItem As DataRow In dsNew.Tables("T2").Rows
                        Dim drValue() As Object = drItem.ItemArray
                        strKey2 = String.Format("{0}|{1}", drValue(0).ToString, drValue(1).ToString)
                        If Not lst2New.Contains(strKey2) Then
                            lst2New.Add(strKey2)
                            _objDs.Tables("T2").Rows.Add(drValue)
                        End If
                    Next
                    'T3
                    For Each drItem As DataRow In dsNew.Tables("T3").Rows
                        Dim drValue() As Object = drItem.ItemArray
                        strKey2 = String.Format("{0}|{1}|{2}", drValue(0).ToString, drValue(1).ToString, drValue(2).ToString)
                        If Not lst3New.Contains(strKey2) Then
                            lst3New.Add(strKey2)
                            _objDs.Tables("T3").Rows.Add(drItem.ItemArray)
                        End If
                    Next
                End If
            Else
                If lst2.Count > 0 Then
                    'T2
                    For Each drItem As DataRow In dsNew.Tables("T2").Rows
                        Dim drValue() As Object = drItem.ItemArray
                        ' A dropped T2 row takes the target's U1, which moves it under the
                        ' target's T1 parent. For example "H000001|B000002" dropped onto T1
                        ' "H000003" becomes "H000003|B000002". That copy is skipped when the key
                        ' already exists.
                        drValue(0) = strU1  'ÄndervonKey
                        strKey2 = String.Format("{0}|{1}", drValue(0).ToString, drValue(1).ToString)
                        If Not lst2New.Contains(strKey2) Then

                            lst2New.Add(strKey2)
                            lstSel2.Add(strKey2)

                            'DsEinlesen
                            If intDrIdx = -1 Then
                                _objDs.Tables("T2").Rows.Add(drValue)
                            Else
                                Dim drT2 As DataRow = _objDs.Tables("T2").NewRow
                                drT2.ItemArray = drValue
                                'InsertAfter 
                                If bInsertAfter Then intDrIdx += 1
                                _objDs.Tables("T2").Rows.InsertAt(drT2, intDrIdx)
                                'InsertBevor 
                                If Not bInsertAfter Then intDrIdx += 1
                            End If

                        End If
                    Next
                    'T3
                    For Each drItem As DataRow In dsNew.Tables("T3").Rows
                        Dim drValue() As Object = drItem.ItemArray
                        ' The T3 children of moved T2 rows take the new U1 as well, so they stay
                        ' attached to their re-parented T2 row.
                        drValue(0) = strU1  'ÄndervonKey
                        strKey2 = String.Format("{0}|{1}|{2}", drValue(0).ToString, drValue(1).ToString, drValue(2).ToString)
                        If Not lst3New.Contains(strKey2) Then
                            lst3New.Add(strKey2)
                            _objDs.Tables("T3").Rows.Add(drValue)
                        End If
                    Next
                ElseIf lst3.Count > 0 Then
                    'T3 Nur als Children T2 möglich
                    'T3
                    If strKey = "FK_T2_T1" Then
                        ' T3 rows dropped onto a T2 row take its U1 and U2 and are appended under
                        ' it.
                        For Each drItem As DataRow In dsNew.Tables("T3").Rows
                            Dim drValue() As Object = drItem.ItemArray
                            drValue(0) = strU1  'ÄndervonKey
                            drValue(1) = strU2  'ÄndervonKey
                            strKey2 = String.Format("{0}|{1}|{2}", drValue(0).ToString, drValue(1).ToString, drValue(2).ToString)
                            'Kein Duplikat
                            If Not lst3New.Contains(strKey2) Then
                                lst3New.Add(strKey2)
                                lstSel3.Add(strKey2)
                                _objDs.Tables("T3").Rows.Add(drValue)
                            End If
                        Next
                    ElseIf strKey = "FK_T3_T2" Then
                        ' T3 rows dropped onto another T3 row take that row's U1 and U2 and are
                        ' inserted next to it, using the same position rule as T1.
                        For Each drItem As DataRow In dsNew.Tables("T3").Rows
                            Dim drValue() As Object = drItem.ItemArray
                            drValue(0) = strU1  'ÄndervonKey
                            drValue(1) = strU2  'ÄndervonKey
                            strKey2 = String.Format("{0}|{1}|{2}", drValue(0).ToString, drValue(1).ToString, drValue(2).ToString)
                            'Kein Duplikat
                            If Not lst3New.Contains(strKey2) Then
                                lst3New.Add(strKey2)
                                lstSel3.Add(strKey2)
                                'DsEinlesen
                                If intDrIdx = -1 Then
                                    _objDs.Tables("T3").Rows.Add(drValue)
                                Else
                                    Dim drT3 As DataRow = _objDs.Tables("T3").NewRow
                                    drT3.ItemArray = drValue
                                    'InsertAfter 
                                    If bInsertAfter Then intDrIdx += 1
                                    _objDs.Tables("T3").Rows.InsertAt(drT3, intDrIdx)
                                    'InsertBevor 
                                    If Not bInsertAfter Then intDrIdx += 1
                                End If
                            End If
                        Next
                    End If
                End If
            End If

            'Alle vorherigen Selektionen aufheben
            Dim bActivated As Boolean = False

            ' Each inserted row is selected, all other rows of that band are deselected, and the
            ' first match becomes the active row.
            If lstSel1.Count > 0 Then
                For Each ugrT1 As Infragistics.Win.UltraWinGrid.UltraGridRow In UltraGrid1.Rows
                    If lstSel1.Contains(ugrT1.Cells("U1").Value) Then
                        ugrT1.Selected = True
                        If Not bActivated Then
                            ugrT1.Activated = True
                            bActivated = True
                        End If
                    Else
                        ugrT1.Selected = False
                    End If
                Next
            End If
            If lstSel2.Count > 0 Then
                For Each ugrT1 As Infragistics.Win.UltraWinGrid.UltraGridRow In UltraGrid1.Rows
                    For Each ugrT2 As Infragistics.Win.UltraWinGrid.UltraGridRow In ugrT1.ChildBands("FK_T2_T1").Rows
                        If lstSel2.Contains(String.Format("{0}|{1}", ugrT2.Cells("U1").Value, ugrT2.Cells("U2").Value)) Then
                            ugrT2.Selected = True
                            If Not bActivated Then
                                ugrT2.Activated = True
                                bActivated = True
                            End If
                        Else
                            ugrT2.Selected = False
                        End If
                    Next
                Next
            End If
            If lstSel3.Count > 0 Then
                For Each ugrT1 As Infragistics.Win.UltraWinGrid.UltraGridRow In UltraGrid1.Rows
                    For Each ugrT2 As Infragistics.Win.UltraWinGrid.UltraGridRow In ugrT1.ChildBands("FK_T2_T1").Rows
                        For Each ugrT3 As Infragistics.Win.UltraWinGrid.UltraGridRow In ugrT2.ChildBands("FK_T3_T2").Rows
                            If lstSel3.Contains(String.Format("{0}|{1}|{2}", ugrT3.Cells("U1").Value, ugrT3.Cells("U2").Value, ugrT3.Cells("U3").Value)) Then
                                ugrT3.Selected = True
                                If Not bActivated Then
                                    ugrT3.Activated = True
                                    bActivated = True
                                End If
                            Else
                                ugrT3.Selected = False
                            End If
                        Next
                    Next
                Next
            End If

            ' Resets the effect, so the drop is not reported back as a completed move.
            e.Effect = DragDropEffects.None

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            ' Always ends the update and layout suspension, including after an error.
            UltraGrid1.EndUpdate()
            UltraGrid1.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' DragEventArgs.KeyState bits: 8 is Ctrl and 4 is Shift.
    ''' </summary>
    Private Const _CTRL As Integer = 8
    Private Const _SHIFT As Integer = 4
    ''' <summary>
    ''' Row that currently shows the drop marker. UgrOverHighlight reads and clears it.
    ''' </summary>
    Private _ugrOver As Infragistics.Win.UltraWinGrid.UltraGridRow = Nothing

    ''' <summary>
    ''' Get reports whether the current target row shows a marker image. Set True puts the
    ''' insert-after image (Bmp0) or the insert-before image (Bmp1) on the row selector. Set False
    ''' removes the image and forgets the row. A row without an image stays remembered. The index
    ''' argument matters only when setting True.
    ''' </summary>
    Private Property UgrOverHighlight(bInsertAfter As Boolean) As Boolean
        Get
            If Not _ugrOver Is Nothing Then
                If Not _ugrOver.RowSelectorAppearance.ImageBackground Is Nothing Then
                    Return True
                End If
            End If
            Return False
        End Get
        Set(value As Boolean)
            If value Then
                If bInsertAfter Then
                    If Not _ugrOver Is Nothing Then
                        If _ugrOver.RowSelectorAppearance.ImageBackground Is Nothing OrElse Not _ugrOver.RowSelectorAppearance.ImageBackground.Equals(Bmp0) Then
                            _ugrOver.RowSelectorAppearance.ImageBackground = Bmp0
                        End If
                    End If
                Else
                    If Not _ugrOver Is Nothing Then
                        If _ugrOver.RowSelectorAppearance.ImageBackground Is Nothing OrElse Not _ugrOver.RowSelectorAppearance.ImageBackground.Equals(Bmp1) Then
                            _ugrOver.RowSelectorAppearance.ImageBackground = Bmp1
                        End If
                    End If
                End If
            Else
                If Not _ugrOver Is Nothing Then
                    If Not _ugrOver.RowSelectorAppearance.ImageBackground Is Nothing Then
                        _ugrOver.RowSelectorAppearance.ImageBackground = Nothing
                        _ugrOver = Nothing
                    End If
                End If
            End If
        End Set
    End Property

    Private _bmp0 As Bitmap = Nothing, _bmp1 As Bitmap = Nothing
    ''' <summary>
    ''' Created once and cached: a 12x12 image with the filled area at the top and a line along the
    ''' bottom edge. It marks a drop after the row.
    ''' </summary>
    Private ReadOnly Property Bmp0() As Bitmap
        Get
            If _bmp0 Is Nothing Then
                _bmp0 = New Bitmap(12, 12)
                Using g As Graphics = Graphics.FromImage(_bmp0)
                    Dim p As Pen = New Pen(SystemColors.HotTrack, 1)
                    Dim b As SolidBrush = New SolidBrush(SystemColors.ActiveCaption)
                    g.FillRectangle(b, 0, 0, 12, 10)
                    g.DrawRectangle(p, 0, 10, 11, 1)

                End Using
            End If
            Return _bmp0
        End Get
    End Property

    ''' <summary>
    ''' The mirror of Bmp0: the line along the top edge and the fill below it. It marks a drop
    ''' before the row.
    ''' </summary>
    Private ReadOnly Property Bmp1() As Bitmap
        Get
            If _bmp1 Is Nothing Then
                _bmp1 = New Bitmap(12, 12)
                Using g As Graphics = Graphics.FromImage(_bmp1)
                    Dim p As Pen = New Pen(SystemColors.HotTrack, 1)
                    Dim b As SolidBrush = New SolidBrush(SystemColors.ActiveCaption)
                    g.FillRectangle(b, 0, 2, 12, 10)
                    g.DrawRectangle(p, 0, 0, 11, 1)

                End Using
            End If
            Return _bmp1
        End Get
    End Property
#End Region

#Region "DS Bearbeiten"
    ''' <summary>
    ''' Opens the edit dialog on a copy of _objDs. Cancelling leaves the data unchanged. With OK the
    ''' dataset is cleared and refilled from the dialog's copy, then the expand mode is reapplied.
    ''' The changes reach the memo only through a later DataUpdate.
    ''' </summary>
    Private Sub DsEdit()
        Try
            UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
            UltraGrid1.UpdateData()
            UltraGrid1.Selected.Rows.Clear()
            UltraGrid1.SuspendLayout()
            UltraGrid1.BeginUpdate()

            Using dlg As New dlgPriteRenNumbers

                dlg.Ds = _objDs.Copy
                Dim ret As System.Windows.Forms.DialogResult = dlg.ShowDialog(Me)
                If ret = DialogResult.OK Then
                    _objDs.Clear()
                    _objDs.Merge(dlg.Ds)
                    NodeExpand()
                End If
            End Using
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            UltraGrid1.EndUpdate()
            UltraGrid1.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' Sorts _objDs in place after committing edits and clearing the selection. It then reapplies
    ''' the expand mode.
    ''' </summary>
    Private Sub DsSort()
        Try
            UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
            UltraGrid1.UpdateData()
            UltraGrid1.Selected.Rows.Clear()
            UltraGrid1.SuspendLayout()
            UltraGrid1.BeginUpdate()

            _objDs.Sort()
            NodeExpand()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            UltraGrid1.EndUpdate()
            UltraGrid1.ResumeLayout()
        End Try
    End Sub

    ''' <summary>
    ''' Normalises key input before a cell edit ends. A U1 value of 1 to 7 characters becomes "H"
    ''' plus six digits, and a U2 value becomes "B" plus six digits. Longer or empty values and all
    ''' U3 values stay as typed, apart from removed whitespace. Errors are ignored, so the edit
    ''' still ends.
    ''' </summary>
    Private Sub UltraGrid1_BeforeExitEditMode(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeExitEditModeEventArgs) Handles UltraGrid1.BeforeExitEditMode
        Try
            If e.CancellingEditOperation Then Exit Sub

            Dim tb As Infragistics.Win.EmbeddableTextBox
            Dim cell As Infragistics.Win.UltraWinGrid.UltraGridCell
            cell = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid).ActiveCell
            ' Assumes a text-based editor. The cleaned text is written back into the editor's text
            ' box, so the grid commits the normalised value.
            tb = CType(cell.EditorResolved, Infragistics.Win.EditorWithText).TextBox
            Dim value As String
            value = tb.Text
            Dim valueClean As String
            valueClean = MelneNor.UGrid.RemoveWhitespaceValue(value, tb.Multiline).ToString

            If cell.Column.Key = "U1" Then
                If 0 < valueClean.Length AndAlso valueClean.Length < 8 Then
                    ' # in Like matches one digit, so a value such as "H000123" is kept unchanged.
                    ' Otherwise only the digits survive and are padded: "12" becomes "H000012",
                    ' "abc" becomes "H000000", and "1234567" becomes "H1234567", which is cut to
                    ' "H123456".
                    If Not valueClean Like "H######" Then
                        valueClean = GetNumFromStr(valueClean)
                        valueClean = "H" & valueClean.PadLeft(6, "0"c)
                        If valueClean.Length > 7 Then valueClean = valueClean.Substring(0, 7)
                    End If
                End If
            ElseIf cell.Column.Key = "U2" Then
                If 0 < valueClean.Length AndAlso valueClean.Length < 8 Then
                    If Not valueClean Like "B######" Then
                        valueClean = GetNumFromStr(valueClean)
                        valueClean = "B" & valueClean.PadLeft(6, "0"c)
                        If valueClean.Length > 7 Then valueClean = valueClean.Substring(0, 7)
                    End If
                End If
            ElseIf cell.Column.Key = "U3" Then
            End If
            ' The editor text is replaced only when cleaning changed something.
            If Not value.Equals(valueClean) Then
                tb.Text = valueClean
            End If

        Catch ex As Exception
        End Try
    End Sub

    Private Sub UltraGrid1_AfterExitEditMode(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.AfterExitEditMode

    End Sub

    ''' <summary>
    ''' Removes every character that is not an ASCII digit, so "B-12x3" gives "123".
    ''' </summary>
    Private Function GetNumFromStr(value As String) As String
        Dim rgx As Regex = New Regex("[^0-9]")
        value = rgx.Replace(value, "")
        Return value
    End Function

    ''' <summary>
    ''' The key columns' edit button opens the picker on the parent's first DV row. When the picker
    ''' returns OK with a non-empty id, the id replaces the cell value. Nothing happens in read-only
    ''' mode or when the parent has no rows.
    ''' </summary>
    Private Sub UltraGrid1_ClickCellButton(sender As Object, e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.ClickCellButton
        Try
            If _dataReadOnly Then Exit Sub
            Dim strFilename = e.Cell.Value.ToString
            If _pluginParent.DV IsNot Nothing AndAlso _pluginParent.DV.Count > 0 Then
                Using dlg As New dlgUid
                    dlg.Dr = _pluginParent.DV(0).Row
                    If dlg.ShowDialog(Me) = DialogResult.OK Then
                        strFilename = dlg.Uid
                        If strFilename.Length > 0 Then e.Cell.Value = strFilename
                    End If
                End Using
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

End Class
