' Hosts two data grids in dockable panes and builds their shared state: settings in clsGlobal, a
' localized dataset, and dock, toolbar and grid layouts. Init stores the form name and folder and
' loads the settings. LoadLayout then finds the parent form, builds the dataset and restores the
' layouts from XML files named after the form and this control. Setting Filename reloads data from
' the parent form's current file, and SaveLayout writes the layouts back. Both grid MouseUp
' handlers commit pending edits and choose a popup menu or expand action from the grid element
' last under the mouse.
#Region "Imports"
Imports PluginIface
#End Region ' Imports

Partial Public Class PluginCtlDataSets
    Inherits System.Windows.Forms.UserControl

    ' For PluginIface.PluginHostCtl
    ' For PluginIface.PluginCtl

#Region "Properties"
    Public Property PluginHost() As PluginCtlIface.IPluginHost
        Get
            Return myHost
        End Get
        Set(ByVal value As PluginCtlIface.IPluginHost)
            myHost = value
        End Set
    End Property

    Public Property Plugin() As PluginCtlIface.IPlugin
        Get
            Return myPlugin
        End Get
        Set(ByVal value As PluginCtlIface.IPlugin)
            myPlugin = value
        End Set
    End Property

    ''' <summary>
    ''' The assigned value is not stored: the setter re-reads the filename from the parent form, so
    ''' LoadLayout must have set _pluginParent first. Nothing happens while _InActionDelete is set.
    ''' </summary>
    Public Property Filename() As String
        Get
            Return Me._Filename
        End Get
        Set(ByVal value As String)
            If (Not Me._InActionDelete) Then
                ' A null return from FilenameGet would make the Length test below throw.
                Me._Filename = Me._pluginParent.FilenameGet()
                ' An empty filename clears the dataset and only refreshes the parent caption; it
                ' does not start a load.
                If Me._Filename.Length > 0 Then
                    ' A task that is still running is cancelled through its token source before
                    ' the next load starts, so two loads never run side by side.
                    If (Not Me._objTask Is Nothing) Then
                        If (Me._objTask.IsBusy) Then
                            Me._objTask.Cts.Cancel()
                            MsgBox("xxx", MsgBoxStyle.Critical + MsgBoxStyle.SystemModal)
                        End If
                    End If
                    ' The visibility is read before the load and passed to DataLoad.
                    Dim CtlFilesVisiblity As Boolean = Me.CtlFilesVisible()
                    Me.DataLoad(Me._Filename, CtlFilesVisiblity)
                Else
                    Me._objDs.Clear()
                    SetPluginParentCtrlCaption()
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Created fresh in LoadLayout, so this is Nothing until LoadLayout has run.
    ''' </summary>
    Public ReadOnly Property objDsDropDown() As System.Data.DataSet
        Get
            Return Me._objDsDropDown
        End Get
    End Property
    ''' <summary>
    ''' The collection is owned by this control because it is built with Me as owner in LoadLayout.
    ''' </summary>
    Public ReadOnly Property colUDropDown() As Windows.Forms.Control.ControlCollection
        Get
            Return Me._colUDropDown
        End Get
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
#End Region ' Properties

    Private Sub PluginCtlDataSets_HandleDestroyed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.HandleDestroyed
    End Sub
    Private Sub PluginCtlDataSets_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Me.SuspendLayout()

            Me.ResumeLayout()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Chooses the action from the element the mouse last entered, not from the row or selection.
    ''' On right-click the active row may not have moved yet, so row commands act on the row that
    ''' was already active.
    ''' </summary>
    Private Sub UltraGrid1_MouseUp(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseUp
        ' Beim rechte Maustaste wird der 'Aktive' Knoten noch nicht gesetzt.
        ' Menüpunkt 'Löschen' wird ausgeführt beim  'Aktiven' Knoten!!!
        Try
            Dim ctlGrid As Infragistics.Win.UltraWinGrid.UltraGrid = DirectCast(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            ' Any failure to take focus is ignored so the menu logic below still runs.
            Try
                Me.ActiveControl = ctlGrid ' Wegen 'Cuts'
            Catch exC As Exception
            End Try

            Dim m As Infragistics.Win.UIElement
            Dim col As Infragistics.Win.UltraWinGrid.ColumnHeader
            ' With no element under the mouse there is nothing to act on, so the handler leaves
            ' early.
            m = ctlGrid.DisplayLayout.UIElement.LastElementEntered
            If m Is Nothing Then Exit Sub
            ' This is Nothing unless the element lies inside a column header; the header-text
            ' branch below depends on that.
            col = m.GetContext(GetType(Infragistics.Win.UltraWinGrid.ColumnHeader))

            ' If the element is not inside a cell, the row is committed first so pending edits are
            ' saved before a menu command runs.
            If (m.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridCell)) Is Nothing) Then
                ' .AutoEdit=true und Direkt rechte Maustaste drücken
                ctlGrid.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.CommitRow)
            End If
            ' Select Row (Property o. Calls)

            If TypeOf m Is Infragistics.Win.UltraWinGrid.RowSelectorHeaderUIElement Or TypeOf m Is Infragistics.Win.UltraWinGrid.RowColRegionIntersectionUIElement Or TypeOf m Is Infragistics.Win.UltraWinGrid.RowCellAreaUIElement Then
                ' Right-clicking the header corner, the row and column intersection or a row's
                ' cell area opens the property menu. The band looked up at the click point is not
                ' used to choose the menu.
                If e.Button = Windows.Forms.MouseButtons.Right Then                    ' fälschlicherweise Select oder angeklickte gelten als selected !!!!!!!!!!!!!
                    Dim m2 As Infragistics.Win.UIElement = ctlGrid.DisplayLayout.UIElement.ElementFromPoint(e.Location)
                    Dim b As Infragistics.Win.UltraWinGrid.UltraGridBand
                    If Not m2 Is Nothing Then
                        b = m2.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridBand))
                    End If
                    UltraToolbarsManager1.ShowPopup("MenuPopupProperty1")
                End If
            ElseIf TypeOf m Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement Then
                ' Delete
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    ' The band of the active row picks the menu: band 0 gets the rows menu and
                    ' band 1 gets the calls menu. Deeper bands open nothing.
                    Dim myRow As Infragistics.Win.UltraWinGrid.UltraGridRow = ctlGrid.ActiveRow
                    If myRow Is Nothing Then Exit Sub
                    If (myRow.Band.Index = 0) Then
                        UltraToolbarsManager1.ShowPopup("MenuPopupRows1")
                    ElseIf (myRow.Band.Index = 1) Then
                        UltraToolbarsManager1.ShowPopup("MenuPopupCalls")
                    End If
                Else
                    ' Änderungen in aktiver Zeile speichern
                    Me.UltraGrid1.UpdateData()
                End If
            ElseIf TypeOf m Is Infragistics.Win.TextUIElement And col IsNot Nothing Then
                ' Show popup menu 
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    UltraToolbarsManager1.ShowPopup("MenuPopupColumn1")
                End If
            ElseIf TypeOf m Is Infragistics.Win.UltraWinGrid.ExpansionIndicatorUIElement Then
                If e.Button = Windows.Forms.MouseButtons.Middle Then
                    ' A middle click passes 0 and a right click passes 1 to the same toggle
                    ' helper. Left clicks on the indicator are left to the grid.
                    MelneNor.UGrid.GetExpandToggle(Me.UltraGrid1, DirectCast(m, Infragistics.Win.UltraWinGrid.ExpansionIndicatorUIElement).Row, 0)
                ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                    MelneNor.UGrid.GetExpandToggle(Me.UltraGrid1, DirectCast(m, Infragistics.Win.UltraWinGrid.ExpansionIndicatorUIElement).Row, 1)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the UltraGrid1 handler, with two differences. It opens the "2" variants of the
    ''' property and column menus. A right-click on a row selector opens the calls menu only for
    ''' band 0.
    ''' </summary>
    Private Sub UltraGrid2_MouseUp(sender As System.Object, e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid2.MouseUp
        ' Beim rechte Maustaste wird der 'Aktive' Knoten noch nicht gesetzt.
        ' Menüpunkt 'Löschen' wird ausgeführt beim  'Aktiven' Knoten!!!
        Try
            Dim ctlGrid As Infragistics.Win.UltraWinGrid.UltraGrid = DirectCast(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            Try
                Me.ActiveControl = ctlGrid ' Wegen 'Cuts'
            Catch exC As Exception
            End Try

            Dim m As Infragistics.Win.UIElement
            Dim col As Infragistics.Win.UltraWinGrid.ColumnHeader
            m = ctlGrid.DisplayLayout.UIElement.LastElementEntered
            If m Is Nothing Then Exit Sub
            col = m.GetContext(GetType(Infragistics.Win.UltraWinGrid.ColumnHeader))
            ' Wenn Editkontrolle nicht aktiv
            If (m.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridCell)) Is Nothing) Then
                ' .AutoEdit=true und Direkt rechte Maustaste drücken
                ctlGrid.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.CommitRow)
            End If
            ' Select Row (Property o. Calls)

            If TypeOf m Is Infragistics.Win.UltraWinGrid.RowSelectorHeaderUIElement Or TypeOf m Is Infragistics.Win.UltraWinGrid.RowColRegionIntersectionUIElement Or TypeOf m Is Infragistics.Win.UltraWinGrid.RowCellAreaUIElement Then
                If e.Button = Windows.Forms.MouseButtons.Right Then                    ' fälschlicherweise Select oder angeklickte gelten als selected !!!!!!!!!!!!!
                    Dim m2 As Infragistics.Win.UIElement = ctlGrid.DisplayLayout.UIElement.ElementFromPoint(e.Location)
                    Dim b As Infragistics.Win.UltraWinGrid.UltraGridBand
                    If Not m2 Is Nothing Then
                        b = m2.GetContext(GetType(Infragistics.Win.UltraWinGrid.UltraGridBand))
                    End If
                    UltraToolbarsManager1.ShowPopup("MenuPopupProperty2")
                End If
            ElseIf TypeOf m Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement Then
                ' Delete
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    Dim myRow As Infragistics.Win.UltraWinGrid.UltraGridRow = ctlGrid.ActiveRow
                    If myRow Is Nothing Then Exit Sub
                    ' Rows in any other band open no menu on right-click.
                    If (myRow.Band.Index = 0) Then
                        UltraToolbarsManager1.ShowPopup("MenuPopupCalls")
                    End If
                Else
                    ' Änderungen in aktiver Zeile speichern
                    Me.UltraGrid2.UpdateData()
                End If
            ElseIf TypeOf m Is Infragistics.Win.TextUIElement And col IsNot Nothing Then
                ' Show popup menu 
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    UltraToolbarsManager1.ShowPopup("MenuPopupColumn2")
                End If
            ElseIf TypeOf m Is Infragistics.Win.UltraWinGrid.ExpansionIndicatorUIElement Then
                If e.Button = Windows.Forms.MouseButtons.Middle Then
                    MelneNor.UGrid.GetExpandToggle(Me.UltraGrid2, DirectCast(m, Infragistics.Win.UltraWinGrid.ExpansionIndicatorUIElement).Row, 0)
                ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                    MelneNor.UGrid.GetExpandToggle(Me.UltraGrid2, DirectCast(m, Infragistics.Win.UltraWinGrid.ExpansionIndicatorUIElement).Row, 1)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Must run before LoadLayout and SaveLayout, because the layout file names are built from
    ''' _frmName and the toolbar layout is saved to _ComDocsAppUserDir. It fills four settings
    ''' objects in clsGlobal, each backed by its own file, and copies selected values into clsGlobal
    ''' fields.
    ''' </summary>
    Public Sub Init(ByVal strFrmName As String, ByVal strComDocsAppUserDir As String)
        Try
            _frmName = strFrmName
            _ComDocsAppUserDir = strComDocsAppUserDir

            ' Layout Files Cam
            ' All User Settings
            EvteVik.EvteVik.AllUserSettingsFile()
            ' SettingsDefault receives the all-user settings right after they are created.
            clsGlobal.AppSettings = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile)
            clsAllUserSettings.SettingsDefault(clsGlobal.AppSettings)

            ' User Settings
            clsGlobal.UserSettings = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.UserSettingsFile)

            ' All User Settings Cam
            clsGlobal.CamSettings = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFileCam)

            ' All User Settings Layout Cam
            clsGlobal.LayoutSettings = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllSettingsFileLayoutCam)

            ' Each read passes a second argument that acts as the fallback value. The converted
            ' results stay in clsGlobal for the rest of the code to use.
            clsGlobal.Country = CStr(clsGlobal.CamSettings.Item("PepsCountry", "049"))
            clsGlobal.Depth = CInt(clsGlobal.CamSettings.Item("FileSearchDepth", -1))

            clsGlobal.FileSearchMode = CType(clsGlobal.CamSettings.Item("FileSearchMode", EvteVik.enumFileSearchMode.Standard), EvteVik.enumFileSearchMode)

            clsGlobal.MachineXmlWithDcKey = CBool(clsGlobal.CamSettings.Item("MachineXmlWithDcKey", False))
            ' TaskTimeoutDataLoad is read with 0 as its fallback.
            clsGlobal.TaskTimeoutDataLoad = CInt(clsGlobal.CamSettings.Item("TaskTimeoutDataLoad", 0))
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Depends on Init having run, since UltraDockManagerInit builds its file name from _frmName.
    ''' Each call replaces _objDs and the drop-down dataset and collection, but the icon cache is
    ''' built only once.
    ''' </summary>
    Public Sub LoadLayout()
        Try
            ' Filename's setter later uses this reference, so LoadLayout must run before Filename
            ' is assigned.
            _pluginParent = Me.GetParentForm()

            If (_dicBmp Is Nothing) Then
                ' Keys are compared ordinal and case-insensitive, so "dir" and "Dir" find the same
                ' bitmap. The folder entry is taken from the system directory's small icon.
                _dicBmp = New Dictionary(Of String, Bitmap)(StringComparer.OrdinalIgnoreCase)
                Dim bmp As Icon = MelneNor.MyIcon.GetSmallIcon(System.Environment.SystemDirectory)
                _dicBmp.Add("Dir", bmp.ToBitmap)
            End If
            _objDs = New clsDsNcDatas
            _objDs.Localize()
            _objDsDropDown = New Data.DataSet
            _colUDropDown = New System.Windows.Forms.Control.ControlCollection(Me)

            ' Layout Columns (Localized) Cam
            Dim objDsLayCols As New JalleLia.DsLayCols
            objDsLayCols.DataLoadLocalize()
            ' Only LayCol keys that match a column of the NcData table change a caption. Other
            ' keys are skipped without error.
            For Each drLay As DataRow In objDsLayCols.Tables("LayCol").Rows
                Dim strColKey As String = CStr(drLay.Item("Key"))
                With _objDs.Tables("NcData")
                    ' Localize DataTable Column Caption
                    If .Columns.Contains(strColKey) Then .Columns.Item(strColKey).Caption = CStr(drLay.Item("Caption"))
                End With
            Next
            ' Localize DataTable Column Caption
            _objDs.Tables("Files").Columns("Filename").Caption = _objDs.Tables("NcData").Columns("Filename").Caption

            ' The dock layout has to exist before its panes are renamed just below.
            ' PaneFromControl must find a pane for each grid, or the exception ends LoadLayout
            ' early.
            UltraDockManagerInit()

            ' DockableWindows localized Names
            UltraDockManager1.PaneFromControl(UltraGrid1).Text = clsGlobal.AssemblyResourceManager.GetString("UltraGrid1_Text", "Datensätze")
            UltraDockManager1.PaneFromControl(UltraGrid2).Text = clsGlobal.AssemblyResourceManager.GetString("UltraGrid2_Text", "Dateien")

            ' Toolbar setup runs before tool enabling so that the tools exist when their state is
            ' set.
            UltraTbsMngInit()
            UltraTbsMngToolsEnabled()

            ' Zuerst Layout so wie vorher, evtl. werden später Spalten hinzugefügt die noch nicht im Layout sind
            Me.UltraGrid1Init()
            Me.UltraGrid2Init()
            ' Column setup runs after both grids have their saved layouts, as the comment above
            ' requires.
            UltraGridColInit()

            ' Layout Columns Cam, Cell Appearance
            JalleLia.UGridCam.LoadColCellApperance(UltraGrid1, clsGlobal.DsLayCols.DicLay)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Layout files and settings are written only when clsGlobal.LayoutSave is set. Missing string
    ''' resources are saved in either case. Any exception is shown in a message box, and whatever
    ''' was written before it stays on disk.
    ''' </summary>
    Public Sub SaveLayout()
        Try
            If clsGlobal.LayoutSave Then

                Dim strFilename As String = ""

                ' File names follow the pattern "{form}_{control}_{component}.xml". For example,
                ' form "FrmMain" and control "PluginCtlDataSets1" give
                ' "FrmMain_PluginCtlDataSets1_UltraDockManager1.xml". UltraDockManagerInit reads
                ' the same name, so renaming the control orphans the saved layout.
                strFilename = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", _frmName, Me.Name, "UltraDockManager1"))
                UltraDockManager1.SaveAsXML(strFilename)
                ' The toolbar layout goes to the folder passed to Init. The dock and grid layouts
                ' use the folder from EvteVik.
                strFilename = IO.Path.Combine(Me._ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", _frmName, Me.Name, "UltraToolbarsManager1"))
                UltraToolbarsManager1.SaveAsXml(strFilename, True)

                ' Grid Layout  
                strFilename = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", _frmName, Me.Name, UltraGrid1.Name))
                ' The filter row height is kept in the user settings under a key built from the
                ' control name. For example, "PluginCtlDataSets1.UltraGrid1.RowHeight".
                UltraGrid1.DisplayLayout.SaveAsXml(strFilename)
                ' Filter Row Height
                clsGlobal.UserSettings.Item(Me.Name & ".UltraGrid1.RowHeight") = UltraGrid1.DisplayLayout.Rows.FilterRow.Height

                ' Grid Layout  
                strFilename = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", _frmName, Me.Name, UltraGrid2.Name))
                UltraGrid2.DisplayLayout.SaveAsXml(strFilename)
                ' Filter Row Height
                clsGlobal.UserSettings.Item(Me.Name & ".UltraGrid2.RowHeight") = UltraGrid2.DisplayLayout.Rows.FilterRow.Height

                ' One Save covers both row-height entries, so a failure while writing the grid
                ' layouts skips it.
                clsGlobal.UserSettings.Save()
            End If

            ' Missing Resources
            clsGlobal.AssemblyResourceManager.SaveMissingStrResources()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' BeginUpdate and EndUpdate bracket the load so that changes are applied together. EndUpdate
    ''' sits in Finally so the manager leaves update mode even when loading the XML throws.
    ''' </summary>
    Private Sub UltraDockManagerInit()
        Try
            MelneNor.UDockMng.SuspendSTAThreadWarning(UltraDockManager1)

            UltraDockManager1.BeginUpdate()

            Dim strFilename As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", _frmName, Me.Name, "UltraDockManager1"))
            ' When a saved layout exists, it is loaded and the close-button settings are applied
            ' again on top of it. Only the UltraGrid2 pane may be closed.
            If IO.File.Exists(strFilename) Then
                UltraDockManager1.LoadFromXML(strFilename)
                With UltraDockManager1
                    .ShowCloseButton = True
                    .ShowDisabledButtons = True
                    .DefaultPaneSettings.AllowClose = Infragistics.Win.DefaultableBoolean.False
                End With
                UltraDockManager1.PaneFromControl(UltraGrid2).Settings.AllowClose = Infragistics.Win.DefaultableBoolean.True
            Else
                ' On first use, with no saved file, the panes fill the container and dragging
                ' shows docking indicators. The close rules are the same as in the saved-layout
                ' branch.
                With UltraDockManager1
                    .DefaultPaneSettings.AllowClose = Infragistics.Win.DefaultableBoolean.False
                    .ShowCloseButton = True
                    .ShowDisabledButtons = True
                    .DragWindowStyle = Infragistics.Win.UltraWinDock.DragWindowStyle.LayeredWindowWithIndicators
                    .LayoutStyle = Infragistics.Win.UltraWinDock.DockAreaLayoutStyle.FillContainer
                End With
                UltraDockManager1.PaneFromControl(UltraGrid2).Settings.AllowClose = Infragistics.Win.DefaultableBoolean.True
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            UltraDockManager1.EndUpdate()
        End Try
    End Sub

End Class
