' Runs the application's MDI main window, which opens resource documents (frmRes children) and
' directory views (frmResView children) inside an Infragistics tabbed MDI host with a toolbar and
' ribbon. Load creates the resource manager and the all-user settings and applies the culture.
' Shown then offers to wipe the stored layout, creates the per-user settings StU, restores the
' window bounds, builds the toolbars and the tabbed MDI host, and opens any files named on the
' command line. Tool clicks are routed to the open, view, settings and exit actions. FormClosing
' writes the settings and both layout XML files, and Disposed can delete those files again when
' bolLayoutRemove is set.
Imports System.Drawing
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports System.Windows.Forms
Imports MelneNor
Imports EvteVik
Imports MelneNorResources
Imports MelneNorSettings
Imports GalbeVex
Imports DraveTo
Imports ZentaRa.clsGlobal
Imports Infragistics.Win.UltraWinToolbars

Namespace ZentaRa
''' <summary>
''' Every file layout this form writes is named after Me.Name through GetStKey, so the names stay
''' the same from one session to the next.
''' </summary>
Public Class frmMdi
    ''' <summary>
    ''' Held in a field for the form's lifetime so the object built over UltraToolbarsManager1 at
    ''' the end of UltraTbsMngInit stays referenced.
    ''' </summary>
    Dim _UTbsMngEvent As UTbsMngEvent
    ''' <summary>
    ''' Numbers untitled documents. It only ever increases, so a closed "Resources2" is never reused
    ''' and the next new file becomes "Resources3".
    ''' </summary>
    Dim _iDocCount As Integer = 0
    '========
    Private Sub frmMdi_Disposed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Disposed
        Try
            ' Disposed runs after FormClosing has already written the layout XML files, so the
            ' removal deletes the files just saved and the next start uses the built-in layout.
            If bolLayoutRemove Then LayoutRemove()
        Catch xcp As Exception
            MsgBox(xcp.Message & vbCrLf & xcp.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    '========
    Private Sub LayoutRemove()
        Try
            ' A locked user directory means nothing is deleted and no message is shown.
            If EvteVik.EvteVik.DirectoryLocked(EvteVik.EvteVik.ComDocsAppUserDir) Then Return
            Dim strSearchPattern As String = "*.xml|*.dat"
            ' The arguments 0 and -1 are passed through to the file search unchanged. The pattern
            ' list decides which files in the user directory count as layout files.
            Dim aryList As List(Of String) = EvteVik.EvteVik.GetFileListSearchPatternLike(EvteVik.EvteVik.ComDocsAppUserDir, 0, -1, "*.*", strSearchPattern)
            For Each strEntry As String In aryList
                ' One failing delete jumps to the Catch, so any files later in the list stay in
                ' place.
                File.Delete(strEntry)
            Next strEntry
        Catch xcp As Exception
            MsgBox(xcp.Message & vbCrLf & xcp.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    '========
    Private Sub frmMdi_FormClosing(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Save User Settings:
            StA.Save()
            With StU
                ' Only Maximized and Normal are stored. A minimized window leaves the previous
                ' values untouched, so the window comes back with its last visible bounds.
                If Me.WindowState = FormWindowState.Maximized Then
                    .Item(GetStKey(Me.Name, "WindowState")) = Me.WindowState
                    ' For a maximized window only the location is kept. Shown uses it to choose
                    ' the screen on which the window is maximized again.
                    .Item(GetStKey(Me.Name, "WindowStateMaximizedLocation")) = Me.Location
                ElseIf Me.WindowState = FormWindowState.Normal Then
                    .Item(GetStKey(Me.Name, "WindowState")) = Me.WindowState
                    .Item(GetStKey(Me.Name, "Location")) = Me.Location
                    .Item(GetStKey(Me.Name, "Size")) = Me.Size
                End If
            End With
            ' StU is saved before the layout XML is written. An exception in either layout save
            ' therefore still leaves the window settings on disk.
            StU.Save()

            ' Save Layout Manager:
            Dim strFile As String = Path.Combine(EvteVik.EvteVik.ComDocsAppUserDir, GetStKey(Me.Name, "UltraTabbedMdiManager1") & ".xml")
            ' Written to the same path that UltraTabbedMdiMngInit reads at the next start.
            UltraTabbedMdiManager1.SaveAsXml(strFile)

            ' Save Ultratoolbarsmanager1 Layout:
            strFile = Path.Combine(EvteVik.EvteVik.ComDocsAppUserDir, GetStKey(Me.Name, "UltraToolbarsManager1") & ".xml")
            ' Written to the same path that UltraTbsMngInit passes to UTbsMng.Init as
            ' strLayoutFile.
            UltraToolbarsManager1.SaveAsXml(strFile, True)

            ' Save Missing Resources:
            Rm.SaveMissingStrResources()

            ' These references are dropped only after every save above has finished. Handlers that
            ' run later, such as Disposed, must not use them.
            StA = Nothing
            StU = Nothing
            Rm = Nothing
        Catch xcp As Exception
            MsgBox(xcp.Message & vbCrLf & xcp.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    ' ========
    Private Sub frmMdi_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        Try
            ' Ctrl+Alt+F4 is the hidden reset: it closes the form normally, and the flag makes
            ' Disposed delete the stored layout afterwards.
            If e.KeyCode = Keys.F4 And e.Alt And e.Control Then
                ' The flag is set before Close so that it is already true when Disposed runs.
                bolLayoutRemove = True
                Me.Close()
            End If
        Catch xcp As Exception
            MsgBox(xcp.Message & vbCrLf & xcp.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    '========
    Private Sub frmMdi_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            ' Init Args, Rm and St:
            Args = MelneNor.Common.GetCommandLineArgs(Command)
            Rm = New MelneNorResourceManager(EvteVik.EvteVik.AsmName & ".Resources", EvteVik.EvteVik.ResDir, False)
            ' StA must exist before SettingsDefault and LocalizeInit, because LocalizeInit reads
            ' ApplicationLanguage from it.
            StA = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile)
            StACam = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFileCam)
            ' The resource manager is shared through LocalizedGlobal.RmE from here on.
            LocalizedGlobal.RmE = Rm

            ' Apply Default All User Settings:
            clsPGAllUsersSettings.SettingsDefault(StA)

            ' Localize This Form:
            LocalizeInit()
            ' Sets the icon and title with the culture that LocalizeInit has just applied.
            LocalizeMe()
        Catch xcp As Exception
            MsgBox(xcp.Message & vbCrLf & xcp.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    '========
    Private Sub frmMdi_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
        Try
            ' Remove Layout (if Ctrl Key is down):
            If ModifierKeys = Keys.Control Then
                ' The exact comparison with Keys.Control means this prompt appears only when Ctrl
                ' alone is held; Ctrl+Shift at startup skips it.
                Dim strLayoutDir As String = EvteVik.EvteVik.ComDocsAppUserDir()
                Dim oRes As MsgBoxResult = MelneNor.MyMsgBox.Show(Rm.GetString("QueryUserSettingsRemove", "Benutzereinstellungen im Verzeichnis'{0}' löschen?", strLayoutDir), _
                                                                MsgBoxStyle.Question + MsgBoxStyle.YesNo, Nothing)
                If oRes = MsgBoxResult.Yes Then
                    ' A locked directory is reported to the user here, whereas LayoutRemove on its
                    ' own would just return silently.
                    If EvteVik.EvteVik.DirectoryLocked(strLayoutDir) Then
                        MelneNor.MyMsgBox.Show(Rm.GetString("InfoDirectoryLocked", "Verzeichnis'{0}' ist gesperrt!", strLayoutDir), MsgBoxStyle.Information, Nothing)
                    Else
                        LayoutRemove()
                    End If
                End If
            End If

            ' Init St:
            StU = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.UserSettingsFile)

            ' Form Dimension And Location:
            With StU
                ' If no WindowState is stored, as on a first start, the default is Maximized.
                If (.Item(GetStKey(Me.Name, "WindowState"), FormWindowState.Maximized) = FormWindowState.Maximized) Then
                    ' The window is switched to Normal first because the location of a maximized
                    ' window cannot be moved. Setting the stored location and then maximizing
                    ' places the window on the saved screen.
                    If Not Me.WindowState = FormWindowState.Normal Then Me.WindowState = FormWindowState.Normal
                    If Not IsNothing(.Item(GetStKey(Me.Name, "WindowStateMaximizedLocation"))) Then
                        Me.Location = .Item(GetStKey(Me.Name, "WindowStateMaximizedLocation"))
                    End If
                    ' Maximizing after the location is set means the saved point chooses the
                    ' screen rather than becoming the final bounds.
                    Me.WindowState = FormWindowState.Maximized
                Else
                    ' Location and Size are applied only in the Normal state, so they become the
                    ' restored bounds rather than being overwritten by a maximized layout.
                    If Not Me.WindowState = FormWindowState.Normal Then Me.WindowState = FormWindowState.Normal
                    If Not IsNothing(.Item(GetStKey(Me.Name, "Location"))) Then
                        Me.Location = .Item(GetStKey(Me.Name, "Location"))
                    End If
                    If Not IsNothing(.Item(GetStKey(Me.Name, "Size"))) Then
                        Me.Size = .Item(GetStKey(Me.Name, "Size"))
                    End If
                End If
            End With

            'UltraControlsMng Init:
            UltraTbsMngInit()
            'Ultra Culture:
            UltraTbsMngCulture()
            'UltraTabbedMDiMngInit:
            UltraTabbedMdiMngInit()

            ' "file" takes precedence. If both keys are given, "files" is ignored.
            If Args.ContainsKey("file") Then
                Dim strFile As String = Args("file")
                ' The command-line path is used as given and is not mapped through GetBasefile,
                ' unlike paths chosen in the open dialog.
                OpenFrmRes(strFile, strFile)
            ElseIf Args.ContainsKey("files") Then
                Dim strFiles As String = Args("files")
                OpenFiles2(strFiles)
            End If
        Catch xcp As Exception
            MsgBox(xcp.Message & vbCrLf & xcp.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    '========
    Private Sub UltraTbsMngInit()
        Try
            'UltraElementsInit:
            Dim dicUT As New Dictionary(Of String, cUT)
            ' Each key here is also the tool key that UltraToolbarsManager1_ToolClick compares
            ' against. A key renamed in one place and not the other stops that tool from doing
            ' anything.
            dicUT.Add("ToolNewFile", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            dicUT.Add("ToolOpenFile", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            dicUT.Add("ToolOpenFiles", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            dicUT.Add("ToolOpenView", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            dicUT.Add("ToolFileListClear", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            dicUT.Add("ToolFileList", New cUT(enumToolType.ListTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            dicUT.Add("ToolExit", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            dicUT.Add("ToolSettings", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            dicUT.Add("ToolWindows", New cUT(enumToolType.MdiWindowListTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            dicUT.Add("ToolInputLanguage", New cUT(enumToolType.ComboBoxTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            dicUT.Add("ToolRibbonCustomizationDialog", New cUT(enumToolType.ButtonTool, Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.ImageAndText, Shortcut.None, False, Nothing))
            'Menus:
            dicUT.Add("MenuPopupFile", New cUT(enumToolType.PopupMenuTool, _
                                                Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways, Shortcut.None, False, New List(Of cUTP) From _
                                                    {New cUTP("ToolNewFile", Infragistics.Win.DefaultableBoolean.False), _
                                                     New cUTP("ToolOpenFile", Infragistics.Win.DefaultableBoolean.False), _
                                                     New cUTP("ToolOpenFiles", Infragistics.Win.DefaultableBoolean.True), _
                                                     New cUTP("ToolOpenView", Infragistics.Win.DefaultableBoolean.True), _
                                                     New cUTP("ToolFileListClear", Infragistics.Win.DefaultableBoolean.True), _
                                                     New cUTP("ToolFileList", Infragistics.Win.DefaultableBoolean.True), _
                                                     New cUTP("ToolExit", Infragistics.Win.DefaultableBoolean.True)}))
            ' The menu entries refer to tool keys already added above, so the tools must be
            ' defined before any menu, band or ribbon group lists them.
            dicUT.Add("MenuPopupConfig", New cUT(enumToolType.PopupMenuTool, _
                                                Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways, Shortcut.None, False, New List(Of cUTP) From _
                                                     {New cUTP("ToolSettings", Infragistics.Win.DefaultableBoolean.False)}))
            dicUT.Add("MenuPopupWindow", New cUT(enumToolType.PopupMenuTool, _
                                                Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways, Shortcut.None, False, New List(Of cUTP) From _
                                                     {New cUTP("ToolWindows", Infragistics.Win.DefaultableBoolean.True)}))
            dicUT.Add("MenuPopupFileList", New cUT(enumToolType.PopupMenuTool, _
                                            Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways, Shortcut.None, False, New List(Of cUTP) From _
                                                 {New cUTP("ToolFileList", Infragistics.Win.DefaultableBoolean.True)}))
            dicUT.Add("MenuPopupExtras", New cUT(enumToolType.PopupMenuTool, _
                                            Infragistics.Win.UltraWinToolbars.ToolDisplayStyle.TextOnlyAlways, Shortcut.None, False, New List(Of cUTP) From _
                                                 {New cUTP("ToolInputLanguage", Infragistics.Win.DefaultableBoolean.True), _
                                                  New cUTP("ToolRibbonCustomizationDialog", Infragistics.Win.DefaultableBoolean.True)}))

            'UltraBandsInit:
            Dim dicUTb As New Dictionary(Of String, cUB)
            ' TbMenuBar lists the four popup menus defined above by their keys.
            dicUTb.Add("TbMenuBar", New cUB(Infragistics.Win.UltraWinToolbars.DockedPosition.Top, 0, 0, False, True, New List(Of cUTP) From _
                                                {New cUTP("MenuPopupFile", Infragistics.Win.DefaultableBoolean.False), _
                                                    New cUTP("MenuPopupConfig", Infragistics.Win.DefaultableBoolean.False), _
                                                    New cUTP("MenuPopupWindow", Infragistics.Win.DefaultableBoolean.False), _
                                                    New cUTP("MenuPopupExtras", Infragistics.Win.DefaultableBoolean.False)}))

            'UltraRibbonTabsInit:
            Dim dicUTR As Dictionary(Of String, cURT) = UltraTbsMngInitRibbon()
            'lstUT2Ribbon
            Dim lstUT2Ribbon As New List(Of String)
            'Init From File:
            Dim strLayoutFile As String = Path.Combine(EvteVik.EvteVik.ComDocsAppUserDir, GetStKey(Me.Name, "UltraToolbarsManager1") & ".xml")
            ' Receives both the code definitions and the saved layout path. How the two are
            ' combined is decided inside UTbsMng.Init, and lstUT2Ribbon is passed in empty.
            MelneNor.UTbsMng.Init(UltraToolbarsManager1, dicUT, dicUTb, dicUTR, strLayoutFile, lstUT2Ribbon)
            'Localize 16:
            MelneNor.UTbsMng.Localize(UltraToolbarsManager1, Rm, "frmMdi_img16")
            'Finalize:
            UltraToolbarsManager1.ToolbarSettings.AllowCustomize = Infragistics.Win.DefaultableBoolean.True
            ' The restore point is taken only after the layout is loaded and localized, so it
            ' records that state.
            UltraToolbarsManager1.CreateRestorePoint()
            ' Created last so that it wraps the fully initialised toolbars manager.
            _UTbsMngEvent = New UTbsMngEvent(UltraToolbarsManager1)
        Catch xcp As Exception
            MsgBox(xcp.Message & vbCrLf & xcp.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    '========
    Private Function UltraTbsMngInitRibbon() As Dictionary(Of String, cURT)
        ' Builds four ribbon tabs (File, Config, Tool and View), each with exactly one group of
        ' existing tool or menu keys. MenuPopupWindow and MenuPopupFileList appear here as whole
        ' menus inside a group.
        Dim dicUTR As New Dictionary(Of String, cURT)
        'RibbonTab File:
        Dim dicUTRGF As New Dictionary(Of String, cURTG)
        dicUTRGF.Add("RibbonTabFile_Common", New cURTG(False, _
                            New List(Of cUTP) From {New cUTP("ToolNewFile", Infragistics.Win.DefaultableBoolean.False), _
                                                    New cUTP("ToolOpenFile", Infragistics.Win.DefaultableBoolean.False), _
                                                    New cUTP("ToolOpenFiles", Infragistics.Win.DefaultableBoolean.False), _
                                                    New cUTP("ToolOpenView", Infragistics.Win.DefaultableBoolean.False), _
                                                    New cUTP("MenuPopupFileList", Infragistics.Win.DefaultableBoolean.False), _
                                                    New cUTP("ToolFileList", Infragistics.Win.DefaultableBoolean.False), _
                                                    New cUTP("ToolFileListClear", Infragistics.Win.DefaultableBoolean.False), _
                                                    New cUTP("ToolExit", Infragistics.Win.DefaultableBoolean.False)}))
        ' ToolFileList is listed both directly and inside MenuPopupFileList within the same File
        ' group.
        dicUTR.Add("RibbonTabFile", New cURT(False, dicUTRGF))
        'RibbonTabConfig:
        Dim dicUTRGC As New Dictionary(Of String, cURTG)
        dicUTRGC.Add("RibbonTabConfig_Settings", New cURTG(False, _
                            New List(Of cUTP) From {New cUTP("ToolSettings", Infragistics.Win.DefaultableBoolean.False)}))
        dicUTR.Add("RibbonTabConfig", New cURT(False, dicUTRGC))
        'RibbonTabTool:
        Dim dicUTRGT As New Dictionary(Of String, cURTG)
        dicUTRGT.Add("RibbonTabTool_Edit", New cURTG(False, _
                            New List(Of cUTP) From {New cUTP("ToolInputLanguage", Infragistics.Win.DefaultableBoolean.False)}))
        dicUTR.Add("RibbonTabTool", New cURT(False, dicUTRGT))
        'RibbonTabView:
        Dim dicUTRGV As New Dictionary(Of String, cURTG)
        dicUTRGV.Add("RibbonTabView_Common", New cURTG(False, _
                            New List(Of cUTP) From {New cUTP("MenuPopupWindow", Infragistics.Win.DefaultableBoolean.False), _
                                                    New cUTP("ToolRibbonCustomizationDialog", Infragistics.Win.DefaultableBoolean.False)}))
        dicUTR.Add("RibbonTabView", New cURT(False, dicUTRGV))
        'Return:
        Return dicUTR
    End Function
    '========
    Private Sub UltraTabbedMdiMngInit()
        Try
            Dim strLayoutFile As String = Path.Combine(EvteVik.EvteVik.ComDocsAppUserDir, GetStKey(Me.Name, "UltraTabbedMdiManager1") & ".xml")
            ' A saved layout replaces the defaults below, so the icon and colour settings of the
            ' else branch are applied only when no layout file exists yet.
            If File.Exists(strLayoutFile) Then
                With Me.UltraTabbedMdiManager1
                    .LoadFromXml(strLayoutFile)
                    .MdiParent = Me
                    ' The close action is set after LoadFromXml, so a value stored in the XML
                    ' never replaces it.
                    .TabSettings.TabCloseAction = Infragistics.Win.UltraWinTabbedMdi.MdiTabCloseAction.DisplayCloseDropdownAndCloseCurrentTab
                End With
            Else
                With Me.UltraTabbedMdiManager1
                    .MdiParent = Me
                    .TabSettings.DisplayFormIcon = Infragistics.Win.DefaultableBoolean.True
                    .ImageTransparentColor = Color.Silver
                    ' The same close action is used in both branches, so tab closing behaves the
                    ' same whether or not a saved layout was found.
                    .TabSettings.TabCloseAction = Infragistics.Win.UltraWinTabbedMdi.MdiTabCloseAction.DisplayCloseDropdownAndCloseCurrentTab
                End With
            End If
        Catch xcp As Exception
            MsgBox(xcp.Message & vbCrLf & xcp.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    '========
    Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            ' Dispatches on the tool key strings defined in UltraTbsMngInit. Keys not matched,
            ' such as the menu popups or ToolInputLanguage, fall through and do nothing.
            If e.Tool.Key = "ToolNewFile" Then
                NewFile()
            ElseIf e.Tool.Key = "ToolOpenFile" Then
                OpenFile()
            ElseIf e.Tool.Key = "ToolOpenFiles" Then
                OpenFiles()
            ElseIf e.Tool.Key = "ToolOpenView" Then
                OpenView()
            ElseIf e.Tool.Key = "ToolFileListClear" Then
                FileListClear()
            ElseIf e.Tool.Key = "ToolSettings" Then
                OpenDlgSettings()
            ElseIf e.Tool.Key = "ToolFileList" Then
                ' Each file list item uses the base file path as its key (see OpenFile2), so the
                ' key is the path that gets reopened.
                Dim strFile As String = e.ListToolItem.Key
                OpenFrmRes(strFile, strFile)
            ElseIf e.Tool.Key = "ToolWindows" Then
                ' None
            ElseIf e.Tool.Key = "ToolRibbonCustomizationDialog" Then
                ' None
            ElseIf e.Tool.Key = "ToolExit" Then
                Me.Close()
            End If
        Catch xcp As Exception
            MsgBox(xcp.Message & vbCrLf & xcp.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    '========
    Private Sub UltraToolbarsManager1_ToolValueChanged(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolEventArgs) Handles UltraToolbarsManager1.ToolValueChanged
        Try
            ' The cast assumes the changed tool is the input language combo. Its index maps
            ' directly onto InstalledInputLanguages because UltraTbsMngCulture fills it in that
            ' same order.
            With CType(e.Tool, Infragistics.Win.UltraWinToolbars.ComboBoxTool)
                If .SelectedIndex > -1 Then
                    ' SelectedIndex -1, meaning nothing is selected, leaves the input language
                    ' unchanged.
                    InputLanguage.CurrentInputLanguage = InputLanguage.InstalledInputLanguages(.SelectedIndex)
                End If
            End With
        Catch xcp As Exception
            MsgBox(xcp.Message & vbCrLf & xcp.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    '========
    Private Sub UltraTabbedMdiManager1_TabClosed(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinTabbedMdi.MdiTabEventArgs) Handles UltraTabbedMdiManager1.TabClosed
        Try
            ' A tab whose form reference is already Nothing is ignored. Otherwise closing the tab
            ' also closes its MDI child.
            If Not e.Tab.Form Is Nothing Then
                e.Tab.Form.Close()
            End If
        Catch xcp As Exception
            MsgBox(xcp.Message & vbCrLf & xcp.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    '========
    Private Sub UltraTbsMngCulture()
        Try
            ' Input Language Combo Box:
            Dim iDefault As Integer = -1
            ' Refills the combo on each call by clearing it first, so the items always match the
            ' currently installed languages.
            With CType(Me.UltraToolbarsManager1.Tools("ToolInputLanguage"), Infragistics.Win.UltraWinToolbars.ComboBoxTool)
                .ValueList.ValueListItems.Clear()
                Dim iCount As Integer = 0
                For Each oInputLanguage As InputLanguage In InputLanguage.InstalledInputLanguages
                    ' The item value is the position in InstalledInputLanguages. For example, with
                    ' three layouts the values are 0, 1 and 2.
                    .ValueList.ValueListItems.Add(iCount, oInputLanguage.LayoutName)
                    ' The match is made on LayoutName. If two installed languages share a layout
                    ' name, the later one becomes the default.
                    If InputLanguage.CurrentInputLanguage.LayoutName = oInputLanguage.LayoutName Then
                        iDefault = iCount
                    End If
                    iCount += 1
                Next oInputLanguage
                ' If no installed layout matches the current one, iDefault stays -1 and the combo
                ' shows no selection.
                .SelectedIndex = iDefault
            End With
        Catch xcp As Exception
            MsgBox(xcp.Message & vbCrLf & xcp.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    '========
    Private Sub OpenFrmRes(ByVal strBaseFile As String, ByVal strTmpFile As String)
        ' A Nothing base file means a new, untitled document. It gets the generated name
        ' "Resources" plus the counter, for example "Resources1" for the first one, and it is
        ' never matched against open forms.
        If IsNothing(strBaseFile) Then
            _iDocCount += 1
            strTmpFile = "Resources" & _iDocCount
        Else
            ' Check Existing Forms:
            For Each oFrm As Form In Me.MdiChildren
                ' Only frmRes children are searched, so an frmResView open on the same path does
                ' not prevent a new document form.
                If TypeOf oFrm Is frmRes Then
                    With CType(oFrm, frmRes)
                        ' Untitled documents have no BaseFile and are skipped, so only forms with
                        ' a file can be reused.
                        If Not IsNothing(.BaseFile) Then
                            ' The TmpFile values are compared in lower case, so "C:\A.resx" and
                            ' "c:\a.resx" reuse the same window instead of opening a second one.
                            If .TmpFile.ToLower = strTmpFile.ToLower Then
                                .BringToFront()
                                .Activate()
                                Exit Sub
                            End If
                        End If
                    End With
                End If
            Next
        End If
        ' Create Form:
        Dim oFrmRes As New frmRes(strBaseFile, strTmpFile)
        With oFrmRes
            .MdiParent = Me
            .Show()
        End With
    End Sub
    '========
    Private Sub OpenFrmResView(ByVal strBaseDir As String)
        ' A Nothing directory skips the reuse search and always opens a new view.
        If Not IsNothing(strBaseDir) Then
            '' Check Existing Forms:
            For Each oFrm As Form In Me.MdiChildren
                If TypeOf oFrm Is frmResView Then
                    With CType(oFrm, frmResView)
                        ' Directories are compared in lower case, so opening an already viewed
                        ' folder activates its existing view.
                        If Not IsNothing(.BaseDir) Then
                            If .BaseDir.ToLower = strBaseDir.ToLower Then
                                .BringToFront()
                                .Activate()
                                Exit Sub
                            End If
                        End If
                    End With
                End If
            Next
        End If
        '' Create Form:
        Dim oFrmResView As New frmResView(strBaseDir)
        With oFrmResView
            .MdiParent = Me
            .Show()
        End With
    End Sub
    '========
    Private Sub NewFile()
        ' Both arguments are Nothing, which sends OpenFrmRes down its untitled-document path.
        OpenFrmRes(Nothing, Nothing)
    End Sub
    '========
    Private Sub OpenFile()
        ' The three dialog values are stored per form under the "OpenFileDialog" keys. A missing
        ' value stays Nothing, and the IsNothing checks below then keep the dialog's own default.
        Dim strInitialDirectory As String = CStr(StU.Item(GetStKey(Me.Name, "OpenFileDialog", "InitialDirectory")))
        Dim strFileName As String = CStr(StU.Item(GetStKey(Me.Name, "OpenFileDialog", "FileName")))
        Dim strFilterIndex As String = CStr(StU.Item(GetStKey(Me.Name, "OpenFileDialog", "FilterIndex")))

        Dim oDialog As New OpenFileDialog
        oDialog.Filter = Rm.GetString("OpenFileDialogFilterResources", _
                                      "All Resources (*.resources;*.resx;*.dll;*.exe)|*.resources;*.resx;*.dll;*.exe|Resources (*.resources)|*.resources|ResX (*.resx)|*.resx|Dll (*.dll)|*.dll|Exe (*.exe)|*.exe")

        If Not IsNothing(strInitialDirectory) Then oDialog.InitialDirectory = strInitialDirectory
        If Not IsNothing(strFileName) Then oDialog.FileName = strFileName
        ' Val turns the stored text into a number. "3" selects the Resx filter, and non-numeric
        ' text gives 0.
        If Not IsNothing(strFilterIndex) Then oDialog.FilterIndex = CInt(Val(strFilterIndex))

        oDialog.Multiselect = False
        ' Cancelling leaves the stored dialog values unchanged.
        If oDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            StU.Item(GetStKey(Me.Name, "OpenFileDialog", "InitialDirectory")) = oDialog.InitialDirectory
            StU.Item(GetStKey(Me.Name, "OpenFileDialog", "FileName")) = oDialog.FileName
            StU.Item(GetStKey(Me.Name, "OpenFileDialog", "FilterIndex")) = oDialog.FilterIndex
            ' The chosen path goes through OpenFile2, which maps it to a base file before opening
            ' it.
            OpenFile2(oDialog.FileName)
        End If

    End Sub
    '========
    Private Sub OpenFile2(ByVal strFile As String)
        ' The selected file is replaced by its base file. That path is used as the list key, the
        ' displayed text and the reuse key in OpenFrmRes.
        Dim strBaseFile As String = MelneNorResourceManager.GetBasefile(strFile)
        Dim oListTool As ListTool = CType(Me.UltraToolbarsManager1.Tools("ToolFileList"), ListTool)
        ' The Exists check keeps the file list to one entry per base file path.
        If Not oListTool.ListToolItems.Exists(strBaseFile) Then
            oListTool.ListToolItems.Add(strBaseFile, strBaseFile, False).Value = strBaseFile
        End If
        ' The base file is passed as both arguments, so opening the same base file again activates
        ' the existing form.
        OpenFrmRes(strBaseFile, strBaseFile)
    End Sub
    '========
    Private Sub OpenFiles()
        ' The last folder is stored under "FolderBrowserDialog", separately from the
        ' "FolderBrowserDialogView" key that OpenView uses.
        Dim strSelectedPath As String = CStr(StU.Item(GetStKey(Me.Name, "FolderBrowserDialog", "SelectedPath")))

        Dim oDialog As New FolderBrowserDialog
        oDialog.ShowNewFolderButton = False
        If Not IsNothing(strSelectedPath) Then oDialog.SelectedPath = strSelectedPath

        If oDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            StU.Item(GetStKey(Me.Name, "FolderBrowserDialog", "SelectedPath")) = oDialog.SelectedPath
            ' Only the folder is passed on. OpenFiles2 searches it for resource files.
            OpenFiles2(oDialog.SelectedPath)
        End If

    End Sub
    '========
    Private Sub OpenFiles2(ByVal strSelectedPath As String)
        Dim strFilterInclude As String = "*.resources;*.resx;*.resources.dll"
        ' strFilterInclude lists the file types accepted from the search. The arguments -1 and
        ' SearchAncestorDirs are passed through unchanged.
        Dim lstFiles As List(Of String) = EvteVik.EvteVik.GetFileListSearchPatternLike(strSelectedPath, -1, EvteVik.enumFileSearchMode.SearchAncestorDirs, "*.res*", strFilterInclude)
        Dim lstBaseFiles As New List(Of String)
        Dim strBaseFile As String
        For Each strFile As String In lstFiles
            strBaseFile = MelneNorResourceManager.GetBasefile(strFile)
            ' Duplicates are removed ignoring case, so each distinct base file opens only once
            ' even when several found files map to it.
            If Not lstBaseFiles.Contains(strBaseFile, StringComparer.OrdinalIgnoreCase) Then
                lstBaseFiles.Add(strBaseFile)
            End If
        Next strFile
        ' Each base file is added to the file list if missing and then opened. A base file that is
        ' already open is activated again rather than opened twice.
        For Each strBaseFile In lstBaseFiles
            Dim oListTool As ListTool = CType(Me.UltraToolbarsManager1.Tools("ToolFileList"), ListTool)
            If Not oListTool.ListToolItems.Exists(strBaseFile) Then
                oListTool.ListToolItems.Add(strBaseFile, strBaseFile, False).Value = strBaseFile
            End If
            ' One call per distinct base file, so a folder containing N distinct base files opens
            ' or activates N document windows in turn.
            OpenFrmRes(strBaseFile, strBaseFile)
        Next strBaseFile
    End Sub
    '========
    Private Sub OpenView()
        ' Uses its own settings key, so the view folder and the open-files folder are remembered
        ' independently.
        Dim strSelectedPath As String = CStr(StU.Item(GetStKey(Me.Name, "FolderBrowserDialogView", "SelectedPath")))

        Dim oDialog As New FolderBrowserDialog
        oDialog.ShowNewFolderButton = False
        If Not IsNothing(strSelectedPath) Then oDialog.SelectedPath = strSelectedPath

        If oDialog.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            StU.Item(GetStKey(Me.Name, "FolderBrowserDialogView", "SelectedPath")) = oDialog.SelectedPath
            ' Passes the chosen directory to OpenFrmResView, which reuses a view already open on
            ' the same directory.
            OpenFrmResView(oDialog.SelectedPath)
        End If

    End Sub
    '========
    Private Sub FileListClear()
        ' Clears only the list items. Forms that are already open stay open.
        CType(Me.UltraToolbarsManager1.Tools("ToolFileList"), ListTool).ListToolItems.Clear()
    End Sub
    '========
    Private Sub OpenDlgSettings()
        Dim oDlg As New dlgSettings
        ' Localization is reapplied only on OK. A cancelled dialog leaves the culture and texts as
        ' they are.
        If oDlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            LocalizeAll()
        End If
    End Sub
    '=====================================
    Public Sub LocalizeAll()
        Try
            LocalizeInit()
            LocalizeMe()
            LocalizeForms()
            MelneNor.UTbsMng.Localize(UltraToolbarsManager1, Rm, "frmMdi_img16")
        Catch xcp As Exception
            MsgBox(xcp.Message & vbCrLf & xcp.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    '========
    Private Sub LocalizeInit()
        Try
            ' LocalizeInit runs only after Load has created StA and SettingsDefault has filled in
            ' its defaults.
            Dim strApplicationLanguage As String = CStr(StA.Item("ApplicationLanguage"))
            ' With no stored language, the thread cultures and the Infragistics texts stay as they
            ' were.
            If Not IsNothing(strApplicationLanguage) Then
                ' An unknown culture name makes this constructor throw. The Catch shows the
                ' message, and none of the cultures are changed.
                Dim oCultureInfo As New CultureInfo(strApplicationLanguage)
                Thread.CurrentThread.CurrentCulture = oCultureInfo
                Thread.CurrentThread.CurrentUICulture = oCultureInfo
                ' The same CultureInfo is passed to the customizer of each of the four
                ' Infragistics libraries, each tagged with its enumUWinCustomizer value.
                UWinLocalize(Infragistics.Win.UltraWinDock.Resources.Customizer, oCultureInfo, enumUWinCustomizer.UltraWinDock)
                UWinLocalize(Infragistics.Win.UltraWinGrid.Resources.Customizer, oCultureInfo, enumUWinCustomizer.UltraWinGrid)
                UWinLocalize(Infragistics.Win.UltraWinTabbedMdi.Resources.Customizer, oCultureInfo, enumUWinCustomizer.UltraWinTabbedMdi)
                UWinLocalize(Infragistics.Win.UltraWinToolbars.Resources.Customizer, oCultureInfo, enumUWinCustomizer.UltraWinToolbars)
            End If
        Catch xcp As Exception
            MsgBox(xcp.Message & vbCrLf & xcp.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    '========
    Private Sub LocalizeMe()
        Try
            ' The icon key is the form name plus "_img16", the same suffix passed to
            ' UTbsMng.Localize for the toolbars.
            Me.Icon = Rm.GetIcon(Me.Name & "_img16")
            ' The second argument is the title used when the resource has no entry for this key.
            Me.Text = Rm.GetString(Me.Name & "_Text", "LorvoTro Resourcen Manager")
        Catch xcp As Exception
            MsgBox(xcp.Message & vbCrLf & xcp.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
    '========
    Private Sub LocalizeForms()
        Try
            ' Only frmRes children are relocalized here. Other child types, such as frmResView,
            ' keep the texts they already show.
            For Each oFrm As Form In Me.MdiChildren
                If TypeOf oFrm Is frmRes Then
                    CType(oFrm, frmRes).LocalizeAll()
                End If
            Next
        Catch xcp As Exception
            MsgBox(xcp.Message & vbCrLf & xcp.StackTrace, MsgBoxStyle.Critical)
        End Try
    End Sub
End Class
End Namespace
