' Handles items dropped onto the control by copying or moving them into the target directory. A
' drop is accepted only when the target lies under one of the three configured roots of _CamFiles:
' job, nc or opt. Dropped paths are expanded into source/destination pairs and handed to EvteVik
' to copy or move, and any errors are shown in a log dialog. Virtual file drops described by
' FileGroupDescriptor, in wide or ANSI form, are instead written one by one after a containment
' check and an overwrite prompt. DirLocked repeats the same root test so callers can ask whether a
' target would be accepted.
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win
Imports EvteVik
Imports JalleLia
Imports MelneNor
Imports Infragistics.Win.UltraWinToolbars

Partial Public Class ctlFiles
    Inherits System.Windows.Forms.UserControl

#Region "DragDropFiles"
    ''' <summary>
    ''' Takes real file system paths, files or folders, dropped onto dstDir. cut chooses move over
    ''' copy, and lstFilesNew is passed through to EvteVik to collect the destination paths. Nothing
    ''' happens if dstDir lies outside every configured root.
    ''' </summary>
    Private Sub DragDropFiles(ByVal dstDir As String,
                              ByRef aryDropFile() As String,
                              ByVal cut As Boolean,
                              ByRef lstFilesNew As List(Of String))

        Dim dirType As EnumCamDirType
        Try
            ' The roots are tried in order job, nc, opt, and the first prefix match wins. The
            ' Length > 0 test matters because StartsWith("") is true for any string, so an unset
            ' root would otherwise claim every destination.
            If dstDir.StartsWith(_CamFiles.DirJob, StringComparison.CurrentCultureIgnoreCase) And _CamFiles.DirJob.Length > 0 Then
                dirType = _CamFiles.DirTypeJob
            ElseIf dstDir.StartsWith(_CamFiles.DirNc, StringComparison.CurrentCultureIgnoreCase) And _CamFiles.DirNc.Length > 0 Then
                dirType = _CamFiles.DirTypeNc
            ElseIf dstDir.StartsWith(_CamFiles.DirOpt, StringComparison.CurrentCultureIgnoreCase) And _CamFiles.DirOpt.Length > 0 Then
                dirType = _CamFiles.DirTypeOpt
            Else
                ' A target outside all roots ends the drop silently, with no message.
                Exit Sub
            End If
            ' The set holds only dstDir, but every mapping below loops over it, so each source
            ' gets one destination per entry.
            Dim lstDstDir As New SortedSet(Of String)
            lstDstDir.Add(dstDir)
            If Not System.IO.Directory.Exists(dstDir) Then
                System.IO.Directory.CreateDirectory(dstDir)
                ' FileSystemWatcherStart is only called when the destination folder had to be
                ' created here.
                FileSystemWatcherStart()
            End If
            If dirType = EnumCamDirType.dirAll Or dirType = EnumCamDirType.dirAll Or dirType = EnumCamDirType.dirAll Then
                dirType = EnumCamDirType.dirAll
            End If
            Dim rename As Boolean = False
            ' Renaming applies when the directory type is file or when F2 is held at drop time.
            ' The new name is _CamFiles.Filename plus the source extension, e.g. "part.nc" with
            ' Filename "A100" becomes "A100.nc".
            If dirType = EnumCamDirType.file Then
                rename = True
            ElseIf MelneNor.WinApi.IsKeyDown(System.Windows.Forms.Keys.F2) Then
                rename = True
            End If

            'Files collecten
            Dim lstFiles As New List(Of List(Of String)) 'FullPathSrc, FullPathDst
            'Dirs collecten
            Dim lstDirsDst As New List(Of String)
            Dim lstDirsSrc As New List(Of String)
            For Each srcFullPath As String In aryDropFile
                If IO.Directory.Exists(srcFullPath) Then
                    For Each dstDir_ As String In lstDstDir
                        ' lastDirIndex points just past the last backslash of the dropped folder,
                        ' so the substrings below keep the folder's own name and its relative
                        ' path. Example: source "D:\x\Parts" gives index 5, and "D:\x\Parts\Sub"
                        ' becomes "Parts\Sub", then dstDir\Parts\Sub.
                        Dim lastDirIndex As Integer = srcFullPath.LastIndexOf("\") + 1
                        lstDirsDst.Add(PathCombine(dstDir_, srcFullPath.Substring(lastDirIndex)))
                        'Dirs im Root
                        Dim lstSubDirs As String()
                        ' All nested subfolders are listed so that empty ones are recreated at the
                        ' destination as well.
                        lstSubDirs = IO.Directory.GetDirectories(srcFullPath, "*", IO.SearchOption.AllDirectories)
                        For Each dir As String In lstSubDirs
                            Dim dstDirSub As String = ""
                            Dim dirShort As String = dir
                            dirShort = dirShort.Substring(lastDirIndex)
                            dstDirSub = PathCombine(dstDir_, dirShort)
                            lstDirsDst.Add(dstDirSub)
                        Next
                        ' Reversing the listing puts subfolders ahead of the folders that contain
                        ' them, and the dropped root is appended last. This is the order handed to
                        ' DirectoriesDelete after a move.
                        lstDirsSrc.AddRange(lstSubDirs.Reverse)
                        lstDirsSrc.Add(srcFullPath)
                        'files im Root
                        Dim lstFilesInSrcDir As String() = IO.Directory.GetFiles(srcFullPath, "*.*", IO.SearchOption.AllDirectories)
                        For Each file As String In lstFilesInSrcDir
                            Dim dstFilePath As String = ""
                            Dim ShortPath As String = ""
                            ShortPath = IO.Path.GetDirectoryName(file)
                            ShortPath = ShortPath.Substring(lastDirIndex)
                            If rename Then
                                dstFilePath = PathCombine(dstDir_, ShortPath)
                                dstFilePath = PathCombine(dstFilePath, _CamFiles.Filename & IO.Path.GetExtension(file))
                            Else
                                dstFilePath = PathCombine(dstDir_, ShortPath)
                                dstFilePath = PathCombine(dstFilePath, GetFilenamePrefix(IO.Path.GetFileName(file)))
                            End If
                            ' Each pair is a two-element list holding the source path and then the
                            ' destination path. This is the shape FilesMove and FilesCopy receive.
                            lstFiles.Add(New List(Of String)(New String() {file, dstFilePath}))
                        Next
                    Next
                Else
                    ' A single dropped file goes straight into the destination folder with no
                    ' relative subpath.
                    For Each dstDir_ As String In lstDstDir
                        Dim dstFilePath As String = ""
                        If rename Then
                            dstFilePath = PathCombine(dstDir_, _CamFiles.Filename & IO.Path.GetExtension(srcFullPath))
                        Else
                            dstFilePath = PathCombine(dstDir_, GetFilenamePrefix(IO.Path.GetFileName(srcFullPath)))
                        End If
                        lstFiles.Add(New List(Of String)(New String() {srcFullPath, dstFilePath}))
                    Next
                End If
            Next

            ' A confirmation is asked only when at least one folder was dropped; dropping plain
            ' files proceeds without a prompt. Example: one folder with two subfolders and five
            ' files reports 5 files and 3 directories, since the dropped root itself is counted.
            If lstDirsDst.Count > 0 Then
                Dim msg As MsgBoxResult = MsgBoxResult.No
                If cut Then
                    msg = MyMsgBox.Show(Rm.GetString("DragDropFilesWithSubDirsCut", "Wollen Sie '{0}' Dateien und '{1}' Unterverzeichnissen verschieben?",
                                        lstFiles.Count, lstDirsDst.Count), MsgBoxStyle.Question + MsgBoxStyle.YesNo)
                Else
                    msg = MyMsgBox.Show(Rm.GetString("DragDropFilesWithSubDirsCopy", "Wollen Sie '{0}' Dateien und '{1}' Unterverzeichnissen kopieren?",
                                        lstFiles.Count, lstDirsDst.Count), MsgBoxStyle.Question + MsgBoxStyle.YesNo)
                End If
                ' Answering No stops before any destination folder is created or any file is
                ' touched.
                If msg = MsgBoxResult.No Then
                    Exit Sub
                End If
            End If
            ' All destination folders are created before any file is transferred, which also keeps
            ' empty source folders.
            For Each dirDst As String In lstDirsDst
                If Not System.IO.Directory.Exists(dirDst) Then
                    System.IO.Directory.CreateDirectory(dirDst)
                End If
            Next

            Dim lstErrors As New List(Of String)
            If cut Then
                ' The four flags all start False and are passed to FilesMove. The copy branch
                ' passes the same four values in a different argument order.
                Dim skip As Boolean = False
                Dim dialogTitle As Boolean = False
                Dim dialogProgress As Boolean = False
                Dim dialogWarning As Boolean = False
                Dim status As EvteVik.enumCamIoStatus
                status = EvteVik.FilesMove(lstFiles, skip, dialogTitle, dialogProgress, dialogWarning, lstErrors, lstFilesNew)
                ' Distinct removes repeats that arise when the same folder was dropped more than
                ' once.
                lstDirsSrc = lstDirsSrc.Distinct().ToList()
                ' Source folders are removed only when FilesMove reports processed. Any other
                ' status leaves the source tree in place.
                If status = enumCamIoStatus.processed And lstDirsSrc.Count > 0 Then
                    EvteVik.DirectoriesDelete(lstDirsSrc)
                End If
            Else
                Dim dialogWarning As Boolean = False
                Dim dialogProgress As Boolean = False
                Dim dialogTitle As Boolean = False
                Dim skip As Boolean = False
                EvteVik.FilesCopy(lstFiles, dialogWarning, dialogProgress, dialogTitle, skip, lstErrors, lstFilesNew)
            End If

            'FileOut
            Dim fOutExists As Boolean
            ' CBool of the error count is True for any nonzero count.
            fOutExists = CBool(lstErrors.Count())
            Dim DtLog As New clsDtLog
            If fOutExists Then
                ' All error lines are joined into one log entry keyed by the current
                ' _CamFiles.Filename, so the dialog below appears only when errors were reported.
                DtLog.Add(_CamFiles.Filename, String.Join(vbCrLf, lstErrors.ToArray))
            End If
            If DtLog.HasRows Then
                DtLog.ShowDialog()
            End If

            lstFiles = Nothing
        Catch ex As Exception
            ' Any exception ends the whole drop with a message. Files already moved or copied
            ' before it stay where they are.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Handles virtual files that a data object carries as content rather than as paths, decoded
    ''' from the wide-character descriptor. Root check, folder creation and rename rule match
    ''' DragDropFiles, but each file is written directly and confirmed one by one.
    ''' </summary>
    Private Sub DragDropFilesW(ByVal dstDir As String,
                               ByRef DTO As System.Windows.Forms.DataObject,
                               ByRef lstFilesNew As List(Of String))
        Dim dirType As EnumCamDirType

        Try
            If dstDir.StartsWith(_CamFiles.DirJob, StringComparison.CurrentCultureIgnoreCase) And _CamFiles.DirJob.Length > 0 Then
                dirType = _CamFiles.DirTypeJob
            ElseIf dstDir.StartsWith(_CamFiles.DirNc, StringComparison.CurrentCultureIgnoreCase) And _CamFiles.DirNc.Length > 0 Then
                dirType = _CamFiles.DirTypeNc
            ElseIf dstDir.StartsWith(_CamFiles.DirOpt, StringComparison.CurrentCultureIgnoreCase) And _CamFiles.DirOpt.Length > 0 Then
                dirType = _CamFiles.DirTypeOpt
            Else
                Exit Sub
            End If

            Dim lstDirs As New SortedSet(Of String)
            lstDirs.Add(dstDir)
            If Not System.IO.Directory.Exists(dstDir) Then
                System.IO.Directory.CreateDirectory(dstDir)
                FileSystemWatcherStart()
            End If
            If dirType = EnumCamDirType.dirAll Or dirType = EnumCamDirType.dirAll Or dirType = EnumCamDirType.dirAll Then
                dirType = EnumCamDirType.dirAll
            End If
            Dim rename As Boolean = False
            If dirType = EnumCamDirType.file Then
                rename = True
            ElseIf MelneNor.WinApi.IsKeyDown(System.Windows.Forms.Keys.F2) Then
                rename = True
            End If

            Dim lstFiles As List(Of FileGroupDescriptor.File)
            ' Each decoded entry carries a Name, which may include a relative folder, and a
            ' Content that WriteAs writes to disk.
            lstFiles = FileGroupDescriptor.DecodeW(DTO)
            For Each lstFile As FileGroupDescriptor.File In lstFiles
                ' Entries without content are skipped; their folders appear only through files
                ' placed inside them.
                If lstFile.Content Is Nothing Then Continue For
                Dim srcName As String = lstFile.Name

                For Each dstDir_ As String In lstDirs
                    Dim dstFilePath As String = ""
                    If rename Then
                        Dim ShortPath As String
                        ' GetDirectoryName of a bare name returns an empty string, and then the
                        ' file lands directly in the destination. Example: "Sub\a.nc" becomes
                        ' dstDir\Sub\a.nc, before renaming or the prefix is applied.
                        ShortPath = IO.Path.GetDirectoryName(srcName)
                        If ShortPath.Length = 0 Then
                            dstFilePath = PathCombine(dstDir_, _CamFiles.Filename & IO.Path.GetExtension(srcName))
                        Else
                            dstFilePath = PathCombine(dstDir_, ShortPath)
                            dstFilePath = PathCombine(dstFilePath, _CamFiles.Filename & IO.Path.GetExtension(srcName))
                        End If
                    Else
                        Dim ShortPath As String
                        ShortPath = IO.Path.GetDirectoryName(srcName)
                        If ShortPath.Length = 0 Then
                            dstFilePath = PathCombine(dstDir_, GetFilenamePrefix(IO.Path.GetFileName(srcName)))
                        Else
                            dstFilePath = PathCombine(dstDir_, ShortPath)
                            dstFilePath = PathCombine(dstFilePath, GetFilenamePrefix(IO.Path.GetFileName(srcName)))
                        End If
                    End If
                    Try
                        ' Names whose resolved path leaves the destination, for example through
                        ' "..", are skipped without a message.
                        If Not IsPathInsideDir(dstDir_, dstFilePath) Then Continue For
                        If System.IO.File.Exists(dstFilePath) Then
                            ' Yes deletes the existing file and then writes the new one. No skips
                            ' only this file. Cancel ends the whole drop, and files already
                            ' written stay.
                            Dim MsgRes As MsgBoxResult = MyMsgBox.Show(Rm.GetString("DragDropFileOverwrite", "Datei: '{0}' überschreiben?", dstFilePath),
                                                                    vbOKCancel Or vbQuestion Or vbYesNoCancel, Nothing)
                            Select Case MsgRes
                                Case MsgBoxResult.Yes
                                    Dim noDelim As Boolean = False
                                    EvteVik.FileDelete(dstFilePath, noDelim)
                                Case MsgBoxResult.No
                                    Continue For
                                Case MsgBoxResult.Cancel
                                    Exit Sub
                            End Select
                        End If
                        ' Called with the file path before WriteAs so that relative folders taken
                        ' from the name exist first.
                        EvteVik.FileDirectoryCreate(dstFilePath)
                        lstFile.WriteAs(dstFilePath)
                        ' lstFilesNew may be Nothing. Paths already present, compared without
                        ' regard to case, are not added again.
                        If Not lstFilesNew Is Nothing Then
                            If Not lstFilesNew.Contains(dstFilePath, StringComparer.OrdinalIgnoreCase) Then
                                lstFilesNew.Add(dstFilePath)
                            End If
                        End If
                    Catch ex As Exception
                        ' This inner handler reports a failure for one file and lets the loop go
                        ' on with the next file and destination.
                        MsgBox(ex.ToString, MsgBoxStyle.Critical)
                    End Try
                Next
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Same steps as DragDropFilesW except that the descriptor is decoded as ANSI by DecodeA, so
    ''' changes to one method usually have to be made in both.
    ''' </summary>
    Private Sub DragDropFilesA(ByVal dstDir As String,
                               ByRef DTO As System.Windows.Forms.DataObject,
                               ByRef lstFilesNew As List(Of String))
        Dim dirType As EnumCamDirType

        Try
            If dstDir.StartsWith(_CamFiles.DirJob, StringComparison.CurrentCultureIgnoreCase) And _CamFiles.DirJob.Length > 0 Then
                dirType = _CamFiles.DirTypeJob
            ElseIf dstDir.StartsWith(_CamFiles.DirNc, StringComparison.CurrentCultureIgnoreCase) And _CamFiles.DirNc.Length > 0 Then
                dirType = _CamFiles.DirTypeNc
            ElseIf dstDir.StartsWith(_CamFiles.DirOpt, StringComparison.CurrentCultureIgnoreCase) And _CamFiles.DirOpt.Length > 0 Then
                dirType = _CamFiles.DirTypeOpt
            Else
                Exit Sub
            End If

            Dim lstDirs As New SortedSet(Of String)
            lstDirs.Add(dstDir)
            If Not System.IO.Directory.Exists(dstDir) Then
                System.IO.Directory.CreateDirectory(dstDir)
                FileSystemWatcherStart()
            End If
            If dirType = EnumCamDirType.dirAll Or dirType = EnumCamDirType.dirAll Or dirType = EnumCamDirType.dirAll Then
                dirType = EnumCamDirType.dirAll
            End If
            Dim rename As Boolean = False
            If dirType = EnumCamDirType.file Then
                rename = True
            ElseIf MelneNor.WinApi.IsKeyDown(System.Windows.Forms.Keys.F2) Then
                rename = True
            End If

            Dim lstFiles As List(Of FileGroupDescriptor.File)
            lstFiles = FileGroupDescriptor.DecodeA(DTO)
            For Each lstFile As FileGroupDescriptor.File In lstFiles
                If lstFile.Content Is Nothing Then Continue For
                Dim srcName As String = lstFile.Name

                For Each dstDir_ As String In lstDirs
                    Dim dstFilePath As String = ""
                    If rename Then
                        Dim ShortPath As String
                        ShortPath = IO.Path.GetDirectoryName(srcName)
                        If ShortPath.Length = 0 Then
                            dstFilePath = PathCombine(dstDir_, _CamFiles.Filename & IO.Path.GetExtension(srcName))
                        Else
                            dstFilePath = PathCombine(dstDir_, ShortPath)
                            dstFilePath = PathCombine(dstFilePath, _CamFiles.Filename & IO.Path.GetExtension(srcName))
                        End If
                    Else
                        Dim ShortPath As String
                        ShortPath = IO.Path.GetDirectoryName(srcName)
                        If ShortPath.Length = 0 Then
                            dstFilePath = PathCombine(dstDir_, GetFilenamePrefix(IO.Path.GetFileName(srcName)))
                        Else
                            dstFilePath = PathCombine(dstDir_, ShortPath)
                            dstFilePath = PathCombine(dstFilePath, GetFilenamePrefix(IO.Path.GetFileName(srcName)))
                        End If
                    End If
                    Try
                        If Not IsPathInsideDir(dstDir_, dstFilePath) Then Continue For
                        If System.IO.File.Exists(dstFilePath) Then
                            Dim MsgRes As MsgBoxResult = MyMsgBox.Show(Rm.GetString("DragDropFileOverwrite", "Datei: '{0}' überschreiben?", dstFilePath),
                                                                    vbOKCancel Or vbQuestion Or vbYesNoCancel, Nothing)
                            Select Case MsgRes
                                Case MsgBoxResult.Yes
                                    Dim noDelim As Boolean = False
                                    EvteVik.FileDelete(dstFilePath, noDelim)
                                Case MsgBoxResult.No
                                    Continue For
                                Case MsgBoxResult.Cancel
                                    Exit Sub
                            End Select
                        End If
                        EvteVik.FileDirectoryCreate(dstFilePath)
                        lstFile.WriteAs(dstFilePath)
                        If Not lstFilesNew Is Nothing Then
                            If Not lstFilesNew.Contains(dstFilePath, StringComparer.OrdinalIgnoreCase) Then
                                lstFilesNew.Add(dstFilePath)
                            End If
                        End If
                    Catch ex As Exception
                        MsgBox(ex.ToString, MsgBoxStyle.Critical)
                    End Try
                Next
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Both paths are resolved to full form, and the base gets exactly one trailing separator, so a
    ''' sibling such as "C:\Out2\a" does not match base "C:\Out". Example: base "C:\Out" and path
    ''' "C:\Out\..\x.nc" resolve to "C:\Out\" and "C:\x.nc", giving False. A path equal to the base
    ''' itself also gives False, and the comparison ignores case.
    ''' </summary>
    Private Shared Function IsPathInsideDir(ByVal baseDir As String, ByVal path As String) As Boolean
        Dim baseFull As String = IO.Path.GetFullPath(baseDir).TrimEnd(IO.Path.DirectorySeparatorChar, IO.Path.AltDirectorySeparatorChar) & IO.Path.DirectorySeparatorChar
        Dim full As String = IO.Path.GetFullPath(path)
        Return full.StartsWith(baseFull, StringComparison.OrdinalIgnoreCase)
    End Function


#End Region

#Region "Download"
    ''' <summary>
    ''' Returns False when dstDir falls under the job, nc or opt root, using the same prefix and
    ''' non-empty tests as the drop methods. It returns True when no _CamFiles is set or the target
    ''' matches none of them.
    ''' </summary>
    Private Function DirLocked(dstDir As String) As Boolean
        Dim ok As Boolean
        If _CamFiles Is Nothing Then
            ok = True
        ElseIf dstDir.StartsWith(_CamFiles.DirJob, StringComparison.CurrentCultureIgnoreCase) And _CamFiles.DirJob.Length > 0 Then
            ok = False
        ElseIf dstDir.StartsWith(_CamFiles.DirNc, StringComparison.CurrentCultureIgnoreCase) And _CamFiles.DirNc.Length > 0 Then
            ok = False
        ElseIf dstDir.StartsWith(_CamFiles.DirOpt, StringComparison.CurrentCultureIgnoreCase) And _CamFiles.DirOpt.Length > 0 Then
            ok = False
        Else
            ok = True
        End If
        Return ok
    End Function
#End Region

#Region "Constructor"
    ''' <summary>
    ''' The data set is created and loaded from clsGlobal.GetFileCtlFileDir on the first read and
    ''' kept in the field. Later reads return that same instance without loading again.
    ''' </summary>
    Private ReadOnly Property DsCtlFileDirWithPlaceholder As JalleLia.DsCtlFileDir
        Get
            If _dsCtlFileDirWithPlaceholder Is Nothing Then
                _dsCtlFileDirWithPlaceholder = New JalleLia.DsCtlFileDir
                _dsCtlFileDirWithPlaceholder.DataLoad(clsGlobal.GetFileCtlFileDir)
            End If
            Return _dsCtlFileDirWithPlaceholder
        End Get
    End Property

#End Region

End Class
