' Shows an XML document stored in one column of the host form's data view as an editable grid, and
' writes grid edits back into that column. The host sets Plugin, then calls Init and then
' LoadLayout. LoadLayout binds Text to the column, so each value arriving through the binding is
' parsed into the dataset _objDs that the grid shows. Row updates, cancels and deletes call
' DataUpdate, which serializes _objDs into _Text and pushes it to the column with WriteValue.
' Toolbar tools, popups and ribbon tabs are built from keyed dictionaries, and layouts and
' settings are saved under file names made from the form name and the control name.
Imports MelneNorResources
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports System
Imports System.ComponentModel
Imports System.IO
Imports System.Windows.Forms
Imports System.Xml
Imports System.Reflection

''' <summary>
''' Text is the designer's default binding property; it is also the only property SetDataBinding
''' binds.
''' </summary>
<System.ComponentModel.DefaultBindingProperty("Text")> Public Class PluginCtlMemoUgView
    Implements INotifyPropertyChanged

#Region "GicTools Variables"

#Region "General Plugin Events and Properties"

#Region "Variables and Properties"

    Dim myHost As PluginIface.PluginCtlIface.IPluginHost = Nothing
    Public Property PluginHost() As PluginIface.PluginCtlIface.IPluginHost
        Get
            Return myHost
        End Get
        Set(ByVal Value As PluginIface.PluginCtlIface.IPluginHost)
            myHost = Value
        End Set
    End Property

    ''' <summary>
    ''' GetParentForm and SetPluginParentCtrlCaption both dereference this, so it must be set before
    ''' LoadLayout runs.
    ''' </summary>
    Dim myPlugin As PluginIface.PluginCtlIface.IPlugin = Nothing
    Public Property Plugin() As PluginIface.PluginCtlIface.IPlugin
        Get
            Return myPlugin
        End Get
        Set(ByVal Value As PluginIface.PluginCtlIface.IPlugin)
            myPlugin = Value
        End Set
    End Property

    ''' <summary>
    ''' Created at the end of UltraTbsMngInit for the toolbars manager. The field keeps a reference
    ''' to it for the control's lifetime.
    ''' </summary>
    Private _UTbsMngEvent As MelneNor.UTbsMngEvent

    Dim _Filename As String = String.Empty
    Public Property Filename() As String
        Get
            Return _Filename
        End Get
        Set(ByVal value As String)
            ' The assigned value is never stored; the setter re-reads the name from the host form.
            ' That is why ToolRefresh's "Filename = _Filename" works as a reload. It needs
            ' _pluginParent, so it only works after LoadLayout, and it does nothing while
            ' _InActionDelete is set.
            If (Not _InActionDelete) Then
                _Filename = _pluginParent.FilenameGet()
                If (_Filename.Length <= 0) Then
                    SetPluginParentCtrlCaption()
                End If
            End If
        End Set
    End Property
    Private _DisplayMode As Integer = 0
    Private _InActionDelete As Boolean = False
    Private _fileQueue As String = ""
    Private _fileQueueBgw As String = ""
    ''' <summary>
    ''' Holds the parsed XML. It is created in LoadLayout, filled by the Text setter, bound to the
    ''' grid through its first table, and serialized again by DataUpdate.
    ''' </summary>
    Private _objDs As clsDs = Nothing

    Dim _Parameter As String
    Public Property Parameter() As String
        Get
            Return _Parameter
        End Get
        Set(ByVal Value As String)
            _Parameter = Value
        End Set
    End Property

    Dim _Id As String
    Public Property Id() As String
        Get
            Return _Id
        End Get
        Set(ByVal Value As String)
            _Id = Value
        End Set
    End Property

#End Region

#Region "Page Load and Close"

    ''' <summary>
    ''' Errors here and in most handlers below are shown in a critical message box instead of being
    ''' raised to the host.
    ''' </summary>
    Private Sub PluginCtlMemoUgView_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Me.SuspendLayout()

            Me.ResumeLayout()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#End Region

    Private _DataCnnKey1 As String = String.Empty
    ''' <summary>
    ''' Set by a right click in the grid's header or cell area, and passed to the column property
    ''' dialog by ToolPropertyColumns.
    ''' </summary>
    Private _BandIndex As Integer = 0
    ''' <summary>
    ''' _frmName and _ComDocsAppUserDir, together with the control and part names, make layout file
    ''' names such as "{form}_{control}_UltraToolbarsManager1.xml".
    ''' </summary>
    Private _frmName As String = ""
    Private _ComDocsAppUserDir As String = ""
    ''' <summary>
    ''' The host form found by GetParentForm in LoadLayout. It is Nothing until then, and the
    ''' caption, binding and reflection helpers all go through it.
    ''' </summary>
    Private _pluginParent As PluginIface.IFrmData = Nothing

#End Region

#Region "Handler: UltraGrid_MouseUp"

    ''' <summary>
    ''' Chooses an action from the grid element last entered by the mouse: a popup menu, committing
    ''' a row, or toggling expansion.
    ''' </summary>
    Private Sub UltraGrid_MouseUp(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseUp
        Try
            Dim ug As Infragistics.Win.UltraWinGrid.UltraGrid = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            ' Gives the grid the focus first, so the popup commands that follow act on the grid
            ' the user clicked.
            Me.ActiveControl = ug

            ' Get the UIElement of the control that was clicked on.
            Dim eleClicked2 As Infragistics.Win.UIElement = ug.DisplayLayout.UIElement.LastElementEntered
            If eleClicked2 Is Nothing Then Exit Sub
            ' Each of these context lookups returns Nothing when the element is not part of a
            ' column header or a cell.
            Dim ch As Infragistics.Win.UltraWinGrid.ColumnHeader = CType(eleClicked2.GetContext(GetType(Infragistics.Win.UltraWinGrid.ColumnHeader)), Infragistics.Win.UltraWinGrid.ColumnHeader)
            Dim cell As Infragistics.Win.UltraWinGrid.UltraGridCell = CType(eleClicked2.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridCell)), Infragistics.Win.UltraWinGrid.UltraGridCell)

            ' A click outside any cell ends cell editing, so a pending cell edit is not left open
            ' under a popup.
            If IsNothing(cell) Then
                ' Leave EditMode:
                ug.PerformAction(UltraGridAction.ExitEditMode)
            End If
            ' Right clicks in the row selector header, the region intersection or the cell area
            ' all open the same property popup.
            If TypeOf eleClicked2 Is Infragistics.Win.UltraWinGrid.RowSelectorHeaderUIElement Or
            TypeOf eleClicked2 Is Infragistics.Win.UltraWinGrid.RowColRegionIntersectionUIElement Or
            TypeOf eleClicked2 Is Infragistics.Win.UltraWinGrid.RowCellAreaUIElement Then
                If e.Button = System.Windows.Forms.MouseButtons.Right Then
                    ' The band is taken from the exact click point. With no band there, the index
                    ' falls back to 0. With no element at all, the index from the previous click
                    ' is kept.
                    Dim element2 As Infragistics.Win.UIElement = ug.DisplayLayout.UIElement.ElementFromPoint(e.Location)
                    If Not element2 Is Nothing Then
                        Dim Band As UltraGridBand = CType(element2.GetContext(GetType(UltraGridBand)), UltraGridBand)
                        If Not Band Is Nothing Then
                            _BandIndex = Band.Index
                        Else
                            _BandIndex = 0
                        End If
                    End If
                    UltraToolbarsManager1.ShowPopup("MenuPopupProperty1")
                End If

            ElseIf TypeOf eleClicked2 Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement Then
                If e.Button = System.Windows.Forms.MouseButtons.Right Then

                    ' The popup is chosen by the active row, not by the row under the pointer, and
                    ' only rows of the top band get the rows popup.
                    Dim ActiveRow2 As Infragistics.Win.UltraWinGrid.UltraGridRow = ug.ActiveRow
                    If ActiveRow2 Is Nothing Then Exit Sub

                    If ActiveRow2.Band.Index = 0 Then
                        UltraToolbarsManager1.ShowPopup("MenuPopupRows1")
                    End If
                Else
                    ' A non-right click on a row selector commits the row's pending edits to the
                    ' dataset, which leads to the row update handlers below.
                    ug.UpdateData()
                End If

            ElseIf TypeOf eleClicked2 Is Infragistics.Win.TextUIElement And Not ch Is Nothing Then
                If e.Button = System.Windows.Forms.MouseButtons.Right Then
                    UltraToolbarsManager1.ShowPopup("MenuPopupColumn1")
                End If

            ElseIf TypeOf eleClicked2 Is Infragistics.Win.UltraWinGrid.ExpansionIndicatorUIElement Then
                ' Middle and right clicks on an expansion indicator call the same helper and
                ' differ only in the last argument, 0 or 1.
                If e.Button = System.Windows.Forms.MouseButtons.Middle Then
                    MelneNor.UGrid.GetExpandToggle(UltraGrid1, CType(eleClicked2, Infragistics.Win.UltraWinGrid.ExpansionIndicatorUIElement).Row, 0)
                ElseIf e.Button = System.Windows.Forms.MouseButtons.Right Then
                    MelneNor.UGrid.GetExpandToggle(UltraGrid1, CType(eleClicked2, Infragistics.Win.UltraWinGrid.ExpansionIndicatorUIElement).Row, 1)
                End If

            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

#End Region

#Region "Handler: UltraGrid_AfterCell/Rows_Update"

    ''' <summary>
    ''' Any cell change switches the row selector images to the edit set through the DataEdit
    ''' setter. Exceptions in these grid event handlers are swallowed.
    ''' </summary>
    Private Sub UltraGrid_AfterCellUpdate(sender As Object, e As CellEventArgs) Handles UltraGrid1.AfterCellUpdate
        Try
            DataEdit = True
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Deleting, cancelling or committing rows pushes the XML back to the bound column at once.
    ''' DataUpdate itself skips the write when events are off, the pane is read-only, or no binding
    ''' exists.
    ''' </summary>
    Private Sub UltraGrid_AfterRowsDeleted(sender As Object, e As System.EventArgs) Handles UltraGrid1.AfterRowsDeleted
        Try
            DataUpdate()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub UltraGrid_AfterRowCancelUpdate(sender As Object, e As RowEventArgs) Handles UltraGrid1.AfterRowCancelUpdate
        Try
            DataUpdate()
        Catch ex As Exception

        End Try
    End Sub
    Private Sub UltraGrid_AfterRowUpdate(sender As Object, e As RowEventArgs) Handles UltraGrid1.AfterRowUpdate
        Try
            DataUpdate()
        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Init/Exit UserControl"

    ''' <summary>
    ''' Reading DataMember and XmlDsSchema here computes and caches both before LoadLayout needs
    ''' them. For example, the cached DataMember names the column that SetDataBinding binds.
    ''' </summary>
    Public Sub Init(ByVal strFrmName As String, ByVal strComDocsAppUserDir As String)

        Try
            _frmName = strFrmName
            _ComDocsAppUserDir = strComDocsAppUserDir
            _DataMember = DataMember
            _XmlDsSchema = XmlDsSchema

            '--- use MelneNorSettings
            Dim x As String = EvteVik.EvteVik.AllUserSettingsFile
            ' Three settings stores are created from their files: all-user, per-user and
            ' camera-specific. Every later read of StA, StU and StACam in this file uses these
            ' instances.
            clsGlobal.StA = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile)
            clsAllUserSettings.SettingsDefault(clsGlobal.StA)
            clsGlobal.StU = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.UserSettingsFile)
            clsGlobal.StACam = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFileCam)

            ' The global read-only flag is only read from the settings when a schema file exists,
            ' and it defaults to True. Without a schema, clsGlobal.DataReadOnly keeps whatever
            ' value it had.
            If _XmlDsSchema IsNot Nothing Then
                clsGlobal.DataReadOnly = CBool(clsGlobal.StA("DataReadOnly", True))
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Called by the host after Init: finds the host form, binds the pane to the memo column of its
    ''' view and sets up toolbars and grid.
    ''' </summary>
    Public Sub LoadLayout()
        Try
            ' Needs Plugin already set; the result can be Nothing if the host form does not
            ' implement IFrmData and has no owner.
            _pluginParent = GetParentForm()
            ' _objDs has to exist before SetDataBinding: adding the binding sets Text, whose setter
            ' reads the XML into _objDs.
            _objDs = New clsDs(_XmlDsSchema)
            SetDataBinding()
            ' SettingUpdate must come after UltraGrid1Init. Its DataReadOnly setter changes the
            ' add, delete and update permissions, which the default branch of UltraGrid1Init would
            ' otherwise reset to editable.
            UltraTbsMngInit()
            UltraGrid1Init()
            SettingUpdate()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Saves the toolbar and grid layouts and the row and splitter settings only when
    ''' clsGlobal.LayoutSave is set. The user settings and missing string resources are saved in
    ''' every case.
    ''' </summary>
    Public Sub SaveLayout()

        Try
            If clsGlobal.LayoutSave Then
                Dim xmlfile As String = ""

                '----- Layout defaults for all
                xmlfile = Path.Combine(_ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", _frmName, Me.Name, "UltraToolbarsManager1"))
                UltraToolbarsManager1.SaveAsXml(xmlfile, True)

                If _XmlDsSchema IsNot Nothing Then
                    ' The grid layout goes to EvteVik's ComDocsAppUserDir, not _ComDocsAppUserDir,
                    ' and UltraGrid1Init reads it back from the same place.
                    xmlfile = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", _frmName, Me.Name, UltraGrid1.Name))
                    UltraGrid1.DisplayLayout.SaveAsXml(xmlfile)
                    ' The key is "{Name}.UltraGrid1.RowHeight". For a control named
                    ' PluginCtlMemoUgView it is "PluginCtlMemoUgView.UltraGrid1.RowHeight", the
                    ' same key UltraGrid1Init builds from ug.Name.
                    If UltraGrid1.DisplayLayout.Rows.FilterRow IsNot Nothing Then clsGlobal.StU(Me.Name + ".UltraGrid1.RowHeight") = UltraGrid1.DisplayLayout.Rows.FilterRow.Height

                End If

                clsGlobal.StU(Me.Name + ".SplitterDistance") = SplitContainer1.SplitterDistance
            End If

            'Save UserSettings
            clsGlobal.StU.Save()

            'Save Missing StrResources
            clsGlobal.RmI.SaveMissingStrResources()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

#End Region

#Region "Init/Exit Tool Manager and Ultragrid"

#Region "Init Tool Manager"

    ''' <summary>
    ''' Describes every tool by key in one dictionary and hands it, with the popup and ribbon
    ''' definitions, to the shared toolbar initializer. The keys here must match the ShowPopup calls
    ''' and the keys tested in ToolClick.
    ''' </summary>
    Private Sub UltraTbsMngInit()
        Try
            Dim t As New Dictionary(Of String, MelneNor.cUT)

            'ToolÃ¶berlegungen:
            '- ToolMenu/PopupMenu/RibbonGroup helfen zwar bei Localize(), liefern aber wenig zusaetzliche Vorteile
            '- aber: alle Tools in einem Dic haeufen erleichtert Massenbearbeitung, z.B. locale Umschaltung
            '        selbst wenn es nur ein local plugin gibt, kann es selbst schon unterschiedlich lokal sitzen,
            '        z.B. als PluginVeh, als PluginHnt, als SubUG usw.
            '        solche locals extra kennzeichnen?
            '        alle locals in 1 Dic? Als Get von Text liefern localer und sonst englischer Text
            '        alle erstmal in ein Dic, bei Init(), aufteilen?
            '        Dic\dic\DLNG => welche + ENu?
            'im <2020 Layout wie immer fuer Menue ohne Group:
            t.Add("ToolCustomize", New MelneNor.cUT(MelneNor.enumToolType.ButtonTool, ToolDisplayStyle.ImageOnly, Shortcut.F4, False))
            t.Add("ToolSortOff", New MelneNor.cUT(MelneNor.enumToolType.ButtonTool, ToolDisplayStyle.ImageOnly, Shortcut.None, False))
            t.Add("ToolRefresh", New MelneNor.cUT(MelneNor.enumToolType.ButtonTool, ToolDisplayStyle.ImageOnly, Shortcut.F5, False))

            t.Add("ToolReportXlsx", New MelneNor.cUT(MelneNor.enumToolType.ButtonTool, ToolDisplayStyle.ImageOnly, Shortcut.None, False))

            t.Add("ToolPropertyColumns", New MelneNor.cUT(MelneNor.enumToolType.ButtonTool, ToolDisplayStyle.ImageOnly, Shortcut.None, False))
            t.Add("ToolPropertyGrid", New MelneNor.cUT(MelneNor.enumToolType.ButtonTool, ToolDisplayStyle.ImageOnly, Shortcut.None, False))
            t.Add("ToolDataSetWriteXmlSchema", New MelneNor.cUT(MelneNor.enumToolType.ButtonTool, ToolDisplayStyle.ImageOnly, Shortcut.None, False))

            ' A popup lists tool keys from the dictionary above, each paired with a
            ' DefaultableBoolean flag that the shared initializer consumes.
            t.Add("MenuPopupProperty1", New MelneNor.cUT(MelneNor.enumToolType.Popup, ToolDisplayStyle.ImageOnly, Shortcut.None, False,
                                                       New List(Of MelneNor.cUTP) From
                                                       {
                                                           New MelneNor.cUTP("ToolSortOff", DefaultableBoolean.Default),
                                                           New MelneNor.cUTP("ToolPropertyColumns", DefaultableBoolean.True),
                                                           New MelneNor.cUTP("ToolPropertyGrid", DefaultableBoolean.Default),
                                                           New MelneNor.cUTP("ToolDataSetWriteXmlSchema", DefaultableBoolean.True)
                                                       }))
            t.Add("MenuPopupRows1", New MelneNor.cUT(MelneNor.enumToolType.Popup, ToolDisplayStyle.ImageOnly, Shortcut.None, False,
                                                   New List(Of MelneNor.cUTP) From
                                                       {
                                                           New MelneNor.cUTP("ToolReportXlsx", DefaultableBoolean.Default)
                                                       }))
            t.Add("MenuPopupColumn1", New MelneNor.cUT(MelneNor.enumToolType.Popup, ToolDisplayStyle.ImageOnly, Shortcut.None, False,
                                                     New List(Of MelneNor.cUTP) From
                                                         {
                                                            New MelneNor.cUTP("ToolSortOff", DefaultableBoolean.Default)
                                                         }))

            'UltraToolbar
            Dim tbs As New Dictionary(Of String, MelneNor.cUB)

            'RibbonTab
            Dim tabs As Dictionary(Of String, MelneNor.cURT) = UltraTbsMngInitRibbon()

            'CustomHandlerKey
            Dim ck As New List(Of String)

            'Layout
            Dim UltraTbsMngXmlFile As String = Path.Combine(_ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", _frmName, Me.Name, "UltraToolbarsManager1"))

            'Init
            MelneNor.UTbsMng.Init(UltraToolbarsManager1, t, tbs, tabs, UltraTbsMngXmlFile, ck)

            'Localize
            MelneNor.UTbsMng.Localize(UltraToolbarsManager1, clsGlobal.RmI, "PluginCtlMemoUgView")

            ' Customizing is allowed only after initialization and localization. The restore point
            ' is then taken from this loaded and localized state.
            UltraToolbarsManager1.ToolbarSettings.AllowCustomize = Infragistics.Win.DefaultableBoolean.True
            UltraToolbarsManager1.CreateRestorePoint()

            _UTbsMngEvent = New MelneNor.UTbsMngEvent(UltraToolbarsManager1)

        Catch ex As Exception
            MsgBox(ex.Message + vbCrLf + ex.StackTrace, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Builds three ribbon tabs of named groups. Each group lists tool keys, and all of them appear
    ''' in the tool dictionary built in UltraTbsMngInit.
    ''' </summary>
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, MelneNor.cURT)
        Dim t As New Dictionary(Of String, MelneNor.cURT)

        Dim g1 As New Dictionary(Of String, MelneNor.cURTG)
        g1.Add("RibbonTabTool_Edit", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP) From
                                                        {
                                                           New MelneNor.cUTP("ToolRefresh", Infragistics.Win.DefaultableBoolean.False)
                                                       }))
        g1.Add("RibbonTabTool_Filter", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP) From
                                                        {
                                                            New MelneNor.cUTP("ToolSortOff", Infragistics.Win.DefaultableBoolean.False)
                                                       }))
        t.Add("RibbonTabTool", New MelneNor.cURT(False, g1))

        Dim g2 As New Dictionary(Of String, MelneNor.cURTG)
        g2.Add("RibbonTabLayout_Common", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP) From
                                                        {
                                                            New MelneNor.cUTP("ToolPropertyColumns", DefaultableBoolean.False),
                                                            New MelneNor.cUTP("ToolPropertyGrid", DefaultableBoolean.False),
                                                            New MelneNor.cUTP("ToolDataSetWriteXmlSchema", DefaultableBoolean.False)
                                                            }))
        g2.Add("RibbonTabLayout_Menu", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP) From
                                                        {
                                                            New MelneNor.cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.False)
                                                       }))
        t.Add("RibbonTabLayout", New MelneNor.cURT(False, g2))

        Dim g3 As New Dictionary(Of String, MelneNor.cURTG)
        g3.Add("RibbonTabExtras_Report", New MelneNor.cURTG(False, New List(Of MelneNor.cUTP) From
                                                        {
                                                            New MelneNor.cUTP("ToolReportXlsx", Infragistics.Win.DefaultableBoolean.False)
                                                       }))
        t.Add("RibbonTabExtras", New MelneNor.cURT(False, g3))

        Return t

    End Function

#End Region

#Region "Init UltraGrid"

    ''' <summary>
    ''' Uses one of two setups. The saved XML layout is used only when a schema exists, the dataset
    ''' has a table and the layout file exists. Otherwise a default multi-band, editable layout is
    ''' built in code.
    ''' </summary>
    Private Sub UltraGrid1Init()
        Try
            Dim ug As UltraGrid = Me.UltraGrid1
            Dim xmlfile As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", _frmName, Me.Name, ug.Name))

            ' _objDs is dereferenced here, so LoadLayout has to create it before calling this
            ' method.
            If _XmlDsSchema IsNot Nothing AndAlso _objDs.Tables.Count > 0 AndAlso File.Exists(xmlfile) Then
                With ug
                    .Dock = DockStyle.Fill
                    .Text = ""
                    ' The data is bound before the layout loads, so the saved column settings
                    ' apply to bands that already exist.
                    .SetDataBinding(_objDs, _objDs.Tables(0).TableName)
                    .DisplayLayout.LoadFromXml(xmlfile)

                    'Setting RowHeight from UserSetting to GridLayout
                    Dim rowHeight As Integer = CInt(clsGlobal.StU(Me.Name + "." + ug.Name + ".RowHeight", 0))
                    ' A stored height of 0, the default when nothing was saved, leaves the filter
                    ' row height from the layout unchanged.
                    If rowHeight > 0 AndAlso .DisplayLayout.Rows.FilterRow IsNot Nothing Then .DisplayLayout.Rows.FilterRow.Height = rowHeight

                    MelneNor.UGrid.DefaultRowAppearanceGeneral(ug, clsGlobal.StACam)
                    MelneNor.UGrid.UseFixedHeaders(ug)

                    .DisplayLayout.Override.CellMultiLine = DefaultableBoolean.False

                End With

            Else
                With ug

                    .Dock = DockStyle.Fill
                    .Text = ""

                    .DisplayLayout.ViewStyle = ViewStyle.MultiBand
                    .DisplayLayout.ViewStyleBand = ViewStyleBand.Vertical
                    .DisplayLayout.Override.AllowAddNew = AllowAddNew.TemplateOnBottom
                    .DisplayLayout.Override.AllowDelete = DefaultableBoolean.True
                    .DisplayLayout.Override.AllowUpdate = DefaultableBoolean.True
                    .DisplayLayout.Override.AllowMultiCellOperations = AllowMultiCellOperation.All
                    .DisplayLayout.Override.RowSelectors = DefaultableBoolean.True
                    .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.SeparateElement
                    .DisplayLayout.Override.SelectTypeCol = SelectType.SingleAutoDrag
                    .DisplayLayout.Override.AllowColMoving = AllowColMoving.WithinGroup
                    .DisplayLayout.Override.AllowColSizing = AllowColSizing.Synchronized
                    .DisplayLayout.Override.AllowColSwapping = AllowColSwapping.NotAllowed
                    .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = CType(2, Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing)
                    .DisplayLayout.Override.AllowRowLayoutColMoving = CType(2, Infragistics.Win.Layout.GridBagLayoutAllowMoving)
                    .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = CType(2, Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing)
                    .DisplayLayout.Override.HeaderClickAction = HeaderClickAction.SortMulti
                    .DisplayLayout.Override.HeaderStyle = HeaderStyle.Standard
                    .DisplayLayout.Override.CellMultiLine = DefaultableBoolean.False
                    .DisplayLayout.Override.ExpansionIndicator = ShowExpansionIndicator.CheckOnExpand

                    MelneNor.UGrid.DefaultRowAppearance(ug, clsGlobal.StACam)

                    .DisplayLayout.MaxColScrollRegions = 1
                    .DisplayLayout.MaxRowScrollRegions = 1

                    MelneNor.UGrid.UseFixedHeaders(Me.UltraGrid1)

                    ' With no table the grid stays unbound here. For schema-less data, the Text
                    ' setter binds it later once XML produces a table.
                    If _objDs.Tables.Count > 0 Then
                        .SetDataBinding(_objDs, _objDs.Tables(0).TableName)
                    End If

                End With

            End If

            ' Every DateTime column in every band gets a date plus long time mask. The value is
            ' stored raw and shown with literals and prompts. Columns already carrying that mask
            ' are not touched.
            For Each b As Infragistics.Win.UltraWinGrid.UltraGridBand In UltraGrid1.DisplayLayout.Bands
                For Each c As Infragistics.Win.UltraWinGrid.UltraGridColumn In b.Columns
                    If c.DataType Is GetType(DateTime) Then
                        If c.MaskInput <> "{date} {longtime}" Then
                            c.MaskInput = "{date} {longtime}"
                            c.MaskDataMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.Raw
                            c.MaskDisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludeBoth
                        End If
                    End If
                Next
            Next

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub UltraGridMaskInput()

    End Sub

#End Region

#Region "Handler: UltraToolbarsManager1_ToolClick"

    ''' <summary>
    ''' Dispatches on the clicked tool's key. Keys that match no branch are ignored.
    ''' </summary>
    Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            Dim ug As UltraGrid = Me.UltraGrid1

            If e.Tool.Key <> "" Then
                If e.Tool.Key = "ToolCustomize" Then
                    UltraToolbarsManager1.Customize()

                ElseIf e.Tool.Key = "ToolSortOff" Then
                    MelneNor.UGrid.ClearAllSortedColumns(UltraGrid1)

                ElseIf e.Tool.Key = "ToolRefresh" Then
                    ' Re-runs the Filename setter, which fetches the name again from the host
                    ' form.
                    Filename = _Filename


                    'GridLayout
                ElseIf e.Tool.Key = "ToolPropertyColumns" Then
                    ' The layout and schema tools act only when the dataset has at least one
                    ' table, because they work on the grid's bound structure.
                    If Not ug Is Nothing AndAlso Not _objDs Is Nothing AndAlso _objDs.Tables.Count > 0 Then
                        MelneNor.UGrid.ShowPropertyColumns(ug, MelneNor.UGrid.enumGridLayoutMode.Table, _BandIndex)
                    End If
                ElseIf e.Tool.Key = "ToolPropertyGrid" Then
                    If Not ug Is Nothing AndAlso Not _objDs Is Nothing AndAlso _objDs.Tables.Count > 0 Then
                        MelneNor.UGrid.ShowPropertyGrid(ug, MelneNor.UGrid.enumGridLayoutMode.Table, False, -1, clsGlobal.StU, clsGlobal.LayoutSave)
                    End If
                ElseIf e.Tool.Key = "ToolDataSetWriteXmlSchema" Then
                    If Not ug Is Nothing AndAlso Not _objDs Is Nothing AndAlso _objDs.Tables.Count > 0 Then
                        DataSetWriteXmlSchema()
                    End If

                    'Excel Report
                ElseIf e.Tool.Key = "ToolReportXlsx" Then
                    If Not ug Is Nothing Then
                        ExcelReport(ug)
                    End If
                End If

            End If

        Catch ex As Exception
            MsgBox(ex.Message + vbCrLf + ex.StackTrace, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Exports the grid to a new .xlsx file in the temp folder and hands the path to
    ''' clsGlobal.ShellExecute.
    ''' </summary>
    Private Sub ExcelReport(ug As Infragistics.Win.UltraWinGrid.UltraGrid)
        Try
            ' The 17-digit timestamp, down to milliseconds, gives each report its own file name,
            ' and an existing file of that name is deleted first.
            Dim tdate As String = Now().ToString("yyyyMMddHHmmssfff")
            Dim rfile As String = System.IO.Path.Combine(IO.Path.GetTempPath, "Report_" + tdate + ".xlsx")

            If File.Exists(rfile) Then
                File.Delete(rfile)
            End If

            'UltraGridExcelExporter Schritt
            UltraGridExcelExporter1.Export(ug, rfile, Infragistics.Documents.Excel.WorkbookFormat.StrictOpenXml)

            clsGlobal.ShellExecute(rfile)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region
#End Region

#Region "Public Procedures"

    ''' <summary>
    ''' Returns the host's parent form if it implements IFrmData. Otherwise it returns that form's
    ''' owner, cast with CType, which throws if the owner does not implement IFrmData. It returns
    ''' Nothing when there is no parent form, or when the parent lacks the interface and has no
    ''' owner.
    ''' </summary>
    Private Function GetParentForm() As PluginIface.IFrmData
        Dim iFrm As PluginIface.IFrmData = Nothing

        If (Not myPlugin.MainInterface.ParentForm Is Nothing) Then
            If (TypeOf (myPlugin.MainInterface.ParentForm) Is PluginIface.IFrmData) Then
                iFrm = CType(myPlugin.MainInterface.ParentForm, PluginIface.IFrmData)
            ElseIf (Not myPlugin.MainInterface.ParentForm.Owner Is Nothing) Then
                iFrm = CType(myPlugin.MainInterface.ParentForm.Owner, PluginIface.IFrmData)
            End If
        Else
            iFrm = Nothing
        End If

        Return iFrm
    End Function

    Private Function GetParentFormDr() As DataRow

        If (Not _pluginParent.objCamData Is Nothing) Then
            Return _pluginParent.objCamData.drD
        Else
            Return _pluginParent.DV.Table.Clone.Rows.Add(New Object() {New Object, "NULL"})  'as new
        End If
    End Function

    ''' <summary>
    ''' Does nothing before LoadLayout has set _pluginParent.
    ''' </summary>
    Private Sub SetPluginParentCtrlCaption()
        If (Not _pluginParent Is Nothing) Then
            _pluginParent.CtrlCaption(myPlugin.Id, String.Format("{0}", myPlugin.Caption))
        End If
    End Sub

    Private _dataEditMode As PluginIface.enumDataEditMode = PluginIface.enumDataEditMode.SingleEdit
    Private _dataLeftMouseClickEdit As Boolean = False
    ''' <summary>
    ''' Called at the end of LoadLayout. It reads the edit mode and the left-click option from the
    ''' camera-specific settings and applies read-only mode to the grid and tools.
    ''' </summary>
    Public Sub SettingUpdate()
        Try
            ' Only FreeEdit makes the grid editable; every other mode value makes it read-only.
            _dataEditMode = clsGlobal.StACam("DataEditMode", Nothing)
            ' Button1_MouseUp reads this to decide whether a left click toggles the parent's
            ' read-only state.
            _dataLeftMouseClickEdit = clsGlobal.StACam("DataLeftMouseClickEdit", False)

            If _dataEditMode = PluginIface.enumDataEditMode.FreeEdit Then
                DataReadOnly = False
            Else
                DataReadOnly = True
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Raised only by the Text setter, after a new value has been parsed.
    ''' </summary>
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
    Dim _Text As String = Nothing
    Public Overrides Property Text As String
        Get
            ' Never Nothing: Mono's window creation takes Text as the window caption.
            Return If(_Text, String.Empty)
        End Get
        Set(value As String)
            ' Object.Equals also handles Nothing. When the binding pushes back the same string,
            ' the XML is not parsed again and no change event is raised.
            If Object.Equals(_Text, value) Then Exit Property
            _Text = value
            _objDs.ReadXmlString(value)

            ' With a schema, the grid keeps the binding made in UltraGrid1Init. Without one, the
            ' grid is re-pointed after each read at the first table, or unbound when the XML
            ' yields no table.
            If _XmlDsSchema Is Nothing Then
                If _objDs.Tables.Count = 0 Then
                    UltraGrid1.SetDataBinding(Nothing, Nothing)
                Else
                    UltraGrid1.DataSource = _objDs.Tables(0)
                End If
            End If

            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Text"))
        End Set
    End Property
    ''' <summary>
    ''' Repaints the grid before the control itself; exceptions are swallowed.
    ''' </summary>
    Public Shadows Sub Update()
        Try
            UltraGrid1.Update()
            MyBase.Update()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' SetDataBinding clears this while it adds the binding, so any DataUpdate call during that
    ''' time returns without writing.
    ''' </summary>
    Dim _EventsEnabled As Boolean = True
    Public Property EventsEnabled As Boolean
        Get
            Return _EventsEnabled
        End Get
        Set(value As Boolean)
            _EventsEnabled = value
        End Set
    End Property
    '@@ DataBindings
    Dim _DataMember As String = Nothing
    ''' <summary>
    ''' The bound column's name comes from the control name. If Name equals the assembly name,
    ''' ignoring case, it is "DataComment". Otherwise it is the rest of Name after the assembly
    ''' name's length: assembly "PluginCtlMemoUgView" and Name "PluginCtlMemoUgViewNotes" give
    ''' "Notes". A Name shorter than the assembly name makes Substring throw. The result is cached
    ''' after the first read.
    ''' </summary>
    Public ReadOnly Property DataMember As String
        Get
            If _DataMember Is Nothing Then
                Dim asm As String = EvteVik.EvteVik.AsmName
                If Me.Name.Equals(asm, StringComparison.CurrentCultureIgnoreCase) Then
                    _DataMember = "DataComment"
                Else
                    _DataMember = (Me.Name.Substring(asm.Length))
                End If
            End If
            Return _DataMember
        End Get
    End Property
    Dim _XmlDsSchema As String = Nothing
    ''' <summary>
    ''' Returns the path of "{Name}_Schema.xml" in ComDocsAppDir only when the file exists and loads
    ''' as a DataSet schema. Otherwise it returns Nothing, and because Nothing is not cached, the
    ''' file is checked again on the next read.
    ''' </summary>
    Public ReadOnly Property XmlDsSchema As String
        Get
            If _XmlDsSchema Is Nothing Then
                Dim schemaFile As String = GetXmlDsSchema()
                If File.Exists(schemaFile) Then
                    Try
                        Dim x As New DataSet
                        x.ReadXmlSchema(schemaFile)
                        _XmlDsSchema = schemaFile
                    Catch ex As Exception
                        MsgBox(ex.ToString, MsgBoxStyle.Critical)
                    End Try
                End If
            End If
            Return _XmlDsSchema
        End Get
    End Property
    Private Function GetXmlDsSchema() As String
        Return EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppDir, String.Format("{0}_Schema.xml", Me.Name))
    End Function
    Private Sub SetDataBinding()
        ' The binding is added only once. If the parent's view has no column named DataMember, no
        ' binding is made and DataUpdate exits early. Only DataUpdate's WriteValue writes the column: Mono's binding would
        ' write the unchanged Text back whenever the pane loses the focus.
        If Me.DataBindings.Count = 0 Then
            Me.DataBindings.Clear()
            _EventsEnabled = False
            With _pluginParent
                If .DV.Table.Columns.Contains(_DataMember) Then
                    If Me.DataBindings.Count = 0 Then
                        ' The binding uses formatting, and its update mode keeps the control from
                        ' writing to the column by itself.
                        Me.DataBindings.Add("Text", .DV, _DataMember, True, DataSourceUpdateMode.Never)
                    Else
                        If Me.DataBindings(0).BindingMemberInfo.BindingMember <> _DataMember Then
                            Me.DataBindings.Clear()
                            Me.DataBindings.Add("Text", .DV, _DataMember, True, DataSourceUpdateMode.Never)
                        End If
                    End If
                End If
            End With
            _EventsEnabled = True
        End If
    End Sub
    ''' <summary>
    ''' Both popups come from the host form's toolbars manager, found by reflection, not from this
    ''' control's own manager.
    ''' </summary>
    Private Sub Button1_MouseUp(sender As Object, e As MouseEventArgs) Handles Button1.MouseUp
        Try
            If e.Button = System.Windows.Forms.MouseButtons.Right Then
                GetUtmFromParentForm.ShowPopup("MenuPopupRows")
            ElseIf e.Button = System.Windows.Forms.MouseButtons.Left Then
                ' In FreeEdit mode a left click writes the XML back and asks the parent to save.
                ' Otherwise, if left-click editing is on, it toggles the parent's read-only state,
                ' writing back first when leaving read-only.
                If _dataEditMode = PluginIface.enumDataEditMode.FreeEdit Then
                    DataUpdate()
                    _pluginParent.DataUpdate()
                Else
                    If _dataLeftMouseClickEdit Then
                        If _pluginParent.DataReadOnly Then
                            DataUpdate()
                            _pluginParent.DataReadOnlyOff()
                        Else
                            _pluginParent.DataReadOnlyOn()
                        End If
                    Else
                        GetUtmFromParentForm.ShowPopup("MenuPopupRows")
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Pushes grid edits back to the host's column. When the dataset has changes, the serialized
    ''' XML goes into _Text directly, so the Text setter does not parse it again, and WriteValue
    ''' sends it through the binding. The parent's current edit is then ended, or cancelled if
    ''' ending fails. AcceptChanges clears HasChanges, so the next call writes only newer edits.
    ''' </summary>
    Public Sub DataUpdate()
        Try

            If Not _EventsEnabled Then Exit Sub

            If DataReadOnly Then Exit Sub
            If Me.DataBindings.Count = 0 Then Exit Sub

            If _objDs.HasChanges Then
                _Text = _objDs.WriteXmlString
                ' With the update mode set to Never, this explicit WriteValue is the only path
                ' from Text to the column.
                Me.DataBindings(0).WriteValue()
            End If

            Try
                Me.DataBindings(0).BindingManagerBase.EndCurrentEdit()
            Catch ex As Exception
                Me.DataBindings(0).BindingManagerBase.CancelCurrentEdit()
            End Try

            _objDs.AcceptChanges()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub
    Public Sub After_DataUpdate()
    End Sub
    Private _dataEdit As Boolean = False
    ''' <summary>
    ''' The setter only swaps row selector images: the active row shows "RowEditOn" for True and
    ''' "RowEditOff" for False. Button1's image changes only for True.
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
                With UltraGrid1
                    If value Then
                        With .DisplayLayout

                            If Not IsNothing(clsGlobal.Rm) Then
                                .RowSelectorImages.ActiveAndDataChangedImage = clsGlobal.Rm.GetImage("RowEdit", clsGlobal.Size12)
                                .RowSelectorImages.ActiveRowImage = clsGlobal.Rm.GetImage("RowEditOn", clsGlobal.Size12)
                                Button1.Image = clsGlobal.Rm.GetImage("RowEdit", clsGlobal.Size12)
                            End If

                        End With
                    Else
                        With .DisplayLayout

                            If Not IsNothing(clsGlobal.Rm) Then
                                .RowSelectorImages.ActiveAndDataChangedImage = clsGlobal.Rm.GetImage("RowEdit", clsGlobal.Size12)
                                .RowSelectorImages.ActiveRowImage = clsGlobal.Rm.GetImage("RowEditOff", clsGlobal.Size12)
                            End If

                        End With
                    End If

                End With
                _dataEdit = value
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.Critical)
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Leaves grid edit mode when the tested CurrentState bit is set. If the dataset has changes,
    ''' it commits the parent's current row and serializes the XML into _Text. Unlike DataUpdate, it
    ''' calls neither WriteValue nor AcceptChanges.
    ''' </summary>
    Public Sub DataExitEditMode()
        With UltraGrid1
            If (CInt(.CurrentState) And 16) = 16 Then
                .PerformAction(UltraGridAction.ExitEditMode)
            End If
        End With
        If _objDs.HasChanges Then
            Me.DataBindings(0).BindingManagerBase.EndCurrentEdit()     'ExitEditMode ; Datatable Update
            _Text = _objDs.WriteXmlString
        End If
    End Sub
    Private _dataReadOnly As Boolean = False
    ''' <summary>
    ''' clsGlobal.DataReadOnly overrides the value: when it is True, the pane is always read-only.
    ''' Read-only removes adding, deleting, updating and dropping, and editable restores them with
    ''' the add row at the bottom.
    ''' </summary>
    Public Property DataReadOnly As Boolean
        Get
            Return _dataReadOnly
        End Get
        Set(ByVal value As Boolean)
            If clsGlobal.DataReadOnly Then value = clsGlobal.DataReadOnly
            If value Then
                With UltraGrid1
                    With .DisplayLayout
                        ' Each permission is assigned only when it differs from the target, so the
                        ' layout is not touched when it already matches.
                        If .Override.AllowAddNew <> 2 Then .Override.AllowAddNew = AllowAddNew.No
                        If .Override.AllowDelete <> DefaultableBoolean.False Then .Override.AllowDelete = DefaultableBoolean.False
                        If .Override.AllowUpdate <> DefaultableBoolean.False Then .Override.AllowUpdate = DefaultableBoolean.False
                        .RowSelectorImages.ActiveAndDataChangedImage = clsGlobal.Rm.GetImage("RowEdit", clsGlobal.Size12)
                        .RowSelectorImages.ActiveRowImage = clsGlobal.Rm.GetImage("RowReadOnly", clsGlobal.Size12)
                    End With
                    .AllowDrop = False
                    Button1.Image = clsGlobal.Rm.GetImage("RowReadOnly", clsGlobal.Size12)
                End With

                UltraTbsMngToolsEnabled(False)

            Else
                With UltraGrid1
                    With .DisplayLayout
                        If .Override.AllowAddNew <> 6 Then .Override.AllowAddNew = AllowAddNew.TemplateOnBottom
                        If .Override.AllowDelete <> DefaultableBoolean.True Then .Override.AllowDelete = DefaultableBoolean.True
                        If .Override.AllowUpdate <> DefaultableBoolean.True Then .Override.AllowUpdate = DefaultableBoolean.True
                        .RowSelectorImages.ActiveAndDataChangedImage = clsGlobal.Rm.GetImage("RowEdit", clsGlobal.Size12)
                        .RowSelectorImages.ActiveRowImage = clsGlobal.Rm.GetImage("RowEditOff", clsGlobal.Size12)
                    End With
                    .AllowDrop = True
                    Button1.Image = clsGlobal.Rm.GetImage("RowEditOff", clsGlobal.Size12)
                End With

                UltraTbsMngToolsEnabled(True)

            End If
            _dataReadOnly = value
        End Set
    End Property
    Public Sub UltraTbsMngToolsEnabled(ByVal value As Boolean)
        Try

            With UltraToolbarsManager1

                Dim keys() As String = {}

                For Each key As String In keys
                    ' Keys that are not in the manager are skipped, so listing a tool that was
                    ' never created does no harm.
                    If .Tools.Exists(key) Then
                        .Tools(key).SharedProps.Enabled = value
                    End If
                Next


            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Finds the toolbars manager by reflection: it takes the first field, public or not, of the
    ''' host form's runtime type whose type is exactly UltraToolbarsManager. First throws when no
    ''' such field exists, and the cast needs _pluginParent to be a Form.
    ''' </summary>
    Private Function GetUtmFromParentForm() As UltraWinToolbars.UltraToolbarsManager
        Dim frm As Form = CType(_pluginParent, Form)
        Return TryCast(frm.GetType.GetRuntimeFields.
                Where(Function(fi) fi.FieldType Is GetType(UltraWinToolbars.UltraToolbarsManager)).
                Select(Function(fi) fi).
                First.GetValue(frm), UltraWinToolbars.UltraToolbarsManager)
    End Function
    Private Function GetUdmFromParentForm() As UltraWinDock.UltraDockManager
        Dim frm As Form = CType(_pluginParent, Form)
        Return TryCast(frm.GetType.GetRuntimeFields.
                Where(Function(fi) fi.FieldType Is GetType(UltraWinDock.UltraDockManager)).
                Select(Function(fi) fi).
                First.GetValue(frm), UltraWinDock.UltraDockManager)
    End Function
    ''' <summary>
    ''' Opens a dialog on the current dataset, with the schema path and a "{form}_{control}" name.
    ''' After OK, the XmlDsSchema property is read again, so a schema file written by the dialog is
    ''' found and cached.
    ''' </summary>
    Private Sub DataSetWriteXmlSchema()
        Try

            Dim dlg As New dlgDsDtDc(_objDs, GetXmlDsSchema, String.Format("{0}_{1}", _frmName, Me.Name))
            If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                _XmlDsSchema = Me.XmlDsSchema
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

End Class
