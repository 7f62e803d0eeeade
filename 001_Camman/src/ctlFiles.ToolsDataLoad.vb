' Decides which toolbar tools are visible for the current selection, display mode and configured
' extension lists. It runs each tool click either locally or by raising ToolClick with a
' ctlFilesEventArgs for the host to handle. It also rebuilds the list view and tree view from
' _CamFiles. The visibility pass reads the selection (SelFiles, ActiveItem, ActiveCamFile) once
' and then sets every tool from that snapshot. The click handler repeats the same _DisplayMode
' checks before acting. DataLoad fills both views, then restyles the tree's root nodes through
' DirHasFile while the tree is still inside its BeginUpdate/EndUpdate batch.
Imports System.IO
Imports System.Management
Imports MelneNor
Imports JalleLia
Imports System.IO.Compression
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinTree
Imports PluginIface

Partial Public Class ctlFiles
    Inherits System.Windows.Forms.UserControl


#Region "Properties"
    ''' <summary>
    ''' Sets SharedProps.Visible on every tool of UltraToolbarsManager1. It works from a snapshot
    ''' taken once at the top: the selected file list, the active item path, and the active CamFile,
    ''' which is Nothing when the active item is not a file. An exception ends the loop and is shown
    ''' in a critical message box, so tools not yet reached keep their previous visibility.
    ''' </summary>
    Private Sub UltraToolbarsManager_ToolsVisible()

        Dim lst As List(Of String)
        Dim item As String
        Dim pc As CamFile
        Dim val As Boolean
        Dim CamCadMode As clsPGAllUsersSettings.enumPepsCamCadMode
        Try
            ' While the customize dialog is open, visibility is left untouched so the dialog works
            ' with the tools as they are.
            If clsMdi.IsFormOpen("CustomizeDialog") Then Exit Sub


            lst = SelFiles
            item = ActiveItem
            pc = ActiveCamFile
            val = False
            ' Only the CamCadLog value of this setting (default CamCadStd) lets ToolCamCadLog
            ' appear further down.
            CamCadMode = CInt(StA("PepsCamCadMode", clsPGAllUsersSettings.enumPepsCamCadMode.CamCadStd))
            Dim tool As ToolBase
            For Each tool In UltraToolbarsManager1.Tools
                Select Case tool.Key
                    ' The five view and general tools are shown in every display mode, whatever
                    ' the selection.
                    Case "ToolViewMode"
                        tool.SharedProps.Visible = True
                    Case "ToolNodeExpandMode"
                        tool.SharedProps.Visible = True
                    Case "ToolCustomize"
                        tool.SharedProps.Visible = True
                    Case "ToolFilesFilter"
                        tool.SharedProps.Visible = True
                    Case "ToolFileRefresh"
                        tool.SharedProps.Visible = True

                    Case "ToolFilePropDlg"
                        tool.SharedProps.Visible = item.length <> 0
                    Case "ToolZip"
                        ' Tools that act on files are shown only when _DisplayMode is 0; for any
                        ' other value they are hidden. ToolFigInsert and ToolFileImport below also
                        ' accept mode 1.
                        If _DisplayMode = 0 Then
                            tool.SharedProps.Visible = lst.Count <> 0
                        Else
                            tool.SharedProps.Visible = False
                        End If
                    Case "ToolFileRemove"
                        If _DisplayMode = 0 Then
                            tool.SharedProps.Visible = lst.Count <> 0
                        Else
                            tool.SharedProps.Visible = False
                        End If
                    Case "ToolExportFile"
                        If _DisplayMode = 0 Then
                            ' Export counts SelFilesWithZip rather than lst, so the two lists can
                            ' disagree and export can be offered when ToolZip and ToolFileRemove
                            ' are not.
                            Dim lstZip As List(Of String) = SelFilesWithZip
                            tool.SharedProps.Visible = lstZip.Count <> 0
                        Else
                            tool.SharedProps.Visible = False
                        End If

                    Case "ToolExplorer"
                        tool.SharedProps.Visible = item.Length <> 0
                    Case "ToolSubDirCreate"
                        If _DisplayMode = 0 Then
                            ' Subdirectory creation is offered only for a directory (pc is
                            ' Nothing) for which GetSubDirCount returns more than zero. Since
                            ' item.Length > 0 was already checked, the assigned value is always
                            ' True here.
                            If pc Is Nothing AndAlso item.Length > 0 AndAlso GetSubDirCount(item) > 0 Then
                                tool.SharedProps.Visible = item.Length <> 0
                            Else
                                tool.SharedProps.Visible = False
                            End If
                        Else
                            tool.SharedProps.Visible = False
                        End If


                    Case "ToolWebBrowser"
                        If _DisplayMode = 0 Then
                            If pc Is Nothing Then
                                tool.SharedProps.Visible = False
                            Else
                                ' The "WebBrowserExts" setting is turned into wildcard patterns by
                                ' GetExtentionsWithStarDot, and StrLikeVal tests the active file's
                                ' extension against them. The same pattern test is used by
                                ' ToolFigInsert, ToolFileImport and the plugin tools with their
                                ' own extension lists.
                                Dim strExt As String = EvteVik.EvteVik.GetExtentionsWithStarDot(CType(StA("WebBrowserExts", ""), String))
                                tool.SharedProps.Visible = MelneNor.Text.StrLikeVal(pc.Extension, strExt)
                            End If
                        Else
                            tool.SharedProps.Visible = False
                        End If
                    Case "ToolProgramCall"
                        If _DisplayMode = 0 Then
                            If pc Is Nothing Then
                                tool.SharedProps.Visible = False
                            Else
                                ' The patterns start from the collection's own extension. Both
                                ' sides are lowercased, so an extension of "PRZ" with an active
                                ' file ".SLDPRT" appends ";*.sldprt" to the patterns. Each CAD
                                ' extension is appended only when the active file has exactly that
                                ' extension, so only one of the six lines can take effect.
                                Dim strExt As String = EvteVik.EvteVik.GetExtentionsWithStarDot(_CamFiles.Extension)
                                If _CamFiles.Extension.ToLower = "prz" AndAlso pc.Extension.ToLower = ".sldprt" Then strExt &= ";*.sldprt"
                                If _CamFiles.Extension.ToLower = "prz" AndAlso pc.Extension.ToLower = ".sldasm" Then strExt &= ";*.sldasm"
                                If _CamFiles.Extension.ToLower = "prz" AndAlso pc.Extension.ToLower = ".slddrw" Then strExt &= ";*.slddrw"
                                If _CamFiles.Extension.ToLower = "prz" AndAlso pc.Extension.ToLower = ".ipt" Then strExt &= ";*.ipt"
                                If _CamFiles.Extension.ToLower = "prz" AndAlso pc.Extension.ToLower = ".iam" Then strExt &= ";*.iam"
                                If _CamFiles.Extension.ToLower = "prz" AndAlso pc.Extension.ToLower = ".idw" Then strExt &= ";*.idw"
                                tool.SharedProps.Visible = MelneNor.Text.StrLikeVal(pc.Extension, strExt)
                            End If
                        Else
                            tool.SharedProps.Visible = False
                        End If
                    Case "ToolProgramCallDir"
                        If _DisplayMode = 0 Then
                            ' val is shared across loop iterations, so it is reset here so a
                            ' result left by an earlier tool cannot carry over. The
                            ' directory-level check runs only when the active item is a directory,
                            ' that is, when pc is Nothing.
                            val = False
                            If pc Is Nothing And item.Length > 0 Then val = HasProgramCallsDir(item)
                            tool.SharedProps.Visible = val
                        Else
                            tool.SharedProps.Visible = False
                        End If
                    Case "ToolProgramCallFile"
                        If _DisplayMode = 0 Then
                            val = False
                            ' This is the file-level counterpart: HasProgramCallsFile is asked
                            ' about the active file's full name and extension.
                            If pc IsNot Nothing And item.Length > 0 Then val = HasProgramCallsFile(pc.FullName, pc.Extension)
                            tool.SharedProps.Visible = val
                        Else
                            tool.SharedProps.Visible = False
                        End If
                    Case "ToolFigInsert"
                        If _DisplayMode = 0 Or _DisplayMode = 1 Then
                            If pc Is Nothing Then
                                tool.SharedProps.Visible = False
                            Else
                                Dim strExt As String = EvteVik.EvteVik.GetExtentionsWithStarDot(CType(StA("PepsMacroFigInsExts", ""), String))
                                tool.SharedProps.Visible = MelneNor.Text.StrLikeVal(pc.Extension, strExt)
                            End If
                        Else
                            tool.SharedProps.Visible = False
                        End If
                    Case "ToolFileImport"
                        If _DisplayMode = 0 Or _DisplayMode = 1 Then
                            If pc Is Nothing Then
                                tool.SharedProps.Visible = False
                            Else
                                Dim strExt As String = EvteVik.EvteVik.GetExtentionsWithStarDot(CType(StA("PepsFileImportExts", ""), String))
                                tool.SharedProps.Visible = MelneNor.Text.StrLikeVal(pc.Extension, strExt)
                            End If
                        Else
                            tool.SharedProps.Visible = False
                        End If
                    Case "ToolCamCadLog"
                        ' This tool needs both display mode 0 and CamCadLog mode, plus an active
                        ' file matching "*.CamCadLog;*.vdm".
                        If _DisplayMode = 0 And CamCadMode = clsPGAllUsersSettings.enumPepsCamCadMode.CamCadLog Then
                            If pc Is Nothing Then
                                tool.SharedProps.Visible = False
                            Else
                                Dim strWildcard As String = "*.CamCadLog;*.vdm"
                                tool.SharedProps.Visible = MelneNor.Text.StrLikeVal(pc.Extension, strWildcard)
                            End If
                        Else
                            tool.SharedProps.Visible = False
                        End If
                    Case "ToolLinkUndo"
                        If _DisplayMode = 0 Then
                            If pc Is Nothing Then
                                tool.SharedProps.Visible = False
                            Else
                                ' Link undo is offered only for files matching "*.lnk".
                                Dim strWildcard As String = "*.lnk"
                                tool.SharedProps.Visible = MelneNor.Text.StrLikeVal(pc.Extension, strWildcard)
                            End If
                        Else
                            tool.SharedProps.Visible = False
                        End If
                    Case Else
                        Dim ci As UserControl

                        ' Plugin tools are recognised by key prefix, and their extension lists
                        ' come from the parent form cast to IFrmData. If that cast fails, the
                        ' outer handler catches it. Control plugins are checked in every display
                        ' mode. A key missing from the plugin dictionary is hidden.
                        If tool.Key.StartsWith("PluginCtl") Then
                            ci = Me
                            Dim infos As IPluginCtlInfos = CType(GetParentForm(ci), IFrmData).pluginCtlServices.PluginCtlInfos
                            If infos.ContainsKey(tool.Key) Then
                                If pc Is Nothing Then
                                    tool.SharedProps.Visible = False
                                Else
                                    Dim strExt As String = EvteVik.EvteVik.GetExtentionsWithStarDot(infos(tool.Key).Extensions)
                                    tool.SharedProps.Visible = MelneNor.Text.StrLikeVal(pc.Extension, strExt)
                                End If
                            Else
                                tool.SharedProps.Visible = False
                            End If

                            infos = Nothing
                        ElseIf tool.Key.StartsWith("PluginDll") And _DisplayMode = 0 Then
                            ci = Me
                            Dim infos As IPluginDllInfos = CType(GetParentForm(ci), IFrmData).pluginDllServices.PluginDllInfos
                            If infos.ContainsKey(tool.Key) Then
                                If pc Is Nothing Then
                                    tool.SharedProps.Visible = False
                                Else
                                    Dim strExt As String = EvteVik.EvteVik.GetExtentionsWithStarDot(infos(tool.Key).Extensions)
                                    tool.SharedProps.Visible = MelneNor.Text.StrLikeVal(pc.Extension, strExt)
                                End If
                            Else
                                tool.SharedProps.Visible = False
                            End If

                            infos = Nothing
                        ElseIf tool.Key.StartsWith("PluginExe") And _DisplayMode = 0 Then
                            ci = Me
                            Dim infos As IPluginExeInfos = CType(GetParentForm(ci), IFrmData).pluginExeServices.PluginExeInfos
                            If infos.ContainsKey(tool.Key) Then
                                If pc Is Nothing Then
                                    tool.SharedProps.Visible = False
                                Else
                                    Dim strExt As String = EvteVik.EvteVik.GetExtentionsWithStarDot(infos(tool.Key).Extensions)
                                    tool.SharedProps.Visible = MelneNor.Text.StrLikeVal(pc.Extension, strExt)
                                End If
                            Else
                                tool.SharedProps.Visible = False
                            End If

                            infos = Nothing

                        Else
                            ' The clipboard tools sit in a nested Select because their keys land
                            ' in the outer Case Else. Any key matching none of them is hidden.
                            Select Case tool.Key
                                Case "ToolClipboardCopyPath"
                                    tool.SharedProps.Visible = item.length <> 0
                                Case "ToolClipboardCopy"
                                    ' Copy is enabled by selected items or, failing that, by
                                    ' selected zip file entries.
                                    Dim val2 As Boolean = GetSelection.Count <> 0
                                    If Not val2 Then val2 = GetSelectionZipFileEntry.Count <> 0
                                    tool.SharedProps.Visible = val2
                                Case "ToolClipboardCut"
                                    tool.SharedProps.Visible = lst.Count <> 0
                                Case "ToolClipboardPaste"
                                    ' Paste requires four things: an active item, no selected
                                    ' files, a directory for which DirLocked is False, and tree
                                    ' view mode. The clipboard check below hides the tool only on
                                    ' the enumDecode.No result, so every other decode result shows
                                    ' it.
                                    If item.length <> 0 AndAlso lst.Count = 0 AndAlso Not DirLocked(item) AndAlso _ViewMode = EnumViewMode.evmTreeView Then
                                        Dim dRef As IDataObject = Clipboard.GetDataObject
                                        If dRef IsNot Nothing Then
                                            ' check if the data format is supported
                                            If FileGroupDescriptor.CanDecode(dRef) = FileGroupDescriptor.enumDecode.No Then
                                                tool.SharedProps.Visible = False
                                            Else
                                                tool.SharedProps.Visible = True
                                            End If
                                        Else
                                            tool.SharedProps.Visible = False
                                        End If
                                    Else
                                        tool.SharedProps.Visible = False
                                    End If
                                Case Else
                                    tool.SharedProps.Visible = False
                            End Select
                        End If

                End Select
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Runs the clicked tool. Local actions (view toggles, filter, refresh, zip, remove,
    ''' subdirectory creation, program calls, clipboard) are handled here. Host actions raise
    ''' ToolClick carrying the tool key and a file path or file list. Display-mode checks mirror the
    ''' visibility rules, so a click in a mode that forbids the tool does nothing. Exceptions end in
    ''' a critical message box.
    ''' </summary>
    Private Sub UltraToolbarsManager1_ToolClick(ByVal sender As System.Object, ByVal e As Infragistics.Win.UltraWinToolbars.ToolClickEventArgs) Handles UltraToolbarsManager1.ToolClick
        Try
            Select Case e.Tool.Key
                Case "ToolCustomize"
                    UltraTbsMngCustomize()
                Case "ToolViewMode"
                    ' Both toggles flip between two enum values; any other current value ends as
                    ' evmTreeView or enmExpand respectively.
                    If ViewMode = EnumViewMode.evmTreeView Then
                        ViewMode = EnumViewMode.evmListView
                    Else
                        ViewMode = EnumViewMode.evmTreeView
                    End If
                Case "ToolNodeExpandMode"
                    If NodeExpandMode = EnumNodeExpandMode.enmExpand Then
                        NodeExpandMode = EnumNodeExpandMode.enmCollapse
                    Else
                        NodeExpandMode = EnumNodeExpandMode.enmExpand
                    End If
                Case "ToolFilesFilter"
                    ' The filter is reapplied to the tree only if its panel is actually visible
                    ' after FilesFilterVisible is set.
                    FilesFilterVisible = True
                    If _CtlFilesFilter.Visible Then _CtlFilesFilter.FilterApplyToTree()
                Case "ToolFileRefresh"
                    FileFilterRun()
                Case "ToolFilePropDlg"
                    Dim strFile As String = ActiveItem
                    ' The properties dialog is opened with this control's handle passed as the
                    ' second argument; an empty active item opens nothing.
                    If strFile.Length > 0 Then WinApi.DisplayFileProperties(strFile, Me.Handle)
                Case "ToolZip"
                    If _DisplayMode = 0 Then
                        FilesZipRun()
                    End If
                Case "ToolFileRemove"
                    If _DisplayMode = 0 Then
                        FilesRemoveRun()
                    End If
                Case "ToolExportFile"
                    If _DisplayMode = 0 Then
                        Dim lstZip As List(Of String) = SelFilesWithZip
                        If lstZip.Count > 0 Then RaiseEvent ToolClick(Me, New ctlFilesEventArgs(e.Tool.Key, lstZip))
                    End If
                Case "ToolExplorer"
                    Dim strFile As String = ActiveItem
                    If strFile.Length > 0 Then
                        ' When the active tree node's Tag converts to 1, the directory is created
                        ' first if it does not exist, so ShellExplorer receives a path that
                        ' exists. The tree's active node is read here after only ActiveItem has
                        ' been checked.
                        If CInt(UltraTree1.ActiveNode.Tag) = 1 Then
                            If IO.Directory.Exists(strFile) = False Then IO.Directory.CreateDirectory(strFile)
                        End If
                        If strFile.Length > 0 Then Pro.ShellExplorer(strFile)
                    End If
                Case "ToolSubDirCreate"
                    If _DisplayMode = 0 Then
                        Dim strFile As String = ActiveItem
                        SubDirCreate(strFile)
                    End If
                Case "ToolProgramCall"
                    If _DisplayMode = 0 Then
                        ' File-level host actions use ActiveCamFile2 as the path. An empty path
                        ' raises no event.
                        Dim strFile As String = ActiveCamFile2
                        If strFile.Length > 0 Then RaiseEvent ToolClick(Me, New ctlFilesEventArgs(e.Tool.Key, strFile))
                    End If
                Case "ToolProgramCallDir"
                    If _DisplayMode = 0 Then
                        Dim strFile As String = ActiveItem
                        RunProgramCallDir(strFile)
                    End If
                Case "ToolProgramCallFile"
                    If _DisplayMode = 0 Then
                        Dim strFile As String = ActiveCamFile2
                        ' RunProgramCallFile receives ActiveCamFile2 without the length check used
                        ' by the other file actions.
                        RunProgramCallFile(strFile)
                    End If
                Case "ToolFigInsert"
                    If _DisplayMode = 0 Or _DisplayMode = 1 Then
                        Dim strFile As String = ActiveCamFile2
                        If strFile.Length > 0 Then RaiseEvent ToolClick(Me, New ctlFilesEventArgs(e.Tool.Key, strFile))
                    End If
                Case "ToolFileImport"
                    If _DisplayMode = 0 Or _DisplayMode = 1 Then
                        Dim strFile As String = ActiveCamFile2
                        If strFile.Length > 0 Then RaiseEvent ToolClick(Me, New ctlFilesEventArgs(e.Tool.Key, strFile))
                    End If
                Case "ToolWebBrowser"
                    If _DisplayMode = 0 Then
                        Dim strFile As String = ActiveCamFile2
                        If strFile.Length > 0 Then RaiseEvent ToolClick(Me, New ctlFilesEventArgs(e.Tool.Key, strFile))
                    End If
                Case "ToolCamCadLog"
                    If _DisplayMode = 0 Then
                        Dim strFile As String = ActiveCamFile2
                        If strFile.Length > 0 Then RaiseEvent ToolClick(Me, New ctlFilesEventArgs(e.Tool.Key, strFile))
                    End If
                Case "ToolLinkUndo"
                    If _DisplayMode = 0 Then
                        Dim strFile As String = ActiveCamFile2
                        If strFile.Length > 0 Then LinkUndo(strFile)
                    End If
                Case Else
                    ' Every key starting with "Plugin" (Ctl, Dll or Exe) is forwarded with the
                    ' extra arguments "", "CtlFiles" and False. No display-mode check is made
                    ' here, so mode limits for plugins come only from the visibility pass.
                    If e.Tool.Key.StartsWith("Plugin") Then
                        Dim strFile As String = ActiveCamFile2
                        If strFile.Length > 0 Then RaiseEvent ToolClick(Me, New ctlFilesEventArgs(e.Tool.Key, strFile, "", "CtlFiles", False))
                    Else
                        ' Cut and copy share CopyToClipboard and differ only in its Boolean
                        ' argument, True for cut.
                        Select Case e.Tool.Key
                            Case "ToolClipboardCopyPath"
                                CopyPathToClipboard()
                            Case "ToolClipboardCopy"
                                CopyToClipboard(False)
                            Case "ToolClipboardCut"
                                CopyToClipboard(True)
                            Case "ToolClipboardPaste"
                                PasteFromClipboard()
                        End Select
                    End If
            End Select


        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "Data Load"
    ''' <summary>
    ''' Rebuilds UltraListView1 and UltraTree1 from _CamFiles. Problems are collected through
    ''' ErrorAdd instead of being shown: the list is cleared first, so each load reports only its
    ''' own errors, headed by the "DataLoad" marker. Both views are wrapped in BeginUpdate/EndUpdate
    ''' so they repaint once after loading.
    ''' </summary>
    Private Sub DataLoad()

        Dim lstSort As List(Of String)
        Dim KvPair As KeyValuePair(Of String, CamFile)
        Dim pc As CamFile

        Try
            ErrorClear()
            ErrorAdd("DataLoad")
            LayCtlFilesInit()

            ' Without a collection, both views are emptied and the method returns before any
            ' collection error message is added.
            If _CamFiles Is Nothing Then
                With UltraListView1
                    .BeginUpdate()
                    .Items.Clear()
                    .EndUpdate(True)
                End With
                With UltraTree1
                    .BeginUpdate()
                    .Nodes.Clear()
                    .EndUpdate(True)
                End With
                Exit Sub
            End If
            ErrorAdd(_CamFiles.ErrMsg)


            ' Dictionary keys are copied and sorted so file nodes enter the tree in ascending key
            ' order. The list view below takes dictionary order and relies on its "Path" column
            ' sort instead.
            lstSort = New List(Of String)(_CamFiles.dicFile.Keys)
            lstSort.Sort()


            'ListView beladen
            With UltraListView1
                .BeginUpdate()
                .Items.Clear()
                ' Items are added in dictionary enumeration order; the Path column sort set below
                ' orders them for display.
                For Each KvPair In _CamFiles.dicFile
                    pc = KvPair.Value
                    ListViewItemAdd(pc)
                Next
                .View = Infragistics.Win.UltraWinListView.UltraListViewStyle.Details
                .SubItemColumns("Path").Sorting = Infragistics.Win.UltraWinListView.Sorting.Ascending
                .EndUpdate(True)
            End With


            'TreeView beladen
            With UltraTree1
                .BeginUpdate()
                .Nodes.Clear()
                ' All directory nodes are added before any file node: the main directory list
                ' first, then the sub job, sub nc and sub opt lists.
                For Each strDir As String In _CamFiles.lstDir
                    TreeViewNodeAddDir(strDir)
                Next
                For Each strDir As String In _CamFiles.LstDirSubJob
                    TreeViewNodeAddDir(strDir)
                Next
                For Each strDir As String In _CamFiles.LstDirSubNc
                    TreeViewNodeAddDir(strDir)
                Next
                For Each strDir As String In _CamFiles.LstDirSubOpt
                    TreeViewNodeAddDir(strDir)
                Next
                For Each strFile As String In lstSort
                    Dim pcf As CamFile = _CamFiles.dicFile(strFile)
                    TreeViewNodeAddFile(pcf)
                Next
                ' In expand mode the whole tree opens. Otherwise it collapses and then reopens
                ' only the paths down to the job, NC and option directories.
                If _NodeExpandMode = EnumNodeExpandMode.enmExpand Then
                    .ExpandAll()
                Else
                    .CollapseAll()
                    ExpandToDir(_CamFiles.DirJob)
                    ExpandToDir(_CamFiles.DirNc)
                    ExpandToDir(_CamFiles.DirOpt)
                End If
                ' Styling runs before EndUpdate, so it repaints together with the rebuilt nodes.
                DirHasFile()
                .EndUpdate(True)
            End With


            ' Reapplies the visible filter so the rebuilt tree matches the current filter
            ' settings.
            If _CtlFilesFilter.Visible Then _CtlFilesFilter.FilterApplyToTree()
        Catch ex As Exception
            ' Exceptions are appended to the error list after any messages already added during
            ' this load.
            ErrorAdd(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Styles only the root nodes of UltraTree1, since the loop does not descend. A root node for
    ''' which DirHasFileSub returns True gets a normal font and _FileSearchBackColorFilesExist. Any
    ''' other root node, including one with no child nodes, gets italics and
    ''' _FileSearchBackColorNoFilesExist. LayCtlFilesSet is then applied to the root collection.
    ''' </summary>
    Private Sub DirHasFile()
        For Each ND As UltraTreeNode In UltraTree1.Nodes
            ' A node without children skips DirHasFileSub and is styled as having no files.
            If ND.HasNodes Then
                If DirHasFileSub(ND) Then
                    ND.Override.NodeAppearance.FontData.Italic = Infragistics.Win.DefaultableBoolean.False
                    ' Color.Empty stands for no configured colour, so the back colour is reset to
                    ' its default rather than assigned; the no-files branches follow the same
                    ' rule.
                    If _FileSearchBackColorFilesExist = Color.Empty Then
                        ND.Override.NodeAppearance.ResetBackColor()
                    Else
                        ND.Override.NodeAppearance.BackColor = _FileSearchBackColorFilesExist
                    End If
                Else
                    ND.Override.NodeAppearance.FontData.Italic = Infragistics.Win.DefaultableBoolean.True
                    If _FileSearchBackColorNoFilesExist = Color.Empty Then
                        ND.Override.NodeAppearance.ResetBackColor()
                    Else
                        ND.Override.NodeAppearance.BackColor = _FileSearchBackColorNoFilesExist
                    End If
                End If
            Else
                ND.Override.NodeAppearance.FontData.Italic = Infragistics.Win.DefaultableBoolean.True
                If _FileSearchBackColorNoFilesExist = Color.Empty Then
                    ND.Override.NodeAppearance.ResetBackColor()
                Else
                    ND.Override.NodeAppearance.BackColor = _FileSearchBackColorNoFilesExist
                End If
            End If
        Next
        LayCtlFilesSet(UltraTree1.Nodes)
    End Sub

#End Region


End Class
