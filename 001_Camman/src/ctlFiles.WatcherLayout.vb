' Keeps a file tree (UltraTree1) and a file list (UltraListView1) in step with up to three
' directories of the current _CamFiles set: job, NC and opt. FileSystemWatcherStart always calls
' FileSystemWatcherStop first, then builds one watcher per existing, distinct directory.
' FileSystemWatcherCreate, FileSystemWatcherDelete and FileSystemWatcherRename apply path changes
' to _CamFiles.dicFile and to both views; a rename is a delete of the old path followed by a
' create of the new one. The file also saves and restores layout settings, routes errors to
' TextBox1 through ErrorAdd, builds list keys by hashing paths, applies a filename prefix and
' colours tree nodes from a layout table. LayCtlFilesInit must run before LayCtlFilesSet and
' LayCtlFilesGetDrs, because it fills the Compare column that they match against.
Imports System.IO
Imports System.Threading
Imports System.Text
Imports Infragistics.Shared
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinListView
Imports Infragistics.Win.UltraWinTree
Imports SolmeFen
Imports EvteVik
Imports JalleLia
Imports GalbeVex
Imports System.Security.Cryptography
Imports System.Runtime.InteropServices

Partial Public Class ctlFiles
    Inherits System.Windows.Forms.UserControl

#Region "Variables"

#End Region

#Region "FileSystemWatcher"
    ''' <summary>
    ''' Disposes each watcher that exists and clears all three fields, so calling it with no
    ''' watchers does nothing and FileSystemWatcherStart can rebuild from scratch; exceptions go to
    ''' ErrorAdd.
    ''' </summary>
    Public Sub FileSystemWatcherStop()
        Try
            If Not _fwJob Is Nothing Then
                _fwJob.Dispose()
                GC.SuppressFinalize(_fwJob)
            End If
            If Not _fwNc Is Nothing Then
                _fwNc.Dispose()
                GC.SuppressFinalize(_fwNc)
            End If
            If Not _fwOpt Is Nothing Then
                _fwOpt.Dispose()
                GC.SuppressFinalize(_fwOpt)
            End If

            ' The fields are cleared even after disposal so that later Is Nothing checks treat the
            ' watchers as gone.
            _fwJob = Nothing
            _fwNc = Nothing
            _fwOpt = Nothing
        Catch ex As Exception
            ErrorAdd(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Stopping first means a restart never leaves watchers for old directories raising events;
    ''' when _CamFiles is Nothing the method returns with all three fields cleared.
    ''' </summary>
    Private Sub FileSystemWatcherStart()
        Try
            FileSystemWatcherStop()
            If _CamFiles Is Nothing Then
                Exit Sub
            End If

            ' An empty or missing DirJob leaves no job watcher, and the NC and opt checks below
            ' still run.
            If _CamFiles.DirJob.Length = 0 OrElse Not Directory.Exists(_CamFiles.DirJob) Then
                _fwJob = Nothing
            Else
                ' For the file directory type the filter is Filename & ".*", e.g. Filename "part1"
                ' watches "part1.nc" and "part1.prz" in DirJob and its subfolders; other types
                ' watch every file.
                If _CamFiles.DirTypeJob = EnumCamDirType.file Then
                    _fwJob = New FileSystemWatcher(_CamFiles.DirJob, _CamFiles.Filename & ".*")
                    _fwJob.InternalBufferSize = _FileSystemWatcherInternalBufferSize
                    ' With SynchronizingObject set to the control, watcher events are raised on
                    ' the UI thread, so handlers can change the tree and list directly.
                    _fwJob.SynchronizingObject = Me
                    _fwJob.IncludeSubdirectories = True
                    _fwJob.EnableRaisingEvents = True
                Else
                    _fwJob = New FileSystemWatcher(_CamFiles.DirJob)
                    _fwJob.InternalBufferSize = _FileSystemWatcherInternalBufferSize
                    _fwJob.SynchronizingObject = Me
                    _fwJob.IncludeSubdirectories = True
                    _fwJob.EnableRaisingEvents = True
                End If
                GC.KeepAlive(_fwJob)
            End If

            ' No NC watcher when DirNc equals DirJob ignoring case, e.g. DirJob "C:\Jobs\A" and
            ' DirNc "c:\jobs\a", so one folder is not watched twice and its events are not
            ' doubled.
            If _CamFiles.DirNc.Length = 0 OrElse Not Directory.Exists(_CamFiles.DirNc) Or _CamFiles.DirNc.ToLower = _CamFiles.DirJob.ToLower Then
                _fwNc = Nothing
            Else
                If _CamFiles.DirTypeNc = EnumCamDirType.file Then
                    _fwNc = New FileSystemWatcher(_CamFiles.DirNc, _CamFiles.Filename & ".*")
                    _fwNc.InternalBufferSize = _FileSystemWatcherInternalBufferSize
                    _fwNc.SynchronizingObject = Me
                    _fwNc.IncludeSubdirectories = True
                    _fwNc.EnableRaisingEvents = True
                Else
                    _fwNc = New FileSystemWatcher(_CamFiles.DirNc)
                    _fwNc.InternalBufferSize = _FileSystemWatcherInternalBufferSize
                    _fwNc.SynchronizingObject = Me
                    _fwNc.IncludeSubdirectories = True
                    _fwNc.EnableRaisingEvents = True
                End If
                GC.KeepAlive(_fwNc)
            End If

            ' The opt watcher is likewise skipped when DirOpt matches DirJob or DirNc ignoring
            ' case.
            If _CamFiles.DirOpt.Length = 0 OrElse Not Directory.Exists(_CamFiles.DirOpt) Or _CamFiles.DirOpt.ToLower = _CamFiles.DirJob.ToLower Or _CamFiles.DirOpt.ToLower = _CamFiles.DirNc.ToLower Then
                _fwOpt = Nothing
            Else
                If _CamFiles.DirTypeOpt = EnumCamDirType.file Then
                    _fwOpt = New FileSystemWatcher(_CamFiles.DirOpt, _CamFiles.Filename & ".*")
                    _fwOpt.InternalBufferSize = _FileSystemWatcherInternalBufferSize
                    _fwOpt.SynchronizingObject = Me
                    _fwOpt.IncludeSubdirectories = True
                    _fwOpt.EnableRaisingEvents = True
                Else
                    _fwOpt = New FileSystemWatcher(_CamFiles.DirOpt)
                    _fwOpt.InternalBufferSize = _FileSystemWatcherInternalBufferSize
                    _fwOpt.SynchronizingObject = Me
                    _fwOpt.IncludeSubdirectories = True
                    _fwOpt.EnableRaisingEvents = True
                End If
                GC.KeepAlive(_fwOpt)
            End If
        Catch ex As Exception
            ErrorAdd(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Applies one created path: it ignores some names, defers zips that are still in use, adds a
    ''' directory node or file entries to both views, then optionally expands the tree and calls
    ''' DirHasFile.
    ''' </summary>
    Private Sub FileSystemWatcherCreate(ByVal FullPath As String, ByVal intCamFileType As EnumCamFileType)
        Try
            ' Names ending in ".prz.zip" are ignored by create, delete and rename alike.
            If FullPath.EndsWith(".prz.zip", StringComparison.CurrentCultureIgnoreCase) Then Exit Sub

            If EvteVik.EvteVik.IsZipFile(FullPath) Then
                ' While the file is in use, the create is retried every 100 ms by a timer, so
                ' the UI thread is not blocked. Zip entries are read further down.
                If EvteVik.EvteVik.FileInUse(FullPath) Then
                    ' The retry is dropped when the pane has meanwhile been given another file set.
                    Dim objCamFilesRetry As JalleLia.CamFiles = _CamFiles
                    ' Each retry uses its own one-shot timer that stops and disposes itself in its
                    ' Tick, and retries go on for as long as the file stays in use.
                    Dim tmrRetry As New System.Windows.Forms.Timer()
                    tmrRetry.Interval = 100
                    AddHandler tmrRetry.Tick, Sub(tSender As Object, tArgs As EventArgs)
                                                  tmrRetry.Stop()
                                                  tmrRetry.Dispose()
                                                  ' The check uses Is, a reference comparison, so
                                                  ' reloading with a new CamFiles object cancels the
                                                  ' retry even when it points to the same folders.
                                                  If Not Me.IsDisposed AndAlso objCamFilesRetry Is _CamFiles Then FileSystemWatcherCreate(FullPath, intCamFileType)
                                              End Sub
                    tmrRetry.Start()
                    Exit Sub
                End If
            End If

            ' A directory gets only a tree node, added when no node has its full path as key.
            If Directory.Exists(FullPath) Then
                Dim sNewDir As String = FullPath
                If UltraTree1.GetNodeByKey(sNewDir) Is Nothing Then
                    TreeViewNodeAddDir(sNewDir)
                End If
            Else
                Try
                    ' A path containing "\zia" whose file name starts with "zia" and has no
                    ' extension is ignored, e.g. "C:\Jobs\zia123" exits while "C:\Jobs\zia123.tmp"
                    ' goes on; any exception from FileInfo also drops the event.
                    If FullPath.IndexOf("\zia", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                        Dim FI As New IO.FileInfo(FullPath)
                        If FI.Extension.Length = 0 AndAlso FI.Name.StartsWith("zia", StringComparison.CurrentCultureIgnoreCase) Then Exit Sub
                    End If
                Catch ex As Exception
                    Exit Sub
                End Try

                ' AddFile is called only for unknown paths, so repeated create events do not add
                ' duplicates; the lookup below expects an entry under exactly FullPath.
                If Not _CamFiles.dicFile.ContainsKey(FullPath) Then
                    _CamFiles.AddFile(FullPath)
                End If

                ' The parent folder node is made sure to exist before the file node is added
                ' beneath it.
                Dim sNewDir As String = System.IO.Path.GetDirectoryName(FullPath)
                If UltraTree1.GetNodeByKey(sNewDir) Is Nothing Then
                    TreeViewNodeAddDir(sNewDir)
                End If

                Dim objCamFile As CamFile = _CamFiles.dicFile(FullPath)
                If objCamFile.IsZipFile Then
                    TreeViewNodeAddFile(objCamFile)
                    ListViewItemAdd(objCamFile)

                    ' For a zip, each entry returned by GetdicFileZipEntries for that zip's full
                    ' name is also added as a node and a list item.
                    For Each kvp As KeyValuePair(Of String, CamFile) In _CamFiles.GetdicFileZipEntries(objCamFile.FullName)
                        TreeViewNodeAddFile(kvp.Value)
                        ListViewItemAdd(kvp.Value)
                    Next
                Else
                    TreeViewNodeAddFile(objCamFile)
                    ListViewItemAdd(objCamFile)

                    ' Only iso files already present in dicFile are shown; names listed in
                    ' lstIsoFiles but not known are skipped.
                    If objCamFile.FileType = EnumCamFileType.opt Then
                        'Optistruct -> Dateien einschliessen, die dort benötigt werden
                        For Each filename As String In objCamFile.lstIsoFiles
                            If _CamFiles.dicFile.ContainsKey(filename) Then
                                Dim objCamFile2 As CamFile = _CamFiles.dicFile(filename)
                                TreeViewNodeAddFile(objCamFile2)
                                ListViewItemAdd(objCamFile2)
                            End If
                        Next
                    End If
                End If
            End If

            ' Expansion happens only in enmExpand mode, while DirHasFile runs after every create
            ' that gets this far.
            If _NodeExpandMode = EnumNodeExpandMode.enmExpand Then
                ExpandToDir(FullPath)
            End If
            DirHasFile()

        Catch ex As Exception
            ErrorAdd(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Removes a path from dicFile, the tree and the list; a missing entry in any of them is simply
    ''' skipped.
    ''' </summary>
    Private Sub FileSystemWatcherDelete(ByVal FullPath As String)
        Try
            If FullPath.EndsWith(".prz.zip", StringComparison.CurrentCultureIgnoreCase) Then Exit Sub

            If _CamFiles.dicFile.ContainsKey(FullPath) Then
                _CamFiles.dicFile.Remove(FullPath)
            End If

            Dim node As UltraTreeNode
            node = UltraTree1.GetNodeByKey(FullPath)

            Try
                ' Only nodes that have a parent are removed, so root nodes stay, and any removal
                ' error is ignored.
                If Not node Is Nothing AndAlso Not node.Parent Is Nothing Then node.Parent.Nodes.Remove(node)
            Catch
            End Try

            ' The key is the hash of the lower-cased path, so a path that differs only in letter
            ' case still finds the item.
            Dim key As String = ListViewKeyFromFile(FullPath)
            If UltraListView1.Items.Exists(key) Then
                ' The loop runs backwards so that RemoveAt does not shift items that are still to
                ' be checked.
                For i As Integer = UltraListView1.Items.Count - 1 To 0 Step -1
                    If UltraListView1.Items.Item(i).Key = key Then
                        UltraListView1.Items.RemoveAt(i)
                    End If
                Next
            End If
            DirHasFile()

        Catch ex As Exception
            ErrorAdd(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' The .prz.zip check looks only at the new name, so renaming to such a name exits before the
    ''' old entry is deleted.
    ''' </summary>
    Private Sub FileSystemWatcherRename(ByVal FullPath As String, ByVal FullPathOld As String, ByVal intCamFileType As JalleLia.EnumCamFileType)
        Try
            If FullPath.EndsWith(".prz.zip", StringComparison.CurrentCultureIgnoreCase) Then Exit Sub

            FileSystemWatcherDelete(FullPathOld)
            FileSystemWatcherCreate(FullPath, intCamFileType)
        Catch ex As Exception
            ErrorAdd(ex.ToString)
        End Try
    End Sub

#End Region 'FileSystemWatcher

#Region "Layout"

    ''' <summary>
    ''' Initialises the toolbars, then restores ViewMode, NodeExpandMode and FilesFilterVisible from
    ''' settings keyed "&lt;parent form&gt;_&lt;control name&gt;_&lt;setting&gt;", with defaults 0,
    ''' 0 and False; errors are shown in a message box rather than through ErrorAdd.
    ''' </summary>
    Public Sub LayoutLoad()
        Try
            UltraTbsMngInit()
            UltraToolbarsManager_ToolsVisible()
            ViewMode = clsGlobal.StU(String.Format("{0}_{1}_ViewMode", _ParentForm, Me.Name), 0)
            NodeExpandMode = clsGlobal.StU(String.Format("{0}_{1}_NodeExpandMode", _ParentForm, Me.Name), 0)
            FilesFilterVisible = clsGlobal.StU(String.Format("{0}_{1}_FilesFilterVisible", _ParentForm, Me.Name), False)
            _CtlFilesFilter.pCtlFiles = Me

            ' The filter file is named by parent form only, e.g. "frmMain_DsFilesFilter.xml", so
            ' every files control on that form uses the same file.
            Dim FileNameFilesFilter As String = Path.Combine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_DsFilesFilter.xml", _ParentForm))
            _CtlFilesFilter.Init(clsGlobal.Rm, FileNameFilesFilter)
            _CtlFilesFilter.FilterText = clsGlobal.StU(String.Format("{0}_{1}_FilterText", _ParentForm, Me.Name), "")

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Writes the toolbar XML and the same setting keys that LayoutLoad reads, but only when
    ''' clsGlobal.LayoutSave is true.
    ''' </summary>
    Public Sub LayoutSave()
        Try
            If clsGlobal.LayoutSave Then

                ' E.g. parent "frmMain" and control "ctlFiles1" give
                ' "frmMain_ctlFiles1_UltraToolbarsManager1.xml" in the user directory.
                Dim FilenameLayout As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, String.Format("{0}_{1}_{2}.xml", _ParentForm, Me.Name, "UltraToolbarsManager1"))
                UltraToolbarsManager1.SaveAsXml(FilenameLayout, True)

                clsGlobal.StU(String.Format("{0}_{1}_ViewMode", _ParentForm, Me.Name), Nothing) = ViewMode
                clsGlobal.StU(String.Format("{0}_{1}_NodeExpandMode", _ParentForm, Me.Name), Nothing) = NodeExpandMode
                clsGlobal.StU(String.Format("{0}_{1}_FilesFilterVisible", _ParentForm, Me.Name), Nothing) = FilesFilterVisible
                If Not _CtlFilesFilter Is Nothing Then
                    _CtlFilesFilter.DataSave()
                    clsGlobal.StU(String.Format("{0}_{1}_FilterText", _ParentForm, Me.Name), Nothing) = _CtlFilesFilter.FilterText
                End If
            End If
            ' The filter dialog is closed even when saving is turned off.
            If Not _CtlFilesFilter Is Nothing Then
                _CtlFilesFilter.dlgFilesFilterClose()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "UltraTree"
    ''' <summary>
    ''' A right-click without Ctrl activates the node under the cursor and replaces the selection
    ''' with it unless it is already selected, so a right-click inside a multi-selection keeps that
    ''' selection; the Shift branch does the same, and errors are ignored.
    ''' </summary>
    Private Sub UltraTree1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraTree1.MouseDown
        Try
            If e.Button = Windows.Forms.MouseButtons.Right AndAlso (Windows.Forms.Control.ModifierKeys And Keys.Control) <> Keys.Control Then
                If (Windows.Forms.Control.ModifierKeys And Keys.Shift) = Keys.Shift Then

                    Dim fw As UltraTree = CType(sender, UltraTree)
                    Dim node As UltraTreeNode

                    node = fw.GetNodeFromPoint(e.X, e.Y)
                    If Not IsNothing(node) Then
                        fw.ActiveNode = node
                        If Not fw.SelectedNodes.Contains(node) Then
                            fw.SelectedNodes.Clear()
                            node.Selected = True
                        End If
                    End If

                Else

                    Dim fw As UltraTree = CType(sender, UltraTree)
                    Dim node As UltraTreeNode

                    node = fw.GetNodeFromPoint(e.X, e.Y)
                    If Not IsNothing(node) Then
                        fw.ActiveNode = node
                        If Not fw.SelectedNodes.Contains(node) Then
                            fw.SelectedNodes.Clear()
                            node.Selected = True
                        End If
                    End If

                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same right-click rule as the tree: the item under the cursor becomes active, and the
    ''' selection is replaced only when that item is not already selected.
    ''' </summary>
    Private Sub UltraListView1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraListView1.MouseDown
        Try
            If e.Button = Windows.Forms.MouseButtons.Right AndAlso (Windows.Forms.Control.ModifierKeys And Keys.Control) <> Keys.Control Then
                If (Windows.Forms.Control.ModifierKeys And Keys.Shift) = Keys.Shift Then

                    Dim fw As UltraListView = CType(sender, UltraListView)
                    Dim item As Infragistics.Win.UltraWinListView.UltraListViewItem

                    item = fw.ItemFromPoint(e.X, e.Y, True)
                    If Not IsNothing(item) Then
                        fw.ActiveItem = item
                        If Not fw.SelectedItems.Contains(item) Then
                            fw.SelectedItems.Clear()
                            fw.SelectedItems.Add(item)
                        End If
                    End If

                Else

                    Dim fw As UltraListView = CType(sender, UltraListView)
                    Dim item As Infragistics.Win.UltraWinListView.UltraListViewItem

                    item = fw.ItemFromPoint(e.X, e.Y, True)
                    If Not IsNothing(item) Then
                        fw.ActiveItem = item
                        If Not fw.SelectedItems.Contains(item) Then
                            fw.SelectedItems.Clear()
                            fw.SelectedItems.Add(item)
                        End If
                    End If

                End If
            End If
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "ErrorShow"

    ''' <summary>
    ''' Appends a message to TextBox1 on a new line, with no leading line break for the first
    ''' message; when _FileSearchErrorShow is False the message is discarded.
    ''' </summary>
    Private Sub ErrorAdd(s As String)
        If _FileSearchErrorShow Then
            If TextBox1.Text.Length = 0 Then
                TextBox1.Text = s
            Else
                TextBox1.Text = TextBox1.Text & vbCrLf & s
            End If
        End If
    End Sub

    ''' <summary>
    ''' Called when TextBox1 is double-clicked; it does nothing while error display is off.
    ''' </summary>
    Private Sub ErrorClear()
        If _FileSearchErrorShow Then
            TextBox1.Text = ""
        End If
    End Sub

#End Region

#Region "Helper"

    ''' <summary>
    ''' Brings this process's window to the front when a drag enters the tree; failures are ignored.
    ''' </summary>
    Private Sub UltraTree1_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles UltraTree1.DragEnter
        Try
            AppActivate(Diagnostics.Process.GetCurrentProcess.Id)

        Catch ex As Exception

        End Try
    End Sub

#End Region

#Region "Events"

    ''' <summary>
    ''' Its signature fits a FileSystemEventHandler: it wraps the file set's Filename and the
    ''' changed path into ctlFilesEventArgs and raises RowUpdate; exceptions, including a Nothing
    ''' _CamFiles, are swallowed.
    ''' </summary>
    Public Sub FireRowUpdate(ByVal sender As Object, ByVal e As System.IO.FileSystemEventArgs)
        Try
            Dim args As New ctlFilesEventArgs(_CamFiles.Filename, e.FullPath)
            args.IsMultiProgramCallFilename = False
            RaiseEvent RowUpdate(Me, args)
        Catch ex As Exception

        End Try
    End Sub

    Private Sub TextBox1_DoubleClick(ByVal sender As Object, ByVal e As EventArgs) Handles TextBox1.DoubleClick
        ErrorClear()
    End Sub
#End Region

#Region "Convert Filename to Key for ListView -> GUID"
    ''' <summary>
    ''' Lower-cases the path, encodes it with the system default code page and MD5-hashes it;
    ''' BitConverter turns the 16 bytes into hyphen-separated hex pairs, 47 characters in all, so
    ''' any casing of one path gives one key.
    ''' </summary>
    Private Function ListViewKeyFromFile(sFile As String) As String
        'create md5key
        Dim ascii_encoding As System.Text.Encoding = System.Text.Encoding.Default
        Dim byteArray() As Byte = ascii_encoding.GetBytes(sFile.ToLower)

        Dim result As String

        Using md5 As MD5 = MD5.Create
            result = BitConverter.ToString(md5.ComputeHash(byteArray))
        End Using

        Return result
    End Function

    ''' <summary>
    ''' A hash cannot be turned back into a path, so the path is read from the item's "Path"
    ''' subitem; it returns an empty string when the item or the subitem is missing.
    ''' </summary>
    Private Function ListViewKeyToFile(sKey As String) As String
        With UltraListView1
            If .Items.Exists(sKey) AndAlso .Items(sKey).SubItems.Exists("Path") Then
                Return .Items(sKey).SubItems("Path").Value.ToString
            Else
                Return String.Empty
            End If
        End With
    End Function

    ''' <summary>
    ''' E.g. "C:\Jobs\a.nc.lnk" becomes a copy of its target named "C:\Jobs\a.nc"; the copy does not
    ''' overwrite, so an existing file raises an exception and the link is then not deleted.
    ''' </summary>
    Private Sub LinkUndo(lnk As String)
        Try
            'Pr. replace link by a copy of its target file
            Dim target = EvteVik.EvteVik.ReadShortcut(lnk)
            ' The last four characters are cut off whatever they are, which matches ".lnk" only
            ' when the name ends with it.
            Dim fileNew As String = lnk.Substring(0, lnk.Length - 4) 'without ".lnk"
            File.Copy(target, fileNew, False)

            'Pr. delete link
            EvteVik.EvteVik.FileDelete(lnk, True)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region

#Region "ToolbarToolVisible"

    ''' <summary>
    ''' Activating a list item refreshes which toolbar tools are visible.
    ''' </summary>
    Private Sub UltraListView1_ItemActivated(sender As Object, e As Infragistics.Win.UltraWinListView.ItemActivatedEventArgs) Handles UltraListView1.ItemActivated
        'Pr. visible tool(s)
        UltraToolbarsManager_ToolsVisible()
    End Sub

    ''' <summary>
    ''' _TreeMode records the latest Before event, 1 for activate and 2 for select, and only the
    ''' matching After handler refreshes the tools.
    ''' </summary>
    Public Sub UltraTree1_BeforeActivate(sender As Object, e As CancelableNodeEventArgs) Handles UltraTree1.BeforeActivate
        _TreeMode = 1
    End Sub
    Private Sub UltraTree1_BeforeSelect(sender As Object, e As BeforeSelectEventArgs) Handles UltraTree1.BeforeSelect
        _TreeMode = 2
    End Sub
    Private Sub UltraTree1_AfterActivate(sender As Object, e As NodeEventArgs) Handles UltraTree1.AfterActivate
        If _TreeMode = 1 Then
            'Pr. visible tool(s)
            UltraToolbarsManager_ToolsVisible()
        End If
    End Sub
    Private Sub UltraTree1_AfterSelect(sender As Object, e As SelectEventArgs) Handles UltraTree1.AfterSelect
        If _TreeMode = 2 Then
            'Pr. visible tool(s)
            UltraToolbarsManager_ToolsVisible()
        End If
    End Sub

#End Region

#Region "FilenamePrefix"

    ''' <summary>
    ''' Resolves _FilenamePrefix through ReplaceParamsDb into _FilenamePrefixTmp; it is left empty
    ''' when there is no prefix or no data, which makes GetFilenamePrefix return names unchanged.
    ''' </summary>
    Public Sub SetFilenamePrefix(ByRef objCamData As JalleLia.CamData)
        If _FilenamePrefix.Length > 0 AndAlso Not objCamData Is Nothing Then
            _FilenamePrefixTmp = objCamData.ReplaceParamsDb(_FilenamePrefix, True)
        Else
            _FilenamePrefixTmp = String.Empty
        End If
    End Sub

    ''' <summary>
    ''' Compares against the prefix with spaces and trailing underscores trimmed, ignoring case:
    ''' with prefix "ABC_", "abc_part.nc" and "ABCpart.nc" stay as they are, while "part.nc" becomes
    ''' "ABC_part.nc".
    ''' </summary>
    Private Function GetFilenamePrefix(strFilename As String) As String
        If _FilenamePrefixTmp.Length > 0 Then
            Dim s As String = _FilenamePrefixTmp.Trim.TrimEnd("_"c).Trim
            If Not strFilename.StartsWith(s, StringComparison.InvariantCultureIgnoreCase) Then
                Return _FilenamePrefixTmp & strFilename
            Else
                Return strFilename
            End If
        Else
            Return strFilename
        End If
    End Function

#End Region

#Region "Class clsDsCtlFilesLayout"

    ''' <summary>
    ''' Loads the layout dataset once, if its file exists, and then recomputes Compare for every row
    ''' on each call, so it must run again whenever _CamFiles changes; all errors are swallowed.
    ''' </summary>
    Private Sub LayCtlFilesInit()
        Try
            If _DsCtlFilesLayout Is Nothing Then
                If System.IO.File.Exists(clsGlobal.GetFileCtlFilesLayout) Then
                    _DsCtlFilesLayout = New clsDsCtlFilesLayout
                    _DsCtlFilesLayout.DataLoad(clsGlobal.GetFileCtlFilesLayout)
                    ' The Compare column is added only on the first load, so later calls reuse it.
                    _DsCtlFilesLayout.Tables("DtNodeAppearance").Columns.Add("Compare")
                End If
            End If

            If _DsCtlFilesLayout Is Nothing Then Exit Sub

            If _CamFiles Is Nothing Then Exit Sub

            Dim strRepTo As String = String.Empty
            Dim strRepFt As String = String.Empty
            Dim strRepFd As String = String.Empty
            For Each dr As DataRow In _DsCtlFilesLayout.Tables(0).Rows
                ' E.g. Key "$(DirJob)\Nc" with DirJob "C:\Jobs\A" gives Compare "C:\Jobs\A\Nc";
                ' matching ignores case, and an empty value leaves its placeholder in place.
                strRepTo = dr("Key")
                strRepFt = "$(DirJob)"
                strRepFd = _CamFiles.DirJob
                If strRepFd.Length > 0 AndAlso strRepTo.IndexOf(strRepFt, StringComparison.CurrentCultureIgnoreCase) > -1 Then strRepTo = Replace(strRepTo, strRepFt, strRepFd, , , CompareMethod.Text)
                strRepFt = "$(DirNc)"
                strRepFd = _CamFiles.DirNc
                If strRepFd.Length > 0 AndAlso strRepTo.IndexOf(strRepFt, StringComparison.CurrentCultureIgnoreCase) > -1 Then strRepTo = Replace(strRepTo, strRepFt, strRepFd, , , CompareMethod.Text)
                strRepFt = "$(DirOpt)"
                strRepFd = _CamFiles.DirOpt
                If strRepFd.Length > 0 AndAlso strRepTo.IndexOf(strRepFt, StringComparison.CurrentCultureIgnoreCase) > -1 Then strRepTo = Replace(strRepTo, strRepFt, strRepFd, , , CompareMethod.Text)
                strRepFt = "$(Filename)"
                strRepFd = _CamFiles.Filename
                If strRepFd.Length > 0 AndAlso strRepTo.IndexOf(strRepFt, StringComparison.CurrentCultureIgnoreCase) > -1 Then strRepTo = Replace(strRepTo, strRepFt, strRepFd, , , CompareMethod.Text)
                dr("Compare") = strRepTo
            Next

            ' Accepting changes keeps the computed Compare values from being counted as pending
            ' edits.
            _DsCtlFilesLayout.AcceptChanges()

        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Walks the nodes depth first; each node whose key has a matching layout row takes the first
    ''' row's BackColor as an ARGB integer, and nodes with no match keep their current colour.
    ''' </summary>
    Private Sub LayCtlFilesSet(nodes As TreeNodesCollection)
        Try
            If _DsCtlFilesLayout Is Nothing Then Exit Sub
            If _CamFiles Is Nothing Then Exit Sub
            Dim e As NodeEnumerator = nodes.GetEnumerator()
            Do While e.MoveNext()
                Dim Node As UltraTreeNode = e.Current
                Dim lay As List(Of DataRow) = LayCtlFilesGetDrs(Node.Key)
                If Not lay Is Nothing AndAlso lay.Count > 0 Then
                    Dim col As Color = Color.FromArgb(lay.Item(0)("BackColor"))
                    If col.IsEmpty Then
                        Node.Override.NodeAppearance.ResetBackColor()
                    Else
                        Node.Override.NodeAppearance.BackColor = col
                    End If
                End If
                If Node.HasNodes Then LayCtlFilesSet(Node.Nodes)
            Loop
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Lower-cases the path and splits it at the last backslash, e.g. "C:\Jobs\A\part.nc" gives
    ''' parent "c:\jobs\a" and rest "part.nc"; a path without a backslash becomes the parent with an
    ''' empty rest.
    ''' </summary>
    Private Function LayCtlFilesGetDrs(path As String, Optional IsAfterFileCreate As Boolean = False) As List(Of DataRow)
        If _DsCtlFilesLayout Is Nothing Then Return Nothing
        Dim Sep(0) As Char
        Sep(0) = "\"
        Dim Sep2(0) As Char
        Sep2(0) = "/"
        path = path.ToLower
        Dim i As Integer = path.LastIndexOf(Sep)
        Dim pathParent As String = path
        Dim pathRest As String = String.Empty
        If i > -1 Then
            pathParent = path.Substring(0, i)
            pathRest = path.Substring(i + 1)
        End If
        Dim dr As List(Of DataRow) = Nothing
        Dim dt As DataTable = Nothing
        ' With IsAfterFileCreate, only rows whose EventAfterFileCreate is not null are searched,
        ' taken from a filtered copy of the table.
        If IsAfterFileCreate Then
            Dim dv As New DataView(_DsCtlFilesLayout.Tables("DtNodeAppearance"))
            dv.RowFilter = "Not(EventAfterFileCreate Is Null)"
            dt = dv.ToTable
        Else
            dt = _DsCtlFilesLayout.Tables("DtNodeAppearance")
        End If
        ' A row matches when the parent equals Compare or starts with Compare plus "/", the rest
        ' equals File or ends with "/" plus File, and VisibleInApp is true; rows come back in
        ' table order, and the list may be empty.
        dr = (From d In dt Where
                             ((pathParent.Equals(d.Item("Compare"), StringComparison.CurrentCultureIgnoreCase) OrElse pathParent.StartsWith(d.Item("Compare") & Sep2(0))) AndAlso
                              (pathRest.Equals(d.Item("File"), StringComparison.CurrentCultureIgnoreCase) OrElse pathRest.EndsWith(Sep2(0) & d.Item("File"))) AndAlso
                              d.Item("VisibleInApp"))
              Select d).ToList
        Return dr
    End Function

#End Region

End Class
