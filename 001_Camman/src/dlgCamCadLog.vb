' Shows the CAD files recorded in a CAM file's XML log and compares each file's current MD5 hash
' with the hash stored in the log, marking it equal, unequal, missing or to be added. DataLoad
' reads the log into `_dsOrg` and builds the grid's working table `_dtTmp` with live file details.
' The user can add files (file dialog or drag and drop), delete rows or import a file through
' `clsPeps`. Each change is written back through DataSave2, which rewrites the log only when its
' XML differs from `_dsOrg`. OK raises ToolClick with "ToolProgramCall" and the full paths of all
' rows still marked add; the owner form must implement `PluginIface.IFrmData` and be a
' `Camman.frmData`.
Imports System.Windows.Forms
Imports System.IO
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinGrid

Imports MelneNor

Public Class dlgCamCadLog

#Region "Declarations"

#Region "Member"

#Region "Toolbars"

    ''' <summary>
    ''' Created at the end of UltraTbsMngInit from the configured toolbars manager and kept for the
    ''' life of the form.
    ''' </summary>
    Private _UTbsMngEvent As UTbsMngEvent

#End Region

#Region "Events"

    ''' <summary>
    ''' Shadows the base event. It is raised in two cases: for plugin tools, with the active row's
    ''' full path; and on OK, with "ToolProgramCall", the CAM file and the list of CAD files to pass
    ''' on.
    ''' </summary>
    Public Shadows Event ToolClick(ByVal sender As Object, ByVal e As ctlFilesEventArgs)

#End Region

#Region "UltraGrid1"
    ''' <summary>
    ''' Visible index chosen in BeforeRowsDeleted and consumed, then reset to 0, in
    ''' AfterRowsDeleted, so the two handlers must run as a pair.
    ''' </summary>
    Private _RowVisibleIndexAfterRowsDeleted As Integer = 0
#End Region

#Region "_ds, _dt"
    ''' <summary>
    ''' `_dsOrg` holds the log exactly as last read or written and is the reference DataSave2
    ''' compares against. `_dtTmp` is the grid's data source with extra file columns; its primary
    ''' key is FullName.
    ''' </summary>
    Private _dsOrg As clsDsCamCadLog = Nothing
    Private _dtTmp As System.Data.DataTable = Nothing
#End Region

    ''' <summary>
    ''' Filled by RunAccept with the rows in add status. DataSave later reads this same list to mark
    ''' those rows equal.
    ''' </summary>
    Private _CadFiles As List(Of String) = Nothing
    Private _InAction As Boolean = False
#End Region

#Region "Properties"

    Private _LogFile As String = String.Empty
    ''' <summary>
    ''' Setting this derives CamFile by swapping the extension to ".vdm" and reloads the grid at
    ''' once. Example: "D:\p\a.xyz" gives CamFile "D:\p\a.vdm".
    ''' </summary>
    Public Property LogFile() As String
        Get
            Return _LogFile
        End Get
        Set(ByVal Value As String)
            _LogFile = Value
            _CamFile = IO.Path.ChangeExtension(_LogFile, ".vdm")
            DataLoad()
        End Set
    End Property

    Private _CamFile As String = String.Empty
    ''' <summary>
    ''' Setting this only derives LogFile from `clsCamCadLog.Extension` and does not reload. The
    ''' grid is filled when LogFile is set or DataLoad is called.
    ''' </summary>
    Public Property CamFile() As String
        Get
            Return _CamFile
        End Get
        Set(ByVal Value As String)
            _CamFile = Value
            _LogFile = IO.Path.ChangeExtension(_CamFile, clsCamCadLog.Extension)
        End Set
    End Property

    Private _Machine As String = String.Empty
    Public Property Machine() As String
        Get
            Return _Machine
        End Get
        Set(ByVal Value As String)
            _Machine = Value
        End Set
    End Property

    Private _IsMultiProgramCallFilename As Boolean = False
    Public Property IsMultiProgramCallFilename() As Boolean
        Get
            Return _IsMultiProgramCallFilename
        End Get
        Set(ByVal Value As Boolean)
            _IsMultiProgramCallFilename = Value
        End Set
    End Property

    Private Property InAction() As Boolean
        Get
            Return _InAction
        End Get
        Set(ByVal Value As Boolean)
            _InAction = Value
        End Set
    End Property

#End Region

#End Region

#Region "Events"

#Region "[Me]"

    ''' <summary>
    ''' The file names built here ("&lt;form name&gt;_UltraToolbarsManager1.xml" and "&lt;form
    ''' name&gt;_&lt;grid name&gt;.xml" in the user directory) are the same ones UltraTbsMngInit and
    ''' UltraGridInit1 read back, so the formats must stay in step. Nothing is saved when
    ''' `bolLayoutRemove` is set or LayoutSave is off.
    ''' </summary>
    Private Sub dlgCamCadLog_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Layout Save
            MelneNor.MyForm.LayoutSave(Me, StU, LayoutSave)

            If Not bolLayoutRemove AndAlso LayoutSave Then
                ' Layout Save Toolbars
                Dim sFile As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, "UltraToolbarsManager1"))
                Me.UltraToolbarsManager1.SaveAsXml(sFile, True)
                ' Layout Save Grid
                sFile = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, Me.UltraGrid1.Name))
                Me.UltraGrid1.DisplayLayout.SaveAsXml(sFile)
                ' Layout Save Grid Filterrow RowHeight
                StU(Me.Name & ".UltraGrid1.RowHeight", Nothing) = Me.UltraGrid1.DisplayLayout.Rows.FilterRow.Height
                ' Layout Save Checkboxes
                StU(String.Format("{0}.{1}.{2}.Checked", My.Application.Info.AssemblyName, Me.Name, "CbMsg"), Nothing) = CbMsgChecked
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' The order here matters. `_dtTmp` must exist before UltraGridInit1 binds it. StatusStripInit
    ''' must run before CbMsgChecked is assigned, because the setter looks up the "CbItem" host and
    ''' silently does nothing if it is absent. Fresh `_dsOrg`/`_dtTmp` are created here, so set
    ''' LogFile after Load for its rows to appear.
    ''' </summary>
    Private Sub dlgCamCadLog_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load
        Try
            ' Me.Icon laden
            Me.Icon = Rm.GetIcon("ToolCamCadLog")
            ' Me.Text setzen
            Me.Text = Rm.GetString(Me.Name + "_Text", "CAD-Referenz") + " - [" + _CamFile + "]"
            ' size of buttons
            OK_Button.Image = Rm.GetImage("Button_Accept", Size16)
            Cancel_Button.Image = Rm.GetImage("Button_Cancel", Size16)
            ' Layout Load
            MelneNor.MyForm.LayoutLoad(Me, StU)
            ' Timer
            With Me.TimerUpdate
                .Stop()
                ' The interval comes from StA with a default of 500. Values of zero or below
                ' become 1, because a WinForms timer rejects an interval under 1.
                Dim interval As Integer = StA("DataTimerUpdateInterval", 500)
                If interval <= 0 Then
                    interval = 1
                End If
                .Interval = interval
            End With
            ' _ds, _dt
            _dsOrg = New clsDsCamCadLog
            _dtTmp = Me.GetDataTable
            ' _CadFiles
            _CadFiles = New List(Of String)
            ' UltraTbsMng
            UltraTbsMngInit()
            ' UltraGrid
            UltraGridInit1()
            ' Status
            StatusStripInit()

            ' CheckBoxes
            CbMsgChecked = CBool(StU(String.Format("{0}.{1}.{2}.Checked", My.Application.Info.AssemblyName, Me.Name, "CbMsg"), True))
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "UltraGrid1"

    Private Sub UltraGrid1_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles UltraGrid1.KeyUp
        Try
            ' Strg+A
            If e.Control And e.KeyCode = Keys.A Then
                UGrid.SelectAll(UltraGrid1)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Picks a context menu from the UI element last entered by the mouse. Right-click on the
    ''' top-left header area opens MenuPopupProperty, on a band-0 row selector opens MenuPopupRows,
    ''' and on column header text opens MenuPopupColumn. These keys must match the menus defined in
    ''' UltraTbsMngInit.
    ''' </summary>
    Private Sub UltraGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseUp
        Try
            Dim UltraGrid1 As Infragistics.Win.UltraWinGrid.UltraGrid = DirectCast(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            Dim uiElement As Infragistics.Win.UIElement = UltraGrid1.DisplayLayout.UIElement.LastElementEntered

            ' null beachten!
            If uiElement Is Nothing Then
                Return
            End If

            Dim columnHeader As Infragistics.Win.UltraWinGrid.ColumnHeader = DirectCast(uiElement.GetContext(GetType(Infragistics.Win.UltraWinGrid.ColumnHeader)), Infragistics.Win.UltraWinGrid.ColumnHeader)
            Dim uGridCell As Infragistics.Win.UltraWinGrid.UltraGridCell = DirectCast(uiElement.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridCell)), Infragistics.Win.UltraWinGrid.UltraGridCell)

            ' cell nicht im edit mode!
            If uGridCell Is Nothing Then
                UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.ExitEditMode)
            End If

            If TypeOf uiElement Is Infragistics.Win.UltraWinGrid.RowSelectorHeaderUIElement Or _
               TypeOf uiElement Is Infragistics.Win.UltraWinGrid.RowColRegionIntersectionUIElement Then
                ' bereich links oben
                If e.Button = MouseButtons.Right Then
                    UltraToolbarsManager1.ShowPopup("MenuPopupProperty")
                End If
            ElseIf TypeOf uiElement Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement Then
                ' selector
                If e.Button = MouseButtons.Right Then
                    Dim ultraGridRow As Infragistics.Win.UltraWinGrid.UltraGridRow = UltraGrid1.ActiveRow
                    If ultraGridRow Is Nothing Then
                        Return
                    End If
                    If ultraGridRow.Band.Index = 0 Then
                        UltraToolbarsManager1.ShowPopup("MenuPopupRows")
                    End If
                ElseIf e.Button = MouseButtons.Left Then
                End If
            ElseIf TypeOf uiElement Is Infragistics.Win.TextUIElement And columnHeader IsNot Nothing Then
                ' enthält Spaltenüberschrift
                If e.Button = MouseButtons.Right Then
                    UltraToolbarsManager1.ShowPopup("MenuPopupColumn")
                End If
            Else
                ' alles andere
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Remembers the row just above the topmost selected row, so that row becomes active after
    ''' deletion. Example: rows selected at visible indices 4 and 6 give min 4, minus 1 = 3.
    ''' Deleting from index 0 gives -1, clamped to 0. With no selection, j starts at Rows.Count and
    ''' ends at the last row.
    ''' </summary>
    Private Sub UltraGrid1_BeforeRowsDeleted(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeRowsDeletedEventArgs) Handles UltraGrid1.BeforeRowsDeleted
        Try
            Dim j As Integer = Me.UltraGrid1.Rows.Count

            For Each row As UltraGridRow In Me.UltraGrid1.Selected.Rows
                If row.VisibleIndex < j Then
                    j = row.VisibleIndex
                End If
            Next

            j -= 1

            If j < 0 Then
                j = 0
            End If

            _RowVisibleIndexAfterRowsDeleted = j
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Deletion is persisted at once: the deleted rows are accepted into `_dtTmp` and DataSave2
    ''' rewrites or deletes the log file. If the remembered index no longer exists,
    ''' GetRowAtVisibleIndex yields no row and nothing is activated.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowsDeleted(ByVal sender As Object, ByVal e As System.EventArgs) Handles UltraGrid1.AfterRowsDeleted
        Try
            ' aktive zeile
            With Me.UltraGrid1
                .ActiveRow = .Rows.GetRowAtVisibleIndex(_RowVisibleIndexAfterRowsDeleted)
                _RowVisibleIndexAfterRowsDeleted = 0
            End With

            ' daten speichern
            _dtTmp.AcceptChanges()
            Me.DataSave2()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Sets the row-selector icon from CadStatus. Any value not matched below gets the accept icon.
    ''' Exceptions are swallowed here, so a row whose CadStatus cannot be converted (for example
    ''' DBNull) keeps its default selector.
    ''' </summary>
    Private Sub UltraGrid1_InitializeRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.InitializeRowEventArgs) Handles UltraGrid1.InitializeRow
        Try
            Dim ultraGridRow As Infragistics.Win.UltraWinGrid.UltraGridRow = e.Row
            If ultraGridRow.ListObject IsNot Nothing Then
                Select Case CInt(DirectCast(ultraGridRow.ListObject, System.Data.DataRowView).Row("CadStatus"))
                    Case clsCamCadLog.enumCamCadLog.unequal
                        ultraGridRow.RowSelectorAppearance.Image = Rm.GetBitmap("ToolInfo")
                    Case clsCamCadLog.enumCamCadLog.missing
                        ultraGridRow.RowSelectorAppearance.Image = Rm.GetBitmap("ToolHelp")
                    Case clsCamCadLog.enumCamCadLog.add
                        ultraGridRow.RowSelectorAppearance.Image = Rm.GetBitmap("ToolRowAdd")
                    Case Else
                        ultraGridRow.RowSelectorAppearance.Image = Rm.GetBitmap("ToolAccept")
                End Select
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "UTbsMng.Init"

    ''' <summary>
    ''' Builds the tool descriptions (`cUT` per tool key, `cUB` per toolbar, `cURT` per ribbon tab).
    ''' Plugins then extend them and `MelneNor.UTbsMng.Init` applies them together with the saved
    ''' XML layout. The keys used here are the ones ToolClick and MouseUp test for, so renaming one
    ''' means changing all of them.
    ''' </summary>
    Private Sub UltraTbsMngInit()
        Try
            Dim dictUT As New System.Collections.Generic.Dictionary(Of String, cUT)
            dictUT.Add("ToolCustomize", New cUT(enumToolType.btn, CType(5, ToolDisplayStyle), Shortcut.F4, False, Nothing))
            dictUT.Add("ToolSortOff", New cUT(enumToolType.btn, CType(5, ToolDisplayStyle), Shortcut.None, False, Nothing))
            dictUT.Add("ToolOfdCad", New cUT(enumToolType.btn, CType(5, ToolDisplayStyle), Shortcut.None, False, Nothing))
            dictUT.Add("ToolFileImport", New cUT(enumToolType.btn, CType(5, ToolDisplayStyle), Shortcut.None, False, Nothing))
            dictUT.Add("ToolExplorer", New cUT(enumToolType.btn, CType(5, ToolDisplayStyle), Shortcut.None, False, Nothing))
            dictUT.Add("ToolRowsRefresh", New cUT(enumToolType.btn, CType(5, ToolDisplayStyle), Shortcut.None, False, Nothing))

            dictUT.Add("MenuPopupColumn", New cUT(enumToolType.mnu, CType(5, ToolDisplayStyle), Shortcut.None, False, New List(Of cUTP)(New cUTP() {New cUTP("ToolSortOff", DefaultableBoolean.Default)})))
            dictUT.Add("MenuPopupProperty", New cUT(enumToolType.mnu, CType(5, ToolDisplayStyle), Shortcut.None, False, New List(Of cUTP)(New cUTP() {New cUTP("ToolOfdCad", DefaultableBoolean.Default), New cUTP("ToolFileImport", DefaultableBoolean.True), New cUTP("ToolExplorer", DefaultableBoolean.True), New cUTP("ToolRowsRefresh", DefaultableBoolean.True)})))
            dictUT.Add("MenuPopupRows", New cUT(enumToolType.mnu, CType(5, ToolDisplayStyle), Shortcut.None, False, New List(Of cUTP)(New cUTP() {New cUTP("ToolOfdCad", DefaultableBoolean.Default), New cUTP("ToolFileImport", DefaultableBoolean.True), New cUTP("ToolExplorer", DefaultableBoolean.True), New cUTP("ToolRowsRefresh", DefaultableBoolean.True)})))

            Dim dictUB As New System.Collections.Generic.Dictionary(Of String, cUB)
            dictUB.Add("TbBar", New cUB(DockedPosition.Top, 1, 0, False, False, New List(Of cUTP)(New cUTP() {New cUTP("ToolCustomize", DefaultableBoolean.True), New cUTP("ToolRowsRefresh", DefaultableBoolean.True), New cUTP("ToolOfdCad", DefaultableBoolean.Default), New cUTP("ToolFileImport", DefaultableBoolean.Default), New cUTP("ToolExplorer", DefaultableBoolean.True)})))
            dictUB.Add("TbPlugIns", New cUB(DockedPosition.Top, 0, 0, False, False, New List(Of cUTP)(New cUTP() {})))

            Dim _dictURT As System.Collections.Generic.Dictionary(Of String, cURT) = UltraTbsMngInitRibbon()

            ' Plugins
            Dim pluginCtlServices As PluginIface.IPluginCtlServices = DirectCast(Owner, PluginIface.IFrmData).pluginCtlServices
            ' Adds the three named plugin controls. Their tools get keys beginning with
            ' "PluginCtl", which ToolClick forwards to the owner through the ToolClick event.
            clsUTbsMng.PluginInit(dictUT, dictUB, _dictURT, pluginCtlServices, Nothing, Nothing, _
                       1, New System.Collections.Generic.List(Of String)(New String() {"PluginCtlEModelView", "PluginCtlImageView", "PluginCtlPepsView"}), Nothing, Nothing)

            ' Mapping
            Dim lAdd As New List(Of String)(New String() {"ToolOfdCad", "ToolFileImport"})
            Dim sFileXml As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, "UltraToolbarsManager1"))
            MelneNor.UTbsMng.Init(UltraToolbarsManager1, dictUT, dictUB, _dictURT, sFileXml, lAdd)
            ' Localize
            MelneNor.UTbsMng.Localize(UltraToolbarsManager1, Rm, "Camman")
            ' Plugins
            clsUTbsMng.PluginLocalize(UltraToolbarsManager1, pluginCtlServices, Nothing, Nothing)
            ' Customize allowed
            UltraToolbarsManager1.ToolbarSettings.AllowCustomize = DefaultableBoolean.True
            ' create RestorePoint
            UltraToolbarsManager1.CreateRestorePoint()

            ' UTbsMngEvent
            _UTbsMngEvent = New UTbsMngEvent(UltraToolbarsManager1)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Returns two ribbon tabs. "RibbonTabTool" has Edit, Camtek and Filter groups that reuse the
    ''' toolbar tool keys, and "RibbonTabLayout" holds only ToolCustomize. Each `cURTG` lists the
    ''' tools of one group.
    ''' </summary>
    Private Function UltraTbsMngInitRibbon() As System.Collections.Generic.Dictionary(Of String, cURT)
        Dim _dictTG As New System.Collections.Generic.Dictionary(Of String, cURTG)
        _dictTG.Add("RibbonTabTool_Edit", New cURTG(False, New System.Collections.Generic.List(Of cUTP)(New cUTP() {New cUTP("ToolExplorer", DefaultableBoolean.False), New cUTP("ToolRowsRefresh", DefaultableBoolean.False), New cUTP("ToolOfdCad", DefaultableBoolean.False)})))
        _dictTG.Add("RibbonTabTool_Camtek", New cURTG(False, New System.Collections.Generic.List(Of cUTP)(New cUTP() {New cUTP("ToolFileImport", DefaultableBoolean.False)})))
        _dictTG.Add("RibbonTabTool_Filter", New cURTG(False, New System.Collections.Generic.List(Of cUTP)(New cUTP() {New cUTP("ToolSortOff", DefaultableBoolean.False)})))
        UltraTbsMngInitRibbon = New System.Collections.Generic.Dictionary(Of String, cURT)
        UltraTbsMngInitRibbon.Add("RibbonTabTool", New cURT(False, _dictTG))
        _dictTG = New System.Collections.Generic.Dictionary(Of String, cURTG)
        _dictTG.Add("RibbonTabLayout_Menu", New cURTG(False, New System.Collections.Generic.List(Of cUTP)(New cUTP() {New cUTP("ToolCustomize", DefaultableBoolean.False)})))
        UltraTbsMngInitRibbon.Add("RibbonTabLayout", New cURT(False, _dictTG))
    End Function

#End Region

#Region "UTbsMngCustomize"

    ''' <summary>
    ''' Makes every tool visible again, both as customized and shared property, before opening the
    ''' customize dialog, so hidden tools can be chosen there.
    ''' </summary>
    Private Sub UltraTbsMngCustomize()
        Try
            For Each oToolBase As ToolBase In Me.UltraToolbarsManager1.Tools
                oToolBase.CustomizedVisible = DefaultableBoolean.True
                oToolBase.SharedProps.Visible = True
            Next
            Me.UltraToolbarsManager1.Customize()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "UltraGrid1Init"

    ''' <summary>
    ''' With a saved layout file, the data source is bound before LoadFromXml, then the stored
    ''' filter-row height is reapplied if it is positive. Without one, a read-only, single-band grid
    ''' is built: delete allowed, no add or update, multi-sort on header click, 25-pixel fixed
    ''' filter row. After either branch the CadStatus value list and date masks are applied.
    ''' </summary>
    Private Sub UltraGridInit1()
        Try
            Dim sFile As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Me.Name, Me.UltraGrid1.Name))
            If IO.File.Exists(sFile) Then
                With Me.UltraGrid1
                    .Text = ""
                    .Dock = DockStyle.Fill

                    .DataSource = _dtTmp
                    .DisplayLayout.LoadFromXml(sFile)

                    ' filterrow rowheight
                    Dim rowHeight As Integer = StU(Me.Name & ".UltraGrid1.RowHeight", 0)
                    If rowHeight > 0 Then
                        .DisplayLayout.Rows.FilterRow.Height = rowHeight
                    End If

                    ' grid settings
                    UGrid.DefaultRowAppearanceGeneral(UltraGrid1, StA)
                    UGrid.UseFixedHeaders(UltraGrid1)
                End With
            Else
                With Me.UltraGrid1
                    .Text = ""
                    .Dock = DockStyle.Fill

                    .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
                    .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical
                    .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                    .DisplayLayout.Override.AllowDelete = DefaultableBoolean.True
                    .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.False
                    .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.All
                    .DisplayLayout.Override.RowSelectors = DefaultableBoolean.True
                    .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.ColumnChooserButton
                    .Rows.FilterRow.Height = 25
                    .Rows.FilterRow.FixedHeight = DefaultableBoolean.True
                    .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.SingleAutoDrag
                    .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinGroup
                    .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Synchronized
                    .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.NotAllowed
                    .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
                    .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard

                    ' grid settings
                    UGrid.DefaultRowAppearance(UltraGrid1, StA)

                    ' .DataSource
                    .DataSource = _dtTmp

                    ' grid settings
                    UGrid.UseFixedHeaders(UltraGrid1)
                End With
            End If

            ' The value list maps the stored CadStatus numbers 0 to 3 to localized names and shows
            ' them as a drop-down. RunAccept builds the same "CadStatus_" resource keys from the
            ' number.
            With Me.UltraGrid1
                ' valuelist    
                .DisplayLayout.ValueLists.Clear()
                .DisplayLayout.ValueLists.Add("CadStatus")
                .DisplayLayout.ValueLists.Item("CadStatus").ValueListItems.Add(0, Rm.GetString("CadStatus_0", "gleich"))
                .DisplayLayout.ValueLists.Item("CadStatus").ValueListItems.Add(1, Rm.GetString("CadStatus_1", "ungleich"))
                .DisplayLayout.ValueLists.Item("CadStatus").ValueListItems.Add(2, Rm.GetString("CadStatus_2", "fehlt"))
                .DisplayLayout.ValueLists.Item("CadStatus").ValueListItems.Add(3, Rm.GetString("CadStatus_3", "hinzufügen"))
                .DisplayLayout.Bands(0).Columns("CadStatus").Style = Infragistics.Win.UltraWinGrid.ColumnStyle.DropDownList
                .DisplayLayout.Bands(0).Columns("CadStatus").ValueList = .DisplayLayout.ValueLists.Item("CadStatus")
            End With

            ' Every DateTime column gets a date plus long-time mask. Raw data mode keeps the bound
            ' value unformatted, while IncludeBoth shows the literals. Columns that already carry
            ' this mask are left alone.
            With Me.UltraGrid1
                For Each ultraGridBand As Infragistics.Win.UltraWinGrid.UltraGridBand In .DisplayLayout.Bands
                    For Each ultraGridColumn As Infragistics.Win.UltraWinGrid.UltraGridColumn In ultraGridBand.Columns
                        If ultraGridColumn.DataType Is GetType(DateTime) Then
                            If Not ultraGridColumn.MaskInput = ("{date} {longtime}") Then
                                ' Zeitformat!                        
                                ultraGridColumn.MaskInput = ("{date} {longtime}")
                                ultraGridColumn.MaskDataMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.Raw
                                ultraGridColumn.MaskDisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludeBoth
                            End If
                        End If
                    Next
                Next
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "UltraGrid1Init"

    ''' <summary>
    ''' Rebuilds both tables from the log file. For each log entry the stored CadFilename is
    ''' resolved against CamFile, and the file's current details and MD5 hash are filled in. The
    ''' status is then set: file absent gives missing; CAM file absent gives add; otherwise equal or
    ''' unequal by comparing CadHash with Hash. Example: CAM and CAD file both present with matching
    ''' hashes gives equal.
    ''' </summary>
    Public Sub DataLoad()
        Try
            ' Me.Text setzen
            Me.Text = Rm.GetString(Me.Name & "_Text", "CAD-Referenz") & " - [" & _CamFile & "]"

            ' Init
            Dim Value As String = String.Empty
            Dim camFilename As String = String.Empty
            Dim finfo As IO.FileInfo = Nothing
            Dim drCadCam As System.Data.DataRow = Nothing

            ' _ds, _dt
            If _dsOrg Is Nothing Then
                _dsOrg = New clsDsCamCadLog
            End If
            If _dtTmp Is Nothing Then
                _dtTmp = GetDataTable()
            End If

            _dsOrg.Clear()
            _dtTmp.Clear()

            ' checks
            Dim bFileExistsCam As Boolean = IO.File.Exists(_CamFile)
            ' fill dt
            If IO.File.Exists(_LogFile) Then
                _dsOrg.ReadXml(_LogFile)
                ' A missing log file or an empty dataset leaves both tables cleared, which shows
                ' an empty grid.
                If _dsOrg.Tables.Count > 0 Then
                    For Each drCamCadLog As DataRow In _dsOrg.Tables(0).Rows
                        camFilename = CType(drCamCadLog("CadFilename"), String)
                        Value = clsCamCadLog.GetCadFullFile(CamFile, camFilename)
                        finfo = New FileInfo(Value)
                        drCadCam = _dtTmp.NewRow
                        drCadCam("FullName") = finfo.FullName
                        drCadCam("Name") = finfo.Name
                        drCadCam("DirectoryName") = finfo.DirectoryName
                        drCadCam("Extension") = finfo.Extension
                        ' CamCadLog
                        drCadCam("CadFilename") = drCamCadLog("CadFilename")
                        drCadCam("CadHash") = drCamCadLog("CadHash")
                        drCadCam("CadUsername") = drCamCadLog("CadUsername")
                        drCadCam("CadLastWriteTime") = drCamCadLog("CadLastWriteTime")
                        ' CamFile
                        If finfo.Exists Then
                            drCadCam("CreationTime") = finfo.CreationTime
                            drCadCam("LastWriteTime") = finfo.LastWriteTime
                            drCadCam("LastAccessTime") = finfo.LastAccessTime
                            drCadCam("Length") = finfo.Length
                            drCadCam("Hash") = EvteVik.EvteVik.GetMD5HashFromFile(Value)

                            If bFileExistsCam Then
                                If drCadCam("CadHash").ToString = drCadCam("Hash").ToString Then
                                    drCadCam("CadStatus") = clsCamCadLog.enumCamCadLog.equal
                                Else
                                    drCadCam("CadStatus") = clsCamCadLog.enumCamCadLog.unequal
                                End If
                            Else
                                drCadCam("CadStatus") = clsCamCadLog.enumCamCadLog.add
                            End If
                        Else
                            ' pfad unter camfilename ungültig!
                            drCadCam("CadStatus") = clsCamCadLog.enumCamCadLog.missing
                        End If
                        ' FullName is the primary key, so Rows.Add throws if two log entries
                        ' resolve to the same path. The catch below then reports it and later
                        ' entries are not loaded.
                        _dtTmp.Rows.Add(drCadCam)
                    Next
                End If
            End If
            ' Accepting here marks the loaded state as unchanged, so the load itself does not
            ' count as an edit.
            _dsOrg.AcceptChanges()
            _dtTmp.AcceptChanges()

            ' Ensure the first visible row is active.
            UGrid.FirstVisibleRowActivate(Me.UltraGrid1)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "UltraToolbarsManager1"

    ''' <summary>
    ''' Dispatches on tool key. Refresh reloads from disk and discards any rows not yet saved.
    ''' Plugin keys are forwarded to the owner only when an active data row has a non-empty
    ''' FullName.
    ''' </summary>
    Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            If e.Tool.Key = "ToolCustomize" Then                                            ' Customize
                UltraTbsMngCustomize()
            ElseIf e.Tool.Key = "ToolRowsRefresh" Then                                      ' refresh
                DataLoad()
            ElseIf e.Tool.Key = "ToolSortOff" Then
                ' sort off
                UGrid.ClearAllSortedColumns(UltraGrid1)
            ElseIf e.Tool.Key = "ToolOfdCad" Then                                           ' Choose CamFile
                OfdCad()
            ElseIf e.Tool.Key = "ToolExplorer" Then                                         ' explorer
                Explorer()
            ElseIf e.Tool.Key = "ToolFileImport" Then                                       ' FileImport
                FileImport()
            ElseIf e.Tool.Key.StartsWith("PluginCtl") Then                                  ' Plugins
                ' sFileName
                Dim sFileName As String = String.Empty

                ' drActiv
                Dim drActiv As DataRow = GetActiveDataRow()
                If drActiv IsNot Nothing Then
                    sFileName = drActiv.Item("FullName").ToString
                End If

                ' okay
                If sFileName.Length > 0 Then
                    RaiseEvent ToolClick(Me, New ctlFilesEventArgs(e.Tool.Key, sFileName, _Machine, Me.Name, _IsMultiProgramCallFilename))
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "StatusStrip"

    ''' <summary>
    ''' The item names "Status" and "CbItem" are the keys that StatusStripText and CbMsgChecked look
    ''' up, so they must stay as set here. The "Status" label springs to fill the width, and "Space"
    ''' is a fixed 200-pixel label on the right.
    ''' </summary>
    Private Sub StatusStripInit()
        Try
            ' Status
            Dim o As ToolStripStatusLabel = Nothing
            o = New ToolStripStatusLabel
            o.Name = "Status"
            o.Spring = True
            o.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            o.Text = ""
            Me.StatusStrip1.Items.Add(o)

            ' checkboxes
            Dim cbMsg As New System.Windows.Forms.CheckBox
            cbMsg.Name = "CbMsg"
            cbMsg.Text = Rm.GetString("msg_Message", "Meldung")
            Dim cbHost As New ToolStripControlHost(cbMsg)
            cbHost.Name = "CbItem"
            StatusStrip1.Items.Add(cbHost)

            ' Space
            o = New ToolStripStatusLabel
            o.Name = "Space"
            o.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
            o.Text = ""
            o.BorderSides = ToolStripStatusLabelBorderSides.Left
            o.AutoSize = False
            o.Width = 200
            Me.StatusStrip1.Items.Add(o)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub StatusStripText(ByVal sText As String)
        Try
            StatusStrip1.Items("Status").Text = sText
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Runs on each row activation and currently only clears the status text.
    ''' </summary>
    Private Sub DataRefresh()
        Try
            StatusStripText("")
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGrid1_AfterRowActivate(ByVal sender As Object, ByVal e As EventArgs) Handles UltraGrid1.AfterRowActivate
        Try
            DataRefresh()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        Try
            RunClose()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Button.Click
        Try
            RunAccept()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when there is no active row or the active row is not a data row (for example
    ''' the filter row). Otherwise it returns the underlying `_dtTmp` row.
    ''' </summary>
    Private Function GetActiveDataRow() As DataRow
        With UltraGrid1
            If Not .ActiveRow Is Nothing AndAlso .ActiveRow.IsDataRow Then
                GetActiveDataRow = DirectCast(.ActiveRow.ListObject, System.Data.DataRowView).Row
            Else
                GetActiveDataRow = Nothing
            End If
        End With
    End Function

    ''' <summary>
    ''' The tick stops the timer first, so each Start yields a single update. It then passes the
    ''' active row's full path to the owning `frmData`, or clears its CAD-file controls when no data
    ''' row is active. DirectCast throws if the owner is another form type.
    ''' </summary>
    Private Sub TimerUpdate_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TimerUpdate.Tick
        Try
            TimerUpdate.Stop()

            ' row / kontext
            Dim drActiv As DataRow = GetActiveDataRow()

            ' owner
            Dim frmData As Camman.frmData = DirectCast(Owner, Camman.frmData)

            ' done
            If drActiv Is Nothing Then
                frmData.CamCadLogCtrlsClear(Rm.GetString("CamCadLogCadFile", "CAD-Datei"))
            Else
                Dim sFile As String = drActiv.Item("FullName").ToString
                frmData.CamCadLogCtrlsUpdate(Rm.GetString("CamCadLogCadFile", "CAD-Datei"), sFile)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "No Implementation"

    Private Sub UltraGrid1_DoubleClickRow(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.DoubleClickRowEventArgs) Handles UltraGrid1.DoubleClickRow
    End Sub

#End Region

#End Region

#Region "Data"

    ''' <summary>
    ''' Shared schema for the working table: file details, the current MD5 Hash, the CadStatus
    ''' number and the logged Cad* columns. The FullName primary key is what Rows.Find in
    ''' CadFilesAdd and DataSave uses, and what blocks duplicate paths.
    ''' </summary>
    Private Shared Function GetDataTable() As DataTable
        Dim dtTmp As New DataTable("FileInfo")
        With dtTmp
            .Columns.Add("FullName", GetType(String)).Caption = Rm.GetString("FileInfo.FullName", "Pfad")
            .Columns.Add("Name", GetType(String)).Caption = Rm.GetString("FileInfo.Name", "Name")
            .Columns.Add("DirectoryName", GetType(String)).Caption = Rm.GetString("FileInfo.DirectoryName", "Ordner")
            .Columns.Add("Extension", GetType(String)).Caption = Rm.GetString("FileInfo.Extension", "Typ")
            .Columns.Add("CreationTime", GetType(DateTime)).Caption = Rm.GetString("FileInfo.CreationTime", "Erstelldatum")
            .Columns.Add("LastWriteTime", GetType(DateTime)).Caption = Rm.GetString("FileInfo.LastWriteTime", "Änderungsdatum")
            .Columns.Add("LastAccessTime", GetType(DateTime)).Caption = Rm.GetString("FileInfo.LastAccessTime", "Letzter Zugriff")
            .Columns.Add("Length", GetType(Long)).Caption = Rm.GetString("FileInfo.Length", "Größe")
            .Columns.Add("Hash", GetType(String)).Caption = Rm.GetString("FileInfo.Hash", "Hash")
            .Columns.Add("CadStatus", GetType(Short)).Caption = Rm.GetString("FileInfo.CadStatus", "CAD-Status")
            .Columns.Add("CadFilename", GetType(String)).Caption = Rm.GetString("FileInfo.CadFilename", "CAD-Datei")
            .Columns.Add("CadHash", GetType(String)).Caption = Rm.GetString("FileInfo.CadHash", "CAD-Hash")
            .Columns.Add("CadUsername", GetType(String)).Caption = Rm.GetString("FileInfo.CadUsername", "CAD-Bearbeiter")
            .Columns.Add("CadLastWriteTime", GetType(DateTime)).Caption = Rm.GetString("FileInfo.CadLastWriteTime", "CAD-Änderungsdatum")

            .PrimaryKey = New DataColumn() {.Columns("FullName")}
        End With
        Return dtTmp
    End Function

#Region "Check"

    ''' <summary>
    ''' Returns 0 instead of throwing when `_dtTmp` has not been created yet.
    ''' </summary>
    Public Function GetCadFilesCount() As Integer
        Try
            GetCadFilesCount = _dtTmp.Rows.Count
        Catch ex As Exception
            GetCadFilesCount = 0
        End Try
    End Function

#End Region

#Region "Check"

    ''' <summary>
    ''' Lets the user pick several CAD files, filtered by the "PepsFileImportExts" setting. For a
    ''' setting such as "*.dxf", the filter becomes "(*.dxf)|*.dxf". The folder of the first chosen
    ''' file is stored as the next initial directory.
    ''' </summary>
    Public Sub OfdCad()
        Try
            ' sDirectoryName
            Dim sDirectoryName As String = StU("PepsCamCadLogInitialDirectory", "")

            ' sFilter
            Dim sFilter As String = StA("PepsFileImportExts", Nothing)

            ' ofd
            Dim ofd As New OpenFileDialog
            ofd.Title = Rm.GetString("ToolOfdCad_Caption", "CAD-Datei wählen")
            ofd.Filter = String.Format("({0})|{0}", sFilter)
            ofd.Multiselect = True
            If sDirectoryName.Length > 0 Then
                ofd.InitialDirectory = sDirectoryName
            End If

            If ofd.ShowDialog(Me) = DialogResult.OK Then
                Dim oFileNames() As String = ofd.FileNames
                CadFilesAdd(oFileNames)
                ' sDirectoryName merken (initial directory)
                If oFileNames.Count > 0 Then
                    StU("PepsCamCadLogInitialDirectory", Nothing) = IO.Path.GetDirectoryName(oFileNames(0))
                End If
            End If
            ofd = Nothing
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub Explorer()
        Try
            Dim ultraGridRow As Infragistics.Win.UltraWinGrid.UltraGridRow = Me.UltraGrid1.ActiveRow
            If ultraGridRow Is Nothing Then
                Return
            End If
            ' Comparing the Boolean with 0 is true only for False, so filter and other non-data
            ' rows are skipped.
            If ultraGridRow.IsDataRow = 0 Then
                Return
            End If
            ' sFileName
            Dim sFileName As String = CType(ultraGridRow.Cells("FullName").Value, String)
            ' Explorer
            Pro.ShellExplorer(sFileName)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Imports the active row's CAD file into the CAM file through `clsPeps.FileImportCad`. Only on
    ''' success is the row marked equal, with its stored name made relative to the CAM file. The
    ''' current hash and write time become the logged values, and the log is saved at once.
    ''' </summary>
    Private Sub FileImport()
        Try
            ' Ultra
            Dim ultraGridRow As Infragistics.Win.UltraWinGrid.UltraGridRow = Me.UltraGrid1.ActiveRow
            If ultraGridRow Is Nothing Then
                Return
            End If
            If ultraGridRow.IsDataRow = 0 Then
                Return
            End If
            ' Datarow
            Dim drCadCam As DataRow = DirectCast(ultraGridRow.ListObject, System.Data.DataRowView).Row
            Dim FilenameCad As String = CStr(drCadCam("FullName"))

            ' import
            If clsPeps.FileImportCad(_CamFile, FilenameCad) Then
                ' drCadCam als OK makieren
                drCadCam("CadStatus") = clsCamCadLog.enumCamCadLog.equal
                drCadCam("CadFilename") = clsCamCadLog.GetCadFilenameRelative(_CamFile, FilenameCad)
                drCadCam("CadHash") = drCadCam("Hash")
                drCadCam("CadUsername") = EvteVik.EvteVik.Username
                drCadCam("CadLastWriteTime") = drCadCam("LastWriteTime")

                drCadCam.AcceptChanges()

                Me.DataSave2()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "Run"

    Private Sub RunClose()
        Try
            Me.DialogResult = Windows.Forms.DialogResult.Cancel

            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing unless both file paths are set. With the message box checked, it lists unequal
    ''' and missing rows and lets the user cancel. It then collects all add rows into `_CadFiles`
    ''' and raises "ToolProgramCall". The event is raised even when the table is empty, with an
    ''' empty list.
    ''' </summary>
    Private Sub RunAccept()
        Try
            ' Check
            If _LogFile.Length = 0 Then Exit Sub
            If _CamFile.Length = 0 Then Exit Sub

            If CbMsgChecked Then
                ' DataCheck, Unequal
                ' Status
                Dim iCadStatus As Integer = 0
                Dim StrCadStatus As String = ""
                Dim sCadFile As String = ""
                Dim iLenCadFile As Integer = 0
                ' Unequals
                Dim lUnequals As New List(Of List(Of String))
                For Each drCadCam As DataRow In Me._dtTmp.Rows
                    iCadStatus = CInt(Val(drCadCam("CadStatus").ToString))
                    StrCadStatus = Rm.GetString("CadStatus_" & CStr(iCadStatus), "?")
                    sCadFile = drCadCam("Name").ToString
                    ' The padding width is the longest Name over all rows, not only the listed
                    ' ones, so the colons line up in the monospaced box. Example: longest name
                    ' "part12.dxf" (10 chars) pads "a.dxf" to "a.dxf     : ungleich".
                    If iLenCadFile < sCadFile.Length Then
                        iLenCadFile = sCadFile.Length
                    End If
                    If iCadStatus = clsCamCadLog.enumCamCadLog.unequal Then
                        lUnequals.Add(New List(Of String)(New String() {sCadFile, StrCadStatus}))
                    ElseIf iCadStatus = clsCamCadLog.enumCamCadLog.missing Then
                        lUnequals.Add(New List(Of String)(New String() {sCadFile, StrCadStatus}))
                    Else
                    End If
                Next

                ' Unequals
                If lUnequals.Count > 0 Then
                    ' message
                    Dim sMessage As New System.Text.StringBuilder
                    For Each lUnequal As List(Of String) In lUnequals
                        sMessage.AppendLine(String.Format("{0} : {1}", lUnequal.Item(0).PadRight(iLenCadFile, " "c), lUnequal.Item(1)))
                    Next

                    ' dlg for message
                    ' form
                    Dim frmInfo As New Camman.dlgInfo
                    With frmInfo
                        .Name = "dlgCamCadLogMsg"
                        .Text = Rm.GetString(Me.Name & "_Text", "CAD-Referenz") & " - [" & _CamFile & "]"
                        .Icon = Rm.GetIcon("ToolCamCadLog")
                        .OK_Button.Visible = False
                        .Ignor_Button.Visible = True
                    End With
                    ' tbx
                    Dim tbx As New System.Windows.Forms.TextBox
                    frmInfo.Panel1.Controls.Add(tbx)
                    tbx.Font = New Drawing.Font("Consolas", 10)
                    tbx.Dock = DockStyle.Fill
                    tbx.WordWrap = False
                    tbx.Multiline = True
                    tbx.ScrollBars = ScrollBars.Vertical
                    tbx.Text = sMessage.ToString
                    ' message
                    Dim dlgResult As DialogResult = frmInfo.ShowDialog(Me)
                    Dim tbxFont As Drawing.Font = tbx.Font
                    frmInfo.Dispose()
                    tbxFont.Dispose()
                    If dlgResult = DialogResult.Cancel Then
                        Exit Sub
                    End If
                End If
            End If

            ' zu kopierende Files
            _CadFiles.Clear()

            If _dtTmp.Rows.Count = 0 Then
                RaiseEvent ToolClick(Me, New ctlFilesEventArgs("ToolProgramCall", _CamFile, _Machine, Me.Name, _IsMultiProgramCallFilename, _CadFiles))
                Exit Sub
            End If

            For Each drCadCam As DataRow In _dtTmp.Rows
                If drCadCam("CadStatus") = clsCamCadLog.enumCamCadLog.add Then
                    _CadFiles.Add(drCadCam("FullName"))
                End If
            Next

            RaiseEvent ToolClick(Me, New ctlFilesEventArgs("ToolProgramCall", _CamFile, _Machine, Me.Name, _IsMultiProgramCallFilename, _CadFiles))
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "DragDrop"

    ''' <summary>
    ''' Accepts only file drops, shown as a copy. Other data leaves the effect at None, so no drop
    ''' occurs.
    ''' </summary>
    Private Sub dlgCamCadImp_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        Try
            If e.Data.GetDataPresent(DataFormats.FileDrop) Then
                e.Effect = DragDropEffects.Copy
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub dlgCamCadImp_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        Try
            Dim oFileNames() As String = DirectCast(e.Data.GetData(DataFormats.FileDrop), String())
            CadFilesAdd(oFileNames)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Adds each file whose extension matches the "PepsFileImportExts" filter and whose full path
    ''' is not already a row. New rows start as add, with CadHash equal to the current hash and a
    ''' name relative to CamFile. Nothing is written to the log here; that happens on the next
    ''' DataSave or DataSave2. Exceptions go to the calling handler's catch.
    ''' </summary>
    Private Sub CadFilesAdd(ByVal fs() As String)
        ' sFilter
        Dim sFilter As String = StA("PepsFileImportExts", Nothing)
        Dim drCadCam As DataRow = Nothing
        For Each f As String In fs
            Dim finfo As FileInfo = New FileInfo(f)
            If MelneNor.Text.StrLikeVal(finfo.Extension, sFilter) Then
                If _dtTmp.Rows.Find(finfo.FullName) Is Nothing Then
                    drCadCam = _dtTmp.NewRow
                    drCadCam("FullName") = finfo.FullName
                    drCadCam("Name") = finfo.Name
                    drCadCam("DirectoryName") = finfo.DirectoryName
                    drCadCam("Extension") = finfo.Extension
                    drCadCam("CreationTime") = finfo.CreationTime
                    drCadCam("LastWriteTime") = finfo.LastWriteTime
                    drCadCam("LastAccessTime") = finfo.LastAccessTime
                    drCadCam("Length") = finfo.Length
                    drCadCam("Hash") = EvteVik.EvteVik.GetMD5HashFromFile(finfo.FullName)
                    drCadCam("CadStatus") = clsCamCadLog.enumCamCadLog.add
                    drCadCam("CadFilename") = clsCamCadLog.GetCadFilenameRelative(_CamFile, finfo.FullName)
                    drCadCam("CadHash") = drCadCam("Hash")
                    drCadCam("CadUsername") = EvteVik.EvteVik.Username
                    drCadCam("CadLastWriteTime") = finfo.LastWriteTime
                    _dtTmp.Rows.Add(drCadCam)
                End If
            End If
        Next
        _dtTmp.AcceptChanges()
    End Sub

#End Region

#Region "Save"

    ''' <summary>
    ''' Marks every file passed on by the last RunAccept as equal, looked up by FullName, then
    ''' saves. Paths no longer in the table are skipped.
    ''' </summary>
    Public Sub DataSave()
        Try
            Dim drCadCam As System.Data.DataRow = Nothing
            For Each sCadFile As String In _CadFiles
                drCadCam = Me._dtTmp.Rows.Find(sCadFile)
                If drCadCam IsNot Nothing Then
                    drCadCam("CadStatus") = clsCamCadLog.enumCamCadLog.equal
                End If
            Next

            ' daten speichern
            _dtTmp.AcceptChanges()
            Me.DataSave2()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Merging into a fresh `clsDsCamCadLog` with MissingSchemaAction.Ignore keeps only the columns
    ''' that dataset defines, so the extra file columns are not written. The file is touched only
    ''' when the XML differs from `_dsOrg`: an empty result deletes the log, otherwise the folder is
    ''' created and the log rewritten. `_dsOrg` is then synced to the saved state.
    ''' </summary>
    Public Sub DataSave2()
        Try
            Dim ds As New clsDsCamCadLog
            ds.Tables(0).Merge(_dtTmp, False, System.Data.MissingSchemaAction.Ignore)
            ds.AcceptChanges()

            If Not ds.GetXml = _dsOrg.GetXml Then
                If ds.Tables(0).Rows.Count = 0 Then
                    If IO.File.Exists(_LogFile) Then
                        EvteVik.EvteVik.FileDelete(_LogFile, True)
                    End If
                Else
                    EvteVik.EvteVik.FileDirectoryCreate(_LogFile)
                    ds.WriteXml(_LogFile)
                End If

                _dsOrg.Clear()
                _dsOrg.Merge(ds)
                _dsOrg.AcceptChanges()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "Toolbar"

    ''' <summary>
    ''' Reads and writes the check box hosted in the status strip. The getter returns False and the
    ''' setter does nothing while the "CbItem" host does not exist, for example before
    ''' StatusStripInit.
    ''' </summary>
    Private Property CbMsgChecked() As Boolean
        Get
            Try
                Return CType(CType(Me.StatusStrip1.Items("CbItem"), System.Windows.Forms.ToolStripControlHost).Control, System.Windows.Forms.CheckBox).Checked
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                CType(CType(Me.StatusStrip1.Items("CbItem"), System.Windows.Forms.ToolStripControlHost).Control, System.Windows.Forms.CheckBox).Checked = Value
            Catch ex As Exception
            End Try
        End Set
    End Property

#End Region

#End Region

End Class
