' Shows log files in a read-only grid inside a window with a toolbar and ribbon, and keeps the
' window and grid layout between sessions. Load creates the settings objects, restores the form
' layout, builds the dataset and toolbar, configures the grid and shows the newest log file.
' Later, the Open tool replaces the grid contents with one or more log files that the user picks.
' On closing, the window saves settings and XML layouts, unless Ctrl+Alt+F4 set
' clsGlobal.bolLayoutRemove. In that case Disposed deletes the saved layout files instead. The
' order inside Load matters: settings must exist before any layout or log directory is read, and
' _objDs must exist before the grid binds to its first table.
Option Explicit On
Option Strict On

Imports System.Windows.Forms
Imports MelneNor
Imports PluginIface.PluginDllIface
Imports EvteVik
Imports EvteVik.EvteVik
Imports JalleLia
Imports GalsaRen

Public Class frmLog
    '
    Private myHost As PluginIface.PluginDllIface.IPluginHost = Nothing
    Private myPlugin As PluginIface.PluginDllIface.IPlugin = Nothing
    '
    Private _UTbsMngEvent As UTbsMngEvent
    '
    Private _objDs As clsDsLog
    '

    ' Welches Plugin-Programm-Fenster ? 
    Public Property PluginHost() As PluginIface.PluginDllIface.IPluginHost
        Get
            Return myHost
        End Get
        Set(ByVal value As PluginIface.PluginDllIface.IPluginHost)
            myHost = value
        End Set
    End Property
    '
    ' Welches Plugin ? 
    Public Property Plugin() As PluginIface.PluginDllIface.IPlugin
        Get
            Return myPlugin
        End Get
        Set(ByVal value As PluginIface.PluginDllIface.IPlugin)
            myPlugin = value
        End Set
    End Property
    '
    Public Property ObjDs() As clsDsLog
        Get
            Return _objDs
        End Get
        Set(ByVal value As clsDsLog)
            _objDs = value
        End Set
    End Property

    ''' <summary>
    ''' Runs after FormClosing. When Ctrl+Alt+F4 has set bolLayoutRemove, FormClosing skipped
    ''' writing the user settings and layout XML, so the files deleted here are not written again.
    ''' The next Load then falls back to the default grid layout.
    ''' </summary>
    Private Sub frmLogisposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        '
        Try
            '
            ' Alle Layout-Dateien löschen
            '
            If clsGlobal.bolLayoutRemove Then
                '
                ' Soll Layout gelöscht werden 
                '
                Dim strFN As List(Of String) = EvteVik.EvteVik.GetFileListSearchPatternLike(EvteVik.EvteVik.ComDocsAppUserDir(), 0, enumFileSearchMode.All, String.Format("{0}*.*", EvteVik.EvteVik.AsmName), "*.xml;*.dat")
                EvteVik.EvteVik.FilesDelete(strFN, False, False, False, Nothing)
            End If
        Catch ex As Exception
            ' Every handler in this form shows exceptions in a critical message box instead of
            ' passing them on, so a failure leaves the form open and usable.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
        '
    End Sub

    Private Sub frmLog_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing

        ' StA is saved on every close, but StU and the layout files are saved only when layout
        ' removal was not requested.
        Try
            '
            clsGlobal.StA.Save()
            '
            MyForm.LayoutSave(Me, clsGlobal.StU, clsGlobal.LayoutSave)
            '
            ' Wichtig: Speicherung 'StU' bleibt solange erhalten bis 'clsGlobal.bolLayoutRemove = true' 
            '
            If clsGlobal.bolLayoutRemove = False Then
                '
                clsGlobal.StU.Save()
                '
                If clsGlobal.LayoutSave Then
                    '
                    ' Sind die Layouts zu speichern
                    '
                    Dim strFN As String = PathCombine(ComDocsAppUserDir(), String.Format("{0}_{1}_{2}.xml", AsmName(), Name, NameOf(UltraToolbarsManager1)))
                    ' This path must match the one passed to UTbsMng.Init so the saved toolbar
                    ' layout is found again. For example, with a form Name of frmLog and AsmName()
                    ' returning "P", the file is "P_frmLog_UltraToolbarsManager1.xml".
                    UltraToolbarsManager1.SaveAsXml(strFN, True)
                    '
                    strFN = PathCombine(ComDocsAppUserDir(), String.Format("{0}_{1}_{2}.xml", AsmName(), Name, UltraGrid1.Name))
                    ' UltraGrid1Init builds the same path and tests whether the file exists, so
                    ' writing it here makes the next start take the restored-layout branch.
                    UltraGrid1.DisplayLayout.SaveAsXml(strFN)
                    '
                End If
                '
            End If
            '
            clsGlobal.RmI.SaveMissingStrResources()
            '
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
        '
    End Sub

    ''' <summary>
    ''' Ctrl+Alt+F4 closes the form and also discards the saved layouts, while Escape simply closes
    ''' it. Plain F4 is left to the toolbar, where it is the shortcut for ToolCustomize.
    ''' </summary>
    Private Sub frmLog_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            '
            If e.KeyCode = Keys.F4 And e.Alt = True And e.Control = True Then
                '
                clsGlobal.bolLayoutRemove = True
                ' Close raises FormClosing, which reads the flag set on the line above, so the
                ' flag has to be set before Close is called.
                Me.Close()
                '
            ElseIf e.KeyCode = Keys.Escape Then
                '
                Me.Close()
                '
            End If
            '
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' bolLayoutRemove is a shared member of clsGlobal, so it is reset here; otherwise a removal
    ''' request from an earlier window would carry over. The steps run in order: settings, form
    ''' layout, dataset, toolbar, grid, data.
    ''' </summary>
    Private Sub frmLog_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        '
        Try
            '
            '
            ' Hydraulische Settings
            '
            clsGlobal.StA = New MelneNorSettings.MelneNorSettings(AllUserSettingsFile())
            ' Defaults are applied only to StA; StU and StACam are used as they are loaded from
            ' their files.
            clsAllUserSettings.SettingsDefault(clsGlobal.StA)
            clsGlobal.StU = New MelneNorSettings.MelneNorSettings(UserSettingsFile())
            '
            ' Cam Settings
            '
            clsGlobal.StACam = New MelneNorSettings.MelneNorSettings(AllUserSettingsFile())
            '
            ' Resource Manager
            '
            Me.Text = clsGlobal.RmI.GetString(Me.Name & "_Text", "Import-Protokoll")
            Me.Icon = My.Resources.icPluginLog
            '
            clsGlobal.bolLayoutRemove = False
            ' LayoutLoad reads from StU, so StU must be created on the line above before this
            ' call.
            MyForm.LayoutLoad(Me, clsGlobal.StU)
            '
            _objDs = New clsDsLog()
            ' _objDs is created and localized before UltraGrid1Init, because both grid branches
            ' bind to _objDs.Tables.Item(0).
            _objDs.Localize()
            '

            UltraTbsMngInit()
            ' Loads the newest log automatically, without showing a dialog.
            UltraGrid1Init()
            '
            DataLoad(False)
            '

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try


        '
    End Sub

    ''' <summary>
    ''' Each tool is registered under a string key. The toolbar, the ribbon groups and
    ''' UltraToolbarsManager1_ToolClick all refer to the same keys, so renaming a key means changing
    ''' it in every one of those places.
    ''' </summary>
    Private Sub UltraTbsMngInit()
        Try
            '
            '
            ' Toolbar bauen - START
            '
            ' Tools
            '
            Dim dicTool As New Dictionary(Of String, cUT)
            dicTool.Add("ToolCustomize", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.F4, False, Nothing))
            dicTool.Add("ToolOpen", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            dicTool.Add("ToolExit", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            '
            ' Toolbars
            '
            Dim dicToolbar As New Dictionary(Of String, cUB)
            ' A single toolbar docked on the right holds all three tools in the same order in
            ' which they were registered.
            dicToolbar.Add("TbBar", New cUB(Infragistics.Win.UltraWinToolbars.DockedPosition.Right, -1, -1, False, False, New List(Of cUTP)({New cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.Default), New cUTP("ToolOpen", Infragistics.Win.DefaultableBoolean.Default), New cUTP("ToolExit", Infragistics.Win.DefaultableBoolean.Default)})))
            '
            ' Gruppen
            '
            Dim dicRibbon As Dictionary(Of String, cURT) = UltraTbsMngInitRibbon()
            '
            ' Klasse initialisieren
            '
            UTbsMng.Init(UltraToolbarsManager1, dicTool, dicToolbar, dicRibbon, PathCombine(ComDocsAppUserDir(), String.Format("{0}_{1}_{2}.xml", AsmName(), Name, NameOf(UltraToolbarsManager1))), New List(Of String)({"ToolOpen"}))
            ' Localization runs after Init, so the tools it labels already exist.
            UTbsMng.Localize(UltraToolbarsManager1, clsGlobal.RmI, "PluginDllErpD4")

            UltraToolbarsManager1.ToolbarSettings.AllowCustomize = Infragistics.Win.DefaultableBoolean.True
            ' Customizing is enabled first, and the restore point is taken after Init and
            ' Localize, so it captures the fully built and localized toolbar.
            UltraToolbarsManager1.CreateRestorePoint()
            '
            ' Welche Tools ?
            '
            _UTbsMngEvent = New UTbsMngEvent(UltraToolbarsManager1)
            '
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Returns two ribbon tabs: File, holding Open and Exit, and Layout, holding Customize. The
    ''' result is built by assigning to the function name, and the function ends without an explicit
    ''' Return.
    ''' </summary>
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)
        '
        ' Ribbongruppen
        '
        UltraTbsMngInitRibbon = New Dictionary(Of String, cURT)
        '
        Dim dicGrp As New Dictionary(Of String, cURTG)
        dicGrp.Add("RibbonTabFile_Common", New cURTG(False, New List(Of cUTP)({New cUTP("ToolOpen", Infragistics.Win.DefaultableBoolean.False), New cUTP("ToolExit", Infragistics.Win.DefaultableBoolean.False)})))
        UltraTbsMngInitRibbon.Add("RibbonTabFile", New cURT(False, dicGrp))
        '
        dicGrp = New Dictionary(Of String, cURTG)
        dicGrp.Add("RibbonTabLayout_Menu", New cURTG(False, New List(Of cUTP)({New cUTP("ToolCustomize", Infragistics.Win.DefaultableBoolean.False)})))
        UltraTbsMngInitRibbon.Add("RibbonTabLayout", New cURT(False, dicGrp))
        '
    End Function

    ''' <summary>
    ''' Chooses between two setups depending on whether a saved grid layout XML exists. After either
    ''' setup, the INFO and DATE columns are adjusted and captions are applied. Band 0 must contain
    ''' columns named INFO and DATE; otherwise Columns.Item throws, the message box appears and the
    ''' captions are not set.
    ''' </summary>
    Private Sub UltraGrid1Init()
        '
        Try
            '
            ' Gibt es ein bestehendes Layout ?
            '
            Dim Fn As String = PathCombine(ComDocsAppUserDir(), String.Format("{0}_{1}_{2}.xml", AsmName(), Name, UltraGrid1.Name))
            Dim dsLc As DsLayCols
            '
            If IO.File.Exists(Fn) Then
                '
                ' Bestehendes Layout
                '
                With UltraGrid1
                    '
                    ' Some Basic Settings...
                    '
                    .Dock = DockStyle.Fill
                    .Text = ""
                    ' The DataSource is bound before LoadFromXml so the saved layout is applied to
                    ' the columns that already exist.
                    .DataSource = _objDs.Tables.Item(0)
                    .DisplayLayout.LoadFromXml(Fn)
                    ' These three settings are set again after loading, so a layout file cannot
                    ' make the grid editable.
                    .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                    .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
                    '
                End With
            Else
                '
                ' Neues Layout
                '
                With UltraGrid1
                    '
                    ' Some Basic Settings...
                    '
                    .Dock = DockStyle.Fill
                    .Text = ""
                    '
                    ' some options to support layout changes dynamically
                    '
                    .DisplayLayout.ViewStyle = Infragistics.Win.UltraWinGrid.ViewStyle.SingleBand
                    ' These appearance and behavior settings are used only when no saved layout
                    ' exists; after the first close, they come from the saved XML.
                    .DisplayLayout.ViewStyleBand = Infragistics.Win.UltraWinGrid.ViewStyleBand.Vertical
                    '
                    ' Enable Data Error Support
                    '
                    .DisplayLayout.Override.SupportDataErrorInfo = Infragistics.Win.UltraWinGrid.SupportDataErrorInfo.RowsAndCells
                    .DisplayLayout.Override.DataErrorCellAppearance.ForeColor = Color.Red
                    .DisplayLayout.Override.DataErrorRowSelectorAppearance.BackColor = Color.Red
                    '
                    ' Set some overall properties.
                    ' set AllowAddNew to FixedAddRowOnBottom if you wish to show an add-row
                    ' at the bottom of the grid.  If set to FixedAddRowOnTop, an addrow will be shown
                    ' at the top of the grid.
                    ' set AllowDelete to allow the user to delete rows of data. double-click on the
                    ' row selector to select the row and press the delete key.
                    '
                    .DisplayLayout.Override.AllowAddNew = Infragistics.Win.UltraWinGrid.AllowAddNew.No
                    .DisplayLayout.Override.AllowDelete = Infragistics.Win.DefaultableBoolean.False
                    .DisplayLayout.Override.AllowUpdate = Infragistics.Win.DefaultableBoolean.False
                    '
                    ' some options have been provided to support layout changes dynamically
                    ' during runtime
                    ' This includes single-band/multi-band, allowing col swapping and moving,
                    ' row sizing options,
                    ' row selector/header options like number, fixed or not etc
                    '
                    .DisplayLayout.Override.AllowMultiCellOperations = Infragistics.Win.UltraWinGrid.AllowMultiCellOperation.All
                    '
                    ' Set the RowAppearance and RowAlternateRowAppearance background and foreground property setting
                    '
                    .DisplayLayout.Override.RowAlternateAppearance.BackColor = SystemColors.Control
                    .DisplayLayout.Override.RowAlternateAppearance.ForeColor = Color.Black
                    '
                    ' Enable RowSelectors
                    ' This will show the 'row header' with the current row indicator.
                    '
                    .DisplayLayout.Override.RowSelectors = Infragistics.Win.DefaultableBoolean.True
                    .DisplayLayout.Override.RowSelectorHeaderStyle = Infragistics.Win.UltraWinGrid.RowSelectorHeaderStyle.SeparateElement
                    '
                    ' default to variable row height cell to autofit to the contents of the cell
                    '
                    .DisplayLayout.Override.RowSizing = Infragistics.Win.UltraWinGrid.RowSizing.AutoFree
                    '
                    ' Set SelectType for columns.
                    ' if the application does not wish to support row, col, cell selection   
                    ' then you could set the value to none.
                    '
                    .DisplayLayout.Override.SelectTypeCol = Infragistics.Win.UltraWinGrid.SelectType.SingleAutoDrag
                    '
                    ' Let user move columns - if you turn this on, be sure and not have Compressed Scroll set, or the
                    ' user might drop in between areas, which have VScrollbar between them.  They prevent dropping
                    ' there to avoid confusion
                    '
                    .DisplayLayout.Override.AllowColMoving = Infragistics.Win.UltraWinGrid.AllowColMoving.WithinGroup
                    .DisplayLayout.Override.AllowColSizing = Infragistics.Win.UltraWinGrid.AllowColSizing.Free
                    .DisplayLayout.Override.AllowColSwapping = Infragistics.Win.UltraWinGrid.AllowColSwapping.WithinGroup
                    .DisplayLayout.Override.AllowRowLayoutCellSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Free
                    .DisplayLayout.Override.AllowRowLayoutColMoving = Infragistics.Win.Layout.GridBagLayoutAllowMoving.AllowAll
                    .DisplayLayout.Override.AllowRowLayoutLabelSpanSizing = Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing.Free
                    '
                    ' make entire header clickable for sorting, not just the text portion of header
                    '
                    .DisplayLayout.Override.HeaderClickAction = Infragistics.Win.UltraWinGrid.HeaderClickAction.SortMulti
                    '
                    ' Header style
                    '
                    .DisplayLayout.Override.HeaderStyle = Infragistics.Win.HeaderStyle.Standard
                    '
                    ' Set a few other properties that provide a more complete sample of the grid
                    '
                    .DisplayLayout.Override.AllowRowFiltering = Infragistics.Win.DefaultableBoolean.True
                    '
                    ' One of the few new UI Features of this release - The FilterRow
                    ' here you explicitly specify you can show the filter row
                    '
                    .DisplayLayout.Override.FilterUIType = Infragistics.Win.UltraWinGrid.FilterUIType.FilterRow
                    '
                    ' Set a few properties on the filter row
                    '
                    .DisplayLayout.Override.FilterOperandStyle = Infragistics.Win.UltraWinGrid.FilterOperandStyle.Edit
                    '
                    .DisplayLayout.Override.FilterOperatorDefaultValue = Infragistics.Win.UltraWinGrid.FilterOperatorDefaultValue.Contains
                    .DisplayLayout.Override.FilterOperatorDropDownItems = Infragistics.Win.UltraWinGrid.FilterOperatorDropDownItems.Contains
                    ' The filter row defaults to "contains" and filters again on every change to a
                    ' cell value.
                    .DisplayLayout.Override.FilterEvaluationTrigger = Infragistics.Win.UltraWinGrid.FilterEvaluationTrigger.OnCellValueChange
                    '
                    .DisplayLayout.LoadStyle = Infragistics.Win.UltraWinGrid.LoadStyle.LoadOnDemand
                    '
                    ' Enable fixed header UI
                    '
                    UGrid.UseFixedHeaders(UltraGrid1)
                    ' DefaultRowAppearance is passed StACam, which Load creates before this method
                    ' runs.
                    UGrid.DefaultRowAppearance(UltraGrid1, clsGlobal.StACam)
                    ' Only one column scroll region and one row scroll region are allowed, so the
                    ' user cannot split the grid.
                    UltraGrid1.DisplayLayout.MaxColScrollRegions = 1
                    UltraGrid1.DisplayLayout.MaxRowScrollRegions = 1
                    '
                    ' set the rowupdate cancel action so that you don't lose data when validation fail
                    ' and escape key is pressed - this provides a chance to fix the data in the cell and not loose
                    ' your changes to other cells in the row
                    '
                    .UpdateMode = Infragistics.Win.UltraWinGrid.UpdateMode.OnUpdate
                    .RowUpdateCancelAction = Infragistics.Win.UltraWinGrid.RowUpdateCancelAction.RetainDataAndActivation
                    .DisplayLayout.Override.ColumnSizingArea = Infragistics.Win.UltraWinGrid.ColumnSizingArea.AllRowColumnBorders
                    ' In this branch, binding comes last, after all Override settings are in
                    ' place.
                    .DataSource = _objDs.Tables.Item(0)
                    '
                End With
                '
            End If
            '
            ' Wenn das Layout nachgebessert werden muss
            '
            With UltraGrid1
                '
                ' Spalten anpassen
                '
                .DisplayLayout.Bands.Item(0).Columns.Item("INFO").CellMultiLine = Infragistics.Win.DefaultableBoolean.True
                .DisplayLayout.Bands.Item(0).Columns.Item("INFO").VertScrollBar = True
                ' The mask shows a date followed by a long time. Raw data mode stores only the
                ' entered value, while IncludeBoth displays literals and prompt characters.
                .DisplayLayout.Bands.Item(0).Columns.Item("DATE").MaskInput = "{date} {longtime}"
                .DisplayLayout.Bands.Item(0).Columns.Item("DATE").MaskDataMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.Raw
                .DisplayLayout.Bands.Item(0).Columns.Item("DATE").MaskDisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.IncludeBoth
                '
                ' CaptionsVk
                '
                dsLc = New DsLayCols()
                ' DataLoadLocalize fills a LayCol table whose rows hold Key and Caption columns.
                dsLc.DataLoadLocalize()
                '
                For Each drLc As DataRow In dsLc.Tables("LayCol").Rows
                    '
                    Dim strKey As String = CStr(drLc("Key"))
                    Dim tblLayout As DataTable = _objDs.Tables.Item(0)
                    '
                    If tblLayout.Columns.Contains(strKey) Then
                        tblLayout.Columns.Item(strKey).Caption = CStr(drLc("Caption"))
                    End If
                    '
                    tblLayout = Nothing
                    '
                Next
                '
            End With
            '
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try


    End Sub

    ''' <summary>
    ''' The active row is committed before any tool runs, so no pending grid edit is left when Open
    ''' reloads the data or Exit closes the form.
    ''' </summary>
    Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            '
            ' Commit last pending Edit
            '
            UltraGrid1.PerformAction(Infragistics.Win.UltraWinGrid.UltraGridAction.CommitRow)
            '
            ' If Tool name is different
            '
            If e.Tool.Key <> "" Then
                '
                If e.Tool.Key = "ToolCustomize" Then
                    '
                    UltraToolbarsManager1.Customize()
                    '
                ElseIf e.Tool.Key = "ToolOpen" Then
                    '
                    DataLoad(True)
                    '
                ElseIf e.Tool.Key = "ToolExit" Then
                    '
                    ' Exit
                    '
                    Me.Close()
                    '
                Else
                    '
                    MsgBox(e.Tool.Key)
                    '
                End If
                '
            End If
            '
        Catch ex As Exception

            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Ctrl+A is handled on the grid itself rather than in the form's KeyDown handler.
    ''' </summary>
    Private Sub UltraGrid1_KeyDown(ByVal sender As System.Object, ByVal e As KeyEventArgs) Handles UltraGrid1.KeyDown

        Try
            '
            If e.Control = True And e.KeyCode = Keys.A Then
                '
                UGrid.SelectAll(UltraGrid1)
                '
            End If
            '
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' When bDlg is True, the user picks one or more log files; _objDs is cleared and each file is
    ''' merged into it. When bDlg is False, the last file in the list of matching logs in the log
    ''' directory is loaded straight into _objDs. The log directory comes from the StA key "LogDir",
    ''' with clsGlobal.LogDirDefault() as the default, after its placeholders are replaced.
    ''' </summary>
    Private Sub DataLoad(ByVal bDlg As Boolean)
        '
        Try
            '
            ' Log-Pfad
            '
            Dim strLogDir As String = CStr(clsGlobal.StA.Item("LogDir", clsGlobal.LogDirDefault()))
            strLogDir = PathReplacePlaceholder(strLogDir)
            '
            Dim lst As New Generic.List(Of String)
            '
            If bDlg Then
                '
                ' Dialog
                '
                Using dlg As New OpenFileDialog
                    With dlg
                        .Title = clsGlobal.RmI.GetString("OFD_Title", "Protokoll öffnen")
                        .Filter = clsGlobal.RmI.GetString("OFD_Filter", "LOG Dateien (*.log)|*.log")
                        .CheckFileExists = True
                        .Multiselect = True
                        ' InitialDirectory is set only for a directory that exists; otherwise the
                        ' dialog opens at its own default location.
                        If IO.Directory.Exists(strLogDir) Then
                            .InitialDirectory = strLogDir
                        End If
                        ' On Cancel, the method exits before Clear, so the rows already in the
                        ' grid stay as they were.
                        If .ShowDialog = Windows.Forms.DialogResult.Cancel Then
                            Exit Sub
                        End If
                        lst.AddRange(.FileNames)
                        ' Clear followed by AcceptChanges empties the dataset and leaves no
                        ' pending row states before the files are merged in.
                        _objDs.Clear()
                        _objDs.AcceptChanges()
                        '
                        Me.Text = clsGlobal.RmI.GetString(Me.Name & "_Text", "Import-Protokoll") & " - [" & CStr(lst.Count) & "]"
                        '
                        For Each s As String In lst
                            '
                            Dim ds As New clsDsLog
                            ' Each file is read into its own clsDsLog and then merged, so the rows
                            ' of all chosen files end up in the one table the grid is bound to.
                            ds.DataLoad(s)
                            _objDs.Merge(ds)
                            '
                        Next
                        '
                    End With
                End Using
                '
            Else
                '
                If IO.Directory.Exists(strLogDir) Then
                    ' When the directory is missing, lst stays empty and nothing is loaded; the
                    ' title keeps its text from Load.
                    lst = EvteVik.EvteVik.GetFileListSearchPatternLike(strLogDir, 0, enumFileSearchMode.All, AsmName() & "*.log", AsmName() & "_##############.log")
                End If
                '
                If lst.Count > 0 Then
                    ' The last entry of the returned list is the file shown, so the order of that
                    ' list decides which log counts as the newest. This branch does not clear
                    ' _objDs, and the only call with False shown here comes from Load, where
                    ' _objDs has just been created.
                    Dim strFn As String = lst(lst.Count - 1)
                    Me.Text = clsGlobal.RmI.GetString(Me.Name & "_Text", "Import-Protokoll") & " - [" & strFn & "]"
                    _objDs.DataLoad(strFn)
                End If
                '
            End If
                '
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

End Class
