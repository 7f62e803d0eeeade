' Handles the file interactions of the control: item tooltips, deleting and zipping selected
' files, and moving files in and out by drag and drop and by the clipboard. Outgoing data is built
' from the selection: existing files (Tag 3) go out as a FileDrop string array, and zip entries
' (Tag 4) go out as virtual file descriptors whose contents are extracted into memory. Incoming
' data from a drop or a paste is classified by FileGroupDescriptor.CanDecode and passed to
' DragDropFiles, DragDropFilesW or DragDropFilesA with a tree node key as the target. The created
' files are collected in a list that goes to EventAfterFileCreate. Cut and paste share the effect
' values written to the "Preferred DropEffect" format.
Option Explicit On
Imports MelneNor
Imports JalleLia
Imports EvteVik
Imports System.IO
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinTabbedMdi
Imports Infragistics.Win.UltraWinToolTip
Imports Infragistics.Win.UltraWinListView
Imports VirtualFileDataObject

Partial Public Class ctlFiles
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Shows a tooltip built by GetToolTipText for the list item under the pointer. The item key is
    ''' first turned into a file path, which is also the key of dicFile. When the text is empty, no
    ''' tooltip is set or shown. Exceptions, including those rethrown by GetToolTipText, are logged
    ''' through ErrorAdd instead of being shown.
    ''' </summary>
    Private Sub UltraListView1_MouseEnterElement(sender As Object, e As Infragistics.Win.UIElementEventArgs) Handles UltraListView1.MouseEnterElement
        Dim sFile As String
        Dim sTooltip As String
        Try
            If Not TypeOf e.Element Is UltraListViewItemUIElement Then Exit Sub

            Dim ui As UltraListViewItemUIElement = TryCast(e.Element, UltraListViewItemUIElement)
            ' IIf evaluates both branches, so ui.Item is read in any case. This works because the
            ' type test above guarantees that the TryCast succeeds.
            Dim lvi As UltraListViewItem = IIf(ui IsNot Nothing, ui.Item, Nothing)

            If lvi IsNot Nothing Then
                sFile = ListViewKeyToFile(lvi.Key)
                sTooltip = GetToolTipText(sFile)
                If sTooltip.Length > 0 Then
                    Dim ti As New UltraToolTipInfo(sTooltip, ToolTipImage.Default, "", DefaultableBoolean.True)
                    Me.UltraToolTipManager1.SetUltraToolTip(UltraListView1, ti)
                    Me.UltraToolTipManager1.ShowToolTip(UltraListView1)
                End If
            End If
            Exit Sub
        Catch ex As Exception
            ErrorAdd(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Hides the tooltip only when an item element is left, so leaving other parts of the list view
    ''' keeps a tooltip that is showing.
    ''' </summary>
    Private Sub UltraListView1_MouseLeaveElement(sender As Object, e As Infragistics.Win.UIElementEventArgs) Handles UltraListView1.MouseLeaveElement
        Try
            If TypeOf e.Element Is UltraListViewItemUIElement Then
                Me.UltraToolTipManager1.HideToolTip()
            End If
        Catch ex As Exception
            ErrorAdd(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns an empty string for keys not in dicFile, which makes the caller skip the tooltip. A
    ''' known file that is missing on disk gives only the localized message. Errors are rethrown to
    ''' the mouse handler.
    ''' </summary>
    Private Function GetToolTipText(key As String) As String
        Try
            If _CamFiles.dicFile.ContainsKey(key) Then
                Dim fi As New FileInfo(CamFiles.dicFile(key).FullName)
                Dim sb As New System.Text.StringBuilder
                If fi.Exists Then
                    ' Every public property of FileInfo is listed through reflection. A new
                    ' property on FileInfo therefore appears without a code change.
                    For Each pi As System.Reflection.PropertyInfo In fi.GetType.GetProperties
                        ' Names are padded to 18 characters so the colons line up, for example
                        ' "Length            : 1234". A name of 18 characters or more pushes its
                        ' colon to the right.
                        sb.AppendLine(pi.Name.PadRight(18, " "c) & ": " & pi.GetValue(fi, Nothing).ToString)
                    Next
                    ' The CamFile type is appended after the FileInfo properties under the same
                    ' padded layout.
                    sb.AppendLine("CamFileType".PadRight(18, " "c) & ": " & _CamFiles.dicFile(key).FileType.ToString)
                Else
                    sb.AppendLine(clsGlobal.Rm.GetString("FileNotExists", "Datei nicht existiert!"))
                End If
                Return sb.ToString
            End If
            Return ""
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Asks for confirmation, showing the number of selected files, and deletes only on Yes.
    ''' Deletion goes to the recycle bin. Nothing happens when the selection is empty.
    ''' </summary>
    Private Sub FilesRemoveRun()
        Try
            Dim Files As List(Of String) = SelFiles
            If Files.Count = 0 Then Exit Sub

            Dim msgBoxResult As Microsoft.VisualBasic.MsgBoxResult = MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_FilesDelete", "Möchten Sie {0} Datei(en) löschen?", Files.Count),
                                                                                   MsgBoxStyle.Question + MsgBoxStyle.YesNo,
                                                                                   clsGlobal.Rm.GetString("Msg_Question", "Frage"))
            If msgBoxResult = Microsoft.VisualBasic.MsgBoxResult.Yes Then
                Dim bUseRecycleBin As Boolean = True
                Dim lstDirs As List(Of String) = Nothing
                EvteVik.EvteVik.FilesDelete(Files, bUseRecycleBin, False, False, lstDirs)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Zips the selected files into a numbered version subfolder under the job directory. The next
    ''' free two-digit number is proposed, the dialog may change it and the file name, and the file
    ''' system watcher is paused while the zip is written.
    ''' </summary>
    Private Sub FilesZipRun()
        Dim Files As List(Of String)
        Dim sZipFile As String
        Dim sDirJob As String
        Dim sSubDir As String
        Dim sZipVersionSubDir As String
        Dim sDirZip As String
        Dim iMax As Integer
        Dim iVal As Integer
        Try
            Files = SelFiles
            If Files.Count = 0 Then Exit Sub

            sZipFile = _CamFiles.Filename
            sDirJob = _CamFiles.DirJob
            ' An empty setting puts the version folders directly in the job directory.
            sZipVersionSubDir = CStr(clsGlobal.StA("ZipVersionSubDir", ""))
            sDirZip = sDirJob
            If sZipVersionSubDir.Length > 0 Then sDirZip = EvteVik.EvteVik.PathCombine(sDirJob, sZipVersionSubDir)
            iMax = 0
            iVal = 0
            ' Example: with sDirZip C:\Job (6 characters) and lstDir holding C:\Job\01, C:\Job\03
            ' and C:\Job\abc, only the 9-character names ending in two digits count. iMax becomes
            ' 3 and the proposal is "04". When no folder matches, the proposal is "01".
            For Each s As String In _CamFiles.lstDir
                ' Only subfolders named with exactly two digits count as versions. The prefix
                ' comparison ignores case.
                If s.Length = sDirZip.Length + 3 AndAlso s.StartsWith(sDirZip & "\", StringComparison.OrdinalIgnoreCase) AndAlso
                    s.Substring(sDirZip.Length + 1) Like "##" Then
                    ' Parsing cannot fail here because the Like "##" test has already ensured two
                    ' digits.
                    iVal = Integer.Parse(s.Substring(sDirZip.Length + 1))
                    If iVal > iMax Then iMax = iVal
                End If
            Next
            iVal = iMax + 1
            ' The "00" format keeps one-digit numbers two characters wide so that they match the
            ' "##" scan on later runs.
            sSubDir = iVal.ToString("00")

            ' The dialog may change only the file name and the subfolder. sDirZip stays as
            ' computed. The values are read back only on OK, and the dialog is disposed before the
            ' cancel exit.
            Dim dlg As New dlgZip
            dlg.ZipFileName = sZipFile
            dlg.ZipDirJob = sDirZip
            dlg.ZipSubDir = sSubDir
            dlg.DirTypeJob = _CamFiles.DirTypeJob
            Dim res As DialogResult = dlg.ShowDialog
            If res = DialogResult.OK Then
                sZipFile = dlg.ZipFileName
                sSubDir = dlg.ZipSubDir
            End If
            dlg.Dispose()
            dlg = Nothing
            If res <> DialogResult.OK Then Exit Sub

            Dim sFile As String = ""
            ' Example: C:\Job, subfolder 04 and name Part give C:\Job\04\Part.zip.
            sFile = EvteVik.EvteVik.PathCombine(sDirZip & "\" & sSubDir, sZipFile & ".zip")

            ' Stopping the watcher keeps the new zip from raising file events while it is written.
            ' The Finally block restarts the watcher on every exit from Try, including the early
            ' Exit Sub returns that come before the stop.
            FileSystemWatcherStop()
            EvteVik.EvteVik.ZipCompress2(Files, sFile, _CamFiles.DirJob, _CamFiles.DirNc, _CamFiles.DirOpt)
            ' Runs after compression and before the watcher restarts.
            FileFilterRun()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            FileSystemWatcherStart()
        End Try
    End Sub

    ''' <summary>
    ''' Accepts drops only on tree nodes tagged 1, the same test DragOver uses. Files created by the
    ''' drop are collected in lstFiles and passed to EventAfterFileCreate, which is called even when
    ''' the list is empty.
    ''' </summary>
    Private Sub UltraTree1_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles UltraTree1.DragDrop
        Try
            Dim tree As UltraTree = CType(sender, UltraTree)
            Dim p As Point = tree.PointToClient(New Point(e.X, e.Y))
            Dim res As UltraTreeNode = tree.GetNodeFromPoint(p)
            Dim lstFiles As New List(Of String)
            If Not res Is Nothing AndAlso CInt(res.Tag) = 1 Then
                tree.HotTrackingNode = res
                Dim d As IDataObject = e.Data
                If Not d Is Nothing Then
                    Dim eType As FileGroupDescriptor.enumDecode = FileGroupDescriptor.CanDecode(d)
                    If eType = FileGroupDescriptor.enumDecode.DropFile Then
                        ' Only an exact Copy or Move effect transfers plain files. The combined
                        ' Move Or Copy value and Link do nothing. DragOver only ever sets single
                        ' effects.
                        Select Case e.Effect
                            Case DragDropEffects.Move Or DragDropEffects.Copy
                            Case DragDropEffects.Link
                            Case DragDropEffects.Copy
                                Dim files() As String = d.GetData("FileDrop")
                                If Not files Is Nothing Then DragDropFiles(res.Key, files, False, lstFiles)
                            Case DragDropEffects.Move
                                Dim files() As String = d.GetData("FileDrop")
                                If Not files Is Nothing Then DragDropFiles(res.Key, files, True, lstFiles)
                        End Select
                    ElseIf eType = FileGroupDescriptor.enumDecode.DecodeW Then
                        ' Virtual files from other programs are handled in the Unicode or ANSI
                        ' descriptor form, whatever the effect.
                        DragDropFilesW(res.Key, d, lstFiles)
                    ElseIf eType = FileGroupDescriptor.enumDecode.DecodeA Then
                        DragDropFilesA(res.Key, d, lstFiles)
                    End If
                End If
            End If
            ' Clears the highlight set during the drag. This is skipped only when an exception
            ' occurs.
            tree.HotTrackingNode = Nothing
            EventAfterFileCreate(lstFiles)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the drop effect shown to the user. The effect stays None unless the node under the
    ''' pointer is tagged 1 and its directory is not locked.
    ''' </summary>
    Private Sub UltraTree1_DragOver(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles UltraTree1.DragOver
        Try
            Dim tree As UltraTree = CType(sender, UltraTree)
            Dim p As Point = tree.PointToClient(New Point(e.X, e.Y))
            Dim res As UltraTreeNode = tree.GetNodeFromPoint(p)
            e.Effect = DragDropEffects.None
            If Not res Is Nothing AndAlso CInt(res.Tag) = 1 Then
                tree.HotTrackingNode = res
                Dim d As IDataObject = e.Data
                If Not DirLocked(res.Key) Then
                    If Not d Is Nothing Then
                        Dim eType As FileGroupDescriptor.enumDecode = FileGroupDescriptor.CanDecode(d)
                        If eType = FileGroupDescriptor.enumDecode.DropFile Then
                            ' KeyState bit 4 is Shift and bit 8 is Ctrl. Shift forces Move and
                            ' Ctrl forces Copy, each only if the source allows it.
                            If (e.KeyState And 4) = 4 AndAlso (e.AllowedEffect And DragDropEffects.Move) = DragDropEffects.Move Then
                                e.Effect = DragDropEffects.Move
                            ElseIf (e.KeyState And 8) = 8 AndAlso (e.AllowedEffect And DragDropEffects.Copy) = DragDropEffects.Copy Then
                                e.Effect = DragDropEffects.Copy
                            ElseIf (e.AllowedEffect And DragDropEffects.Move) = DragDropEffects.Move Then
                                ' standard - do a move
                                e.Effect = DragDropEffects.Move
                                Dim files() As String = d.GetData("FileDrop")
                                If Not files Is Nothing AndAlso files.Count > 0 Then
                                    ' Only the first file is checked. The test is a
                                    ' case-insensitive prefix ending in a separator, so
                                    ' C:\Job10\a.nc is not inside target C:\Job1 and becomes a copy.
                                    If Not files(0).ToLower.StartsWith(res.Key.ToLower.TrimEnd("\"c, "/"c) & Path.DirectorySeparatorChar) AndAlso
                                        (e.AllowedEffect And DragDropEffects.Copy) = DragDropEffects.Copy Then
                                        e.Effect = DragDropEffects.Copy
                                    End If
                                End If
                            ElseIf (e.AllowedEffect And DragDropEffects.Copy) = DragDropEffects.Copy Then
                                e.Effect = DragDropEffects.Copy
                            Else
                                e.Effect = DragDropEffects.None
                            End If
                        ElseIf eType = FileGroupDescriptor.enumDecode.DecodeW Then
                            ' Virtual file contents can only be copied, never moved.
                            e.Effect = DragDropEffects.Copy
                        ElseIf eType = FileGroupDescriptor.enumDecode.DecodeA Then
                            e.Effect = DragDropEffects.Copy
                        Else
                            e.Effect = DragDropEffects.None
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Starts a drag from the selection. Existing files take precedence: zip entries are offered
    ''' only when no file is selected, and then only for copying.
    ''' </summary>
    Private Sub UltraTree1_SelectionDragStart(sender As Object, e As System.EventArgs) Handles UltraTree1.SelectionDragStart
        Try
            Dim lstFiles As System.Collections.Specialized.StringCollection
            lstFiles = GetSelection()
            If lstFiles.Count > 0 Then
                Dim d As New DataObject
                ' FileDrop is set as a string array, the form the drop and paste handlers read (Mono's
                ' SetFileDropList keeps the StringCollection).
                d.SetData(DataFormats.FileDrop, lstFiles.Cast(Of String).ToArray)
                DoDragDrop(d, DragDropEffects.All)
            Else
                lstFiles = GetSelectionZipFileEntry()
                If lstFiles.Count > 0 Then
                    ' http://www.codeproject.com/KB/files/Drag_and_Drop_from_Filecontainer.aspx
                    ' http://www.codeproject.com/KB/files/VirtualFileDataObject.aspx
                    ' http://www.codeproject.com/KB/dotnet/VirtualFileDataObject.aspx
                    Dim d As New VirtualFileDataObject.VirtualFileDataObject
                    Dim aryArray(lstFiles.Count - 1) As VirtualFileDataObject.VirtualFileDataObject.FileDescriptor
                    For i As Integer = 0 To lstFiles.Count - 1
                        ' Each entry is extracted whole into memory before the drag begins, so
                        ' large entries cost their full size in memory up front.
                        Dim cf As CamFile = _CamFiles.dicFile(lstFiles.Item(i))
                        Dim fd As New VirtualFileDataObject.VirtualFileDataObject.FileDescriptor
                        fd.Name = cf.Filename
                        ' ToArray copies the extracted bytes into a new stream positioned at 0,
                        ' ready to be read by the drop target.
                        Dim sm As New MemoryStream(EvteVik.EvteVik.ZipFileEntryToMs(cf.ZipFullName, cf.ZipFileEntry).ToArray)
                        fd.Length = sm.Length
                        fd.ChangeTimeUtc = DateTime.Now
                        fd.StreamContents = sm
                        aryArray(i) = fd
                    Next
                    d.SetData(aryArray)
                    DoDragDrop(d, DragDropEffects.Copy)
                End If

            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Collects selected files tagged 3 that still exist on disk. List view keys are mapped to
    ''' paths, while tree node keys are already paths.
    ''' </summary>
    Private Function GetSelection() As System.Collections.Specialized.StringCollection
        Dim list As New System.Collections.Specialized.StringCollection
        If Me._ViewMode = EnumViewMode.evmListView Then
            For Each e As UltraListViewItem In UltraListView1.SelectedItems
                Dim s As String = ListViewKeyToFile(e.Key)
                If CInt(e.Tag) = 3 AndAlso File.Exists(s) Then
                    list.Add(s)
                End If
            Next
        Else
            For Each node As UltraTreeNode In UltraTree1.SelectedNodes
                If CInt(node.Tag) = 3 AndAlso File.Exists(node.Key) Then
                    list.Add(node.Key)
                End If
            Next
        End If
        Return list
    End Function

    ''' <summary>
    ''' Collects selected zip entries tagged 4. They are not checked on disk because they live
    ''' inside an archive.
    ''' </summary>
    Private Function GetSelectionZipFileEntry() As System.Collections.Specialized.StringCollection
        Dim list As New System.Collections.Specialized.StringCollection
        If Me._ViewMode = EnumViewMode.evmListView Then
            For Each e As UltraListViewItem In UltraListView1.SelectedItems
                Dim s As String = ListViewKeyToFile(e.Key)
                If CInt(e.Tag) = 4 Then
                    list.Add(s)
                End If
            Next
        Else
            For Each node As UltraTreeNode In UltraTree1.SelectedNodes
                If CInt(node.Tag) = 4 Then
                    list.Add(node.Key)
                End If
            Next
        End If
        Return list
    End Function

    ''' <summary>
    ''' Puts the path of the active item on the clipboard as plain text.
    ''' </summary>
    Private Sub CopyPathToClipboard()
        Dim sFile As String
        Try
            sFile = ActiveItem
            Clipboard.SetText(sFile)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Files take precedence as in a drag: the Return skips the zip entries whenever at least one
    ''' file is selected.
    ''' </summary>
    Private Sub CopyToClipboard(cut As Boolean)
        Try
            Dim lstFiles As System.Collections.Specialized.StringCollection
            lstFiles = GetSelection()
            If lstFiles.Count > 0 Then
                Dim d As New DataObject
                d.SetData(DataFormats.FileDrop, lstFiles.Cast(Of String).ToArray)
                Dim s As New MemoryStream(4)
                ' Cut writes 2 (Move) and copy writes 5 (Copy Or Link) as a four-byte value in the
                ' shell's "Preferred DropEffect" format. PasteFromClipboard accepts these two
                ' values and plain Copy (1), so change both places together.
                Dim flag As Byte() = New Byte() {(IIf(cut, 2, 5)), 0, 0, 0}
                'write the effect to the stream for cut=MOVE, copy=COPY
                s.Write(flag, 0, flag.Length)
                ' Rewound, so a reader of the stream as stored (Mono) gets the effect byte first.
                s.Position = 0
                d.SetData("Preferred DropEffect", s)
                Clipboard.SetDataObject(d)     'Now you can paste it to explorer
                Return
            End If

            ' Zip entries get no "Preferred DropEffect", so the cut argument has no effect for
            ' them and a paste always copies.
            lstFiles = GetSelectionZipFileEntry()
            If lstFiles.Count > 0 Then
                Dim d As New VirtualFileDataObject.VirtualFileDataObject
                Dim aryArray(lstFiles.Count - 1) As VirtualFileDataObject.VirtualFileDataObject.FileDescriptor
                For i As Integer = 0 To lstFiles.Count - 1
                    Dim cf As CamFile = _CamFiles.dicFile(lstFiles.Item(i))
                    Dim fd As New VirtualFileDataObject.VirtualFileDataObject.FileDescriptor
                    fd.Name = cf.Filename
                    Dim sm As New MemoryStream(EvteVik.EvteVik.ZipFileEntryToMs(cf.ZipFullName, cf.ZipFileEntry).ToArray)
                    fd.Length = sm.Length
                    fd.ChangeTimeUtc = DateTime.Now
                    fd.StreamContents = sm
                    aryArray(i) = fd
                Next
                d.SetData(aryArray)
                Clipboard.SetDataObject(d)     'Now you can paste it to explorer
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Pastes into the tree's active node. Unlike a drop, this does not check the node tag or
    ''' DirLocked.
    ''' </summary>
    Private Sub PasteFromClipboard()
        Try
            Dim tree As UltraTree = UltraTree1
            Dim node As UltraTreeNode = tree.ActiveNode
            Dim lstFiles As New List(Of String)
            If Not node Is Nothing Then
                tree.HotTrackingNode = node
                Dim d As IDataObject = Clipboard.GetDataObject
                If Not d Is Nothing Then
                    Dim eType As FileGroupDescriptor.enumDecode = FileGroupDescriptor.CanDecode(d)
                    If eType = FileGroupDescriptor.enumDecode.DropFile Then
                        Dim move As Boolean = False
                        ' When the format is absent, move stays False and the files are copied.
                        If d.GetDataPresent("Preferred DropEffect") Then
                            Dim s As MemoryStream = d.GetData("Preferred DropEffect", True)
                            ' Only the first byte is read. This is enough because all accepted
                            ' values are below 256.
                            Dim e As DragDropEffects = s.ReadByte
                            ' Move (2), Copy (1) and Copy Or Link (5) fall through. Any other
                            ' value ends the paste without doing anything.
                            Select Case e
                                Case DragDropEffects.Move
                                Case DragDropEffects.Copy
                                Case DragDropEffects.Copy Or DragDropEffects.Link
                                Case Else
                                    Exit Sub
                            End Select
                            move = (e = DragDropEffects.Move)
                        End If
                        Dim files() As String = d.GetData("FileDrop")
                        DragDropFiles(node.Key, files, move, lstFiles)
                    ElseIf eType = FileGroupDescriptor.enumDecode.DecodeW Then
                        DragDropFilesW(node.Key, d, lstFiles)
                    ElseIf eType = FileGroupDescriptor.enumDecode.DecodeA Then
                        DragDropFilesA(node.Key, d, lstFiles)
                    End If
                End If
            End If
            ' Called on every path without an exception, with an empty list when nothing was
            ' pasted.
            EventAfterFileCreate(lstFiles)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub


End Class
