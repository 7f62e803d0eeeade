' Shows the resource files found under one folder in two editable grids, pictures in one and
' strings in the other, with one column per language, and writes them back. DataOpen gathers the
' files and groups them by base file. ResLoad reads each group into a fresh DataSet of the same
' shape, and DataOpen merges it into the shared _ds that both grids are bound to. DataSave picks
' the folder and calls ResSave, which writes one file or satellite assembly per source file and
' language. Load must build _ds before the grid layout methods bind to its tables.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Resources
Imports System.Reflection
Imports System.Reflection.Emit
Imports System.Runtime.Remoting
Imports System.Globalization
Imports Infragistics.Win.UltraWinToolbars
Imports MelneNor
Imports EvteVik.EvteVik
Imports MelneNorResources.MelneNorResourceManager
Imports DraveTo

Namespace ZentaRa
Public Class frmResView
    ''' <summary>
    ''' Holds the folder being edited; Nothing means none is chosen yet. In that state DataOpen
    ''' reads no files, DataSave asks for a folder, DataExport returns at once and LocalizeMe shows
    ''' the new-document icon.
    ''' </summary>
    Private _baseDir As String = Nothing 'Das Verzeichnis der zu bearbeitenden Dateien
    ''' <summary>
    ''' Das Verzeichnis mit den Dateien
    ''' </summary>
    ''' <value>Verzeichnis</value>
    ''' <returns>Verzeichnis</returns>
    ''' <remarks></remarks>
    Public Property BaseDir() As String
        Get
            Return _baseDir
        End Get
        Set(value As String)
            ' Nothing is stored just like any other value, so setting it returns the form to the
            ' no-folder state; nothing checks that the folder exists.
            If IsNothing(value) = False Then
                _baseDir = value
            Else
                _baseDir = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Shared data behind both grids. Tables(0) is ResPic, with Filename, Key, Type, Width and
    ''' Height, then a Bitmap column per language and a "_" plus language text column per non-Base
    ''' language. Tables(1) is ResStr, with Filename, Key and a text column per language. Both use
    ''' Filename plus Key as primary key, which Rows.Find, Merge and the paste handler rely on.
    ''' </summary>
    Public _ds As DataSet 'Das DataSet für Bilder und Zeichenfolgen

    ''' <summary>
    ''' Konstruktor
    ''' </summary>
    ''' <param name="strBaseDir">Das Verzeichnis mit den Dateien</param>
    ''' <remarks></remarks>
    Public Sub New(strBaseDir As String)
        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()
        ' Füge Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        BaseDir = strBaseDir
    End Sub

    ''' <summary>
    ''' Commits pending cell edits first, then writes the toolbar and dock layouts to the same file
    ''' names that UltraTbsMngInit and UltraDockMngInit read, so the user's arrangement comes back
    ''' the next time the form opens.
    ''' </summary>
    Private Sub frmResView_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Dim strFile0 As String
        Dim strFile1 As String
        Try
            UltraGrid1.UpdateData()
            UltraGrid2.UpdateData()
            ' The name is GetStKey of the form name and component name plus ".xml", inside
            ' ComDocsAppUserDir; it has to stay identical to the name built at load, or the saved
            ' layouts are not found.
            strFile0 = Path.Combine(ComDocsAppUserDir(), GetStKey(Me.Name, NameOf(UltraToolbarsManager1)) & ".xml")
            strFile1 = Path.Combine(ComDocsAppUserDir(), GetStKey(Me.Name, NameOf(UltraDockManager1)) & ".xml")
            UltraToolbarsManager1.SaveAsXml(strFile0, True)
            UltraDockManager1.SaveAsXML(strFile1)
        Catch ex As Exception
            ' Errors are reported and not rethrown, and e.Cancel is left alone, so a failed layout
            ' save does not stop the form from closing.
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Order matters: toolbars and dock panes are set up before the grids, and _ds is built before
    ''' UltraGrid1LayoutLoad and UltraGrid2LayoutLoad bind to Tables(0) and Tables(1). DataOpen runs
    ''' last, so the bound tables are filled and the edit-button style meets columns that exist.
    ''' Most steps catch their own errors, but one thrown by GetDataSetStructur skips every later
    ''' step.
    ''' </summary>
    Private Sub frmResView_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            'Localize menus
            LocalizeMe()
            'Init Toolbar
            UltraTbsMngInit()
            'Init UDockManager
            UltraDockMngInit()
            'DataSet aufbauen
            _ds = GetDataSetStructur()
            'grid1
            UltraGrid1LayoutLoad()
            'grid2
            UltraGrid2LayoutLoad()
            'localize UDockManager
            LocalizeUDocMng()
            'Data open
            DataOpen()
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Describes the tools, menus, bar and ribbon tabs as dictionaries keyed by tool key and hands
    ''' them to UTbsMng.Init. The keys are the strings that UltraToolbarsManager1_ToolClick
    ''' compares, so a new tool needs an entry here, a place in a menu or ribbon group, and a branch
    ''' there.
    ''' </summary>
    Private Sub UltraTbsMngInit()
        Try
            'Tools
            Dim dicT As New Dictionary(Of String, cUT)
            'Application
            dicT.Add("ToolCustomize", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText, Shortcut.F4))
            'Standard Datei
            dicT.Add("ToolRefresh", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText))
            dicT.Add("ToolSave", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText))
            dicT.Add("ToolSaveAs", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText))
            dicT.Add("ToolExport", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText))
            dicT.Add("ToolClose", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText))
            dicT.Add("ToolTrans", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText))
            dicT.Add("ToolResFill", New cUT(enumToolType.ButtonTool, ToolDisplayStyle.ImageAndText))
            'Menus
            dicT.Add("MenuPopupFile", New cUT(enumToolType.MenuTool, ToolDisplayStyle.TextOnlyAlways, , , New List(Of cUTP)({
                                                                                New cUTP("ToolRefresh"),
                                                                                New cUTP("ToolSave"),
                                                                                New cUTP("ToolSaveAs", Infragistics.Win.DefaultableBoolean.True),
                                                                                New cUTP("ToolExport"),
                                                                                New cUTP("ToolClose", Infragistics.Win.DefaultableBoolean.True)
                                                                                })))
            dicT.Add("MenuPopupExtras", New cUT(enumToolType.MenuTool, ToolDisplayStyle.TextOnlyAlways, , , New List(Of cUTP)({
                                                                                  New cUTP("ToolResFill", Infragistics.Win.DefaultableBoolean.True),
                                                                                  New cUTP("ToolTrans", Infragistics.Win.DefaultableBoolean.True),
                                                                                New cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.True)})))
            ' MenuPopupWindow is not placed on the menu bar; it is reached through the View ribbon
            ' tab built in UltraTbsMngInitRibbon.
            dicT.Add("MenuPopupWindow", New cUT(enumToolType.MenuTool, ToolDisplayStyle.TextOnlyAlways, , , New List(Of cUTP)({
                                              New cUTP("ToolSave"),
                                              New cUTP("ToolSaveAs", Infragistics.Win.DefaultableBoolean.True),
                                              New cUTP("ToolExport"),
                                              New cUTP("ToolClose", Infragistics.Win.DefaultableBoolean.True)
                                              })))
            'Bars
            Dim dicTb As New Dictionary(Of String, cUB)
            ' The single bar is docked at the top and holds only the File and Extras popup menus.
            dicTb.Add("TbMenuBar", New cUB(DockedPosition.Top, 0, 0, False, False, New List(Of cUTP)({
                                              New cUTP("MenuPopupFile"),
                                              New cUTP("MenuPopupExtras")
                                              })))
            'Ribbon
            Dim dicRb = UltraTbsMngInitRibbon()
            'Notwendige Tools
            Dim lstToolNeed As New List(Of String)
            lstToolNeed.Add("ToolSave")
            ' Same file name that frmResView_FormClosing writes, so Init receives the path of the
            ' layout saved at the last close.
            Dim strToolLayout As String = Path.Combine(ComDocsAppUserDir(), GetStKey(Me.Name, NameOf(UltraToolbarsManager1)) & ".xml")
            'Init
            UTbsMng.Init(UltraToolbarsManager1, dicT, dicTb, dicRb, strToolLayout, lstToolNeed)
            ' Localization runs after Init, so the tools it labels already exist; LocalizeAll
            ' repeats this same call later.
            UTbsMng.Localize(UltraToolbarsManager1, Rm, "frmMdi_img16")
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Builds four ribbon tabs, File, Tool, View and Layout. File has two groups and the others one
    ''' each; every entry names a key from the tool dictionary of UltraTbsMngInit, the
    ''' MenuPopupWindow menu included.
    ''' </summary>
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)
        'Init Ribbon
        Dim dicRt As New Dictionary(Of String, cURT)
        'Datei
        Dim dicRtgF As New Dictionary(Of String, cURTG)
        dicRtgF.Add("RibbonTabFile_Common", New cURTG(, New List(Of cUTP)({
                                                                   New cUTP("ToolClose")
                                                                   })))
        dicRtgF.Add("RibbonTabFile_Export", New cURTG(, New List(Of cUTP)({
                                                                   New cUTP("ToolExport")
                                                                   })))
        dicRt.Add("RibbonTabFile", New cURT(, dicRtgF))
        'Werkzeuge
        Dim dicRtgTo As New Dictionary(Of String, cURTG)
        dicRtgTo.Add("RibbonTabTool_Edit", New cURTG(, New List(Of cUTP)({
                                                    New cUTP("ToolSave"),
                                                    New cUTP("ToolSaveAs"),
                                                    New cUTP("ToolRefresh"),
                                                    New cUTP("ToolTrans"),
                                                    New cUTP("ToolResFill")
                                                    })))
        dicRt.Add("RibbonTabTool", New cURT(, dicRtgTo))
        'Ansicht
        Dim dicRtgV As New Dictionary(Of String, cURTG)
        dicRtgV.Add("RibbonTabView_Common", New cURTG(, New List(Of cUTP)({
                                                                         New cUTP("MenuPopupWindow")
                                                                         })))
        dicRt.Add("RibbonTabView", New cURT(, dicRtgV))
        'Layout
        Dim dicRtgL As New Dictionary(Of String, cURTG)
        dicRtgL.Add("RibbonTabLayout_Menu", New cURTG(, New List(Of cUTP)({
                     New cUTP("ToolCustomize")
                     })))
        dicRt.Add("RibbonTabLayout", New cURT(, dicRtgL))
        'Return
        Return dicRt
    End Function
    ''' <summary>
    ''' Dispatches toolbar, menu and ribbon clicks by tool key. Save and Save As differ only in the
    ''' flag passed to DataSave. Refresh reloads from disk through DataOpen, which clears _ds first
    ''' and so drops unsaved edits. A key with no branch is shown in a message box, and a tool with
    ''' an empty key is ignored.
    ''' </summary>
    Private Sub UltraToolbarsManager1_ToolClick(sender As Object, e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            If e.Tool.Key <> "" Then
                If e.Tool.Key = "ToolCustomize" Then
                    UltraToolbarsManager1.Customize()
                ElseIf e.Tool.Key = "ToolRefresh" Then
                    DataOpen()
                ElseIf e.Tool.Key = "ToolExport" Then
                    DataExport()
                ElseIf e.Tool.Key = "ToolSave" Then
                    DataSave(False)
                ElseIf e.Tool.Key = "ToolSaveAs" Then
                    DataSave(True)
                ElseIf e.Tool.Key = "ToolClose" Then
                    Me.Close()
                ElseIf e.Tool.Key = "ToolTrans" Then
                    Trans()
                ElseIf e.Tool.Key = "ToolResFill" Then
                    ResFill()
                Else
                    MsgBox(e.Tool.Key)
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Suspends a threading warning for the dock manager, then restores the saved dock layout. When
    ''' no file exists yet, it applies defaults that keep the panes fixed inside the form instead.
    ''' </summary>
    Private Sub UltraDockMngInit()
        Try
            'Suspend Thread Warning
            UDockMng.SuspendSTAThreadWarning(Me.UltraDockManager1)
            'Lade Layout
            Dim strFile As String = Path.Combine(ComDocsAppUserDir(), GetStKey(Me.Name, NameOf(UltraDockManager1)) & ".xml")
            ' A saved layout replaces all of these settings, so changes to the defaults below
            ' reach only users who have no saved file yet.
            If System.IO.File.Exists(strFile) Then
                Me.UltraDockManager1.LoadFromXML(strFile)
            Else
                'Common
                With UltraDockManager1
                    .ImageTransparentColor = System.Drawing.Color.White
                    .DragWindowStyle = Infragistics.Win.UltraWinDock.DragWindowStyle.StandardOutsideLive
                    .ShowCloseButton = False
                    .ShowDisabledButtons = False
                    .ShowFloatingWindows = False
                    .ShowPinButton = False
                    'Defaults
                    .DefaultPaneSettings.AllowClose = Infragistics.Win.DefaultableBoolean.False
                    .DefaultPaneSettings.AllowDockAsTab = Infragistics.Win.DefaultableBoolean.True
                    .DefaultPaneSettings.AllowDragging = Infragistics.Win.DefaultableBoolean.True
                    .DefaultPaneSettings.AllowFloating = Infragistics.Win.DefaultableBoolean.False
                    .DefaultPaneSettings.AllowMaximize = Infragistics.Win.DefaultableBoolean.False
                    .DefaultPaneSettings.AllowMinimize = Infragistics.Win.DefaultableBoolean.False
                    .DefaultPaneSettings.AllowPin = Infragistics.Win.DefaultableBoolean.False
                    .DefaultPaneSettings.DoubleClickAction = Infragistics.Win.UltraWinDock.PaneDoubleClickAction.None
                End With
            End If
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Binds UltraGrid1 to ResPic and styles it. With a saved layout file, the layout is loaded and
    ''' three settings are forced again afterwards. Without one, the whole look is set here,
    ''' including the Type value list.
    ''' </summary>
    Private Sub UltraGrid1LayoutLoad()
        Try
            'Layout laden
            Dim strFile As String = Path.Combine(ComDocsAppUserDir(), GetStKey(Me.Name, UltraGrid1.Name) & ".xml")
            If System.IO.File.Exists(strFile) Then
                With UltraGrid1
                    'Grid Root
                    .Dock = DockStyle.Fill
                    'DataSource
                    .DataSource = _ds
                    ' Binding happens before LoadFromXml, so the saved column settings meet a band
                    ' that already has the ResPic columns.
                    .DataMember = _ds.Tables(0).TableName
                    'Layout laden
                    .DisplayLayout.LoadFromXml(strFile)
                    ' Set after loading, these three win over whatever the saved file holds, so
                    ' row numbers and the Contains filter operator apply in both paths.
                    .DisplayLayout.Override.RowSelectorNumberStyle = Infragistics.Win.UltraWinGrid.RowSelectorNumberStyle.RowIndex
                    .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains
                    .DisplayLayout.Override.FilterOperatorDropDownItems = Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.Contains
                End With
            Else
                'Grid Root
                With UltraGrid1
                    'Grid Root
                    .Dock = DockStyle.Fill
                    'Value List
                    .DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.Standard
                    .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Standard
                    '=====
                    .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.TemplateOnBottom
                    .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.All
                    .DisplayLayout.Override.RowAlternateAppearance.BackColor = System.Drawing.SystemColors.Control
                    .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
                    .DisplayLayout.Override.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.Combo
                    .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains
                    .DisplayLayout.Override.FilterOperatorDropDownItems = Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.Contains
                    .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                    .DisplayLayout.Override.FilterRowAppearance.BackColor = Color.LightYellow
                    .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
                    .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.ColumnChooserButton
                    .DisplayLayout.Override.RowSelectorNumberStyle = Infragistics.Win.UltraWinGrid.RowSelectorNumberStyle.RowIndex
                    'DataSource
                    .DataSource = _ds
                    .DataMember = _ds.Tables(0).TableName
                    'Column Style
                    .DisplayLayout.ValueLists.Clear()
                    .DisplayLayout.ValueLists.Add("Type")
                    ' The stored values are the full type names that ResLoad writes from
                    ' GetType.ToString and that ResSave and DataExport compare against; only the
                    ' shown text is shortened to Bitmap or Icon.
                    .DisplayLayout.ValueLists("Type").ValueListItems.Add("System.Drawing.Bitmap", "Bitmap")
                    .DisplayLayout.ValueLists("Type").ValueListItems.Add("System.Drawing.Icon", "Icon")
                    .DisplayLayout.Bands(0).Columns("Type").ValueList = .DisplayLayout.ValueLists("Type")
                End With
            End If
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Same two paths as UltraGrid1LayoutLoad, but bound to ResStr, with multi-line cells and no
    ''' value list.
    ''' </summary>
    Private Sub UltraGrid2LayoutLoad()
        Try
            'Layout laden
            Dim strFile As String = Path.Combine(ComDocsAppUserDir(), GetStKey(Me.Name, UltraGrid2.Name) & ".xml")
            If System.IO.File.Exists(strFile) Then
                With UltraGrid2
                    'Grid Root
                    .Dock = DockStyle.Fill
                    'DataSource
                    .DataSource = _ds
                    .DataMember = _ds.Tables(1).TableName
                    'Layout laden
                    .DisplayLayout.LoadFromXml(strFile)
                    .DisplayLayout.Override.RowSelectorNumberStyle = Infragistics.Win.UltraWinGrid.RowSelectorNumberStyle.RowIndex
                    .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains
                    .DisplayLayout.Override.FilterOperatorDropDownItems = Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.Contains
                End With
            Else
                'Grid Root
                With UltraGrid2
                    'Grid Root
                    .Dock = DockStyle.Fill
                    'Value List
                    .DisplayLayout.CaptionVisible = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.Standard
                    .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Standard
                    '=====
                    .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.TemplateOnBottom
                    .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.All
                    .DisplayLayout.Override.RowAlternateAppearance.BackColor = System.Drawing.SystemColors.Control
                    .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
                    .DisplayLayout.Override.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.Combo
                    .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains
                    .DisplayLayout.Override.FilterOperatorDropDownItems = Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.Contains
                    .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                    .DisplayLayout.Override.FilterRowAppearance.BackColor = Color.LightYellow
                    .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
                    ' Lets translations that contain line breaks show and be edited on several
                    ' lines.
                    .DisplayLayout.Override.CellMultiLine = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.ColumnChooserButton
                    .DisplayLayout.Override.RowSelectorNumberStyle = Infragistics.Win.UltraWinGrid.RowSelectorNumberStyle.RowIndex
                    'DataSource
                    .DataSource = _ds
                    .DataMember = _ds.Tables(1).TableName
                End With
            End If
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the empty DataSet shape shared by _ds and by each ResLoad result, so Merge finds
    ''' matching tables and keys. Only the fixed columns are created here; ResLoad adds the language
    ''' columns later as files are read.
    ''' </summary>
    Private Function GetDataSetStructur() As DataSet
        Dim ds As New DataSet("Resources")
        With ds.Tables.Add("ResPic")
            .Columns.Add("Filename", GetType(System.String))
            .Columns.Add("Key", GetType(System.String))
            .Columns.Add("Type", GetType(System.String))
            .Columns.Add("Width", GetType(System.Int32))
            .Columns.Add("Height", GetType(System.Int32))
            ' A VB array declared with upper bound 1 has two slots, one for each part of the
            ' composite key.
            Dim keys(1) As DataColumn
            keys(0) = .Columns(0)
            keys(1) = .Columns(1)
            ' Filename plus Key as primary key lets Rows.Find take a two-element array in that
            ' order, and it rejects a second row with the same pair.
            .PrimaryKey = keys
        End With
        With ds.Tables.Add("ResStr")
            .Columns.Add("Filename", GetType(System.String))
            .Columns.Add("Key", GetType(System.String))
            Dim keys(1) As DataColumn
            keys(0) = .Columns(0)
            keys(1) = .Columns(1)
            .PrimaryKey = keys
        End With
        ' Runs on every DataSet built here, so _ds and each ResLoad result both pass through
        ' DataSetLocalize before use.
        DataSetLocalize(ds)
        Return ds

    End Function
#Region "==================================Init"
    ''' <summary>
    ''' Empties both tables before a reload. ResStr also loses every column except Filename, Key and
    ''' Base, while ResPic keeps its language columns, so a reload recreates only the ResStr
    ''' language columns.
    ''' </summary>
    Private Sub DataSetClear()
        Try
            'ResPic
            With _ds.Tables(0)
                .Rows.Clear()
                ' AcceptChanges leaves the table with no pending changes once its rows are gone.
                .AcceptChanges()
            End With
            'ResStr
            With _ds.Tables(1)
                .Rows.Clear()
                ' Walks the columns from last to first, so a removal does not shift the ones still
                ' to be checked. With Filename, Key, Base, de and fr, index 4 removes fr, index 3
                ' removes de, and indexes 2 to 0 are kept.
                For col As Integer = .Columns.Count - 1 To 0 Step -1
                    Dim strColName As String = _ds.Tables(1).Columns(col).ColumnName
                    ' Names are compared in lower case, so a column called BASE or key is kept as
                    ' well.
                    If strColName.ToLower <> "Filename".ToLower And strColName.ToLower <> "Key".ToLower And strColName.ToLower <> "Base".ToLower Then
                        _ds.Tables(1).Columns.Remove(strColName)
                    End If
                Next
                .AcceptChanges()
            End With
            _ds.AcceptChanges()
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region
#Region "==================================I/O"
    ''' <summary>
    ''' Reloads everything from _baseDir. Pending edits are committed, then discarded by
    ''' DataSetClear. The files are listed and reduced to distinct base files, and each base file's
    ''' group is read by ResLoad and merged into _ds. AcceptChanges then marks the loaded data as
    ''' unchanged. Column styles come last because the merge is what creates the language columns.
    ''' </summary>
    Private Sub DataOpen()
        Try
            'Grid Update
            UltraGrid1.UpdateData()
            UltraGrid2.UpdateData()
            'DateSet bereinigen
            DataSetClear()
            'DataOpenDir
            If IsNothing(_baseDir) = False Then
                Dim strFilenames As List(Of String) 'Dateinamen
                Dim strFilter As String
                ' The filter names the three accepted kinds; GetFileListSearchPatternLike receives
                ' it together with the base folder and the *.res* prefix pattern.
                strFilter = "*.resources;*.resx;*.resources.dll"
                strFilenames = GetFileListSearchPatternLike(_baseDir, -1, EvteVik.enumFileSearchMode.WildcardPrefix, "*.res*", strFilter)
                Dim strFilenamesBase As New List(Of String)
                ' Several found files can give the same base file. That base is listed once,
                ' compared without regard to case, so each group is read a single time.
                For Each sFile In strFilenames
                    Dim sRes As String
                    sRes = GetBasefile(sFile)
                    If Not strFilenamesBase.Contains(sRes, StringComparer.OrdinalIgnoreCase) Then
                        strFilenamesBase.Add(sRes)
                    End If
                Next
                For Each sFile In strFilenamesBase
                    strFilenames = GetResourceFiles(sFile)
                    ' A base file whose group yields no files is skipped.
                    If strFilenames.Count > 0 Then
                        ' Merge matches rows on the Filename and Key primary key and, by default,
                        ' adds columns that _ds lacks; this is how new language columns reach the
                        ' grids.
                        _ds.Merge(ResLoad(strFilenames))
                    End If
                Next
            End If
            _ds.AcceptChanges()
            'Localize Spaltennamen
            LocalizeMe()
            'Columns Style
            UltraGridColumnsStyle()
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Gives every ResPic column except Key, Type, Width and Height an edit button, so clicking
    ''' such a cell raises UltraGrid1_ClickCellButton and opens the image editor; Filename and the
    ''' "_" text columns are part of that set.
    ''' </summary>
    Private Sub UltraGridColumnsStyle()
        Try
            For Each column As Infragistics.Win.UltraWinGrid.UltraGridColumn In UltraGrid1.DisplayLayout.Bands(0).Columns
                Dim strColName As String
                strColName = column.Key.ToLower
                If strColName <> "key" AndAlso strColName <> "type" _
                AndAlso strColName <> "width" AndAlso strColName <> "height" Then
                    column.Style = Infragistics.Win.UltraWinGrid.ColumnStyle.EditButton
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Maps a file to the column that holds its values: the language GetLanguage reports, or "Base"
    ''' when it reports an empty string. A "de" result gives column de and an empty one gives Base,
    ''' so every neutral file shares one column.
    ''' </summary>
    Private Function GetColumnFromFile(file As String) As String
        Dim strLocale As String = GetLanguage(file)
        If strLocale.Length = 0 Then
            Return "Base"
        Else
            Return strLocale
        End If
    End Function
    ''' <summary>
    ''' Reads one group of resource files into a new DataSet shaped by GetDataSetStructur. Each file
    ''' adds its language column to both tables, and non-Base languages also get a "_" text column
    ''' in ResPic. Strings go to ResStr, and bitmaps or icons go to ResPic, one row per file and
    ''' key. A final pass gives each picture row its translated captions. On any error, a message is
    ''' shown and Nothing is returned.
    ''' </summary>
    Private Function ResLoad(lstFile As List(Of String)) As DataSet
        Try
            'Anlegen DataSet
            Dim ds As DataSet
            ds = GetDataSetStructur()
            For Each strFile In lstFile
                ' Rows are keyed by the file name of GetBasefile's result, not of the file being
                ' read, so files that share a base file meet in the same rows, each filling its
                ' own language column.
                Dim strFilename As String = Path.GetFileName(GetBasefile(strFile))
                Dim strColumnName As String = GetColumnFromFile(strFile)
                'Anlegen Spalte ResPic
                With ds.Tables(0)
                    If .Columns.Contains(strColumnName) = False Then
                        .Columns.Add(strColumnName, GetType(System.Drawing.Bitmap)).Caption = strColumnName
                    End If
                    'Leserspalte nur bei Originalsprache
                    If strColumnName.ToLower <> "filename".ToLower And strColumnName.ToLower <> "Key".ToLower And strColumnName.ToLower <> "Base".ToLower Then
                        ' For a file whose column is de this adds _de, which the caption pass at
                        ' the end fills from the de text in ResStr; the Base column gets no such
                        ' partner.
                        If .Columns.Contains("_" + strColumnName) = False Then
                            .Columns.Add("_" + strColumnName, GetType(System.String)).Caption = "_" + strColumnName
                        End If
                    End If
                End With
                'Anlegen Spalte ResStr
                With ds.Tables(1)
                    If .Columns.Contains(strColumnName) = False Then
                        .Columns.Add(strColumnName, GetType(System.String)).Caption = strColumnName
                    End If
                End With
                ' The lowercased extension picks the reader; a name ending in .resources.dll has
                ' the extension .dll and goes to the last branch.
                If Path.GetExtension(strFile).ToLower = ".resources" Then
                    Using reader As New ResourceReader(strFile)
                        For Each item As DictionaryEntry In reader
                            ' Only String, Bitmap and Icon values create or fill rows; entries of
                            ' any other type are passed over.
                            If TypeOf (item.Value) Is System.String Then
                                Dim strKey As String = item.Key
                                Dim strVal As String = item.Value.ToString
                                Dim row As DataRow = Nothing
                                ' Find takes the key parts in primary-key order, file then key. A
                                ' hit means another file of the group already created the row, so
                                ' only this language's column is set.
                                row = ds.Tables(1).Rows.Find(New String() {strFilename, strKey})
                                If IsNothing(row) = False Then
                                    row(strColumnName) = strVal
                                Else
                                    row = ds.Tables(1).NewRow
                                    row("Filename") = strFilename
                                    row("Key") = strKey
                                    row(strColumnName) = strVal
                                    ds.Tables(1).Rows.Add(row)
                                End If
                            ElseIf TypeOf (item.Value) Is System.Drawing.Bitmap Then
                                Dim strKey As String = item.Key
                                Dim bmp As System.Drawing.Bitmap = item.Value
                                Dim row As DataRow = Nothing
                                row = ds.Tables(0).Rows.Find(New String() {strFilename, strKey})
                                If IsNothing(row) = False Then
                                    row(strColumnName) = bmp
                                Else
                                    row = ds.Tables(0).NewRow
                                    row("Filename") = strFilename
                                    row("Key") = strKey
                                    ' Type, Width and Height come from the file that first creates
                                    ' the row; later files of the group only add their own image
                                    ' to it.
                                    row("Type") = item.Value.GetType.ToString
                                    row("Width") = bmp.Size.Width
                                    row("Height") = bmp.Size.Height
                                    row(strColumnName) = bmp
                                    ds.Tables(0).Rows.Add(row)
                                End If
                            ElseIf TypeOf (item.Value) Is System.Drawing.Icon Then
                                Dim strKey As String = item.Key
                                Dim ico As System.Drawing.Icon = item.Value
                                Dim row As DataRow = Nothing
                                row = ds.Tables(0).Rows.Find(New String() {strFilename, strKey})
                                If IsNothing(row) = False Then
                                    ' The column is typed Bitmap, so icons are stored as bitmaps.
                                    ' Type keeps System.Drawing.Icon so that ResSave and
                                    ' DataExport turn them back into icons.
                                    row(strColumnName) = ico.ToBitmap
                                Else
                                    row = ds.Tables(0).NewRow
                                    row("Filename") = strFilename
                                    row("Key") = strKey
                                    row("Type") = item.Value.GetType.ToString
                                    row("Width") = ico.Size.Width
                                    row("Height") = ico.Size.Height
                                    row(strColumnName) = ico.ToBitmap
                                    ds.Tables(0).Rows.Add(row)
                                End If
                            End If
                        Next item
                    End Using
                ElseIf Path.GetExtension(strFile).ToLower = ".resx" Then
                    Using reader As New ResXResourceReader(strFile)
                        ' BasePath makes file references inside the .resx that use relative paths
                        ' resolve against the folder of the .resx file.
                        reader.BasePath = Path.GetDirectoryName(strFile)
                        For Each item As DictionaryEntry In reader
                            If TypeOf (item.Value) Is System.String Then
                                Dim strKey As String = item.Key
                                Dim strVal As String = item.Value.ToString
                                Dim row As DataRow = Nothing
                                row = ds.Tables(1).Rows.Find(New String() {strFilename, strKey})
                                If IsNothing(row) = False Then
                                    row(strColumnName) = strVal
                                Else
                                    row = ds.Tables(1).NewRow
                                    row("Filename") = strFilename
                                    row("Key") = strKey
                                    row(strColumnName) = strVal
                                    ds.Tables(1).Rows.Add(row)
                                End If
                            ElseIf TypeOf (item.Value) Is System.Drawing.Bitmap Then
                                Dim strKey As String = item.Key
                                Dim bmp As System.Drawing.Bitmap = item.Value
                                Dim row As DataRow = Nothing
                                row = ds.Tables(0).Rows.Find(New String() {strFilename, strKey})
                                If IsNothing(row) = False Then
                                    row(strColumnName) = bmp
                                Else
                                    row = ds.Tables(0).NewRow
                                    row("Filename") = strFilename
                                    row("Key") = strKey
                                    row("Type") = item.Value.GetType.ToString
                                    row("Width") = bmp.Size.Width
                                    row("Height") = bmp.Size.Height
                                    row(strColumnName) = bmp
                                    ds.Tables(0).Rows.Add(row)
                                End If
                            ElseIf TypeOf (item.Value) Is System.Drawing.Icon Then
                                Dim strKey As String = item.Key
                                Dim ico As System.Drawing.Icon = item.Value
                                Dim row As DataRow = Nothing
                                row = ds.Tables(0).Rows.Find(New String() {strFilename, strKey})
                                If IsNothing(row) = False Then
                                    row(strColumnName) = ico.ToBitmap
                                Else
                                    row = ds.Tables(0).NewRow
                                    row("Filename") = strFilename
                                    row("Key") = strKey
                                    row("Type") = item.Value.GetType.ToString
                                    row("Width") = ico.Size.Width
                                    row("Height") = ico.Size.Height
                                    row(strColumnName) = ico.ToBitmap
                                    ds.Tables(0).Rows.Add(row)
                                End If
                            End If
                        Next item
                    End Using
                ElseIf Path.GetExtension(strFile).ToLower = ".dll" Then
                    ' Assemblies are read in a separate AppDomain through DraveTo.DraveTo, loaded
                    ' from DraveTo.dll in the application folder and used through IDraveTo. Read
                    ' receives the DataSet, the file, its column and the base file name. The
                    ' domain is unloaded afterwards, so what was loaded into it goes with it.
                    Dim domain As AppDomain = AppDomain.CreateDomain("MyTemp2")
                    Dim handle As System.Runtime.Remoting.ObjectHandle
                    handle = domain.CreateInstanceFrom(Path.Combine(My.Application.Info.DirectoryPath, "DraveTo.dll"), "DraveTo.DraveTo")
                    Dim obj As Object = handle.Unwrap
                    CType(obj, DraveTo.IDraveTo).Read(ds, strFile, strColumnName, strFilename)
                    AppDomain.Unload(domain)
                End If
            Next
            'Texte aus ResStr in ResPic einsetzen
            For Each ts As DataRow In ds.Tables(0).Rows
                Dim strFilename As String = ts("Filename")
                Dim strKey As String = ts("Key")
                Dim rols As DataRow = Nothing
                If strKey.EndsWith("_SmallImage") Then strKey = strKey.Replace("_SmallImage", "")
                If strKey.EndsWith("Pressed") Then strKey = strKey.Replace("Pressed", "")

                ' rols starts as Nothing, so the first lookup always runs and each later one runs
                ' only while nothing has been found.
                If IsNothing(rols) Then rols = ds.Tables(1).Rows.Find(New String() {strFilename, strKey + "_Caption"})
                If IsNothing(rols) Then rols = ds.Tables(1).Rows.Find(New String() {strFilename, strKey + "_Text"})
                If IsNothing(rols) Then rols = ds.Tables(1).Rows.Find(New String() {strFilename, strKey})

                If IsNothing(rols) = False Then
                    ' Each non-Base language text goes into the matching "_" column. For each
                    ' language column ResLoad adds to ResStr, it also adds that "_" column to
                    ' ResPic in the same step.
                    For Each col As DataColumn In ds.Tables(1).Columns
                        If col.ColumnName.ToLower <> "filename".ToLower And col.ColumnName.ToLower <> "Key".ToLower And col.ColumnName.ToLower <> "Base".ToLower Then
                            ts("_" + col.ColumnName) = rols(col.ColumnName)
                        End If
                    Next
                End If
            Next

            Return ds
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Writes _ds back to disk one source file at a time. For each distinct Filename in ResStr, it
    ''' builds a name with a {0} slot for the language and filters copies of both tables to that
    ''' file, sorted by key. It then drops empty columns and writes one .resources, .resx or
    ''' satellite assembly per remaining language column.
    ''' </summary>
    Private Sub ResSave()
        Try
            'Jede Datei einzeln abspeichern
            _ds.Tables(1).DefaultView.RowFilter = Nothing
            Dim dt As DataTable = _ds.Tables(1).DefaultView.ToTable(True, "Filename")
            For Each dr As DataRow In dt.Rows
                Dim strNameRelOrg As String
                Dim strNameAbsOrg As String
                Dim strNameAbs As String
                Dim strNameRel As String
                strNameRelOrg = dr(0).ToString()
                strNameAbsOrg = Nothing
                strNameRel = Nothing
                'Name validieren
                If strNameRelOrg.EndsWith(".dll", StringComparison.CurrentCultureIgnoreCase) Then
                    ' For assembly names, the * folder becomes the slot, so
                    ' sub\*\App.resources.dll turns into sub\{0}\App.resources.dll.
                    strNameRel = strNameRelOrg.Replace("\*\", "\{0}\")
                ElseIf strNameRelOrg.EndsWith(".resources", StringComparison.CurrentCultureIgnoreCase) Then
                    ' Example: "App.Resources.resources" becomes "App.Resources{0}resources". That
                    ' yields "App.Resources.resources" for Base and "App.Resources.de.resources"
                    ' for "de"; "Form1.resources" yields "Form1.de.resources" the same way.
                    strNameRel = strNameRelOrg.Substring(0, strNameRelOrg.Length - ".resources".Length) + "{0}resources"
                ElseIf strNameRelOrg.EndsWith(".resx", StringComparison.CurrentCultureIgnoreCase) Then
                    ' Example: "Resources.resx" becomes "Resources{0}resx", so "de" yields
                    ' "Resources.de.resx" (and "Form1.resx" yields "Form1.de.resx").
                    strNameRel = strNameRelOrg.Substring(0, strNameRelOrg.Length - ".resx".Length) + "{0}resx"
                End If
                'Basedir
                Dim strBaseDirAbs As String = _baseDir
                ' A folder picked in Save As that does not exist yet is created before anything is
                ' written into it.
                If System.IO.Directory.Exists(strBaseDirAbs) = False Then
                    System.IO.Directory.CreateDirectory(strBaseDirAbs)
                End If
                'Namespace bestimmen 
                Dim strNameSpace As String = Path.GetFileNameWithoutExtension(strNameRel).Split(".")(0)
                'Absoluter Path bestimmen 
                Dim strExtOrg As String = Path.GetExtension(strNameRel)
                ' The {0} slot survives Path.Combine, so strNameRel is now an absolute template.
                strNameRel = Path.Combine(strBaseDirAbs, strNameRel)

                'DataTables per Sprache aufteilen
                Dim strFilterName As String = strNameRelOrg.Replace("'", "''")
                _ds.Tables(0).DefaultView.RowFilter = String.Format("Filename = '{0}'", strFilterName)
                _ds.Tables(0).DefaultView.Sort = ("Key ASC")
                Dim dtMI As DataTable = _ds.Tables(0).DefaultView.ToTable
                _ds.Tables(1).DefaultView.RowFilter = String.Format("Filename = '{0}'", strFilterName)
                _ds.Tables(1).DefaultView.Sort = ("Key ASC")
                Dim dtMS As DataTable = _ds.Tables(1).DefaultView.ToTable
                ' Afterwards Filename and every language column with no text for this file are
                ' gone. Take ResStr columns Filename, Key, Base, de and fr, with no fr text: dtMS
                ' keeps Key, Base and de, so the loop below, starting at index 1, visits Base and
                ' then de.
                RemoveEmptyColumns(dtMI, dtMS)

                'Pro Spalte (Language) eine Exportdatei erzeugen
                For i = 1 To dtMS.Columns.Count - 1
                    Dim strLang As String = dtMS.Columns(i).ColumnName
                    If "Base".ToLower = strLang.ToLower Then
                        ' For Resources{0}resx this gives Resources.resx for Base and
                        ' Resources.de.resx for de.
                        strNameAbs = String.Format(strNameRel, ".")
                    Else
                        strNameAbs = String.Format(strNameRel, "." + strLang + ".")
                    End If
                    If strNameAbs.EndsWith(".resources", StringComparison.CurrentCultureIgnoreCase) Then
                        ' Strings are written for every row, and a DBNull cell turns into an empty
                        ' string, so a missing translation becomes an empty entry rather than a
                        ' missing key.
                        Dim writer As New ResourceWriter(strNameAbs)
                        For Each row As DataRow In dtMS.Rows
                            writer.AddResource(row("Key").ToString, row(strLang).ToString)
                        Next
                        For Each row As DataRow In dtMI.Rows
                            ' Images are written only where the language cell holds one, so a
                            ' language without an image leaves that key out.
                            If IsDBNull(row(strLang)) = False Then
                                If row("Type").ToString = "System.Drawing.Bitmap" Then
                                    Dim bmp As System.Drawing.Bitmap = row(strLang)
                                    writer.AddResource(row("Key").ToString, bmp)
                                ElseIf row("Type").ToString = "System.Drawing.Icon" Then
                                    Dim bmp As System.Drawing.Bitmap = row(strLang)
                                    ' An icon column holds a bitmap, so the icon is rebuilt from
                                    ' the bitmap's icon handle before it is added.
                                    Dim ico As System.Drawing.Icon = System.Drawing.Icon.FromHandle(bmp.GetHicon)
                                    writer.AddResource(row("Key").ToString, ico)
                                End If
                            End If
                        Next
                        ' Generate writes the collected resources into the file; Close then
                        ' releases it.
                        writer.Generate()
                        writer.Close()
                    ElseIf strNameAbs.EndsWith(".resx", StringComparison.CurrentCultureIgnoreCase) Then
                        Dim writer As New System.Resources.ResXResourceWriter(strNameAbs)
                        For Each row As DataRow In dtMS.Rows
                            writer.AddResource(row("Key").ToString, row(strLang).ToString)
                        Next
                        For Each row As DataRow In dtMI.Rows
                            If IsDBNull(row(strLang)) = False Then
                                If row("Type").ToString = "System.Drawing.Bitmap" Then
                                    Dim bmp As System.Drawing.Bitmap = row(strLang)
                                    writer.AddResource(row("Key").ToString, bmp)
                                ElseIf row("Type").ToString = "System.Drawing.Icon" Then
                                    Dim bmp As System.Drawing.Bitmap = row(strLang)
                                    Dim ico As System.Drawing.Icon = System.Drawing.Icon.FromHandle(bmp.GetHicon)
                                    writer.AddResource(row("Key").ToString, ico)
                                End If
                            End If
                        Next
                        writer.Generate()
                        writer.Close()
                    ElseIf strNameAbs.EndsWith(".dll", StringComparison.CurrentCultureIgnoreCase) _
                            AndAlso "Base".ToLower <> strLang.ToLower _
                            AndAlso "xx".ToLower <> strLang.ToLower Then

                        ' Satellite assemblies are built only for real languages, not for Base or
                        ' xx. For namespace App and culture de, the assembly is named
                        ' App.resources, saved as App.resources.dll, and holds one resource named
                        ' App.resources.de.resources.
                        Dim strCulture As String = strLang 'de ohne .
                        Dim strFilenameRes As String = strNameSpace + ".resources"
                        Dim strFilenameRec As String = strFilenameRes + ".dll"
                        Dim strFilenameInt As String = strFilenameRes + "." + strCulture + ".resources"
                        ' The culture is put into any {0} slot of the base folder, so a base
                        ' folder ending in \{0} yields a de subfolder; this path, not strNameAbs,
                        ' is where the assembly is written.
                        Dim strPath As String = String.Format(strBaseDirAbs, strCulture)
                        Dim builder As AssemblyBuilder
                        Dim domain As AppDomain = Threading.Thread.GetDomain
                        Dim nameAsse1 As New AssemblyName
                        nameAsse1.Name = strFilenameRes
                        nameAsse1.CodeBase = strPath
                        nameAsse1.CultureInfo = New CultureInfo(strCulture)
                        ' RunAndSave with strPath as the output folder lets builder.Save write the
                        ' file there; the resource writer comes from a module whose file name is
                        ' the one saved below.
                        builder = domain.DefineDynamicAssembly(nameAsse1, AssemblyBuilderAccess.RunAndSave, strPath)
                        Dim writer As IResourceWriter = builder.DefineDynamicModule(strFilenameRes, strFilenameRec).DefineResource(strFilenameInt, "My Description", ResourceAttributes.Public)
                        For Each row As DataRow In dtMS.Rows
                            writer.AddResource(row("Key").ToString, row(strLang).ToString)
                        Next
                        For Each row As DataRow In dtMI.Rows
                            If IsDBNull(row(strLang)) = False Then
                                If row("Type").ToString = "System.Drawing.Bitmap" Then
                                    Dim bmp As System.Drawing.Bitmap = row(strLang)
                                    writer.AddResource(row("Key").ToString, bmp)
                                ElseIf row("Type").ToString = "System.Drawing.Icon" Then
                                    Dim bmp As System.Drawing.Bitmap = row(strLang)
                                    Dim ico As System.Drawing.Icon = System.Drawing.Icon.FromHandle(bmp.GetHicon)
                                    writer.AddResource(row("Key").ToString, ico)
                                End If
                            End If
                        Next
                        ' The folder is created just before saving, as Save writes into it.
                        If System.IO.Directory.Exists(strPath) = False Then
                            System.IO.Directory.CreateDirectory(strPath)
                        End If
                        ' A failure here is reported for this language only, and the loop goes on
                        ' with the next language and file.
                        Try
                            builder.Save(strFilenameRec)
                        Catch ex As Exception
                            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
                        End Try
                    End If
                Next
            Next
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
        Finally
            ' The per-file filters go again, so the grids and the export see every file.
            _ds.Tables(0).DefaultView.RowFilter = Nothing
            _ds.Tables(1).DefaultView.RowFilter = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Removes the Filename column from both tables, plus every ResStr column other than Base that
    ''' is null in every row, and returns True. ResSave passes only tables filtered to a file name
    ''' taken from ResStr, so tr is at least 1. A 3-row table whose fr cells are all null gives
    ''' three matches and loses fr.
    ''' </summary>
    Public Function RemoveEmptyColumns(ByRef dt0 As DataTable, ByRef dt1 As DataTable) As Boolean
        Dim lstRemove As New List(Of String)
        lstRemove.Add("Filename")
        Dim tr As Integer = dt1.Rows.Count
        For Each row As DataColumn In dt1.Columns
            'Keine PflichtSpalte
            If "Base".ToLower <> row.ColumnName.ToLower Then
                ' Brackets keep names with hyphens or spaces valid in the expression, and is Null
                ' matches DBNull cells.
                Dim dr() = dt1.Select("[" + row.ColumnName + "] is   Null ")
                If dr.Length = tr Then
                    lstRemove.Add(row.ColumnName)
                End If
            End If
        Next
        For Each row As String In lstRemove
            ' A picture column goes only if the same name was found empty in ResStr; a language
            ' with text but no images stays in dtMI, where its null cells are skipped when
            ' writing.
            If dt0.Columns.Contains(row) Then
                dt0.Columns.Remove(row)
            End If
            If dt1.Columns.Contains(row) Then
                dt1.Columns.Remove(row)
            End If
        Next
        dt0.AcceptChanges()
        dt1.AcceptChanges()
        Return True
    End Function

    ''' <summary>
    ''' Commits grid edits, settles the target folder, then lets ResSave write everything. Without a
    ''' folder, or for Save As, a folder dialog is shown, and cancelling ends without saving;
    ''' otherwise the user confirms the current folder. Afterwards AcceptChanges marks the data as
    ''' saved, and LocalizeMe refreshes the title and icon for what may be a new folder.
    ''' </summary>
    Private Sub DataSave(ByVal SaveAs As Boolean)
        Try
            If IsNothing(_baseDir) Then SaveAs = True
            'Grid Update
            UltraGrid1.UpdateData()
            UltraGrid2.UpdateData()
            'Operation festlegen
            If IsNothing(_baseDir) Then SaveAs = True
            If SaveAs Then
                Dim dlg As New FolderBrowserDialog
                dlg.ShowNewFolderButton = True
                If IsNothing(_baseDir) = False Then dlg.SelectedPath = _baseDir
                If dlg.ShowDialog(Me) = DialogResult.OK Then
                    ' The chosen folder is also kept through StU, under a key made from the form
                    ' name, the dialog name and SelectedPath, before it becomes the new base
                    ' folder.
                    StU(GetStKey(Me.Name, "FolderBrowserDialogView", "SelectedPath")) = dlg.SelectedPath
                    _baseDir = dlg.SelectedPath
                Else
                    Exit Sub
                End If

            Else
                ' Any answer other than Yes ends without saving.
                If MyMsgBox.Show(_baseDir, MsgBoxStyle.YesNo, Rm.GetString("msg_Save", "Speichern")) <> MsgBoxResult.Yes Then
                    Exit Sub
                End If
            End If
            'ResSave
            ResSave()
            _ds.AcceptChanges()
            'Localize Spaltennamen
            LocalizeMe()
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
        End Try

    End Sub
    ''' <summary>
    ''' Dumps the data to a temp folder for outside use: the ResStr rows as one XML file, and each
    ''' picture as a .bmp or .ico per language. The folder path then goes to the clipboard. Nothing
    ''' happens while no base folder is set.
    ''' </summary>
    Private Sub DataExport()
        Try
            If IsNothing(_baseDir) Then Exit Sub
            'Grid Update
            UltraGrid1.UpdateData()
            UltraGrid2.UpdateData()
            'Verzeichnis für Export erzeugen
            Dim strName As String = Path.GetFileNameWithoutExtension(_baseDir.TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar))
            ' The export folder in the temp path is named after the last part of the base
            ' directory, or "Export" where that gives no name (a drive root, a dot folder), so the
            ' folder is never the temp path itself. It is deleted first, so no files from an
            ' earlier export remain.
            If strName.Trim("."c) = "" Then strName = "Export"
            Dim strDirectory As String = Path.Combine(Path.GetTempPath(), strName)
            If System.IO.Directory.Exists(strDirectory) Then
                System.IO.Directory.Delete(strDirectory, True)
            End If
            If System.IO.Directory.Exists(strDirectory) = False Then
                System.IO.Directory.CreateDirectory(strDirectory)
            End If
            'DataTables per Sprache aufteilen
            Dim strOut As String = Path.Combine(strDirectory, strName & ".xml")
            _ds.Tables(0).DefaultView.Sort = ("Key ASC")
            ' Each view is sorted by key before it is copied, so the XML and the image loop go
            ' through entries in key order.
            Dim dtMI As DataTable = _ds.Tables(0).DefaultView.ToTable
            _ds.Tables(1).DefaultView.Sort = ("Key ASC")
            Dim dtMS As DataTable = _ds.Tables(1).DefaultView.ToTable
            dtMS.WriteXml(strOut)

            'Pro Spalte (Language) eine Exportdatei erzeugen
            For i = 1 To dtMS.Columns.Count - 1
                Dim strLang As String = dtMS.Columns(i).ColumnName
                Dim strLangExt As String = "." + strLang
                ' Base images get no language part: icon1.bmp for Base, icon1.de.bmp for de.
                If "Base".ToLower = strLang.ToLower Then
                    strLangExt = ""
                End If
                For Each row As DataRow In dtMI.Rows
                    If strLang <> "Filename" _
                    AndAlso strLang <> "Key" _
                    AndAlso strLang.StartsWith("_") = False Then
                        ' The language name comes from ResStr and is read from the picture copy;
                        ' ResLoad creates both columns together.
                        If IsDBNull(row(strLang)) = False Then
                            If row("Type").ToString = "System.Drawing.Bitmap" Then
                                Dim bmp As System.Drawing.Bitmap = row(strLang)
                                Dim strOutB As String = Path.Combine(strDirectory, row("Key").ToString + strLangExt + ".bmp")
                                bmp.Save(strOutB)
                            ElseIf row("Type").ToString = "System.Drawing.Icon" Then
                                Dim bmp As System.Drawing.Bitmap = row(strLang)
                                Dim ico As System.Drawing.Icon = System.Drawing.Icon.FromHandle(bmp.GetHicon)
                                Dim strOuti As String = Path.Combine(strDirectory, row("Key").ToString + strLangExt + ".ico")
                                Using fs As New System.IO.FileStream(strOuti, IO.FileMode.OpenOrCreate)
                                    ico.Save(fs)
                                End Using
                            End If
                        End If
                    End If
                Next
            Next
            ' Leaves the export folder path on the clipboard, ready to paste into a file dialog or
            ' explorer window.
            Clipboard.SetText(strDirectory)
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' Opens the image editor for a ResPic cell. An empty cell starts from a blank bitmap sized by
    ''' the row's Width and Height, with 24 for any value that is missing, unparsable or not above
    ''' zero; Width 16 and an empty Height give 16 by 24. The result is stored only if the editor
    ''' reports changes and the user answers Yes, and Width and Height then follow the new image.
    ''' </summary>
    Private Sub UltraGrid1_ClickCellButton(sender As Object, e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.ClickCellButton
        Try
            Dim img As System.Drawing.Image = Nothing
            If e.Cell.Value Is DBNull.Value Then
                Dim intWidth As Integer = CInt(Val(e.Cell.Row.Cells("Width").Text))
                Dim intHeight As Integer = CInt(Val(e.Cell.Row.Cells("Height").Text))
                If intWidth <= 0 Then intWidth = 24
                If intHeight <= 0 Then intHeight = 24
                img = New System.Drawing.Bitmap(intWidth, intHeight)
            Else
                img = e.Cell.Value
            End If
            Dim dlgEdit As New CustomizeDialogImageEditor(img)
            dlgEdit.Owner = Me
            dlgEdit.ShowDialog()
            If dlgEdit.IsModified Then
                If MyMsgBox.Show(Rm.GetString("Msg_Save", "Änderungen speichern?"),
                             MsgBoxStyle.Question + MsgBoxStyle.YesNo,
                             Rm.GetString("Msg_Question", "Frage")) = MsgBoxResult.Yes Then
                    e.Cell.Value = dlgEdit.Image
                    e.Cell.Row.Cells("Width").Value = dlgEdit.Image.Width
                    e.Cell.Row.Cells("Height").Value = dlgEdit.Image.Height
                End If
            End If
            dlgEdit.Dispose()
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Left-clicking a row selector commits the active row if it has edits or is a touched template
    ''' row, so the DataTable holds it. Right-clicking picks the context menu by the element under
    ''' the mouse: the selector header gets MenuPopupFileChild, editor text gets none, other text
    ''' gets MenuPopupExtras, and anything else gets none.
    ''' </summary>
    Private Sub UltraGrid1_MouseDown(sender As Object, e As MouseEventArgs) Handles UltraGrid1.MouseDown
        Try
            Dim grid As Infragistics.Win.UltraWinGrid.UltraGrid = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            With grid
                Dim obj As Infragistics.Win.UIElement = .DisplayLayout.UIElement.ElementFromPoint(New System.Drawing.Point(e.X, e.Y))
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    If TypeOf obj Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement Then
                        If (.ActiveRow.DataChanged And Not .ActiveRow.IsAddRow) _
                        Or (.ActiveRow.IsAddRow And Not .ActiveRow.IsUnmodifiedTemplateAddRow) Then .ActiveRow.Update()
                    End If
                ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                    If TypeOf obj Is Infragistics.Win.UltraWinGrid.RowSelectorHeaderUIElement Then
                        UltraToolbarsManager1.SetContextMenuUltra(grid, "MenuPopupFileChild")
                    ElseIf TypeOf obj Is Infragistics.Win.EditorWithTextDisplayTextUIElement Then
                        UltraToolbarsManager1.SetContextMenuUltra(grid, Nothing)
                    ElseIf TypeOf obj Is Infragistics.Win.TextUIElement Then
                        UltraToolbarsManager1.SetContextMenuUltra(grid, "MenuPopupExtras")
                    Else
                        UltraToolbarsManager1.SetContextMenuUltra(grid, Nothing)
                    End If
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Removes the grid's toolbar context menu as soon as a ResStr cell goes into edit mode.
    ''' </summary>
    Private Sub UltraGrid2_BeforeEnterEditMode(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles UltraGrid2.BeforeEnterEditMode
        Try
            Dim grid As Infragistics.Win.UltraWinGrid.UltraGrid = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            UltraToolbarsManager1.SetContextMenuUltra(grid, Nothing)
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Turns a multi-line paste on the template row into new or updated ResStr rows. Clipboard text
    ''' is split into lines at CR LF and into cells at tabs. A single line, alone or followed by an
    ''' empty line, is left to the grid's own paste, as is pasting anywhere other than the template
    ''' row. For two lines, A.resx/k1/Hallo and A.resx/k2/Welt, two rows are processed.
    ''' </summary>
    Private Sub UltraGrid2_BeforePerformAction(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BeforeUltraGridPerformActionEventArgs) Handles UltraGrid2.BeforePerformAction
        Try
            If e.UltraGridAction = Infragistics.Win.UltraWinGrid.UltraGridAction.PasteCells Then   'Add from clipboard
                Dim grid As Infragistics.Win.UltraWinGrid.UltraGrid = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
                If grid.ActiveRow.IsAddRow = False Then Exit Sub
                Dim lstRow() As String = {ControlChars.NewLine}
                Dim lstCol() As String = {ControlChars.Tab}
                Dim clipRows() As String = Clipboard.GetText.Split(lstRow, StringSplitOptions.None)
                ' Exit if there is nothing to add
                If clipRows.Length <= 1 Then Exit Sub
                If clipRows.Length = 2 AndAlso clipRows(clipRows.Length - 1).Trim.Length = 0 Then Exit Sub
                ' Cancel default paste action as uwg can only paste to existing rows
                e.Cancel = True
                ' Get the datasource
                Dim dt As System.Data.DataTable = CType(grid.DataSource, System.Data.DataSet).Tables(grid.DataMember)
                ' Iterate through selected rows
                For Each clipRow As String In clipRows
                    If clipRow.Trim.Length > 0 Then
                        Dim clipCols() As String = clipRow.Split(lstCol, StringSplitOptions.None)
                        Dim newRow As System.Data.DataRow = dt.NewRow
                        ' Iterate through visible columns
                        For Each column As Infragistics.Win.UltraWinGrid.UltraGridColumn In grid.DisplayLayout.Bands(0).Columns
                            ' Cells map to columns by visible position: the first pasted cell goes
                            ' to the column shown first, and columns beyond the pasted cells are
                            ' set to DBNull.
                            If column.Header.VisiblePosition < clipCols.Length Then
                                ' Column index is within the range of columns pasted
                                newRow.Item(column.Key) = clipCols(column.Header.VisiblePosition)
                            Else
                                ' Column index is out of range so set it to DBNull
                                newRow.Item(column.Key) = DBNull.Value
                            End If
                        Next
                        ' Lines without a Key are dropped. A Filename and Key pair already present
                        ' updates only the columns that received a value, so empty pasted cells
                        ' keep the old text; a new pair is added as a row.
                        If IsDBNull(newRow("Key")) = False Then
                            Dim rowKey() As Object = {newRow("Filename"), newRow("Key")}
                            If dt.Rows.Contains(rowKey) Then
                                Dim rowUpdate As System.Data.DataRow = dt.Rows.Find(rowKey)
                                If IsNothing(rowUpdate) = False Then
                                    For Each col As DataColumn In dt.Columns
                                        If IsDBNull(newRow(col.ColumnName)) = False Then
                                            rowUpdate(col.ColumnName) = newRow(col.ColumnName)
                                        End If
                                    Next
                                End If
                            Else
                                dt.Rows.Add(newRow)
                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Same handling as UltraGrid1_MouseDown, except that right-clicking a row selector here also
    ''' opens MenuPopupExtras.
    ''' </summary>
    Private Sub UltraGrid2_MouseDown(sender As Object, e As MouseEventArgs) Handles UltraGrid2.MouseDown
        Try
            Dim grid As Infragistics.Win.UltraWinGrid.UltraGrid = CType(sender, Infragistics.Win.UltraWinGrid.UltraGrid)
            With grid
                Dim obj As Infragistics.Win.UIElement = .DisplayLayout.UIElement.ElementFromPoint(New System.Drawing.Point(e.X, e.Y))
                If e.Button = Windows.Forms.MouseButtons.Left Then
                    If TypeOf obj Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement Then
                        If (.ActiveRow.DataChanged And Not .ActiveRow.IsAddRow) _
                        Or (.ActiveRow.IsAddRow And Not .ActiveRow.IsUnmodifiedTemplateAddRow) Then .ActiveRow.Update()
                    End If
                ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                    If TypeOf obj Is Infragistics.Win.UltraWinGrid.RowSelectorHeaderUIElement Then
                        UltraToolbarsManager1.SetContextMenuUltra(grid, "MenuPopupFileChild")
                    ElseIf TypeOf obj Is Infragistics.Win.UltraWinGrid.RowSelectorUIElement Then
                        UltraToolbarsManager1.SetContextMenuUltra(grid, "MenuPopupExtras")
                    ElseIf TypeOf obj Is Infragistics.Win.EditorWithTextDisplayTextUIElement Then
                        UltraToolbarsManager1.SetContextMenuUltra(grid, Nothing)
                    ElseIf TypeOf obj Is Infragistics.Win.TextUIElement Then
                        UltraToolbarsManager1.SetContextMenuUltra(grid, "MenuPopupExtras")
                    Else
                        UltraToolbarsManager1.SetContextMenuUltra(grid, Nothing)
                    End If
                End If
            End With
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Hands UltraGrid2 to dlgTrans and redraws the grid only when the dialog closes with OK.
    ''' </summary>
    Private Sub Trans()
        Try
            Dim dlg As New dlgTrans(UltraGrid2)
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                UltraGrid2.Refresh()
            End If
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Re-applies the form title and icon, the pane texts and the toolbar texts without rebuilding
    ''' anything; these are the localization steps also run during load.
    ''' </summary>
    Public Sub LocalizeAll()
        Try
            LocalizeMe()
            LocalizeUDocMng()
            UTbsMng.Localize(UltraToolbarsManager1, Rm, "frmMdi_img16")
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Texte lokalisieren
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub LocalizeMe()
        Try
            ' The icon shows whether a folder is set; the title is built from _baseDir in both
            ' cases.
            If IsNothing(_baseDir) Then
                Me.Icon = Rm.GetIcon("ResNew_img16")
                Me.Text = Rm.GetString("frmResView_Text", "{0}", _baseDir)
            Else
                Me.Icon = Rm.GetIcon("ResDoc_img16")
                Me.Text = Rm.GetString("frmResView_Text", "{0}", _baseDir)
            End If
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Needs both grids to sit in panes of UltraDockManager1, since each pane is found from its
    ''' grid. Each pane gets its own caption text, and one image is used for both the caption and
    ''' the tab.
    ''' </summary>
    Private Sub LocalizeUDocMng()
        Try
            With UltraDockManager1.PaneFromControl(UltraGrid1)
                .Text = Rm.GetString("frmResView_Pane_UltraGrid1_Text", "Bilder")
                .Settings.CaptionAppearance.Image = Rm.GetImage("ResBmp_img16")
                .Settings.TabAppearance.Image = Rm.GetImage("ResBmp_img16")
            End With
            With UltraDockManager1.PaneFromControl(UltraGrid2)
                .Text = Rm.GetString("frmResView_Pane_UltraGrid2_Text", "Zeichenfolgen")
                .Settings.CaptionAppearance.Image = Rm.GetImage("ResStr_img16")
                .Settings.TabAppearance.Image = Rm.GetImage("ResStr_img16")
            End With
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Copies values from this form's _ds into every open frmRes form, filling only cells that are
    ''' still empty there. Each row of the other form is matched by file name and key or, failing
    ''' that, by the first row here with the same key in any file. Missing columns are added there
    ''' before copying: Bitmap in the picture table, text in the string table.
    ''' </summary>
    Private Sub ResFill()
        Try
            Dim dtO As DataTable = _ds.Tables("ResPic")
            Dim dtS As DataTable = _ds.Tables("ResStr")
            Dim dtOF As DataTable = Nothing 'Original 
            Dim dtSF As DataTable = Nothing 'Original
            Dim rowO As DataRow = Nothing 'original zeichenfolge
            Dim rowS As DataRow = Nothing 'Zeichenfolge
            Dim rowOF As DataRow = Nothing 'Original 
            Dim rowSF As DataRow = Nothing 'Zeichenfolge
            Dim rowOFS() As DataRow = Nothing 'original zeichenfolge
            Dim rowSFS() As DataRow = Nothing 'Zeichenfolge
            Dim ColumnO As DataColumn = Nothing
            Dim ColumnS As DataColumn = Nothing

            For Each frm As Windows.Forms.Form In Windows.Forms.Application.OpenForms()
                If TypeOf frm Is frmRes Then
                    Dim frmR As frmRes = frm
                    ' The other form's rows are looked up under the file name part of its
                    ' BaseFile.
                    Dim strFilename As String = Path.GetFileName(frmR.BaseFile)
                    dtOF = frmR._ds.Tables(0)
                    dtSF = frmR._ds.Tables(1)
                    For Each rowO In dtOF.Rows
                        rowOF = dtO.Rows.Find(New Object() {strFilename, rowO("Key")})
                        If IsNothing(rowOF) Then
                            ' Quotes are doubled for the Select literal, so the key it's is
                            ' searched as 'it''s'; of several matches, the first is taken.
                            rowOFS = dtO.Select("Key='" + rowO("Key").ToString.Replace("'", "''") + "'")
                            If rowOFS.Count > 0 Then
                                rowOF = rowOFS(0)
                            End If
                        End If
                        If IsNothing(rowOF) = False Then
                            For Each ColumnO In dtO.Columns
                                'kein Bild einfügen, da vorherbehandelt
                                If ColumnO.ColumnName <> "Filename" _
                                AndAlso ColumnO.ColumnName <> "Key" _
                                AndAlso ColumnO.ColumnName <> "xx" _
                                AndAlso ColumnO.ColumnName.StartsWith("_") = False Then
                                    ' Filename, Key, xx and the "_" text columns are skipped, and
                                    ' only non-empty source values are considered.
                                    If IsDBNull(rowOF(ColumnO.ColumnName)) = False Then

                                        ' Target columns are created on demand: each copied column
                                        ' is ensured in the picture table, and all but Type, Width
                                        ' and Height also in the string table.
                                        If dtOF.Columns.Contains(ColumnO.ColumnName) = False Then
                                            dtOF.Columns.Add(ColumnO.ColumnName, GetType(System.Drawing.Bitmap))
                                        End If
                                        If ColumnO.ColumnName <> "Type" _
                                            AndAlso ColumnO.ColumnName <> "Width" _
                                            AndAlso ColumnO.ColumnName <> "Height" Then
                                            If dtSF.Columns.Contains(ColumnO.ColumnName) = False Then
                                                dtSF.Columns.Add(ColumnO.ColumnName, GetType(System.String))
                                            End If
                                        End If

                                        ' Only empty target cells are filled, so values already in
                                        ' the other form are kept.
                                        If IsDBNull(rowO(ColumnO.ColumnName)) Then
                                            rowO(ColumnO.ColumnName) = rowOF(ColumnO.ColumnName)
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next
                    For Each rowS In dtSF.Rows
                        rowSF = dtS.Rows.Find(New Object() {strFilename, rowS("Key")})
                        If IsNothing(rowSF) Then
                            rowSFS = dtS.Select("Key='" + rowS("Key").ToString.Replace("'", "''") + "'")
                            If rowSFS.Count > 0 Then
                                rowSF = rowSFS(0)
                            End If
                        End If
                        If IsNothing(rowSF) = False Then
                            For Each ColumnS In dtS.Columns
                                'kein Bild einfügen, da vorherbehandelt
                                If ColumnS.ColumnName <> "Filename" _
                                AndAlso ColumnS.ColumnName <> "Key" _
                                AndAlso ColumnS.ColumnName <> "xx" _
                                AndAlso ColumnS.ColumnName.StartsWith("_") = False Then
                                    If IsDBNull(rowSF(ColumnS.ColumnName)) = False Then
                                        ' A language found among the strings is also added as a
                                        ' Bitmap column to the picture table, so both tables of
                                        ' the other form gain the same languages.
                                        If dtOF.Columns.Contains(ColumnS.ColumnName) = False Then
                                            dtOF.Columns.Add(ColumnS.ColumnName, GetType(System.Drawing.Bitmap))
                                        End If
                                        If dtSF.Columns.Contains(ColumnS.ColumnName) = False Then
                                            dtSF.Columns.Add(ColumnS.ColumnName, GetType(System.String))
                                        End If

                                        If IsDBNull(rowS(ColumnS.ColumnName)) Then
                                            rowS(ColumnS.ColumnName) = rowSF(ColumnS.ColumnName)
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If
            Next
            ' Shown once after every open frmRes form has been processed, even when there were
            ' none.
            MyMsgBox.Show("Fertig!")
        Catch ex As Exception
            MsgBox(ex.Message + vbNewLine + ex.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
End Namespace
