' Collects the files that belong to one CAM record described by a CamData, either by searching its
' job, NC and option directories or by listing a zip archive. Each file is classified as job, nc,
' opt, dat or iso and stored in dicFile under its full path. The main constructor or Requery runs
' Refresh, which feeds every found path through AddFile; AddFile classifies the path, merges it
' through AddFileToDic, expands dat lists into iso entries and unpacks zip entries. The copy
' functions then turn dicFile into rows of source, destination and optional new content, and
' SubDirReplace can rework those rows for the destination's subfolders. Option Compare Text makes
' every = and Like string comparison in this file case-insensitive.
Option Compare Text

Imports MelneNor
Imports EvteVik
Imports System.Text
Imports SolmeFen
Imports System.Windows.Forms

''' <summary>
''' An instance is only filled by one of the constructors; _Task and _pce are set only while a
''' search runs, and the later methods read the directory and extension fields captured at
''' construction.
''' </summary>
Public Class CamFiles
    ''' <summary>
    ''' Directories reported by the last file search, taken by reference from the search object;
    ''' GetDirDel derives lstDirDel from it.
    ''' </summary>
    Public lstDir As New List(Of String)
    ''' <summary>
    ''' Keyed by full path. Refresh and the zip constructor replace it with a dictionary that
    ''' ignores case; until then it uses the default comparer, which is case-sensitive.
    ''' </summary>
    Public dicFile As New Dictionary(Of String, CamFile)
    ''' <summary>
    ''' Directories from lstDir other than the base directories that were searched by file pattern,
    ''' sorted; rebuilt by each GetDirDel call.
    ''' </summary>
    Public lstDirDel As New List(Of String)
    Public lstDirZip As New List(Of String)
    ''' <summary>
    ''' Archive path, set only by the zip constructor and read back by AddDatFilesFromZip to open
    ''' entries.
    ''' </summary>
    Private _zipFile As String
    Private _Filename As String
    Private _Machine As String
    Private _Extension As String
    Private _DirJobBase As String
    Private _DirNcBase As String
    Private _DirJob As String
    Private _DirNc As String
    Private _DirOpt As String
    ''' <summary>
    ''' Bit flags from CamData.DirType; the constructors split them into the three per-area fields
    ''' below.
    ''' </summary>
    Private _DirType As Integer
    ''' <summary>
    ''' Holds either dirJob or file. Refresh and GetDirDel test it against 0 to decide between a
    ''' search by file name pattern and a search of the whole directory.
    ''' </summary>
    Private _DirTypeJob As EnumCamDirType
    Private _DirTypeNc As EnumCamDirType
    Private _DirTypeOpt As EnumCamDirType
    Private _lstDirSubJob As New List(Of String)
    Private _lstDirSubNc As New List(Of String)
    Private _lstDirSubOpt As New List(Of String)
    Private _ErrMsg As String = String.Empty
    Private _ExtDat As String
    Private _ExtNc As String
    Private _ExtSet As String
    Private _ExtOpt As String
    ''' <summary>
    ''' Extensions of the dat, nc, set and opt kinds, each with a leading dot and listed once
    ''' regardless of case; when job and NC files share a folder, membership in this list decides
    ''' that a file is nc.
    ''' </summary>
    Private _ExtsNc As List(Of String)
    ''' <summary>
    ''' Depth passed to file-pattern searches; the zip constructor sets -1.
    ''' </summary>
    Private _Depth As Integer
    Private _FileSearchMode As enumFileSearchMode
    ''' <summary>
    ''' Non-Nothing only while the constructor's search or Requery runs; Refresh passes it to
    ''' GetFiles so the search can report progress to it.
    ''' </summary>
    Private _Task As MyTask
    ' wird aktuell (20.09.13) nicht in dieser Funktion benötigt
    Private _pce As LorvotroProgressChangedEventArgs

#Region "Properties"
    Public ReadOnly Property Filename() As String
        Get
            Return _Filename
        End Get
    End Property
    Public ReadOnly Property Machine() As String
        Get
            Return _Machine
        End Get
    End Property
    Public ReadOnly Property Extension() As String
        Get
            Return _Extension
        End Get
    End Property
    Public ReadOnly Property DirJobBase() As String
        Get
            Return _DirJobBase
        End Get
    End Property
    Public ReadOnly Property DirNcBase() As String
        Get
            Return _DirNcBase
        End Get
    End Property
    Public ReadOnly Property DirJob() As String
        Get
            Return _DirJob
        End Get
    End Property
    Public ReadOnly Property DirNc() As String
        Get
            Return _DirNc
        End Get
    End Property
    Public ReadOnly Property DirOpt() As String
        Get
            Return _DirOpt
        End Get
    End Property
    Public ReadOnly Property DirType() As Integer
        Get
            Return _DirType
        End Get
    End Property
    Public ReadOnly Property DirTypeJob() As EnumCamDirType
        Get
            Return _DirTypeJob
        End Get
    End Property
    Public ReadOnly Property DirTypeNc() As EnumCamDirType
        Get
            Return _DirTypeNc
        End Get
    End Property
    Public ReadOnly Property DirTypeOpt() As EnumCamDirType
        Get
            Return _DirTypeOpt
        End Get
    End Property
    ''' <summary>
    ''' Returns the live list rather than a copy, so a caller that changes it changes this object;
    ''' the constructor may also have made it the same list object that the CamData holds.
    ''' </summary>
    Public ReadOnly Property LstDirSubJob() As List(Of String)
        Get
            Return _lstDirSubJob
        End Get
    End Property
    Public ReadOnly Property LstDirSubNc() As List(Of String)
        Get
            Return _lstDirSubNc
        End Get
    End Property
    Public ReadOnly Property LstDirSubOpt() As List(Of String)
        Get
            Return _lstDirSubOpt
        End Get
    End Property
    ''' <summary>
    ''' Refresh sets this when the search reports text; it is not cleared before a search, so a
    ''' message from an earlier run stays when a later run reports nothing.
    ''' </summary>
    Public Property ErrMsg() As String
        Get
            Return _ErrMsg
        End Get
        Set(ByVal Value As String)
            _ErrMsg = Value
        End Set
    End Property
#End Region

#Region "New"
    ''' <summary>
    ''' Runs the search synchronously without a progress task.
    ''' </summary>
    Public Sub New(objCamData As CamData, intDepth As Integer, intFileSearchMode As enumFileSearchMode)
        Me.New(objCamData, intDepth, intFileSearchMode, Nothing, Nothing)
    End Sub
    ' 20.09.13
    ' bei einer Requery können die sub dirs geändert worden sein
    ' das Objekt objCamFiles muss aber nach einer Requery immer noch identisch sein
    Public Sub New(objCamData As CamData, intDepth As Integer, intFileSearchMode As enumFileSearchMode, objTask As MyTask, pce As LorvotroProgressChangedEventArgs)
        ' Any exception is shown in a message box and swallowed, so the caller still gets an
        ' object, possibly only partly filled.
        Try
            ' With no CamData, or one that a record without its machine left unset, every field stays unset and no search runs.
            If objCamData Is Nothing OrElse objCamData.DirJobBase Is Nothing Then Exit Sub
            ' The task and progress arguments are kept only for the Refresh call below and cleared
            ' right after it, so a later Requery works with its own task.
            _Task = objTask
            _pce = pce

            _Filename = objCamData.Filename
            ' Machine and file extension are read by key from the CamData's values.
            _Machine = objCamData.GetValStr("Machine")
            _Extension = objCamData.GetValStr("PepsFileExtension")
            _DirJobBase = objCamData.DirJobBase
            _DirNcBase = objCamData.DirNcBase
            _DirJob = objCamData.DirJob
            _DirNc = objCamData.DirNc
            _DirOpt = objCamData.DirOpt
            _DirType = objCamData.DirType()
            ' An area is searched as a directory when dirAll is set or its own bit is set;
            ' otherwise it is searched by file name. For example, flags with only dirJob and
            ' dirOpt set give a job directory, an NC file search and an option directory.
            If _DirType = EnumCamDirType.dirAll Or (_DirType And EnumCamDirType.dirJob) = EnumCamDirType.dirJob Then
                _DirTypeJob = EnumCamDirType.dirJob
            Else
                _DirTypeJob = EnumCamDirType.file
            End If
            If _DirType = EnumCamDirType.dirAll Or (_DirType And EnumCamDirType.dirNc) = EnumCamDirType.dirNc Then
                _DirTypeNc = EnumCamDirType.dirNc
            Else
                _DirTypeNc = EnumCamDirType.file
            End If
            If _DirType = EnumCamDirType.dirAll Or (_DirType And EnumCamDirType.dirOpt) = EnumCamDirType.dirOpt Then
                _DirTypeOpt = EnumCamDirType.dirOpt
            Else
                _DirTypeOpt = EnumCamDirType.file
            End If
            _Depth = intDepth
            _FileSearchMode = intFileSearchMode

            ' The list is built anew, and each non-empty extension gets a leading dot that the
            ' field also keeps for later comparisons. For example, ExtDat "dat", ExtNc "nc" and
            ' ExtSet "NC" give {".dat", ".nc"}, because ".NC" matches ".nc" ignoring case. An
            ' empty extension adds nothing.
            _ExtsNc = New List(Of String)
            _ExtDat = objCamData.ExtDat
            If _ExtDat.Length > 0 Then
                _ExtDat = _ExtDat.Insert(0, ".")
                If Not _ExtsNc.Contains(_ExtDat, StringComparer.CurrentCultureIgnoreCase) Then
                    _ExtsNc.Add(_ExtDat)
                End If
            End If
            _ExtNc = objCamData.ExtNc
            If _ExtNc.Length > 0 Then
                _ExtNc = _ExtNc.Insert(0, ".")
                If Not _ExtsNc.Contains(_ExtNc, StringComparer.CurrentCultureIgnoreCase) Then
                    _ExtsNc.Add(_ExtNc)
                End If
            End If
            _ExtSet = objCamData.ExtSet
            If _ExtSet.Length > 0 Then
                _ExtSet = _ExtSet.Insert(0, ".")
                If Not _ExtsNc.Contains(_ExtSet, StringComparer.CurrentCultureIgnoreCase) Then
                    _ExtsNc.Add(_ExtSet)
                End If
            End If
            _ExtOpt = objCamData.ExtOpt
            If _ExtOpt.Length > 0 Then
                _ExtOpt = _ExtOpt.Insert(0, ".")
                If Not _ExtsNc.Contains(_ExtOpt, StringComparer.CurrentCultureIgnoreCase) Then
                    _ExtsNc.Add(_ExtOpt)
                End If
            End If
            ' 06.12.13
            ' wenn _DirJobBase.Length = 0 dann ist auch count = 0 
            If _DirJobBase.Length > 0 Then
                ' The sub-directory lists are taken only for configured areas; otherwise the empty
                ' lists created with the fields stay. Assigning a List copies the reference, not
                ' the items.
                _lstDirSubJob = objCamData.LstDirSubJob
            End If
            If _DirNcBase.Length > 0 Then
                _lstDirSubNc = objCamData.LstDirSubNc
            End If
            ' The option area has no separate base, so its own directory decides.
            If _DirOpt.Length > 0 Then
                _lstDirSubOpt = objCamData.LstDirSubOpt
            End If

            ' Fills dicFile, lstDir and lstDirDel before the temporary task fields are cleared.
            Refresh()

            _Task = Nothing
            _pce = Nothing

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Runs Refresh inside a MyTask with one task item, so progress is shown for owner and the wait
    ''' is limited by iTimeout. The same object is refreshed in place, so references to it stay
    ''' valid, although dicFile becomes a new dictionary.
    ''' </summary>
    Public Sub Requery(ByVal owner As IWin32Window, ByVal iTimeout As Integer, ByVal text As String)
        Try
            _Task = New MyTask(owner, MyTask.enumMyTask.mtControl, text) '"Counter" lässt text fast gleich, vorher: CamData
            _Task.TaskAdd(New Task(AddressOf RequeryAction))
            _Task.Run(owner, iTimeout)
            _Task = Nothing
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' The worker body of Requery: it resets the progress entry of the running task, refreshes,
    ''' passes any error text on to the task and always reports True.
    ''' </summary>
    Private Function RequeryAction() As Boolean
        Dim currentTaskId As Integer = Task.CurrentId
        If Not _Task Is Nothing Then
            ' The MyTask is indexed by the id of the task that is running now to find its progress
            ' entry.
            With _Task(currentTaskId)
                .ProgressState = 11
                .ProgressText = "CamFiles"
                .ProgressValue = 0
            End With
        End If
        Refresh()
        _Task.ErrMsgAdd(ErrMsg)
        Return True
    End Function

    ''' <summary>
    ''' Builds one search item per configured area, runs the search once, then rebuilds dicFile from
    ''' the found paths and derives lstDirDel. File-mode areas use the pattern "&lt;Filename&gt;.*"
    ''' with _Depth, so Filename "x0021999" searches "x0021999.*"; directory-mode areas use "*.*"
    ''' with depth -1.
    ''' </summary>
    Private Sub Refresh()
        Try
            Dim objEvteVikFile As New EvteVik.EvteVikFile
            Dim strUserNameFiles As String
            Dim strUserNameDirs As String
            strUserNameFiles = String.Format("{0}.*", _Filename)
            strUserNameDirs = "*.*"

            ' The job area is added whenever its base is set.
            If _DirJobBase.Length > 0 Then
                If _DirTypeJob = 0 Then
                    objEvteVikFile.FileSearch.FileSearches.Add(New EvteVikFileSearchItem(_DirJobBase, _Depth, strUserNameFiles))
                Else
                    objEvteVikFile.FileSearch.FileSearches.Add(New EvteVikFileSearchItem(_DirJobBase, -1, strUserNameDirs))
                End If
            End If
            ' A file search of the NC base is left out when that base equals the job base and the
            ' job base is already searched by file name, because the same pattern over the same
            ' tree would find the same files twice.
            If _DirNcBase.Length > 0 Then
                If _DirTypeNc = 0 Then
                    If (_DirNcBase.ToLower = _DirJobBase.ToLower And _DirTypeJob = EnumCamDirType.file) = False Then
                        objEvteVikFile.FileSearch.FileSearches.Add(New EvteVikFileSearchItem(_DirNcBase, _Depth, strUserNameFiles))
                    End If
                Else
                    If (_DirNcBase.ToLower = _DirJobBase.ToLower And _DirTypeJob) = False Then
                        objEvteVikFile.FileSearch.FileSearches.Add(New EvteVikFileSearchItem(_DirNcBase, -1, strUserNameDirs))
                    End If
                End If
            End If
            Dim lstDirNcSub As New List(Of String)
            If _DirOpt.Length > 0 Then
                If _DirTypeOpt = 0 Then
                    ' The option directory gets its own file search only if neither the job base
                    ' nor the NC base is the same folder already searched by file name.
                    If (_DirOpt.ToLower = _DirJobBase.ToLower And _DirTypeJob = EnumCamDirType.file) = False _
                    And (_DirOpt.ToLower = _DirNcBase.ToLower And _DirTypeNc = EnumCamDirType.file) = False Then
                        objEvteVikFile.FileSearch.FileSearches.Add(New EvteVikFileSearchItem(_DirOpt, _Depth, strUserNameFiles))
                    End If
                Else
                    If (_DirOpt.ToLower = _DirJobBase.ToLower And _DirTypeJob) = False _
                    And (_DirOpt.ToLower = _DirNcBase.ToLower And _DirTypeNc) = False Then
                        objEvteVikFile.FileSearch.FileSearches.Add(New EvteVikFileSearchItem(_DirOpt, -1, strUserNameDirs))
                    End If
                End If
            End If

            ' GetFiles returns the max-count flag and any error text through these ByRef
            ' arguments.
            Dim bolMaxCountReached As Boolean = False
            Dim strAkut As String = String.Empty
            ' Both branches differ only in the task passed; with Nothing the search runs without
            ' progress reporting.
            If _Task Is Nothing Then
                objEvteVikFile.GetFiles(Nothing, _FileSearchMode, bolMaxCountReached, strAkut)
                If strAkut.Length > 0 Then ErrMsg = strAkut
            Else
                objEvteVikFile.GetFiles(_Task, _FileSearchMode, bolMaxCountReached, strAkut)
                If strAkut.Length > 0 Then ErrMsg = strAkut
            End If

            Dim lstFile As List(Of String) = objEvteVikFile.Files
            ' A new dictionary is created on each refresh so that no entry from an earlier search
            ' survives; code that still holds the old dictionary keeps its old content.
            dicFile = New Dictionary(Of String, CamFile)(StringComparer.OrdinalIgnoreCase)
            ' Paths are classified in search order. A dat file read here can add iso entries for
            ' files that appear later in the list; AddFileToDic then merges those later hits into
            ' the existing entries.
            For Each strFullName As String In lstFile
                AddFile(strFullName)
            Next
            ' lstDir must be set before GetDirDel, which subtracts the base directories from it.
            lstDir = objEvteVikFile.StdDirs
            GetDirDel()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Base directories count only for areas searched by file name, since such a search reports the
    ''' base itself. For example, lstDir {"y:\Job", "y:\Job\old"} with job base "y:\Job" in file
    ''' mode gives lstDirDel {"y:\Job\old"}.
    ''' </summary>
    Private Sub GetDirDel()
        lstDirDel = New List(Of String)
        Dim lstDirBase As New List(Of String)
        If _DirJobBase.Length > 0 Then
            If _DirTypeJob = 0 Then
                If lstDirBase.IndexOf(_DirJobBase) = -1 Then lstDirBase.Add(_DirJobBase)
            End If
        End If
        If _DirNcBase.Length > 0 Then
            If _DirTypeNc = 0 Then
                If lstDirBase.IndexOf(_DirNcBase) = -1 Then lstDirBase.Add(_DirNcBase)
            End If
        End If
        If _DirOpt.Length > 0 Then
            If _DirTypeOpt = 0 Then
                If lstDirBase.IndexOf(_DirOpt) = -1 Then lstDirBase.Add(_DirOpt)
            End If
        End If
        ' Except uses exact, case-sensitive string equality and also drops duplicate entries from
        ' lstDir.
        lstDirDel.AddRange(lstDir.Except(lstDirBase))
        lstDirDel.Sort()
    End Sub
    ''' <summary>
    ''' Classifies one path, step by step: it starts as job, may become nc, then opt, then dat, and
    ''' is finally marked current. Each later step overrides the earlier ones. Public, so callers
    ''' can add single paths after a refresh.
    ''' </summary>
    Public Sub AddFile(strFullName As String)
        Try
            Dim objCamFile As New CamFile(strFullName, EnumCamFileType.job)

            ' When job and NC files can share folders (same base, a missing base, or DirJob
            ' starting with DirNc), only the extension can tell them apart. Otherwise the location
            ' decides. Example: with bases "y:\Job" and "y:\Nc", "y:\Nc\a\p.mpf" becomes nc while
            ' "y:\Job\p.mpf" stays job whatever its extension.
            If _DirJobBase.ToLower = _DirNcBase.ToLower Or _DirJobBase.Length = 0 Or _DirNcBase.Length = 0 _
                Or (_DirJobBase.Length > 0 And _DirNcBase.Length > 0 And _DirJob.IndexOf(_DirNc, StringComparison.OrdinalIgnoreCase) = 0) Then
                If _ExtsNc.Contains(objCamFile.Extension, StringComparer.CurrentCultureIgnoreCase) Then
                    objCamFile.FileType = EnumCamFileType.nc
                End If
            Else
                ' IndexOf equal to 0 means the directory starts with the NC base, ignoring case.
                If objCamFile.DirectoryName.IndexOf(_DirNcBase, StringComparison.OrdinalIgnoreCase) = 0 Then
                    objCamFile.FileType = EnumCamFileType.nc
                End If
            End If

#Region " File Type Opt "
            ' A file under DirOpt is opt regardless of the earlier steps; otherwise only an nc
            ' file with the opt extension becomes opt. The length test is needed because IndexOf
            ' of an empty string returns 0 and would make every file opt.
            If objCamFile.DirectoryName.IndexOf(_DirOpt, StringComparison.OrdinalIgnoreCase) = 0 And _DirOpt.Length > 0 Then
                objCamFile.FileType = EnumCamFileType.opt
            Else
                If objCamFile.FileType = EnumCamFileType.nc Then
                    If _ExtOpt.Length > 0 Then
                        If objCamFile.Extension.ToLower = _ExtOpt.ToLower Then
                            objCamFile.FileType = EnumCamFileType.opt
                        End If
                    End If
                End If
            End If
#End Region

#Region " File Type Dat "
            ' The extension alone is not enough: the content must also look like a list of paths.
            ' DatFullName points at the file itself so that its iso children can carry it.
            If _ExtDat.Length > 0 And objCamFile.Extension.ToLower = _ExtDat.ToLower Then
                If IsDatFile(objCamFile) Then
                    objCamFile.FileType = EnumCamFileType.dat
                    objCamFile.DatFullName = objCamFile.FullName
                End If
            End If
#End Region

#Region " Kopiert aus dem obersten Modul aktuelle Datei "
            ' Only files directly in DirJob or DirNc, not in their subfolders, are current. VB's
            ' And binds tighter than Or, so each length test pairs with its own comparison.
            If _DirJob.Length > 0 And objCamFile.DirectoryName.ToLower = _DirJob.ToLower _
            Or _DirNc.Length > 0 And objCamFile.DirectoryName.ToLower = _DirNc.ToLower Then
                objCamFile.IsCurrent = True
            End If
#End Region

            ' The entry is stored before its dat list or zip content is read, so the parent exists
            ' in dicFile before its children are added.
            AddFileToDic(objCamFile)

            If objCamFile.FileType = EnumCamFileType.dat Then
                AddDatFiles(objCamFile)
            End If

            ' Entries are filtered by the shared extension list in IsZipFileEntry. Any error while
            ' reading the archive is ignored here, so one unreadable archive does not stop the
            ' other files from being added.
            If objCamFile.IsZipFile Then
                Try
                    AddZipFiles(objCamFile)
                Catch ex As Exception
                End Try
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Merges by full path, ignoring case. An existing entry keeps its object, and with it its
    ''' lstIsoFiles, and takes over type, IsCurrent and DatFullName, unless it is already iso. So
    ''' iso wins in either order: "y:\Nc\p1.mpf" added as iso from a dat stays iso when the search
    ''' later reports it as nc, and an nc entry becomes iso when a dat lists it afterwards.
    ''' </summary>
    Private Sub AddFileToDic(objCamFile As CamFile)
        Try
            If dicFile.ContainsKey(objCamFile.FullName) Then
                With dicFile(objCamFile.FullName)
                    If Not .FileType = EnumCamFileType.iso Then
                        .FileType = objCamFile.FileType
                        ' 03.06.13
                        .IsCurrent = objCamFile.IsCurrent
                        .DatFullName = objCamFile.DatFullName
                    End If

                End With
            Else
                dicFile.Add(objCamFile.FullName, objCamFile)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Each non-empty trimmed line of the dat is taken as a path. Only files that exist become iso
    ''' entries; they inherit the dat's IsCurrent and DatFullName and are recorded once in the dat's
    ''' lstIsoFiles. Errors are shown in a message box and end the reading.
    ''' </summary>
    Private Sub AddDatFiles(objCamFile As CamFile)
        Try
            Dim strLine As String
            Using sr As New IO.StreamReader(objCamFile.FullName)
                While sr.Peek >= 0
                    strLine = sr.ReadLine.Trim
                    If strLine.Length > 0 Then
                        ' A line without a root is relative to the dat's folder: "p1.mpf" in
                        ' "y:\Nc\x.dat" becomes "y:\Nc\p1.mpf". "\p1.mpf" has the root "\" and is
                        ' left as it is.
                        If IO.Path.GetPathRoot(strLine).Length = 0 Then
                            strLine = IO.Path.Combine(objCamFile.DirectoryName, strLine)
                        End If
                        ' Listed names that do not exist on disk are skipped silently.
                        If New IO.FileInfo(strLine).Exists Then
                            Dim objCamFileDat As New CamFile(strLine, EnumCamFileType.iso)
                            objCamFileDat.IsCurrent = objCamFile.IsCurrent
                            ' ordinal Null weg
                            objCamFileDat.DatFullName = objCamFile.DatFullName
                            ' The check ignoring case keeps a file listed twice in the dat from
                            ' appearing twice in lstIsoFiles.
                            If Not objCamFile.lstIsoFiles.Contains(objCamFileDat.FullName, StringComparer.CurrentCultureIgnoreCase) Then
                                ' FileType = iso
                                objCamFile.lstIsoFiles.Add(objCamFileDat.FullName)
                            End If
                            AddFileToDic(objCamFileDat)
                        End If
                    End If
                End While
            End Using
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' A file counts as a dat only if no non-empty trimmed line contains characters that
    ''' HasPathInvalidChars rejects; an empty file therefore counts as one. A file that cannot be
    ''' read returns False, and AddFile then keeps the type it already gave that file.
    ''' </summary>
    Private Function IsDatFile(objCamFile As CamFile) As Boolean
        Try
            Dim strLine As String
            Dim bolIsDatFile As Boolean = True
            Using sr As New IO.StreamReader(objCamFile.FullName)
                While sr.Peek >= 0
                    strLine = sr.ReadLine.Trim
                    If strLine.Length > 0 Then
                        If EvteVik.EvteVik.HasPathInvalidChars(strLine) Then
                            bolIsDatFile = False
                            Exit While
                        End If
                    End If
                End While
            End Using
            Return bolIsDatFile
        Catch ex As Exception
            Return False
        End Try
    End Function
    ' An Dateiname bis zum ersten "!" . . .
    ' Dateien seit der letzten Requery zipped
    Private Sub AddZipFiles(objCamFile As CamFile)
        ' Each accepted entry is added as a separate entry under the archive's path and gets the
        ' archive's IsCurrent.
        Dim lstEntries As List(Of String) = EvteVik.EvteVik.ZipEntries(objCamFile.FullName)
        For Each strEntry As String In lstEntries
            If IsZipFileEntry(strEntry) Then
                AddFileFromZip2(strEntry, objCamFile.FullName, objCamFile.IsCurrent)
            End If
        Next
    End Sub
#End Region

#Region "Clone"
    ''' <summary>
    ''' MemberwiseClone makes a shallow copy: both objects share dicFile, the lists and the CamFile
    ''' objects. A later Refresh on one of them assigns a new dictionary only to that one.
    ''' </summary>
    Public Function Clone() As CamFiles
        Return Me.MemberwiseClone()
    End Function
#End Region

#Region "Selecting dicFile"
    ' "or"
    Public Function GetdicFileLikeSort(strLike As String, bolFirst As Boolean) As Dictionary(Of String, CamFile)
        ' $(FileName) is replaced by this record's Filename; the result is lowercased and split at
        ' ";" into patterns that are tried in order. Unlike the other Like functions, the match is
        ' made against the full path. Names starting with "~$" and zip entries are skipped.
        ' Results come ordered by pattern first, and bolFirst returns right after the first hit.
        Dim dicRet As New Dictionary(Of String, CamFile)(StringComparer.OrdinalIgnoreCase)
        ' For example, with Filename "x1" the pattern "$(FileName).nc" becomes "x1.nc" before it
        ' is lowercased.
        If strLike.IndexOf("$(FileName)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
            strLike = MelneNor.Text.Vb6Replace(strLike, "$(FileName)", Filename, 1, -1, StringComparison.CurrentCultureIgnoreCase)
        End If
        strLike = strLike.ToLower
        strLike = EvteVik.EvteVik.GetExtentionsWithStarDot(strLike)
        Dim lstLike As New List(Of String)
        lstLike.AddRange(strLike.Split(";"))
        For Each strLike In lstLike
            For Each de As KeyValuePair(Of String, CamFile) In dicFile
                If Not de.Value.Filename.StartsWith("~$") _
                AndAlso Not de.Value.IsZipEntry _
                AndAlso de.Value.FullName.ToLower Like strLike Then
                    ' A file matched by several patterns is kept once, at the position of its
                    ' first match.
                    If Not dicRet.ContainsKey(de.Key) Then
                        dicRet.Add(de.Key, de.Value)
                        If bolFirst = True Then
                            Return dicRet
                        End If
                    End If
                End If
            Next
        Next
        Return dicRet
    End Function
    ' "or"
    Public Function GetdicFileLike(strLike As String) As Dictionary(Of String, CamFile)
        ' An entry is kept when its file name, not its path, matches any of the ";"-separated
        ' patterns. Exit For stops after the first match, so no key is added twice.
        Dim dicRet As New Dictionary(Of String, CamFile)(StringComparer.OrdinalIgnoreCase)
        strLike = strLike.ToLower
        strLike = EvteVik.EvteVik.GetExtentionsWithStarDot(strLike)
        Dim lstLike As New List(Of String)
        lstLike.AddRange(strLike.Split(";"))
        For Each de As KeyValuePair(Of String, CamFile) In dicFile
            For Each strLike In lstLike
                If de.Value.Filename.ToLower Like strLike Then
                    dicRet.Add(de.Key, de.Value)
                    Exit For
                End If
            Next
        Next
        Return dicRet
    End Function
    ' "or"
    ' ohne zip Dateien
    Public Function GetdicFileLikeNotZip(strLike As String) As Dictionary(Of String, CamFile)
        ' Like GetdicFileLike, but zip entries are dropped unless their archive path does not end
        ' in ".zip", so entries of other archive types are still kept.
        Dim dicRet As New Dictionary(Of String, CamFile)(StringComparer.OrdinalIgnoreCase)
        strLike = strLike.ToLower
        strLike = EvteVik.EvteVik.GetExtentionsWithStarDot(strLike)
        Dim lstLike As New List(Of String)
        lstLike.AddRange(strLike.Split(";"))
        For Each de As KeyValuePair(Of String, CamFile) In dicFile
            If Not de.Value.IsZipEntry _
            Or de.Value.IsZipEntry And Not de.Value.ZipFullName.EndsWith(".zip", StringComparison.CurrentCultureIgnoreCase) Then
                For Each strLike In lstLike
                    If de.Value.Filename.ToLower Like strLike Then
                        dicRet.Add(de.Key, de.Value)
                        Exit For
                    End If
                Next
            End If
        Next
        Return dicRet
    End Function
    ' Filter auf die Einträge einer Zip-Datei
    Public Function GetdicFileZipEntries(strZipFullName As String) As Dictionary(Of String, CamFile)
        ' Keeps the entries of one archive, comparing archive paths ignoring case.
        Dim dicRet As New Dictionary(Of String, CamFile)(StringComparer.OrdinalIgnoreCase)
        For Each de As KeyValuePair(Of String, CamFile) In dicFile
            If de.Value.IsZipEntry _
                AndAlso de.Value.ZipFullName.ToLower = strZipFullName.ToLower Then
                dicRet.Add(de.Key, de.Value)
            End If
        Next
        Return dicRet
    End Function
    ' "or"
    ' Datei Suche in einem anderen Dictionary
    Public Shared Function GetdicFileLikeFromDic(ByRef dicFileSearch As Dictionary(Of String, CamFile), strLike As String) As Dictionary(Of String, CamFile)
        ' Same matching as GetdicFileLike, applied to a dictionary the caller passes in; that
        ' dictionary is only read.
        Dim dicRet As New Dictionary(Of String, CamFile)(StringComparer.OrdinalIgnoreCase)
        strLike = strLike.ToLower
        strLike = EvteVik.EvteVik.GetExtentionsWithStarDot(strLike)
        Dim lstLike As New List(Of String)
        lstLike.AddRange(strLike.Split(";"))
        For Each de As KeyValuePair(Of String, CamFile) In dicFileSearch
            For Each strLike In lstLike
                If de.Value.Filename.ToLower Like strLike Then
                    dicRet.Add(de.Key, de.Value)
                    Exit For
                End If
            Next
        Next
        Return dicRet
    End Function
    ' "in"
    Public Function GetdicFileInList(lstFile As List(Of String)) As Dictionary(Of String, CamFile)
        ' Keeps the entries whose key appears in lstFile, ignoring case; the order follows
        ' dicFile, not lstFile.
        Dim dicRet As New Dictionary(Of String, CamFile)(StringComparer.OrdinalIgnoreCase)
        For Each de As KeyValuePair(Of String, CamFile) In dicFile
            If lstFile.Contains(de.Key, StringComparer.OrdinalIgnoreCase) Then
                dicRet.Add(de.Key, de.Value)
            End If
        Next
        Return dicRet
    End Function
    ''' <summary>
    ''' Keys of all real files, in dictionary order.
    ''' </summary>
    Public Function GetLstFileWithoutZipEntries() As List(Of String)
        Dim lstRet As New List(Of String)
        For Each de As KeyValuePair(Of String, CamFile) In dicFile
            If Not de.Value.IsZipEntry Then
                lstRet.Add(de.Key)
            End If
        Next
        Return lstRet
    End Function
    ''' <summary>
    ''' Distinct directories in the order they are first met, compared ignoring case.
    ''' </summary>
    Public Function GetLstDirFromdicFile() As List(Of String)
        Dim lstRet As New List(Of String)
        For Each de As KeyValuePair(Of String, CamFile) In dicFile
            If Not lstRet.Contains(de.Value.DirectoryName, StringComparer.CurrentCultureIgnoreCase) Then
                lstRet.Add(de.Value.DirectoryName)
            End If
        Next
        Return lstRet
    End Function
    ''' <summary>
    ''' Wraps around: for keys a, b and c, current key c gives index 3, which is past the end and
    ''' becomes 0, so the result is a. An unknown key gives IndexOf -1 plus 1, which is 0, so the
    ''' first key. An empty dictionary raises an out-of-range error at Item(0).
    ''' </summary>
    Public Shared Function GetDicNextKey(ByRef dic As Dictionary(Of String, CamFile), currentKey As String) As String
        Dim lstKey As New List(Of String)(dic.Keys)
        Dim index As Integer = lstKey.IndexOf(currentKey) + 1
        If index < 0 Then
            index = dic.Count - 1
        ElseIf index > dic.Count - 1 Then
            index = 0
        End If
        Return lstKey.Item(index)
    End Function
#End Region

    ''' <summary>
    ''' Maps one source file to its destination. It splits off the extension, cuts the matching
    ''' source root from the file's folder to keep its subpath, joins that subpath to strDirDst, and
    ''' renames the base name according to intFileRenameMode. For example, "y:\Job\opt\x1_a.txt" as
    ''' job with DirJob "y:\Job", bases "x1" to "x2" and RenameLike gives subpath "\opt" and name
    ''' "x2_a.txt" under strDirDst.
    ''' </summary>
    Private Function GetFileDst(FullNameSrc As String, intCamFileTypeSrc As EnumCamFileType, strBaseSrc As String, _
                                strDirDst As String, strBaseDst As String, intFileRenameMode As enumCamFileRenameMode) As String

        Try
            Dim strFilename As String = ""
            Dim strExtension As String = ""
            ' The count covers only the file name, not its directories. With more than one dot,
            ' everything after the first dot of the file name is taken as the extension. Example:
            ' "z:\test\a.tif.fragmap" gives name "a" and extension ".tif.fragmap", so the rename
            ' keeps both suffixes.
            If MelneNor.Text.CountString(IO.Path.GetFileName(FullNameSrc), ".", CompareMethod.Text) <= 1 Then
                ' "z:\test\a.tif"
                strFilename = IO.Path.GetFileNameWithoutExtension(FullNameSrc)
                ' Only one dot in the name, so the usual split into name and last extension
                ' applies.
                strExtension = IO.Path.GetExtension(FullNameSrc)
            Else
                ' "z:\test\a.tif.fragmap"
                strFilename = IO.Path.GetFileName(FullNameSrc)
                Dim lngPos As Long = strFilename.IndexOf(".")
                strExtension = strFilename.Substring(lngPos)
                strFilename = strFilename.Substring(0, lngPos)
            End If
            ' "y:\Job\opt\saw.txt"
            Dim strDirectoryName As String = IO.Path.GetDirectoryName(FullNameSrc)
            ' "y:\job"
            Dim strDirectoryNameSub As String = ""
            ' Roots are tried in order of the file type: job files prefer DirJob, opt files prefer
            ' DirOpt, then DirNc, then DirJob, and other files prefer DirNc, then DirJob. IndexOf
            ' greater than -1 accepts the root anywhere in the path. When no root matches, the
            ' whole folder becomes the root, the subpath is empty and the file lands directly in
            ' strDirDst.
            If intCamFileTypeSrc = EnumCamFileType.job Then
                If _DirJob.Length > 0 AndAlso strDirectoryName.IndexOf(_DirJob, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    strDirectoryNameSub = _DirJob
                ElseIf _DirNc.Length > 0 AndAlso strDirectoryName.IndexOf(_DirNc, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    strDirectoryNameSub = _DirNc
                Else
                    strDirectoryNameSub = strDirectoryName
                End If
            ElseIf intCamFileTypeSrc = EnumCamFileType.opt Then
                If _DirOpt.Length > 0 AndAlso strDirectoryName.IndexOf(_DirOpt, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    strDirectoryNameSub = _DirOpt
                ElseIf _DirNc.Length > 0 AndAlso strDirectoryName.IndexOf(_DirNc, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    strDirectoryNameSub = _DirNc
                ElseIf _DirJob.Length > 0 AndAlso strDirectoryName.IndexOf(_DirJob, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    strDirectoryNameSub = _DirJob
                Else
                    strDirectoryNameSub = strDirectoryName
                End If
            Else
                If _DirNc.Length > 0 AndAlso strDirectoryName.IndexOf(_DirNc, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    strDirectoryNameSub = _DirNc
                ElseIf _DirJob.Length > 0 AndAlso strDirectoryName.IndexOf(_DirJob, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    strDirectoryNameSub = _DirJob
                Else
                    strDirectoryNameSub = strDirectoryName
                End If
            End If
            ' "\opt\saw.txt"
            Dim strFileDirectorySub As String = MelneNor.Text.Vb6Replace(strDirectoryName, strDirectoryNameSub, "", 1, -1, StringComparison.CurrentCultureIgnoreCase)
            ' "\opt\saw.txt" von "y:\Job\opt\saw.txt"
            Dim strFileDirectory As String = strFileDirectorySub
            ' wenn intFileRenameMode = enumCamFileRenameMode.RenameLikeWithSubDir
            ' dann auch die FileDirectory Keys ersetzen
            If strFileDirectorySub.Length > 0 And intFileRenameMode = enumCamFileRenameMode.RenameLikeWithSubDir Then
                strFileDirectory = MelneNor.Text.Vb6Replace(strFileDirectorySub, strBaseSrc, strBaseDst, 1, -1, StringComparison.CurrentCultureIgnoreCase)
            End If
            ' "val.y.z\wz_dat\opt\saw.txt"
            Dim strFileOut As String = EvteVik.EvteVik.PathCombine(strDirDst, strFileDirectory)
            ' "y:\Job\opt\saw.txt" ohne pathroot
            Dim strFileNew As String = ""
            ' With source base "x1", destination base "x2" and file "x1_a": RenameAll gives "x2",
            ' RenameEqual keeps "x1_a" because the names differ, and RenameLike or
            ' RenameLikeWithSubDir give "x2_a". Any other mode keeps the name.
            If intFileRenameMode = enumCamFileRenameMode.RenameAll Then
                ' "x0021999.Z"
                strFileNew = strBaseDst
            ElseIf intFileRenameMode = enumCamFileRenameMode.RenameEqual Then
                If strFilename.ToLower = strBaseSrc.ToLower Then
                    strFileNew = strBaseDst
                Else
                    strFileNew = strFilename
                End If
            ElseIf intFileRenameMode = enumCamFileRenameMode.RenameLike _
                Or intFileRenameMode = enumCamFileRenameMode.RenameLikeWithSubDir Then
                strFileNew = MelneNor.Text.Vb6Replace(strFilename, strBaseSrc, strBaseDst, 1, -1, StringComparison.CurrentCultureIgnoreCase)
            Else
                ' Like Src
                strFileNew = strFilename
            End If
            strFileNew &= strExtension
            Return EvteVik.EvteVik.PathCombine(strFileOut, strFileNew)
        Catch ex As Exception
            ' Rethrows to the copy function that called it, unlike most methods here, which show a
            ' message box.
            Throw
        End Try
    End Function
    ' Sub Dirs vom Dst entsprechend ausnutzen
    ' .lst edit
    ' 02.03.2015
    ' intCamDatStructurMode anstelle von intFileRenameModeDat
    ' Unterscheidung zwischen Erzeugung von Richtung Inf- und Schu-PC
    Public Function GetCamFilesCopy(objCamDataDst As CamData, bolFileCopyJob As Boolean, bolFileCopyNc As Boolean _
                                    , intCamFileRenameMode As enumCamFileRenameMode, intCamFileRenameModeDat As enumCamFileRenameMode _
                                    , intCamDatStructurMode As enumCamDatStructurMode) As List(Of List(Of String))
        ' Each row holds the source key and the destination, and sometimes a third item with new
        ' file content: the rewritten XML of a CamCadLog or the new list text of a dat. Zip
        ' entries are never copied here, and iso files appear only through the dat that lists
        ' them.
        Dim lstRet As New List(Of List(Of String))
        Dim strFileOut As String = ""
        Dim strFileDat As String = ""

        Dim intCamFileRenameModeJob As enumCamFileRenameMode = intCamFileRenameMode
        Dim intFileRenameModeNc As enumCamFileRenameMode = intCamFileRenameMode
        Dim intFileRenameModeDat As enumCamFileRenameMode = intCamFileRenameModeDat
        Dim intFileRenameModeOpt As enumCamFileRenameMode = intCamFileRenameMode
        ' An area keeps the caller's rename mode only if the destination's DirType has bit 1 or
        ' the area's own bit (2 for job, 4 for NC, 8 for option). Otherwise everything in it is
        ' renamed to the destination name, and files listed by a dat get RenameLike. Example:
        ' DirType 2 keeps the job mode, while NC and option switch to RenameAll and dat lists to
        ' RenameLike.
        If (objCamDataDst.DirType And 1) <> 1 _
        And (objCamDataDst.DirType And 2) <> 2 Then ' <> 3
            intCamFileRenameModeJob = enumCamFileRenameMode.RenameAll
        End If
        If (objCamDataDst.DirType And 1) <> 1 _
        And (objCamDataDst.DirType And 4) <> 4 Then ' <> 5
            intFileRenameModeNc = enumCamFileRenameMode.RenameAll
            intFileRenameModeDat = enumCamFileRenameMode.RenameLike
        End If
        If (objCamDataDst.DirType And 1) <> 1 _
        And (objCamDataDst.DirType And 8) <> 8 Then ' <> 9
            intFileRenameModeOpt = enumCamFileRenameMode.RenameAll
        End If
        ' Dictionary order decides the row order; for a dat, its listed files come before the
        ' dat's own row.
        For Each dicEntry In dicFile
            If dicEntry.Value.IsZipEntry = False Then
                If dicEntry.Value.FileType = EnumCamFileType.job And bolFileCopyJob = True Then
                    strFileOut = GetFileDst(dicEntry.Value.FullName, EnumCamFileType.job, _
                                            _Filename, objCamDataDst.DirJob, objCamDataDst.Filename, intCamFileRenameModeJob)
                    ' A CamCadLog row gets a third item only when GetCamCadLogDst changed some
                    ' cadFilename value; an empty result means the file is copied unchanged.
                    If dicEntry.Value.FullName.EndsWith(".CamCadLog", StringComparison.CurrentCultureIgnoreCase) Then
                        Dim strCamCadLog As String = GetCamCadLogDst(dicEntry.Value.FullName, _
                                        _Filename, objCamDataDst.Filename, intCamFileRenameModeJob)
                        If strCamCadLog.Length = 0 Then
                            lstRet.Add(New List(Of String)(New String() {dicEntry.Key, strFileOut}))
                        Else
                            lstRet.Add(New List(Of String)(New String() {dicEntry.Key, strFileOut, strCamCadLog}))
                        End If
                    Else
                        lstRet.Add(New List(Of String)(New String() {dicEntry.Key, strFileOut}))
                    End If
                ElseIf dicEntry.Value.FileType = EnumCamFileType.nc And bolFileCopyNc = True Then
                    strFileOut = GetFileDst(dicEntry.Value.FullName, EnumCamFileType.nc, _
                                            _Filename, objCamDataDst.DirNc, objCamDataDst.Filename, intFileRenameModeNc)
                    lstRet.Add(New List(Of String)(New String() {dicEntry.Key, strFileOut}))
                ElseIf dicEntry.Value.FileType = EnumCamFileType.opt And bolFileCopyNc = True Then
                    ' An opt file found under the source DirOpt goes to the destination DirOpt. An
                    ' opt file recognised only by its extension is treated as NC and goes to
                    ' DirNc.
                    If dicEntry.Value.DirectoryName.IndexOf(_DirOpt, StringComparison.CurrentCultureIgnoreCase) = 0 Then
                        strFileOut = GetFileDst(dicEntry.Value.FullName, EnumCamFileType.opt, _
                                _Filename, objCamDataDst.DirOpt, objCamDataDst.Filename, intFileRenameModeOpt)
                    Else
                        strFileOut = GetFileDst(dicEntry.Value.FullName, EnumCamFileType.nc, _
                                _Filename, objCamDataDst.DirNc, objCamDataDst.Filename, intFileRenameModeNc)
                    End If
                    lstRet.Add(New List(Of String)(New String() {dicEntry.Key, strFileOut}))
                ElseIf dicEntry.Value.FileType = EnumCamFileType.dat And bolFileCopyNc = True Then
                    ' The dat itself goes to DirNc with the NC rename mode; its listed files use
                    ' the dat rename mode and are then placed according to intCamDatStructurMode.
                    strFileOut = GetFileDst(dicEntry.Value.FullName, EnumCamFileType.nc, _
                                    _Filename, objCamDataDst.DirNc, objCamDataDst.Filename, intFileRenameModeNc)
                    Dim strDirNcOut As String = IO.Path.GetDirectoryName(strFileOut)
                    Dim strNameNcOut As String = IO.Path.GetFileNameWithoutExtension(strFileOut)
                    Dim strFileReplaceSub As String = ""
                    Dim sbDat As New StringBuilder
                    ' Every path in lstIsoFiles was added to dicFile by AddFileToDic in the same
                    ' refresh, so this lookup finds it as long as dicFile has not been replaced
                    ' since.
                    For Each strNc As String In dicEntry.Value.lstIsoFiles
                        strFileDat = GetFileDst(dicFile(strNc).FullName, EnumCamFileType.nc, _
                                    _Filename, objCamDataDst.DirNc, objCamDataDst.Filename, intFileRenameModeDat)

                        ' With a dat output "x2.dat" in folder D and a listed file renamed to
                        ' "x2_1.mpf": Nc writes the line "x2_1.mpf" and copies to D joined with
                        ' it; DatNc writes "x2" joined with "x2_1.mpf" and copies into that
                        ' subfolder of D; DirDatNc copies to the same place but writes the full
                        ' target path into the list. Any other mode writes no line and keeps
                        ' GetFileDst's target.
                        If intCamDatStructurMode = enumCamDatStructurMode.Nc Then
                            ' sonst strFileDat = "z:\wz_nc\ip452\xxx.MPF"
                            strFileReplaceSub = IO.Path.GetFileName(strFileDat)
                            sbDat.AppendLine(strFileReplaceSub)
                            strFileDat = EvteVik.EvteVik.PathCombine(strDirNcOut, strFileReplaceSub)
                        ElseIf intCamDatStructurMode = enumCamDatStructurMode.DatNc Then
                            ' sonst strFileDat = "z:\wz_nc\ip452\xxx.MPF"
                            strFileReplaceSub = IO.Path.GetFileName(strFileDat)
                            ' sonst strFileDat = "z:\wz_nc\ip452\MPF\xxx.MPF"
                            strFileReplaceSub = EvteVik.EvteVik.PathCombine(strNameNcOut, strFileReplaceSub)
                            sbDat.AppendLine(strFileReplaceSub)
                            strFileDat = EvteVik.EvteVik.PathCombine(strDirNcOut, strFileReplaceSub)
                        ElseIf intCamDatStructurMode = enumCamDatStructurMode.DirDatNc Then
                            ' sonst strFileDat = "z:\MPF"
                            strFileReplaceSub = IO.Path.GetFileName(strFileDat)
                            ' sonst strFileDat = "ip452\MPF"
                            strFileReplaceSub = EvteVik.EvteVik.PathCombine(strNameNcOut, strFileReplaceSub)
                            ' sonst strFileDat = "z:\wz_nc\ip452\MPF"
                            strFileDat = EvteVik.EvteVik.PathCombine(strDirNcOut, strFileReplaceSub)
                            ' sonst sbDat = "z:\wz_nc\ip452\MPF\xxx.MPF" und "z:\wz_nc\ip452\MPF"
                            sbDat.AppendLine(strFileDat)
                        End If

                        ' One copy row per listed file, with its real source path.
                        lstRet.Add(New List(Of String)(New String() {dicFile(strNc).FullName, strFileDat}))
                    Next
                    ' Trim removes the trailing line break that AppendLine leaves after the last
                    ' entry.
                    lstRet.Add(New List(Of String)(New String() {dicEntry.Key, strFileOut, sbDat.ToString.Trim}))

                End If
            End If
        Next

        Return lstRet
    End Function
    ' beim copy an einen anderen Pfad kann der nicht erzeugte Pfad mitangegeben werden
    ' der wird aber nicht erzeugt
    Public Function GetCamFilesCopyToDir(dicFileCopy As Dictionary(Of String, CamFile), strDirDst As String, intCamDatStructurMode As enumCamDatStructurMode) As List(Of List(Of String))
        ' Copies the selected entries flat into strDirDst with their names unchanged. Zip entries
        ' have the source "archive;entry". The lookups of listed files use this object's dicFile,
        ' so dicFileCopy must be a selection taken from it.
        Dim lstRet As New List(Of List(Of String))
        Dim strFileOut As String = ""
        Dim strFileDat As String = ""
        Dim lstFile As New List(Of String)
        For Each de As KeyValuePair(Of String, CamFile) In dicFileCopy
            If de.Value.IsZipEntry Then
                ' kopieren aus einer Zip-Datei in ein File
                If de.Value.FileType = EnumCamFileType.job Then
                    strFileOut = EvteVik.EvteVik.PathCombine(strDirDst, de.Value.Filename)
                    lstRet.Add(New List(Of String)(New String() {de.Value.ZipFullName & ";" & de.Value.ZipFileEntry, strFileOut}))
                ElseIf de.Value.FileType = EnumCamFileType.nc Then
                    strFileOut = EvteVik.EvteVik.PathCombine(strDirDst, de.Value.Filename)
                    lstRet.Add(New List(Of String)(New String() {de.Value.ZipFullName & ";" & de.Value.ZipFileEntry, strFileOut}))
                ElseIf de.Value.FileType = EnumCamFileType.opt Then
                    strFileOut = EvteVik.EvteVik.PathCombine(strDirDst, de.Value.Filename)
                    lstRet.Add(New List(Of String)(New String() {de.Value.ZipFullName & ";" & de.Value.ZipFileEntry, strFileOut}))
                ElseIf de.Value.FileType = EnumCamFileType.dat Then
                    strFileOut = EvteVik.EvteVik.PathCombine(strDirDst, de.Value.Filename)
                    lstRet.Add(New List(Of String)(New String() {de.Value.ZipFullName & ";" & de.Value.ZipFileEntry, strFileOut}))
                End If
            Else
                ' kopieren vom File in ein File
                If de.Value.FileType = EnumCamFileType.job Then
                    strFileOut = EvteVik.EvteVik.PathCombine(strDirDst, de.Value.Filename)
                    lstRet.Add(New List(Of String)(New String() {de.Key, strFileOut}))
                ElseIf de.Value.FileType = EnumCamFileType.nc Then
                    strFileOut = EvteVik.EvteVik.PathCombine(strDirDst, de.Value.Filename)
                    lstRet.Add(New List(Of String)(New String() {de.Key, strFileOut}))
                ElseIf de.Value.FileType = EnumCamFileType.opt Then
                    strFileOut = EvteVik.EvteVik.PathCombine(strDirDst, de.Value.Filename)
                    lstRet.Add(New List(Of String)(New String() {de.Key, strFileOut}))
                ElseIf de.Value.FileType = EnumCamFileType.dat Then
                    ' strFileOut = strDirDst\\xxxxxxxxx.dat
                    strFileOut = EvteVik.EvteVik.PathCombine(strDirDst, de.Value.Filename)
                    ' strDirOut = strDirDst
                    Dim strDirOut As String = IO.Path.GetDirectoryName(strFileOut)
                    ' strNameNcOut = "xxxxxxxxx",  strExtNcOut = ".dat"
                    Dim strNameNcOut As String = IO.Path.GetFileNameWithoutExtension(strFileOut)
                    Dim strFileReplaceSub As String = ""
                    Dim sb As New StringBuilder
                    For Each strNc As String In de.Value.lstIsoFiles
                        ' Only the file name is kept, so listed files from different folders end
                        ' up side by side in strDirDst.
                        strFileDat = EvteVik.EvteVik.PathCombine(strDirDst, dicFile(strNc).Filename)
                        If intCamDatStructurMode = enumCamDatStructurMode.Nc Then
                            ' sonst strFileDat = "z:\wz_nc\ip452\xxx.MPF"
                            strFileReplaceSub = IO.Path.GetFileName(strFileDat)
                            sb.AppendLine(strFileReplaceSub)
                            strFileDat = EvteVik.EvteVik.PathCombine(strDirOut, strFileReplaceSub)
                        ElseIf intCamDatStructurMode = enumCamDatStructurMode.DatNc Then
                            ' sonst strFileDat = "z:\wz_nc\ip452\xxx.MPF"
                            strFileReplaceSub = IO.Path.GetFileName(strFileDat)
                            ' sonst strFileDat = "z:\wz_nc\ip452\MPF\xxx.MPF"
                            strFileReplaceSub = EvteVik.EvteVik.PathCombine(strNameNcOut, strFileReplaceSub)
                            sb.AppendLine(strFileReplaceSub)
                            strFileDat = EvteVik.EvteVik.PathCombine(strDirOut, strFileReplaceSub)
                        ElseIf intCamDatStructurMode = enumCamDatStructurMode.DirDatNc Then
                            ' sonst strFileDat = "z:\MPF"
                            strFileReplaceSub = IO.Path.GetFileName(strFileDat)
                            ' sonst strFileDat = "ip452\MPF"
                            strFileReplaceSub = EvteVik.EvteVik.PathCombine(strNameNcOut, strFileReplaceSub)
                            ' sonst strFileDat = "z:\wz_nc\ip452\MPF"
                            strFileDat = EvteVik.EvteVik.PathCombine(strDirOut, strFileReplaceSub)
                            ' sonst sbDat = "z:\wz_nc\ip452\MPF\xxx.MPF" und "z:\wz_nc\ip452\MPF"
                            sb.AppendLine(strFileDat)
                        End If
                        lstRet.Add(New List(Of String)(New String() {dicFile(strNc).FullName, strFileDat}))
                        ' Remembers which iso files some copied dat already covers, so the loop
                        ' below copies only iso files that stand alone.
                        If lstFile.Contains(dicFile(strNc).FullName, StringComparer.OrdinalIgnoreCase) = False Then
                            lstFile.Add(dicFile(strNc).FullName)
                        End If
                    Next
                    ' Unlike GetCamFilesCopy, the new list text is not trimmed and keeps its final
                    ' line break.
                    lstRet.Add(New List(Of String)(New String() {de.Key, strFileOut, sb.ToString}))
                End If
            End If
        Next
        ' nur  stand alone Files
        For Each de As KeyValuePair(Of String, CamFile) In dicFileCopy
            ' Iso files of the selection that no copied dat lists are copied alone, without a
            ' list.
            If de.Value.IsZipEntry Then
                If de.Value.FileType = EnumCamFileType.iso Then
                    If lstFile.Contains(de.Value.FullName, StringComparer.OrdinalIgnoreCase) = False Then
                        strFileOut = EvteVik.EvteVik.PathCombine(strDirDst, de.Value.Filename)
                        lstRet.Add(New List(Of String)(New String() {de.Value.ZipFullName & ";" & de.Value.ZipFileEntry, strFileOut}))
                    End If
                End If
            Else
                If de.Value.FileType = EnumCamFileType.iso Then
                    If lstFile.Contains(de.Value.FullName, StringComparer.OrdinalIgnoreCase) = False Then
                        strFileOut = EvteVik.EvteVik.PathCombine(strDirDst, de.Value.Filename)
                        lstRet.Add(New List(Of String)(New String() {de.Key, strFileOut}))
                    End If
                End If
            End If
        Next
        ' die zusammengehörigen Dateien sind schon dabei
        ' auf jeden Fall ist das Dat dabei
        ' nur die stand alone Nc auslassen
        For i = lstRet.Count - 1 To 0 Step -1
            If lstRet(i).Item(0).ToLower = lstRet(i).Item(1).ToLower Then
                lstRet.RemoveAt(i)
            End If
        Next
        Return lstRet
    End Function
    ''' <summary>
    ''' Flat copy like GetCamFilesCopyToDir, but when the destination's DirType has neither bit 1
    ''' nor bit 2 every file is renamed to the destination Filename plus its last extension, and
    ''' names of listed files have the source Filename replaced. Example: destination "x2" turns
    ''' "x1.nc" into "x2.nc" and a listed "x1_1.mpf" into "x2_1.mpf". No rows copying a file onto
    ''' itself are removed here.
    ''' </summary>
    Public Function GetCamFilesCopyToDir2(objCamDataDst As CamData, dicFileCopy As Dictionary(Of String, CamFile), strDirDst As String, intCamDatStructurMode As enumCamDatStructurMode) As List(Of List(Of String))
        Dim lstRet As New List(Of List(Of String))
        Dim strFileOut As String = ""
        Dim strFileDat As String = ""
        Dim enumFileRenameModeNc As enumCamFileRenameMode = enumCamFileRenameMode.RenameIgnore
        Dim enumCamFileRenameModeDat As enumCamFileRenameMode = enumCamFileRenameMode.RenameIgnore
        If (objCamDataDst.DirType And 1) <> 1 _
        And (objCamDataDst.DirType And 2) <> 2 Then
            enumFileRenameModeNc = enumCamFileRenameMode.RenameAll
            enumCamFileRenameModeDat = enumCamFileRenameMode.RenameLike
        End If
        Dim lstFile As New List(Of String)
        For Each de As KeyValuePair(Of String, CamFile) In dicFileCopy
            If de.Value.IsZipEntry Then
                ' kopieren aus einer Zip-Datei in ein File
                If de.Value.FileType = EnumCamFileType.job Then
                    ' The NC mode variable governs all four types; GetExtension keeps only the
                    ' last extension, so "a.tif.fragmap" becomes "<name>.fragmap".
                    If enumFileRenameModeNc = enumCamFileRenameMode.RenameIgnore Then
                        strFileOut = EvteVik.EvteVik.PathCombine(strDirDst, de.Value.Filename)
                    Else
                        strFileOut = EvteVik.EvteVik.PathCombine(strDirDst, objCamDataDst.Filename & IO.Path.GetExtension(de.Value.Filename))
                    End If
                    lstRet.Add(New List(Of String)(New String() {de.Value.ZipFullName & ";" & de.Value.ZipFileEntry, strFileOut}))
                ElseIf de.Value.FileType = EnumCamFileType.nc Then
                    If enumFileRenameModeNc = enumCamFileRenameMode.RenameIgnore Then
                        strFileOut = EvteVik.EvteVik.PathCombine(strDirDst, de.Value.Filename)
                    Else
                        strFileOut = EvteVik.EvteVik.PathCombine(strDirDst, objCamDataDst.Filename & IO.Path.GetExtension(de.Value.Filename))
                    End If
                    lstRet.Add(New List(Of String)(New String() {de.Value.ZipFullName & ";" & de.Value.ZipFileEntry, strFileOut}))
                ElseIf de.Value.FileType = EnumCamFileType.opt Then
                    If enumFileRenameModeNc = enumCamFileRenameMode.RenameIgnore Then
                        strFileOut = EvteVik.EvteVik.PathCombine(strDirDst, de.Value.Filename)
                    Else
                        strFileOut = EvteVik.EvteVik.PathCombine(strDirDst, objCamDataDst.Filename & IO.Path.GetExtension(de.Value.Filename))
                    End If
                    lstRet.Add(New List(Of String)(New String() {de.Value.ZipFullName & ";" & de.Value.ZipFileEntry, strFileOut}))
                ElseIf de.Value.FileType = EnumCamFileType.dat Then
                    If enumFileRenameModeNc = enumCamFileRenameMode.RenameIgnore Then
                        strFileOut = EvteVik.EvteVik.PathCombine(strDirDst, de.Value.Filename)
                    Else
                        strFileOut = EvteVik.EvteVik.PathCombine(strDirDst, objCamDataDst.Filename & IO.Path.GetExtension(de.Value.Filename))
                    End If
                    lstRet.Add(New List(Of String)(New String() {de.Value.ZipFullName & ";" & de.Value.ZipFileEntry, strFileOut}))
                End If
            Else
                ' kopieren vom File in ein File
                If de.Value.FileType = EnumCamFileType.job Then
                    If enumFileRenameModeNc = enumCamFileRenameMode.RenameIgnore Then
                        strFileOut = EvteVik.EvteVik.PathCombine(strDirDst, de.Value.Filename)
                    Else
                        strFileOut = EvteVik.EvteVik.PathCombine(strDirDst, objCamDataDst.Filename & IO.Path.GetExtension(de.Value.Filename))
                    End If
                    lstRet.Add(New List(Of String)(New String() {de.Key, strFileOut}))
                ElseIf de.Value.FileType = EnumCamFileType.nc Then
                    If enumFileRenameModeNc = enumCamFileRenameMode.RenameIgnore Then
                        strFileOut = EvteVik.EvteVik.PathCombine(strDirDst, de.Value.Filename)
                    Else
                        strFileOut = EvteVik.EvteVik.PathCombine(strDirDst, objCamDataDst.Filename & IO.Path.GetExtension(de.Value.Filename))
                    End If
                    lstRet.Add(New List(Of String)(New String() {de.Key, strFileOut}))
                ElseIf de.Value.FileType = EnumCamFileType.opt Then
                    If enumFileRenameModeNc = enumCamFileRenameMode.RenameIgnore Then
                        strFileOut = EvteVik.EvteVik.PathCombine(strDirDst, de.Value.Filename)
                    Else
                        strFileOut = EvteVik.EvteVik.PathCombine(strDirDst, objCamDataDst.Filename & IO.Path.GetExtension(de.Value.Filename))
                    End If
                    lstRet.Add(New List(Of String)(New String() {de.Key, strFileOut}))
                ElseIf de.Value.FileType = EnumCamFileType.dat Then
                    If enumFileRenameModeNc = enumCamFileRenameMode.RenameIgnore Then
                        strFileOut = EvteVik.EvteVik.PathCombine(strDirDst, de.Value.Filename)
                    Else
                        strFileOut = EvteVik.EvteVik.PathCombine(strDirDst, objCamDataDst.Filename & IO.Path.GetExtension(de.Value.Filename))
                    End If

                    ' strFileOut = strDirDst\\xxxxxxxxx.dat
                    ' strDirOut = strDirDst
                    Dim strDirOut As String = IO.Path.GetDirectoryName(strFileOut)
                    ' strNameNcOut = "xxxxxxxxx",  strExtNcOut = ".dat"
                    Dim strNameNcOut As String = IO.Path.GetFileNameWithoutExtension(strFileOut)
                    Dim strFileReplaceSub As String = ""
                    Dim sb As New StringBuilder
                    For Each strNc As String In de.Value.lstIsoFiles
                        If enumCamFileRenameModeDat = enumCamFileRenameMode.RenameIgnore Then
                            strFileDat = EvteVik.EvteVik.PathCombine(strDirDst, dicFile(strNc).Filename)
                        Else
                            ' StringComparison.CurrentCulture is case-sensitive, so "X1_1.mpf" is
                            ' not renamed when the source Filename is "x1".
                            strFileDat = EvteVik.EvteVik.PathCombine(strDirDst, MelneNor.Text.Vb6Replace(dicFile(strNc).Filename, _Filename, objCamDataDst.Filename, 1, -1, StringComparison.CurrentCulture))
                        End If
                        If intCamDatStructurMode = enumCamDatStructurMode.Nc Then
                            ' sonst strFileDat = "z:\wz_nc\ip452\xxx.MPF"
                            strFileReplaceSub = IO.Path.GetFileName(strFileDat)
                            sb.AppendLine(strFileReplaceSub)
                            strFileDat = EvteVik.EvteVik.PathCombine(strDirOut, strFileReplaceSub)
                        ElseIf intCamDatStructurMode = enumCamDatStructurMode.DatNc Then
                            ' sonst strFileDat = "z:\wz_nc\ip452\xxx.MPF"
                            strFileReplaceSub = IO.Path.GetFileName(strFileDat)
                            ' sonst strFileDat = "z:\wz_nc\ip452\MPF\xxx.MPF"
                            strFileReplaceSub = EvteVik.EvteVik.PathCombine(strNameNcOut, strFileReplaceSub)
                            sb.AppendLine(strFileReplaceSub)
                            strFileDat = EvteVik.EvteVik.PathCombine(strDirOut, strFileReplaceSub)
                        ElseIf intCamDatStructurMode = enumCamDatStructurMode.DirDatNc Then
                            ' sonst strFileDat = "z:\MPF"
                            strFileReplaceSub = IO.Path.GetFileName(strFileDat)
                            ' sonst strFileDat = "ip452\MPF"
                            strFileReplaceSub = EvteVik.EvteVik.PathCombine(strNameNcOut, strFileReplaceSub)
                            ' sonst strFileDat = "z:\wz_nc\ip452\MPF"
                            strFileDat = EvteVik.EvteVik.PathCombine(strDirOut, strFileReplaceSub)
                            ' sonst sbDat = "z:\wz_nc\ip452\MPF\xxx.MPF" und "z:\wz_nc\ip452\MPF"
                            sb.AppendLine(strFileDat)
                        End If
                        lstRet.Add(New List(Of String)(New String() {dicFile(strNc).FullName, strFileDat}))
                        ' Iso files handled through their dat are recorded so the loop below does
                        ' not copy them a second time.
                        If lstFile.Contains(dicFile(strNc).FullName, StringComparer.OrdinalIgnoreCase) = False Then
                            lstFile.Add(dicFile(strNc).FullName)
                        End If
                    Next
                    lstRet.Add(New List(Of String)(New String() {de.Key, strFileOut, sb.ToString}))

                End If
            End If
        Next


        ' nur die stand alone Iso auslassen
        ' die anderen werden bei der Nc entfernt
        For Each de As KeyValuePair(Of String, CamFile) In dicFileCopy
            If de.Value.IsZipEntry Then
                If de.Value.FileType = EnumCamFileType.iso Then
                    If lstFile.Contains(de.Value.FullName, StringComparer.OrdinalIgnoreCase) = False Then
                        strFileOut = EvteVik.EvteVik.PathCombine(strDirDst, de.Value.Filename)
                        lstRet.Add(New List(Of String)(New String() {de.Value.ZipFullName & ";" & de.Value.ZipFileEntry, strFileOut}))
                    End If
                End If
            Else
                If de.Value.FileType = EnumCamFileType.iso Then
                    If lstFile.Contains(de.Value.FullName, StringComparer.OrdinalIgnoreCase) = False Then
                        strFileOut = EvteVik.EvteVik.PathCombine(strDirDst, de.Value.Filename)
                        lstRet.Add(New List(Of String)(New String() {de.Key, strFileOut}))
                    End If
                End If
            End If
        Next
        Return lstRet
    End Function


    ' zip path "file.zip/a.nc!z:\test\"
    Public Sub New(objCamData As CamData, zipFile As String)
        ' Builds the collection from an archive's listing instead of a disk search: depth -1,
        ' normal search mode, no task. Only entries inside DirJob, DirNc or DirOpt are taken.
        ' lstDir stays empty, so GetDirDel gives an empty lstDirDel.
        Try
            _zipFile = zipFile

            _Filename = objCamData.Filename
            _Machine = objCamData.GetValStr("Machine")
            _Extension = objCamData.GetValStr("PepsFileExtension")
            _DirJobBase = objCamData.DirJobBase
            _DirNcBase = objCamData.DirNcBase
            _DirJob = objCamData.DirJob
            _DirNc = objCamData.DirNc
            _DirOpt = objCamData.DirOpt
            _DirType = objCamData.DirType()
            If _DirType = EnumCamDirType.dirAll Or (_DirType And EnumCamDirType.dirJob) = EnumCamDirType.dirJob Then
                _DirTypeJob = EnumCamDirType.dirJob
            Else
                _DirTypeJob = EnumCamDirType.file
            End If
            If _DirType = EnumCamDirType.dirAll Or (_DirType And EnumCamDirType.dirNc) = EnumCamDirType.dirNc Then
                _DirTypeNc = EnumCamDirType.dirNc
            Else
                _DirTypeNc = EnumCamDirType.file
            End If
            If _DirType = EnumCamDirType.dirAll Or (_DirType And EnumCamDirType.dirOpt) = EnumCamDirType.dirOpt Then
                _DirTypeOpt = EnumCamDirType.dirOpt
            Else
                _DirTypeOpt = EnumCamDirType.file
            End If
            _Depth = -1
            _FileSearchMode = enumFileSearchMode.Normal

            _ExtsNc = New List(Of String)
            _ExtDat = objCamData.ExtDat
            If _ExtDat.Length > 0 Then
                _ExtDat = _ExtDat.Insert(0, ".")
                If _ExtsNc.Contains(_ExtDat, StringComparer.CurrentCultureIgnoreCase) = False Then
                    _ExtsNc.Add(_ExtDat)
                End If
            End If
            _ExtNc = objCamData.ExtNc
            If _ExtNc.Length > 0 Then
                _ExtNc = _ExtNc.Insert(0, ".")
                If _ExtsNc.Contains(_ExtNc, StringComparer.CurrentCultureIgnoreCase) = False Then
                    _ExtsNc.Add(_ExtNc)
                End If
            End If
            _ExtSet = objCamData.ExtSet
            If _ExtSet.Length > 0 Then
                _ExtSet = _ExtSet.Insert(0, ".")
                If _ExtsNc.Contains(_ExtSet, StringComparer.CurrentCultureIgnoreCase) = False Then
                    _ExtsNc.Add(_ExtSet)
                End If
            End If
            _ExtOpt = objCamData.ExtOpt
            If _ExtOpt.Length > 0 Then
                _ExtOpt = _ExtOpt.Insert(0, ".")
                If _ExtsNc.Contains(_ExtOpt, StringComparer.CurrentCultureIgnoreCase) = False Then
                    _ExtsNc.Add(_ExtOpt)
                End If
            End If


            Dim lstEntries As List(Of String) = EvteVik.EvteVik.ZipEntries(_zipFile)
            ' macht auch sonst Sinn
            dicFile = New Dictionary(Of String, CamFile)(StringComparer.OrdinalIgnoreCase)
            For Each strEntry As String In lstEntries
                ' die Bedingung ist nicht immer erfüllt, auch unnötiger Filter
                ' An entry counts when it lies inside a folder, so "NcData.xml" is no file of folder "Nc".
                Dim strEntryDir As String = IO.Path.GetDirectoryName(strEntry) & IO.Path.DirectorySeparatorChar
                ' Trimming the trailing separator lets "Nc" and "Nc\" act alike: the entry
                ' "Nc\a.mpf" has the folder "Nc\" and matches, while "NcData.xml" gives "\" and
                ' does not.
                If (_DirJob.Length > 0 And strEntryDir.StartsWith(_DirJob.TrimEnd("\"c, "/"c) & IO.Path.DirectorySeparatorChar, StringComparison.CurrentCultureIgnoreCase)) _
                OrElse (_DirNc.Length > 0 And strEntryDir.StartsWith(_DirNc.TrimEnd("\"c, "/"c) & IO.Path.DirectorySeparatorChar, StringComparison.CurrentCultureIgnoreCase)) _
                OrElse (_DirOpt.Length > 0 And strEntryDir.StartsWith(_DirOpt.TrimEnd("\"c, "/"c) & IO.Path.DirectorySeparatorChar, StringComparison.CurrentCultureIgnoreCase)) Then
                    AddFileFromZip(strEntry)
                End If
            Next
            GetDirDel()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Classifies an archive entry like AddFile, with three differences: the DirJob-under-DirNc
    ''' case is not tested, a dat is recognised by its extension without reading the content, and
    ''' there is no zip recursion.
    ''' </summary>
    Private Sub AddFileFromZip(strFullName As String)
        Try
            Dim objCamFile As New CamFile(strFullName, EnumCamFileType.job)

            If _DirJobBase.ToLower = _DirNcBase.ToLower Or _DirJobBase.Length = 0 Or _DirNcBase.Length = 0 Then
                If _ExtsNc.Contains(objCamFile.Extension, StringComparer.CurrentCultureIgnoreCase) Then
                    objCamFile.FileType = EnumCamFileType.nc
                End If
            Else
                If objCamFile.DirectoryName.IndexOf(_DirNcBase, StringComparison.OrdinalIgnoreCase) = 0 Then
                    objCamFile.FileType = EnumCamFileType.nc
                End If
            End If

#Region " File Type Opt "
            If objCamFile.DirectoryName.IndexOf(_DirOpt, StringComparison.OrdinalIgnoreCase) = 0 And _DirOpt.Length > 0 Then
                objCamFile.FileType = EnumCamFileType.opt
            Else
                If objCamFile.FileType = EnumCamFileType.nc Then
                    If _ExtOpt.Length > 0 Then
                        If objCamFile.Extension.ToLower = _ExtOpt.ToLower Then
                            objCamFile.FileType = EnumCamFileType.opt
                        End If
                    End If
                End If
            End If
#End Region

#Region " File Type Dat "
            If _ExtDat.Length > 0 And objCamFile.Extension.ToLower = _ExtDat.ToLower Then
                objCamFile.FileType = EnumCamFileType.dat
                objCamFile.DatFullName = objCamFile.FullName
            End If
#End Region

#Region " Kopiert aus dem obersten Modul aktuelle Datei "
            If _DirJob.Length > 0 And objCamFile.DirectoryName.ToLower = _DirJob.ToLower _
            Or _DirNc.Length > 0 And objCamFile.DirectoryName.ToLower = _DirNc.ToLower Then
                objCamFile.IsCurrent = True
            End If
#End Region

            AddFileToDic(objCamFile)

            If objCamFile.FileType = EnumCamFileType.dat Then
                AddDatFilesFromZip(objCamFile)
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Reads the dat entry from _zipFile and adds each listed path as an iso entry. No existence
    ''' check is made, since the listed files are expected inside the archive. Returns False after
    ''' showing any error.
    ''' </summary>
    Private Function AddDatFilesFromZip(objCamFile As CamFile) As Boolean
        Try

            Dim strLines As String = EvteVik.EvteVik.ZipEntryToString(_zipFile, objCamFile.FullName)
            ' Splitting at CR leaves the LF of CR-LF line endings at the start of the next item;
            ' Trim removes it, so "a" CR LF "b" gives "a" and "b".
            Dim arr() As String = strLines.Split(ControlChars.Cr)
            For Each strLine In arr
                strLine = strLine.Trim
                If strLine.Length > 0 Then
                    If IO.Path.GetPathRoot(strLine).Length = 0 Then
                        strLine = IO.Path.Combine(objCamFile.DirectoryName, strLine)
                    End If
                    Dim objCamFileDat As New CamFile(strLine, EnumCamFileType.iso)
                    objCamFileDat.IsCurrent = objCamFile.IsCurrent
                    ' ordinal Null weg
                    objCamFileDat.DatFullName = objCamFile.DatFullName
                    If Not objCamFile.lstIsoFiles.Contains(objCamFileDat.FullName, StringComparer.CurrentCultureIgnoreCase) Then
                        ' FileType = iso
                        objCamFile.lstIsoFiles.Add(objCamFileDat.FullName)
                    End If
                    AddFileToDic(objCamFileDat)
                End If
            Next
            Return True
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Folder entries end with "/" and are skipped. The key joins the archive path with the entry
    ''' using backslashes, e.g. "y:\Job\a.zip" and "sub/p.nc" give "y:\Job\a.zip\sub\p.nc". The type
    ''' comes from the extension alone, so these entries are job, nc or opt, never dat.
    ''' </summary>
    Private Sub AddFileFromZip2(strZipFileEntry As String, strZipFullName As String, bolIsCurrent As Boolean)
        Try
            If strZipFileEntry.EndsWith("/") Then Exit Sub
            Dim strFullName As String = IO.Path.Combine(strZipFullName, strZipFileEntry.Replace("/", "\"))
            Dim objCamFile As New CamFile(strFullName, EnumCamFileType.job)
            If _ExtsNc.Contains(objCamFile.Extension, StringComparer.CurrentCultureIgnoreCase) Then
                objCamFile.FileType = EnumCamFileType.nc
            End If
            If objCamFile.FileType = EnumCamFileType.nc And _ExtOpt.Length > 0 _
                AndAlso objCamFile.Extension.ToLower = _ExtOpt.ToLower Then
                objCamFile.FileType = EnumCamFileType.opt
            End If
            objCamFile.IsCurrent = bolIsCurrent
            ' IsZipEntry, ZipFileEntry and ZipFullName let the copy functions form the
            ' "archive;entry" source and let the selection functions filter these entries.
            objCamFile.IsZipEntry = True
            objCamFile.ZipFileEntry = strZipFileEntry
            objCamFile.ZipFullName = strZipFullName
            AddFileToDic(objCamFile)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

#Region "SubDirReplace"
    ''' <summary>
    ''' Reworks destination paths in place. It takes the first subfolder of each source below this
    ''' record's DirJob, DirNc or DirOpt and looks for a one-level destination subfolder whose name
    ''' ends with it or at whose name's end it sits. If one is found, that folder name is swapped
    ''' into the destination path; otherwise the destination is flattened to a destination root plus
    ''' the file name.
    ''' </summary>
    Public Sub SubDirReplace(ByRef lstFilesCopy As List(Of List(Of String)), objDataDst As CamData)
        If lstFilesCopy.Count = 0 Then Exit Sub
        ' Without destination subfolders there is nothing to map, and the rows stay as they are.
        If objDataDst.LstDirSubJob.Count = 0 And objDataDst.LstDirSubNc.Count = 0 And objDataDst.LstDirSubOpt.Count = 0 Then Exit Sub
        ' ["y:\Job\CleaningContact\System\Opt\x0017930.UV","z:\test\UV-Prozesse\System\Opt\x0017930.UV"]
        ' ["y:\Job\CleaningContact\System\Opt\attachments\Clean.PNG","z:\test\UV-Prozesse\System\Opt\attachments\Clean.PNG"]
        For Each lstFileCopy As List(Of String) In lstFilesCopy
            Dim strLeft As String = IO.Path.GetDirectoryName(lstFileCopy.Item(0))
            Dim strLeftBase As String = IO.Path.GetDirectoryName(lstFileCopy.Item(1))
            ' ""
            Dim strDirSub As String = ""
            ' These are the source record's directories. The length test ensures there is a
            ' subfolder below the root, and the +1 skips the separator, e.g. "y:\Job\System\Opt"
            ' gives "System\Opt".
            If DirJob.Length > 0 AndAlso strLeft.IndexOf(DirJob, StringComparison.CurrentCultureIgnoreCase) > -1 AndAlso DirJob.Length < strLeft.Length Then
                ' "System\Opt"
                strDirSub = strLeft.Substring(DirJob.Length + 1)
            ElseIf DirNc.Length > 0 AndAlso strLeft.IndexOf(DirNc, StringComparison.CurrentCultureIgnoreCase) > -1 AndAlso DirNc.Length < strLeft.Length Then
                ' "Nc"
                strDirSub = strLeft.Substring(DirNc.Length + 1)
            ElseIf DirOpt.Length > 0 AndAlso strLeft.IndexOf(DirOpt, StringComparison.CurrentCultureIgnoreCase) > -1 AndAlso DirOpt.Length < strLeft.Length Then
                strDirSub = strLeft.Substring(DirOpt.Length + 1)
            End If
            If strDirSub.Length > 0 AndAlso strDirSub.IndexOf("\") > -1 Then
                ' "System"
                strDirSub = strDirSub.Substring(0, strDirSub.IndexOf("\"))
            End If
            Dim bolGefunden As Boolean = False
            If strDirSub.Length > 0 AndAlso strDirSub.IndexOf("\") = -1 Then
                ' hier Good/No-Good Unterverzeichnisse (die Unterverzeichnisse noch nicht dabei)
                For Each strDirSubJob As String In objDataDst.LstDirSubJob
                    ' Assumes each listed destination subfolder starts with the destination DirJob
                    ' followed by a separator.
                    Dim strDirSubDst As String = strDirSubJob.Substring(objDataDst.DirJob.Length + 1)
                    ' Like with a leading "*" tests whether one name ends with the other, ignoring
                    ' case under Option Compare Text: destination "Good_System" matches source
                    ' "System".
                    If strDirSubDst.IndexOf("\") = -1 AndAlso (strDirSubDst.ToLower Like "*" & strDirSub.ToLower _
                        Or strDirSub.ToLower Like "*" & strDirSubDst.ToLower) Then
                        ' No-Good
                        lstFileCopy.Item(1) = lstFileCopy.Item(1).Substring(0, objDataDst.DirJob.Length) _
                            & Replace(lstFileCopy.Item(1), "\" & strDirSub & "\", "\" & strDirSubDst & "\", objDataDst.DirJob.Length + 1)
                        bolGefunden = True
                        Exit For
                    End If
                Next
                If bolGefunden = False Then
                    For Each strDirSubNc As String In objDataDst.LstDirSubNc
                        Dim strDirSubDst As String = strDirSubNc.Substring(objDataDst.DirNc.Length + 1)
                        If strDirSubDst.IndexOf("\") = -1 AndAlso (strDirSubDst.ToLower Like "*" & strDirSub.ToLower _
                        Or strDirSub.ToLower Like "*" & strDirSubDst.ToLower) Then
                            ' No-Good
                            lstFileCopy.Item(1) = lstFileCopy.Item(1).Substring(0, objDataDst.DirNc.Length) _
                                & Replace(lstFileCopy.Item(1), "\" & strDirSub & "\", "\" & strDirSubDst & "\", objDataDst.DirNc.Length + 1)
                            bolGefunden = True
                            Exit For
                        End If
                    Next
                End If
                If bolGefunden = False AndAlso DirOpt.Length > 0 Then
                    For Each strDirSubOpt As String In objDataDst.LstDirSubOpt
                        Dim strDirSubDst As String = strDirSubOpt.Substring(objDataDst.DirOpt.Length + 1)
                        If strDirSubDst.IndexOf("\") = -1 AndAlso (strDirSubDst.ToLower Like "*" & strDirSub.ToLower _
                        Or strDirSub.ToLower Like "*" & strDirSubDst.ToLower) Then
                            ' No-Good
                            lstFileCopy.Item(1) = lstFileCopy.Item(1).Substring(0, objDataDst.DirOpt.Length) _
                                & Replace(lstFileCopy.Item(1), "\" & strDirSub & "\", "\" & strDirSubDst & "\", objDataDst.DirOpt.Length + 1)
                            bolGefunden = True
                            Exit For
                        End If
                    Next
                End If
            End If
            ' Without a matching subfolder the file goes straight into whichever destination root
            ' appears in its path, or into the destination DirJob if none does; files that had no
            ' source subfolder are handled the same way.
            If bolGefunden = False Then
                ' "System"
                If lstFileCopy.Item(1).IndexOf(objDataDst.DirJob, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    lstFileCopy.Item(1) = IO.Path.Combine(objDataDst.DirJob, IO.Path.GetFileName(lstFileCopy.Item(1)))
                ElseIf lstFileCopy.Item(1).IndexOf(objDataDst.DirNc, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    lstFileCopy.Item(1) = IO.Path.Combine(objDataDst.DirNc, IO.Path.GetFileName(lstFileCopy.Item(1)))

                ElseIf DirOpt.Length > 0 AndAlso lstFileCopy.Item(1).IndexOf(objDataDst.DirOpt, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    lstFileCopy.Item(1) = IO.Path.Combine(objDataDst.DirOpt, IO.Path.GetFileName(lstFileCopy.Item(1)))
                Else
                    lstFileCopy.Item(1) = IO.Path.Combine(objDataDst.DirJob, IO.Path.GetFileName(lstFileCopy.Item(1)))
                End If
                bolGefunden = True

            End If

        Next
    End Sub
#End Region

    ' liest die angegebene Datei, die aus einem CamCadXPub.bat resultiert
    ' und ändert die Einträge für cadFilename von z:\Projekt\teile_prg\... auf z:\Testdaten\teile_prg\...
    ' 12.11.2015
    ' als anderer Ansatz liefert die Funktion das geänderte XML zurück
    ' strBaseSrc, strBaseDst wenn nötig als Attribute extra und nicht aus cadFilename auslesen
    Private Function GetCamCadLogDst(FullNameSrc As String, strBaseSrc As String, strBaseDst As String, intFileRenameMode As enumCamFileRenameMode) As String
        ' Returns the CamCadLog XML with relative cadFilename values renamed from strBaseSrc to
        ' strBaseDst, or an empty string when nothing changes. The source must be a UNC path or
        ' contain ":", and equal base names need no rewrite. DTD processing is ignored and no
        ' resolver is set, so reading does not fetch external resources.
        Try
            If Not FullNameSrc.StartsWith("\\") AndAlso FullNameSrc.IndexOf(":") <= -1 Then Return String.Empty
            If strBaseSrc.ToLower = strBaseDst.ToLower Then Return String.Empty

            Dim ds As New System.Data.DataSet

            Dim xmlSettings As New System.Xml.XmlReaderSettings
            xmlSettings.DtdProcessing = System.Xml.DtdProcessing.Ignore
            xmlSettings.XmlResolver = Nothing
            Using xmlReader As System.Xml.XmlReader = System.Xml.XmlReader.Create(FullNameSrc, xmlSettings)
                ds.ReadXml(xmlReader)
            End Using
            Dim lst As New List(Of String)(1)
            ' Every column named cadfilename, ignoring case, in every table is checked; values
            ' that are absolute or UNC are left as they are.
            For Each dt As System.Data.DataTable In ds.Tables
                For Each row As System.Data.DataRow In dt.Rows
                    For Each col As System.Data.DataColumn In dt.Columns
                        If col.ColumnName.ToLower = "cadfilename" Then
                            If Not row.IsNull(col) Then
                                Dim cadFilename As String = CStr(row.Item(col))
                                If Not cadFilename.StartsWith("\\") AndAlso cadFilename.IndexOf(":") <= -1 Then
                                    ' anhand von row.Item(cadFilename)
                                    ' strDirectorySrc = "z:\Projekt\teile_prg\"
                                    Dim strDirectorySrc As String = String.Empty
                                    Dim strDirectoryDst As String = String.Empty
                                    ' The folder part keeps its trailing backslash, so
                                    ' "parts\x1.Z" gives the folder "parts\", the name "x1" and
                                    ' the extension ".Z".
                                    Dim intLast As Integer = cadFilename.LastIndexOf("\")
                                    If intLast > -1 Then
                                        strDirectorySrc = cadFilename.Substring(0, intLast + 1)
                                        strDirectoryDst = strDirectorySrc
                                    End If
                                    ' strFilename = "Projekt"
                                    ' strExtension = ".Z"
                                    Dim strFilename As String = IO.Path.GetFileNameWithoutExtension(cadFilename)
                                    Dim strExtension As String = IO.Path.GetExtension(cadFilename)

                                    Dim strFileDst As String = cadFilename
                                    Dim strFileDstBase As String = strFilename
                                    ' Same rename rules as GetFileDst. For "parts\x1.Z" with bases
                                    ' "x1" and "x2", RenameLike gives "parts\x2.Z", and
                                    ' RenameLikeWithSubDir also renames inside the folder part.
                                    If intFileRenameMode = enumCamFileRenameMode.RenameAll Then
                                        strFileDstBase = strBaseDst
                                    ElseIf intFileRenameMode = enumCamFileRenameMode.RenameEqual Then
                                        If strFilename.ToLower = strBaseSrc.ToLower Then
                                            strFileDstBase = strBaseDst
                                        End If
                                    ElseIf intFileRenameMode = enumCamFileRenameMode.RenameLike Then
                                        strFileDstBase = MelneNor.Text.Vb6Replace(strFilename, strBaseSrc, strBaseDst, 1, -1, StringComparison.CurrentCultureIgnoreCase)
                                    ElseIf intFileRenameMode = enumCamFileRenameMode.RenameLikeWithSubDir Then
                                        If strDirectorySrc.Length > 0 Then
                                            strDirectoryDst = MelneNor.Text.Vb6Replace(strDirectorySrc, strBaseSrc, strBaseDst, 1, -1, StringComparison.CurrentCultureIgnoreCase)
                                        End If
                                        strFileDstBase = MelneNor.Text.Vb6Replace(strFilename, strBaseSrc, strBaseDst, 1, -1, StringComparison.CurrentCultureIgnoreCase)
                                    End If
                                    strFileDst = strDirectoryDst & strFileDstBase & strExtension
                                    ' Once a target value has been produced, a later row that
                                    ' would produce the same value is left unchanged; lst holds
                                    ' every target produced so far.
                                    If Not lst.Contains(strFileDst) Then
                                        If cadFilename <> strFileDst Then
                                            row.Item(col) = strFileDst
                                        End If
                                        lst.Add(strFileDst)
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' The rewritten XML is returned only when the DataSet reports changes.
            If ds.HasChanges Then
                Return ds.GetXml()
            Else
                Return String.Empty
            End If
        Catch ex As Exception
            Throw
        End Try

    End Function


#Region "Class Static"
    ''' <summary>
    ''' Shared by all instances: the filter for archive entries, set once through
    ''' lstZipFileEntryExtsSet.
    ''' </summary>
    Private Shared _lstZipFileEntryExts As New List(Of String)
    ''' <summary>
    ''' Splits a ";"-separated list; an empty string clears the filter, which then accepts every
    ''' entry.
    ''' </summary>
    Public Shared Sub lstZipFileEntryExtsSet(ByVal value As String)
        _lstZipFileEntryExts.Clear()
        If value.Length > 0 Then
            _lstZipFileEntryExts.AddRange(value.Split(";"))
        End If
    End Sub
    Public Shared ReadOnly Property lstZipFileEntryExts() As List(Of String)
        Get
            Return _lstZipFileEntryExts
        End Get
    End Property
#End Region

#Region "Class Standard"
    ''' <summary>
    ''' An empty filter accepts every entry. A filter item without "*" matches as a suffix ignoring
    ''' case, so ".mpf" accepts "a.MPF". An item with "*" is a Like pattern, case-insensitive here,
    ''' so "*.nc" accepts "sub/a.NC".
    ''' </summary>
    Public Shared Function IsZipFileEntry(strZipFileEntry As String) As Boolean
        If _lstZipFileEntryExts.Count = 0 Then
            Return True
        Else
            For Each ext As String In _lstZipFileEntryExts
                If ext.IndexOf("*") = -1 Then
                    If strZipFileEntry.EndsWith(ext, StringComparison.CurrentCultureIgnoreCase) Then
                        Return True
                    End If
                Else
                    If strZipFileEntry Like ext Then
                        Return True
                    End If
                End If
            Next
        End If
        Return False
    End Function
#End Region

End Class
