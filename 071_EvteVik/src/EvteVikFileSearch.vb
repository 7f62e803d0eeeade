Option Compare Text

Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Threading.Tasks

Imports SolmeFen

''' <summary>
''' Compfort class to search for files.
''' </summary>
Public Class EvteVikFileSearch
    ''' <summary>
    ''' Search parameters
    ''' </summary>
    Private _FileSearches As List(Of EvteVikFileSearchItem)

    ''' <summary>
    ''' List of thrown exeptions.
    ''' </summary>
    Private _Exeptions As List(Of Exception)

    ''' <summary>
    ''' Serarch algorithems.
    ''' </summary>
    Private _FileSearchMode As enumFileSearchMode
    ''' <summary>
    ''' Files number.
    ''' </summary>
    Private _FilesCount As Integer
    ''' <summary>
    ''' Serarch done.
    ''' </summary>
    Private _Ready As Boolean

#Region " Progress "

    ''' <summary>
    ''' Used to for cancellation.
    ''' </summary>
    Private _Cts As System.Threading.CancellationTokenSource

    ''' <summary>
    ''' Used to for cancellation.
    ''' </summary>
    Private _Po As ParallelOptions

    ''' <summary>
    ''' Progress call.
    ''' </summary>
    Private _Progress As IProgress(Of LorvotroProgressChangedEventArgs)

    ''' <summary>
    ''' Progress parameters.
    ''' </summary>
    Private _ProgressChangedEventArgs As LorvotroProgressChangedEventArgs

#End Region

    ''' <summary>
    ''' Constructor.
    ''' </summary>
    Public Sub New()
        ' Cts, Po, Progress and ProgressChangedEventArgs start as Nothing. Every cancellation and
        ' progress step checks for Nothing first, so a search runs without them.
        MyBase.New()

        ' Initialize.

        ' Errors in subtasks.
        _FileSearches = New List(Of EvteVikFileSearchItem)

        ' Thrown exeptions.
        _Exeptions = New List(Of Exception)

        ' Job done.
        _Ready = False
    End Sub

    ''' <summary>
    ''' Search parameters
    ''' </summary>
    Public Property FileSearches As List(Of EvteVikFileSearchItem)
        Get
            Return _FileSearches
        End Get
        Set(value As List(Of EvteVikFileSearchItem))
            _FileSearches = value
        End Set
    End Property

    ''' <summary>
    ''' Exceptions
    ''' </summary>
    Public Property Exeptions As List(Of Exception)
        Get
            Return _Exeptions
        End Get
        Set(value As List(Of Exception))
            ' The search adds to whatever list is set when it runs. Replacing the list drops the
            ' errors recorded so far.
            _Exeptions = value
        End Set
    End Property

    ''' <summary>
    ''' Serach method.
    ''' </summary>
    Public Property FileSearchMode As enumFileSearchMode
        Get
            Return _FileSearchMode
        End Get
        Set(value As enumFileSearchMode)
            _FileSearchMode = value
        End Set
    End Property

    ''' <summary>
    ''' Files number.
    ''' </summary>
    Public Property FilesCount As Integer
        Get
            Return _FilesCount
        End Get
        Set(value As Integer)
            ' Setting 0 before a new run is the only way the count restarts, because no search
            ' method resets it.
            _FilesCount = value
        End Set
    End Property

    ''' <summary>
    ''' Job done.
    ''' </summary>
    Public Property Ready As Boolean
        Get
            ' GetFiles2 sets this True in its Finally block, after success, cancellation or error
            ' alike. Nothing here sets it back to False after construction.
            Return _Ready
        End Get
        Set(value As Boolean)
            _Ready = value
        End Set
    End Property

    ''' <summary>
    ''' Allow async cancellation and exit on time out.
    ''' </summary>
    Public Property Cts() As System.Threading.CancellationTokenSource
        Get
            Return _Cts
        End Get
        Set(ByVal Value As CancellationTokenSource)
            ' Nothing is ignored, and the earlier source and options stay in place.
            If Not Value Is Nothing Then
                ' Set CancelKeyPress event
                _Cts = Value

                ' Allow async cancellation 
                _Po = New ParallelOptions
                ' Each assignment builds fresh ParallelOptions and replaces any set through Po.
                ' Only _Po.CancellationToken is checked, so options set through Po afterwards need
                ' their own token.
                _Po.CancellationToken = _Cts.Token
            End If
        End Set
    End Property

    ''' <summary>
    ''' Allow async cancellation.
    ''' </summary>
    Public Property Po() As ParallelOptions
        Get
            Return _Po
        End Get
        Set(ByVal Value As ParallelOptions)
            ' Only CancellationToken is read from these options. They are never passed to
            ' Parallel.ForEach here.
            _Po = Value
        End Set
    End Property

    ''' <summary>
    ''' Progress call
    ''' </summary>
    Public Property Progress() As IProgress(Of SolmeFen.LorvotroProgressChangedEventArgs)
        Get
            Return _Progress
        End Get
        Set(ByVal Value As IProgress(Of SolmeFen.LorvotroProgressChangedEventArgs))
            ' Stored only. No method in this class calls Report on it.
            _Progress = Value
        End Set
    End Property

    ''' <summary>
    ''' Progress parameters
    ''' </summary>
    Public Property ProgressChangedEventArgs() As LorvotroProgressChangedEventArgs
        Get
            Return _ProgressChangedEventArgs
        End Get
        Set(ByVal Value As LorvotroProgressChangedEventArgs)
            ' Workers write ProgressFileCount straight into this object, from several threads in
            ' parallel modes, so a reader has to poll it.
            _ProgressChangedEventArgs = Value
        End Set
    End Property

    ''' <summary>
    ''' Get all root directories in one list (Dirs).
    ''' </summary>
    ''' <returns></returns>
    Public Function GetFiles2() As Integer
        ' Returns -1 (True as an Integer) when every root was searched, and 0 (False) once an
        ' exception has been recorded. The first exception ends the whole search, and results
        ' gathered so far stay in the items' Dirs and Files lists. The mode is read here to set
        ' _EnumerateFilesUseSearchpattern, which the Normal file routines use later. The three
        ' parallel modes handle roots the same way, and the mode matters again only in GetDirList
        ' and GetFileList1. A cancellation thrown inside a Parallel.ForEach body arrives wrapped
        ' in an AggregateException, so it reaches the general Catch rather than the
        ' OperationCanceledException one. FilesCount is not reset here, so a second run adds to
        ' the earlier total.
        Try
            ' Get files via a list of directories.

            ' What search method to use.
            If _FileSearchMode = enumFileSearchMode.NormalwSp Or _FileSearchMode = enumFileSearchMode.ParallelwSp Then
                ' Use search pattern if given.
                _EnumerateFilesUseSearchpattern = True
            Else
                ' Ignore search pattern.
                _EnumerateFilesUseSearchpattern = False
            End If

            ' What search method to use.
            If _FileSearchMode = enumFileSearchMode.Parallel Or _FileSearchMode = enumFileSearchMode.ParallelwSp Then

                ' Parallel search walks through all files in each root directoy.

                Parallel.ForEach(FileSearches,
                                    Sub(fileSearch)
                                        ' Get the entire file list.
                                        Call GetFileList(fileSearch)
                                    End Sub)

            ElseIf _FileSearchMode = enumFileSearchMode.DosParallel Then

                ' Parallel search walks through all files in each root directoy.

                Parallel.ForEach(FileSearches,
                                    Sub(fileSearch)
                                        ' Get the entire file list.
                                        Call GetFileList(fileSearch)
                                    End Sub)

            ElseIf _FileSearchMode = enumFileSearchMode.ApiParallel Then

                ' Parallel search walks through all files in each root directoy.

                Parallel.ForEach(FileSearches,
                                    Sub(fileSearch)
                                        ' Get the entire file list.
                                        Call GetFileList(fileSearch)
                                    End Sub)

            Else
                ' The normal search walks through the files of the first root directory and then through the files of the second root directory, etc.

                ' Work throught all root dirs.
                For Each rootdir In _FileSearches

                    ' Get the entire file list.
                    Call GetFileList(rootdir)

                    If Not _Po Is Nothing Then
                        ' Check whether timout oder other faktors are requesting a cancellation.
                        If _Po.CancellationToken.IsCancellationRequested Then
                            ' Is cancelled.
                            _Po.CancellationToken.ThrowIfCancellationRequested()
                        End If
                    End If
                Next
            End If

            ' Success.
            Return -1

        Catch ex1 As OperationCanceledException
            ' Throw OperationCanceledException.
            _Exeptions.Add(ex1)

            ' Error.
            Return False

        Catch ex As Exception
            ' Catch all other exeptions.
            _Exeptions.Add(ex)

            ' Error.
            Return False

        Finally
            ' Job done.
            _Ready = True

        End Try
    End Function

    ''' <summary>
    ''' Recursivly get all root directories in Dirs.
    ''' </summary>
    ''' <param name="strRoot"></param>
    ''' <param name="intDepth"></param>
    ''' <param name="lstDir"></param>
    Public Sub GetDirList(strRoot As String, intDepth As Integer, lstDir As List(Of String))

        ' Currrent level of sub directories
        Dim intLevel As Integer = 0
        ' Adds strRoot and its sub directories down to intDepth levels to lstDir, then sorts the
        ' whole list, including entries that were already in lstDir before this call. intDepth -1
        ' means no limit, 0 the root only, and N the root plus N levels. Values below -1 also add
        ' the root only, since every branch needs -1 or a positive depth.
        Dim strDir As String = strRoot

        ' Directory.Exists returns False instead of throwing for a missing or unreachable path.
        ' Such a root adds nothing and records no error here.
        If System.IO.Directory.Exists(strDir) Then
            ' Add root directoy to list.

            lstDir.Add(strDir)

            ' What search method to use.
            If _FileSearchMode = enumFileSearchMode.Parallel Or _FileSearchMode = enumFileSearchMode.ParallelwSp Then

                ' Only get the sub directory list if a depth (increaset by 1 for root) >0 is given.
                If intDepth = -1 Or intDepth > 0 Then
                    ' Get sub directoies in subirs recusivly.
                    GetDirSubListParallel(strDir, intDepth, lstDir, intLevel)
                End If

            Else
                ' The normal search walks through the entire direcory tree of a root directory and let's them return
                ' to the list and sorts all folders in a single step before searching the files to avoid 
                ' repeated directory listings.

                ' What search method to use.
                If _FileSearchMode = enumFileSearchMode.Dos Then

                    ' Only get the sub directory list if a depth (increaset by 1 for root) >0 is given.
                    If intDepth = -1 Or intDepth > 0 Then
                        ' Get sub directoies in subirs recusivly.
                        GetDirSubListVb(strDir, intDepth, lstDir, intLevel)
                    End If

                ElseIf _FileSearchMode = enumFileSearchMode.DosParallel Then

                    ' Only get the sub directory list if a depth (increaset by 1 for root) >0 is given.
                    If intDepth = -1 Or intDepth > 0 Then
                        ' Get sub directoies in subirs recusivly.
                        GetDirSubListVbParallel(strDir, intDepth, lstDir, intLevel)
                    End If

                ElseIf _FileSearchMode = enumFileSearchMode.Api Then

                    ' Only get the sub directory list if a depth (increaset by 1 for root) >0 is given.
                    If intDepth = -1 Or intDepth > 0 Then
                        ' Get sub directoies in subirs recusivly.
                        GetDirSubListApi(strDir, intDepth, lstDir, intLevel)
                    End If

                ElseIf _FileSearchMode = enumFileSearchMode.ApiParallel Then

                    ' Only get the sub directory list if a depth (increaset by 1 for root) >0 is given.
                    If intDepth = -1 Or intDepth > 0 Then
                        ' Get sub directoies in subirs recusivly.
                        GetDirSubListApiParallel(strDir, intDepth, lstDir, intLevel)
                    End If

                Else
                    ' The normal search walks through the entire direcory tree of a root directory and lets them return
                    ' to the list and sorts all folders in a single step before searching the files to avoid 
                    ' repeated directory listings.

                    If intDepth = -1 Then
                        ' Get all subirectories recursivly and only return them (faster).
                        For Each _dir As String In System.IO.Directory.EnumerateDirectories(strDir, "*", SearchOption.AllDirectories)

                            ' Add subdirectory to list.
                            lstDir.Add(_dir)

                            ' The single AllDirectories enumeration yields every descendant at any
                            ' depth, so this branch needs no recursion or level counting.
                            If Not _Po Is Nothing Then
                                ' Check whether timout oder other faktors are requesting a cancellation.
                                If _Po.CancellationToken.IsCancellationRequested Then
                                    ' Is cancelled.
                                    _Po.CancellationToken.ThrowIfCancellationRequested()
                                End If
                            End If
                        Next

                    ElseIf intDepth > 0 Then
                        ' Get sub directoies in subirs recusivly.
                        GetDirSubList(strDir, intDepth, lstDir, intLevel)
                    End If
                End If
            End If

            ' Sort directory list.
            lstDir.Sort()
        End If

    End Sub

    ''' <summary>
    ''' Recursivly add sub directories to the list of root directories, if level > depth. Use parallel version
    ''' </summary>
    ''' <param name="strDir"></param>
    ''' <param name="intDepth"></param>
    ''' <param name="lstDir"></param>
    ''' <param name="intLevel"></param>
    Private Sub GetDirSubListParallel(strDir As String, intDepth As Integer, lstDir As List(Of String), intLevel As Integer)

        ' intLevel is passed ByVal, so the increment below affects only this call and the calls it
        ' starts. Example with intDepth 2: the root at level 0 lists its children, each child at
        ' level 1 lists its own children, and each grandchild at level 2 stops here. With -1 the
        ' level never matches, so the whole tree is walked.
        If intDepth > -1 AndAlso intLevel = intDepth Then Exit Sub

        ' One level deeper.
        intLevel += 1

        ' Sub dir list.
        Dim lstDirSub As New List(Of String)

        For Each _dir As String In IO.Directory.EnumerateDirectories(strDir)

            ' Add directory name to list.
            lstDirSub.Add(_dir)

            If Not _Po Is Nothing Then
                ' Check whether timout oder other faktors are requesting a cancellation.
                If _Po.CancellationToken.IsCancellationRequested Then
                    ' Is cancelled.
                    _Po.CancellationToken.ThrowIfCancellationRequested()
                End If
            End If
        Next

        ' lstDir is shared by all branches of the parallel walk, and List(Of T) does not support
        ' concurrent writers. Every parallel variant therefore adds under this same lock. Children
        ' are collected in a local list first, so the lock is taken once per directory.
        SyncLock _lockThisDirs
            ' Add sub dir list to root dir list.
            lstDir.AddRange(lstDirSub)
        End SyncLock

        If Not _Po Is Nothing Then
            ' Check whether timout oder other faktors are requesting a cancellation.
            If _Po.CancellationToken.IsCancellationRequested Then
                ' Is cancelled.
                _Po.CancellationToken.ThrowIfCancellationRequested()
            End If
        End If

        ' Go recursivly one level deeper and work parallel throught all sub dirs.
        Parallel.ForEach(lstDirSub,
                         Sub(strDirSub As String)

                             ' No ParallelOptions are passed, so the token does not stop these
                             ' nested loops directly. They end when a body throws from
                             ' ThrowIfCancellationRequested.
                             Call GetDirSubListParallel(strDirSub, intDepth, lstDir, intLevel)

                         End Sub)
    End Sub

    ''' <summary>
    ''' Recursivly add sub directories to the list of root directories, if level > depth.
    ''' </summary>
    ''' <param name="strDir"></param>
    ''' <param name="intDepth"></param>
    ''' <param name="lstDir"></param>
    Private Sub GetDirSubList(strDir As String, intDepth As Integer, lstDir As List(Of String), intLevel As Integer)

        ' Same depth rule as the parallel variant. With intDepth 3 this lists children at levels
        ' 0, 1 and 2 and returns at level 3.
        If intDepth = -1 OrElse Not intLevel = intDepth Then
            ' IO.Directory.EnumerateDirectories (for-Loop) is toooo slow - use AddRange. 
            Dim lstDirSub As List(Of String)

            ' One level deeper.
            intLevel += 1

            lstDirSub = New List(Of String)

            For Each strDirSub As String In System.IO.Directory.EnumerateDirectories(strDir)

                ' Add subdirectory to list.
                lstDirSub.Add(strDirSub)

                If Not _Po Is Nothing Then
                    ' Check whether timout oder other faktors are requesting a cancellation.
                    If _Po.CancellationToken.IsCancellationRequested Then
                        ' Is cancelled.
                        _Po.CancellationToken.ThrowIfCancellationRequested()
                    End If
                End If
            Next

            ' Add all direcory with search pattern.
            lstDir.AddRange(lstDirSub)

            If Not _Po Is Nothing Then
                ' Check whether timout oder other faktors are requesting a cancellation.
                If _Po.CancellationToken.IsCancellationRequested Then
                    ' Is cancelled.
                    _Po.CancellationToken.ThrowIfCancellationRequested()
                End If
            End If

            ' Recursion starts only after this level's children are in lstDir. Each directory's
            ' children therefore appear before any grandchildren below it, until the final Sort in
            ' GetDirList.
            For Each strDirSub As String In lstDirSub

                ' Go recursiv.
                Call GetDirSubList(strDirSub, intDepth, lstDir, intLevel)

                If Not _Po Is Nothing Then
                    ' Check whether timout oder other faktors are requesting a cancellation.
                    If _Po.CancellationToken.IsCancellationRequested Then
                        ' Is cancelled.
                        _Po.CancellationToken.ThrowIfCancellationRequested()
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Recursivly add sub directories to the list of root directories, if level > depth.
    ''' Use Dir$() function.
    ''' </summary>
    ''' <param name="strDir">Directory to serach</param>
    ''' <param name="intDepth">Maximum depth relativ to root, -1 = all sub directories, 0 only root.</param>
    ''' <param name="lstDir">Sub directory list.</param>
    ''' <param name="intLevel">Level depth.</param>
    Private Sub GetDirSubListVb(strDir As String, intDepth As Integer, lstDir As List(Of String), intLevel As Integer)

        ' Depth rule as in GetDirSubList. The search mask is built from strDir, and each hit is
        ' joined back onto strDir for GetAttr.
        If intDepth = -1 OrElse Not intLevel = intDepth Then
            ' IO.Directory.EnumerateDirectories (for-Loop) is toooo slow - use AddRange. 
            Dim lstDirSub As List(Of String)

            ' One level deeper.
            intLevel += 1

            ' Sub directory.
            Dim strDirSub As String = String.Empty
            Dim strDirSearch As String = String.Empty
            Dim strMatch As String

            ' Add closing backslash to path, if not found.
            strDirSearch = strDir
            ' Add search pattern.
            strDirSearch = System.IO.Path.Combine(strDirSearch, "*")

            ' Get first filename
            strMatch = Microsoft.VisualBasic.Dir(strDirSearch, FileAttribute.Directory)

            ' Initialize files list.
            lstDirSub = New List(Of String)

            ' Dir with FileAttribute.Directory returns plain files as well as directories, so
            ' GetAttr below keeps only directories. "." and ".." are skipped so the walk never
            ' leads back up the tree.
            Do While Len(strMatch) <> 0

                ' Don't retract file for the current And the all over directory.
                If (strMatch <> "." And strMatch <> "..") Then
                    ' Add filename to path.
                    strDirSub = System.IO.Path.Combine(strDir, strMatch)

                    ' Is 'Directory' attribut set?
                    If (GetAttr(strDirSub) And FileAttribute.Directory) = FileAttribute.Directory Then

                        ' Add subdirectory to list.
                        lstDirSub.Add(strDirSub)

                    End If
                End If

                If Not _Po Is Nothing Then
                    ' Check whether timout oder other faktors are requesting a cancellation.
                    If _Po.CancellationToken.IsCancellationRequested Then
                        ' Is cancelled.
                        _Po.CancellationToken.ThrowIfCancellationRequested()
                    End If
                End If

                ' Get and set neextfilename
                strMatch = Microsoft.VisualBasic.Dir$()
            Loop

            ' Add all sub directory.
            lstDir.AddRange(lstDirSub)

            If Not _Po Is Nothing Then
                ' Check whether timout oder other faktors are requesting a cancellation.
                If _Po.CancellationToken.IsCancellationRequested Then
                    ' Is cancelled.
                    _Po.CancellationToken.ThrowIfCancellationRequested()
                End If
            End If

            ' The Dir loop above has to finish before this recursion starts. Each recursive call
            ' opens a new Dir search, and Dir$() with no arguments continues only the most recent
            ' search, so an open enumeration at this level would be replaced.
            For Each strDirSubSub As String In lstDirSub

                ' Go recursiv.
                Call GetDirSubListVb(strDirSubSub, intDepth, lstDir, intLevel)

                If Not _Po Is Nothing Then
                    ' Check whether timout oder other faktors are requesting a cancellation.
                    If _Po.CancellationToken.IsCancellationRequested Then
                        ' Is cancelled.
                        _Po.CancellationToken.ThrowIfCancellationRequested()
                    End If
                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' Recursivly add sub directories to the list of root directories, if level > depth.
    ''' Use Dir$() function.
    ''' </summary>
    ''' <param name="strDir">Directory to serach</param>
    ''' <param name="intDepth">Maximum depth relativ to root, -1 = all sub directories, 0 only root.</param>
    ''' <param name="lstDir">Sub directory list.</param>
    ''' <param name="intLevel">Level depth.</param>
    Private Sub GetDirSubListVbParallel(strDir As String, intDepth As Integer, lstDir As List(Of String), intLevel As Integer)

        ' Same depth rule as GetDirSubListParallel: -1 walks the whole tree, and N stops at level
        ' N.
        If intDepth > -1 AndAlso intLevel = intDepth Then Exit Sub

        ' One level deeper.
        intLevel += 1

        ' Sub directory.
        Dim strDirSearch As String = strDir
        Dim strDirFound As String = String.Empty
        Dim strMatch As String

        ' Add search pattern.
        strDirSearch = System.IO.Path.Combine(strDirSearch, "*")

        ' Get first filename
        strMatch = Microsoft.VisualBasic.Dir(strDirSearch, FileAttribute.Directory)

        ' Sub dir list.
        Dim lstDirSub As New List(Of String)

        ' Dir returns an empty string once no more names match, which ends this loop.
        Do While Len(strMatch) <> 0

            ' Don't retract file for the current And the all over directory.
            If (strMatch <> "." And strMatch <> "..") Then
                ' Add filename to path.
                strDirFound = IO.Path.Combine(strDir, strMatch)

                ' Is 'Directory' attribut set?
                If (GetAttr(strDirFound) And FileAttribute.Directory) = FileAttribute.Directory Then

                    ' Add subdirectory to list.
                    lstDirSub.Add(strDirFound)
                End If
            End If

            If Not _Po Is Nothing Then
                ' Check whether timout oder other faktors are requesting a cancellation.
                If _Po.CancellationToken.IsCancellationRequested Then
                    ' Is cancelled.
                    _Po.CancellationToken.ThrowIfCancellationRequested()
                End If
            End If

            ' Get and set neextfilename
            strMatch = Microsoft.VisualBasic.Dir$()
        Loop

        ' lstDir is written from several threads here, so the batch is added under the shared
        ' lock.
        SyncLock _lockThisDirs
            ' Add sub dir list to root dir list.
            lstDir.AddRange(lstDirSub)
        End SyncLock

        If Not _Po Is Nothing Then
            ' Check whether timout oder other faktors are requesting a cancellation.
            If _Po.CancellationToken.IsCancellationRequested Then
                ' Is cancelled.
                _Po.CancellationToken.ThrowIfCancellationRequested()
            End If
        End If

        ' Go recursivly one level deeper and work parallel throught all sub dirs.
        Parallel.ForEach(lstDirSub,
                         Sub(strDirSub As String)

                             Call GetDirSubListVbParallel(strDirSub, intDepth, lstDir, intLevel)

                         End Sub)
    End Sub

    ''' <summary>
    ''' Windows API declarations.
    ''' </summary>
    Friend NotInheritable Class NativeMethods

        ''' <summary>
        ''' Directory bit in dwFileAttributes. It is tested with And because other attribute bits
        ''' may be set on the same entry.
        ''' </summary>
        Public Const FILE_ATTRIBUTE_DIRECTORY As Integer = &H10

        ''' <summary>
        ''' CharSet is Unicode here and on WIN32_FIND_DATA, so it applies both to this call and to
        ''' the ByValTStr fields. The two must stay in step, or cFileName is read with the
        ''' wrong character width.
        ''' </summary>
        <DllImport("kernel32.dll", EntryPoint:="FindFirstFile", CharSet:=CharSet.Unicode)>
        Public Shared Function FindFirstFile(
                                            pFileName As String,
                                            ByRef pFindFileData As WIN32_FIND_DATA
                        ) As IntPtr
        End Function

        ''' <summary>
        ''' Returns False both when no entry is left and on error. The Do ... Loop While callers
        ''' treat both cases as the end of the listing.
        ''' </summary>
        <DllImport("kernel32.dll", EntryPoint:="FindNextFile", CharSet:=CharSet.Unicode)>
        Public Shared Function FindNextFile(
                                            hFindFile As IntPtr,
                                            ByRef lpFindFileData As WIN32_FIND_DATA
                        ) As Boolean
        End Function

        ''' <summary>
        ''' Every handle FindFirstFile returns other than INVALID_HANDLE_VALUE must be passed here
        ''' once, or the search handle stays open.
        ''' </summary>
        <DllImport("kernel32.dll", EntryPoint:="FindClose")>
        Public Shared Function FindClose(
                            hFindFile As IntPtr
                        ) As Boolean
        End Function

        ''' <summary>
        ''' FindFirstFile returns -1, not zero, on failure, and this includes the case where no name
        ''' matches the mask.
        ''' </summary>
        Public Shared ReadOnly INVALID_HANDLE_VALUE As IntPtr = New IntPtr(-1)

        ''' <summary>
        ''' Field order and sizes must match the native WIN32_FIND_DATA. Each 64-bit FILETIME is
        ''' held as a low and a high Integer, which keeps its 8-byte footprint in the layout.
        ''' </summary>
        <Serializable>
        <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Unicode)>
        Public Structure WIN32_FIND_DATA
            Public dwFileAttributes As Integer
            Public ftCreationTime_dwLowDateTime As Integer
            Public ftCreationTime_dwHighDateTime As Integer
            Public ftLastAccessTime_dwLowDateTime As Integer
            Public ftLastAccessTime_dwHighDateTime As Integer
            Public ftLastWriteTime_dwLowDateTime As Integer
            Public ftLastWriteTime_dwHighDateTime As Integer
            Public nFileSizeHigh As Integer
            Public nFileSizeLow As Integer
            Public dwReserved0 As Integer
            Public dwReserved1 As Integer

            ''' <summary>
            ''' 260 characters is the fixed MAX_PATH buffer of the native struct. The found name is
            ''' read from this field.
            ''' </summary>
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)>
            Public cFileName As String

            ''' <summary>
            ''' 14-character buffer for the short 8.3 name. It is not read here, but it is needed
            ''' for the struct to have the native size.
            ''' </summary>
            <MarshalAs(UnmanagedType.ByValTStr, SizeConst:=14)>
            Public cAlternateFileName As String
        End Structure
    End Class

    ''' <summary>
    ''' Recursivly add sub directories to the list of root directories, if level > depth.
    ''' Use Windows API.
    ''' </summary>
    ''' <param name="strDir">Directory to serach</param>
    ''' <param name="intDepth">Maximum depth relativ to root, -1 = all sub directories, 0 only root.</param>
    ''' <param name="lstDir">Sub directory list.</param>
    ''' <param name="intLevel">Level depth.</param>
    Private Sub GetDirSubListApi(strDir As String, intDepth As Integer, lstDir As List(Of String), intLevel As Integer)

        ' Same depth rule as GetDirSubList. The "*" mask is combined with strDir, and every hit
        ' is tested for the directory bit below.
        If intDepth = -1 OrElse Not intLevel = intDepth Then

            ' One level deeper.
            intLevel += 1

            ' Sub directory.
            Dim strDirSearch As String = System.IO.Path.Combine(strDir, "*")
            Dim findData As NativeMethods.WIN32_FIND_DATA
            Dim handle As IntPtr
            Dim strDirSub As String = String.Empty
            Dim strSubDirs As SortedSet(Of String)

            ' Get first filename.
            findData = New NativeMethods.WIN32_FIND_DATA
            handle = NativeMethods.FindFirstFile(strDirSearch, findData)

            ' A failed FindFirstFile is recorded and this level returns without sub directories.
            ' The exception is stored, not thrown, so the walk of other directories goes on.
            If handle = NativeMethods.INVALID_HANDLE_VALUE Then
                ' Check if the directory exists

                ' Write to the list of exeptions.
                _Exeptions.Add(New OperationCanceledException("Directory not found: " & strDir))

                Exit Sub
            End If

            ' The SortedSet with OrdinalIgnoreCase orders sub directories by name and drops names
            ' that differ only in case. Recursion therefore visits them in a stable order from run
            ' to run.
            strSubDirs = New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)

            Try
                Do
                    ' "." and ".." carry the directory bit in non-root folders and would lead back up
                    ' the tree.
                    If (findData.dwFileAttributes And NativeMethods.FILE_ATTRIBUTE_DIRECTORY) = NativeMethods.FILE_ATTRIBUTE_DIRECTORY AndAlso Not (findData.cFileName = "." Or findData.cFileName = "..") Then
                        ' Is 'Directory' attribut set and don't retract for the current And the all over directory?

                        ' Add filename to path.
                        strDirSub = System.IO.Path.Combine(strDir, findData.cFileName)
                        ' Add subdirectory to list.
                        strSubDirs.Add(strDirSub)
                    End If

                    If Not _Po Is Nothing Then
                        ' Check whether timout oder other faktors are requesting a cancellation.
                        If _Po.CancellationToken.IsCancellationRequested Then
                            ' Is cancelled.
                            _Po.CancellationToken.ThrowIfCancellationRequested()
                        End If
                    End If
                Loop While NativeMethods.FindNextFile(handle, findData)
            Finally
                NativeMethods.FindClose(handle)
            End Try

            ' Add all sub directory.
            lstDir.AddRange(strSubDirs)

            If Not _Po Is Nothing Then
                ' Check whether timout oder other faktors are requesting a cancellation.
                If _Po.CancellationToken.IsCancellationRequested Then
                    ' Is cancelled.
                    _Po.CancellationToken.ThrowIfCancellationRequested()
                End If
            End If

            ' Recursion follows the sorted order of strSubDirs. Each sub directory's own children
            ' are added before its next sibling is listed.
            For Each strDirSubSub As String In strSubDirs

                ' Go recursiv.
                Call GetDirSubListApi(strDirSubSub, intDepth, lstDir, intLevel)

                If Not _Po Is Nothing Then
                    ' Check whether timout oder other faktors are requesting a cancellation.
                    If _Po.CancellationToken.IsCancellationRequested Then
                        ' Is cancelled.
                        _Po.CancellationToken.ThrowIfCancellationRequested()
                    End If
                End If
            Next

        End If
    End Sub

    ''' <summary>
    ''' Recursivly add sub directories to the list of root directories, if level > depth.
    ''' Use Windows API, parallel version.
    ''' </summary>
    ''' <param name="strDir">Directory to serach</param>
    ''' <param name="intDepth">Maximum depth relativ to root, -1 = all sub directories, 0 only root.</param>
    ''' <param name="lstDir">Sub directory list.</param>
    ''' <param name="intLevel">Level depth.</param>
    Private Sub GetDirSubListApiParallel(strDir As String, intDepth As Integer, lstDir As List(Of String), intLevel As Integer)

        If intDepth > -1 AndAlso intLevel = intDepth Then Exit Sub

        ' One level deeper.
        intLevel += 1

        ' Sub directory.
        Dim strDirSearch As String = System.IO.Path.Combine(strDir, "*")
        Dim findData As NativeMethods.WIN32_FIND_DATA
        Dim handle As IntPtr
        Dim strDirFound As String = String.Empty

        ' Get first filename.
        findData = New NativeMethods.WIN32_FIND_DATA
        handle = NativeMethods.FindFirstFile(strDirSearch, findData)

        ' Same rule as the sequential API walk: the failure is recorded, and this branch alone
        ' ends.
        If handle = NativeMethods.INVALID_HANDLE_VALUE Then
            ' Check if the directory exists

            ' Write to the list of exeptions.
            SyncLock _lockThisDirs
                _Exeptions.Add(New OperationCanceledException("Directory not found: " & strDir))
            End SyncLock

            Exit Sub
        End If

        ' Sorting and case-insensitive de-duplication happen per directory. The shared lstDir
        ' still receives batches in completion order until GetDirList sorts it.
        Dim strSubDirs As New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)

        Try
            Do
                If (findData.dwFileAttributes And NativeMethods.FILE_ATTRIBUTE_DIRECTORY) = NativeMethods.FILE_ATTRIBUTE_DIRECTORY AndAlso Not (findData.cFileName = "." Or findData.cFileName = "..") Then
                    ' Is 'Directory' attribut set and don't retract for the current And the all over directory?

                    ' Add filename to path.
                    strDirFound = System.IO.Path.Combine(strDir, findData.cFileName)
                    ' Add subdirectory to list.
                    strSubDirs.Add(strDirFound)
                End If

                If Not _Po Is Nothing Then
                    ' Check whether timout oder other faktors are requesting a cancellation.
                    If _Po.CancellationToken.IsCancellationRequested Then
                        ' Is cancelled.
                        _Po.CancellationToken.ThrowIfCancellationRequested()
                    End If
                End If
            Loop While NativeMethods.FindNextFile(handle, findData)
        Finally
            NativeMethods.FindClose(handle)
        End Try

        ' Same shared lock as the other parallel walks, because lstDir is written from several
        ' threads.
        SyncLock _lockThisDirs
            ' Add sub dir list to root dir list.
            lstDir.AddRange(strSubDirs)
        End SyncLock

        If Not _Po Is Nothing Then
            ' Check whether timout oder other faktors are requesting a cancellation.
            If _Po.CancellationToken.IsCancellationRequested Then
                ' Is cancelled.
                _Po.CancellationToken.ThrowIfCancellationRequested()
            End If
        End If

        ' Go recursivly one level deeper and work parallel throught all sub dirs.
        Parallel.ForEach(strSubDirs,
                         Sub(strDirSub As String)

                             Call GetDirSubListApiParallel(strDirSub, intDepth, lstDir, intLevel)

                         End Sub)
    End Sub

    ''' <summary>
    ''' Add a filelist to a list of root directories.
    ''' </summary>
    ''' <param name="fileSearch"></param>
    Public Sub GetFileList(fileSearch As EvteVikFileSearchItem)

        ' Check root and add to Files() if it matches the search pattern.
        If DirectoryExists(fileSearch.Root, fileSearch.RootStatus) Then
            ' Root is a file.

            If fileSearch.Depth = -1 AndAlso _FileSearchMode = enumFileSearchMode.Normal Or
               fileSearch.Depth = -1 AndAlso _FileSearchMode = enumFileSearchMode.NormalwSp Then
                ' Search recursivly and add root needs to be done in one step.

                Call GetFileList2(fileSearch.Root, fileSearch.SearchPattern, SearchOption.AllDirectories, fileSearch.Dirs, fileSearch.Files)

            ElseIf fileSearch.Depth = 0 AndAlso _FileSearchMode = enumFileSearchMode.Normal Or
               fileSearch.Depth = 0 AndAlso _FileSearchMode = enumFileSearchMode.NormalwSp Then
                ' Add root only.

                Call GetFileList2(fileSearch.Root, fileSearch.SearchPattern, SearchOption.TopDirectoryOnly, fileSearch.Dirs, fileSearch.Files)

            Else
                ' Detailed search.

                ' Get all root directories.
                Call GetDirList(fileSearch.Root, fileSearch.Depth, fileSearch.Dirs)

                ' Add files to Files().
                Call GetFileList1(fileSearch.Dirs, fileSearch.SearchPattern, fileSearch.Files)

            End If

        Else

            ' RootStatus 0 gets the does-not-exist message, Timeout gets the time-out message with
            ' DirectoryTimeout as {1}, and any other value gets a generic one. All three are
            ' recorded as OperationCanceledException and not thrown, so GetFiles2 goes on with the
            ' other roots.
            If fileSearch.RootStatus = enumRootStatus.NotExists Then
                ' Write to the list of exeptions.
                _Exeptions.Add(New OperationCanceledException(String.Format("Directory does not exist! DirectoryExists('{0}') .", fileSearch.Root, DirectoryTimeout.ToString)))

            ElseIf fileSearch.RootStatus = enumRootStatus.Timeout Then
                ' Write to the list of exeptions.
                _Exeptions.Add(New OperationCanceledException(String.Format("Time out after {1} ms! DirectoryExists('{0}') .", fileSearch.Root, DirectoryTimeout.ToString)))

            Else
                ' Write to the list of exeptions.
                _Exeptions.Add(New OperationCanceledException(String.Format("Unknown error! DirectoryExists('{0}') .", fileSearch.Root)))

            End If

        End If
    End Sub
    ''' <summary>
    ''' Use search patten.
    ''' </summary>
    Private _EnumerateFilesUseSearchpattern As Boolean = False

    ''' <summary>
    ''' Allow to summ up data from all parallel threads.
    ''' </summary>
    Private _lockThisDirs As New Object
    ''' <summary>
    ''' _lockThisDirs guards lstDir in the parallel directory walks, and _lockThisFiles guards
    ''' lstFile in the parallel file walks. Both are per instance, so they protect a list only while
    ''' one instance writes to it.
    ''' </summary>
    Private _lockThisFiles As New Object

    ''' <summary>
    ''' Get all the files in a list of root directories.
    ''' </summary>
    ''' <param name="lstDir"></param>
    ''' <param name="strSearchPattern"></param>
    ''' <param name="lstFile"></param>
    Public Sub GetFileList1(lstDir As List(Of String), strSearchPattern As String, lstFile As List(Of String))

        ' The mode picks the routine that runs per directory. Normal and NormalwSp fall into the
        ' final Else. Only the parallel routines lock lstFile, and the sequential ones append
        ' directly. Sequential modes append files in lstDir order, parallel modes in completion
        ' order.
        If _FileSearchMode = enumFileSearchMode.Parallel Or _FileSearchMode = enumFileSearchMode.ParallelwSp Then
            ' Parallel search walks through all files in each root directoy.

            Parallel.ForEach(lstDir,
                                Sub(strDir As String)
                                    ' Get all the files.
                                    Call GetFileSubListParallel(strDir, strSearchPattern, lstFile)
                                End Sub)

        ElseIf _FileSearchMode = enumFileSearchMode.Dos Then

            ' Work through all root dirs.
            For Each strDir In lstDir

                ' Get all the files.
                Call GetFileSubListVb(strDir, strSearchPattern, lstFile)

                ' Cancellation is checked between directories and also per entry inside each
                ' routine.
                If Not _Po Is Nothing Then
                    ' Check whether timout oder other faktors are requesting a cancellation.
                    If _Po.CancellationToken.IsCancellationRequested Then
                        ' Is cancelled.
                        _Po.CancellationToken.ThrowIfCancellationRequested()
                    End If
                End If
            Next

        ElseIf _FileSearchMode = enumFileSearchMode.DosParallel Then

            ' Parallel search walks through all files in each root directoy.

            Parallel.ForEach(lstDir,
                                Sub(strDir As String)
                                    ' Get all the files.
                                    Call GetFileSubListVbParallel(strDir, strSearchPattern, lstFile)
                                End Sub)

        ElseIf _FileSearchMode = enumFileSearchMode.Api Then

            ' Work through all root dirs.
            For Each strDir In lstDir

                ' Get all the files.
                Call GetFileSubListApi(strDir, strSearchPattern, lstFile)

                If Not _Po Is Nothing Then
                    ' Check whether timout oder other faktors are requesting a cancellation.
                    If _Po.CancellationToken.IsCancellationRequested Then
                        ' Is cancelled.
                        _Po.CancellationToken.ThrowIfCancellationRequested()
                    End If
                End If
            Next

        ElseIf _FileSearchMode = enumFileSearchMode.ApiParallel Then

            ' Parallel search walks through all files in each root directoy.

            Parallel.ForEach(lstDir,
                                Sub(strDir As String)
                                    ' Get all the files.
                                    Call GetFileSubListApiParallel(strDir, strSearchPattern, lstFile)
                                End Sub)

        Else
            ' Work through all root dirs.
            For Each strDir In lstDir

                ' Get all the files.
                Call GetFileSubList(strDir, strSearchPattern, lstFile)

                If Not _Po Is Nothing Then
                    ' Check whether timout oder other faktors are requesting a cancellation.
                    If _Po.CancellationToken.IsCancellationRequested Then
                        ' Is cancelled.
                        _Po.CancellationToken.ThrowIfCancellationRequested()
                    End If
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' Add a filelist to a list of root directories.
    ''' </summary>
    ''' <param name="strDir"></param>
    ''' <param name="strSearchPattern"></param>
    ''' <param name="intSearchOption"></param>
    ''' <param name="Dirs"></param>
    ''' <param name="Files"></param>
    Private Sub GetFileList2(strDir As String, strSearchPattern As String, intSearchOption As IO.SearchOption, ByVal Dirs As List(Of String), ByVal Files As List(Of String))

        ' Default.
        Dim strSearchPattern1 As String = "*"

        ' The file system filters by the pattern only in NormalwSp and ParallelwSp. Otherwise it
        ' lists "*" and the Like test below does the filtering. When both filters run, a name must
        ' pass both. Like treats #, [ and ] as special and requires a literal dot for "*.*":
        ' "README" Like "*.*" is False, although the file system's "*.*" returns README.
        If _EnumerateFilesUseSearchpattern And Not IsNothing(strSearchPattern) Then
            ' Search pattern is giveb.
            strSearchPattern1 = strSearchPattern
        End If

        ' Add directies. Only add new direcories.
        If Dirs.IndexOf(strDir) = -1 Then Dirs.Add(strDir)

        Dim strFile1 As String
        Dim strFile As String
        ' EnumerateFiles returns full paths. GetFileName strips the folder, so the pattern is
        ' matched against the name alone.
        For Each strFile1 In System.IO.Directory.EnumerateFiles(strDir, strSearchPattern1, SearchOption.TopDirectoryOnly)

            ' Get the filename.
            strFile = IO.Path.GetFileName(strFile1)

            ' Nothing selects every file. Option Compare Text makes Like ignore case, so
            ' "REPORT.TXT" Like "*.txt" is True. An empty pattern is not Nothing, so it goes
            ' through Like and matches no file name.
            If IsNothing(strSearchPattern) Then
                ' All files.

                ' Add file.
                Files.Add(strFile1)

                ' Increase files count.
                _FilesCount += 1

                ' Only the shared args object is updated. The value is the running total over all
                ' roots, and over earlier runs if FilesCount was not reset.
                If Not _ProgressChangedEventArgs Is Nothing Then
                    ' Show progress (Form may collapses at intervalls blocked by the compute-intensive section).
                    _ProgressChangedEventArgs.ProgressFileCount = _FilesCount
                End If

            ElseIf strFile Like strSearchPattern Then
                ' Seach pattern.

                ' Add file.
                Files.Add(strFile1)

                ' Increase files count.
                _FilesCount += 1

                If Not _ProgressChangedEventArgs Is Nothing Then
                    ' Show progress (Form may collapses at intervalls blocked by the compute-intensive section).
                    _ProgressChangedEventArgs.ProgressFileCount = _FilesCount
                End If

            End If

            If Not _Po Is Nothing Then
                ' Check whether timout oder other faktors are requesting a cancellation.
                If _Po.CancellationToken.IsCancellationRequested Then
                    ' Is cancelled.
                    _Po.CancellationToken.ThrowIfCancellationRequested()
                End If
            End If
        Next

        ' AllDirectories returns every descendant once, so each directory is listed
        ' TopDirectoryOnly and no file is read twice. The IndexOf check uses case-sensitive
        ' ordinal equality, which Option Compare Text does not affect, and it scans Dirs once for
        ' every directory.
        If intSearchOption = SearchOption.AllDirectories Then
            ' Go recursivly is SearchOp specifies sub directories.

            For Each strDir1 In System.IO.Directory.EnumerateDirectories(strDir, "*", intSearchOption)
                ' Add directies. Only add new direcories.
                If Dirs.IndexOf(strDir1) = -1 Then Dirs.Add(strDir1)

                If Not _Po Is Nothing Then
                    ' Check whether timout oder other faktors are requesting a cancellation.
                    If _Po.CancellationToken.IsCancellationRequested Then
                        ' Is cancelled.
                        _Po.CancellationToken.ThrowIfCancellationRequested()
                    End If
                End If

                For Each strFile1 In System.IO.Directory.EnumerateFiles(strDir1, strSearchPattern1, SearchOption.TopDirectoryOnly)

                    ' Get the filename.
                    strFile = IO.Path.GetFileName(strFile1)

                    If IsNothing(strSearchPattern) Then
                        ' All files.

                        ' Add file.
                        Files.Add(strFile1)

                        ' Increase files count.
                        _FilesCount += 1

                        If Not _ProgressChangedEventArgs Is Nothing Then
                            ' Show progress (Form may collapses at intervalls blocked by the compute-intensive section).
                            _ProgressChangedEventArgs.ProgressFileCount = _FilesCount
                        End If

                    ElseIf strFile Like strSearchPattern Then
                        ' Seach pattern.

                        ' Add file.
                        Files.Add(strFile1)

                        ' Increase files count.
                        _FilesCount += 1

                        If Not _ProgressChangedEventArgs Is Nothing Then
                            ' Show progress (Form may collapses at intervalls blocked by the compute-intensive section).
                            _ProgressChangedEventArgs.ProgressFileCount = _FilesCount
                        End If

                    End If

                    If Not _Po Is Nothing Then
                        ' Check whether timout oder other faktors are requesting a cancellation.
                        If _Po.CancellationToken.IsCancellationRequested Then
                            ' Is cancelled.
                            _Po.CancellationToken.ThrowIfCancellationRequested()
                        End If
                    End If
                Next
            Next
        End If
    End Sub

    ''' <summary>
    ''' Add files from directory to list. Parallel version.
    ''' </summary>
    ''' <param name="strDir"></param>
    ''' <param name="strSearchPattern"></param>
    ''' <param name="lstFile"></param>
    Private Sub GetFileSubListParallel(strDir As String, strSearchPattern As String, lstFile As List(Of String))

        ' Local list.
        Dim lstFile1 As New List(Of String)

        ' Default.
        Dim strSearchPattern1 As String = "*"

        If _EnumerateFilesUseSearchpattern And Not IsNothing(strSearchPattern) Then
            ' Search pattern is giveb.
            strSearchPattern1 = strSearchPattern
        End If

        Dim strFile As String
        ' Nothing takes all files. Any other pattern, an empty one included, goes through Like,
        ' which ignores case under Option Compare Text.
        If IsNothing(strSearchPattern) Then
            ' All files.

            For Each strFile In System.IO.Directory.EnumerateFiles(strDir, strSearchPattern1)

                ' Add file.
                lstFile1.Add(strFile)

                ' Increase files count.
                Interlocked.Increment(_FilesCount)

                If Not _ProgressChangedEventArgs Is Nothing Then
                    ' Show progress (Form may collapses at intervalls blocked by the compute-intensive section).
                    _ProgressChangedEventArgs.ProgressFileCount = _FilesCount
                End If

                If Not _Po Is Nothing Then
                    ' Check whether timout oder other faktors are requesting a cancellation.
                    If _Po.CancellationToken.IsCancellationRequested Then
                        ' Is cancelled.
                        _Po.CancellationToken.ThrowIfCancellationRequested()
                    End If
                End If
            Next
        Else
            ' Seach pattern.

            For Each strFile1 As String In System.IO.Directory.EnumerateFiles(strDir, strSearchPattern1)
                ' Get the filename.
                strFile = IO.Path.GetFileName(strFile1)
                If strFile Like strSearchPattern Then
                    ' Seach pattern.

                    ' Add file.
                    lstFile1.Add(strFile1)

                    ' Increase files count.
                    Interlocked.Increment(_FilesCount)

                    If Not _ProgressChangedEventArgs Is Nothing Then
                        ' Show progress (Form may collapses at intervalls blocked by the compute-intensive section).
                        _ProgressChangedEventArgs.ProgressFileCount = _FilesCount
                    End If

                End If

                If Not _Po Is Nothing Then
                    ' Check whether timout oder other faktors are requesting a cancellation.
                    If _Po.CancellationToken.IsCancellationRequested Then
                        ' Is cancelled.
                        _Po.CancellationToken.ThrowIfCancellationRequested()
                    End If
                End If
            Next
        End If

        ' Files are gathered locally and merged once per directory, so the lock on the shared
        ' lstFile is held briefly.
        SyncLock _lockThisFiles
            ' Add file list to root file list.
            lstFile.AddRange(lstFile1)
        End SyncLock
    End Sub


    ''' <summary>
    ''' Add files from directory to list.
    ''' </summary>
    ''' <param name="strDir"></param>
    ''' <param name="strSearchPattern"></param>
    ''' <param name="lstFile"></param>
    Private Sub GetFileSubList(strDir As String, strSearchPattern As String, lstFile As List(Of String))

        ' Local list.
        Dim lstFile1 As New List(Of String)

        ' Default.
        Dim strSearchPattern1 As String = "*"

        If _EnumerateFilesUseSearchpattern And Not IsNothing(strSearchPattern) Then
            ' Search pattern is giveb.
            strSearchPattern1 = strSearchPattern
        End If

        Dim strFile As String
        ' Same filtering as GetFileSubListParallel. The merge at the end takes no lock, and this
        ' routine is only called from the sequential loop in GetFileList1.
        If IsNothing(strSearchPattern) Then
            ' All files.

            For Each strFile In System.IO.Directory.EnumerateFiles(strDir, strSearchPattern1)

                ' Add file.
                lstFile1.Add(strFile)

                ' Increase files count.
                _FilesCount += 1

                If Not _ProgressChangedEventArgs Is Nothing Then
                    ' Show progress (Form may collapses at intervalls blocked by the compute-intensive section).
                    _ProgressChangedEventArgs.ProgressFileCount = _FilesCount
                End If

                If Not _Po Is Nothing Then
                    ' Check whether timout oder other faktors are requesting a cancellation.
                    If _Po.CancellationToken.IsCancellationRequested Then
                        ' Is cancelled.
                        _Po.CancellationToken.ThrowIfCancellationRequested()
                    End If
                End If
            Next
        Else
            ' Seach pattern.

            For Each strFile1 As String In System.IO.Directory.EnumerateFiles(strDir, strSearchPattern1)
                ' Get the filename.
                strFile = IO.Path.GetFileName(strFile1)
                If strFile Like strSearchPattern Then
                    ' Seach pattern.

                    ' Add file.
                    lstFile1.Add(strFile1)

                    ' Increase files count.
                    _FilesCount += 1

                    If Not _ProgressChangedEventArgs Is Nothing Then
                        ' Show progress (Form may collapses at intervalls blocked by the compute-intensive section).
                        _ProgressChangedEventArgs.ProgressFileCount = _FilesCount
                    End If

                End If

                If Not _Po Is Nothing Then
                    ' Check whether timout oder other faktors are requesting a cancellation.
                    If _Po.CancellationToken.IsCancellationRequested Then
                        ' Is cancelled.
                        _Po.CancellationToken.ThrowIfCancellationRequested()
                    End If
                End If
            Next
        End If

        ' Add file list to root file list.
        lstFile.AddRange(lstFile1)
    End Sub

    ''' <summary>
    ''' Add files from directory to list. DOS version. Get file search pattern and filenames.
    ''' </summary>
    ''' <param name="strDir">Directory to search.</param>
    ''' <param name="strSearchPattern">Search pattern.</param>
    ''' <param name="lstFile">File list.</param>
    Private Sub GetFileSubListVb(strDir As String, strSearchPattern As String, lstFile As List(Of String))

        ' Local list.
        Dim lstFile1 As New List(Of String)

        ' Use search pattern if given otherwise copy all files.

        Dim strDir1 As String = strDir
        Dim strFileMask As String = strSearchPattern

        ' Unlike the Normal routines, Nothing or an empty pattern becomes "*.*" and is handed to
        ' Dir. No Like test follows, so file-system wildcard rules alone decide the matches.
        If String.IsNullOrEmpty(strFileMask) Then
            strFileMask = "*.*"
        End If

        ' File.
        Dim strFile As String = String.Empty
        Dim strMatch As String

        ' Add closing backslash to path, if not found.
        strDir1 = System.IO.Path.Combine(strDir1, strFileMask)

        ' Get first filename
        strMatch = Microsoft.VisualBasic.Dir(strDir1, FileAttribute.Normal)

        ' The GetAttr test keeps only plain files, and "." and ".." are skipped before GetAttr is
        ' called on them.
        Do While Len(strMatch) <> 0

            ' Don't retract file for the current And the all over directory.
            If (strMatch <> "." And strMatch <> "..") Then
                ' Add filename to path.
                strFile = System.IO.Path.Combine(strDir, strMatch)

                ' Is 'Directory' attribut set?
                If (Microsoft.VisualBasic.GetAttr(strFile) And FileAttribute.Directory) = 0 Then
                    ' Add filename to list.
                    lstFile1.Add(strFile)

                    ' Increase files count.
                    _FilesCount += 1

                    If Not _ProgressChangedEventArgs Is Nothing Then
                        ' Show progress (Form may collapses at intervalls blocked by the compute-intensive section).
                        _ProgressChangedEventArgs.ProgressFileCount = _FilesCount
                    End If

                End If
            End If

            If Not _Po Is Nothing Then
                ' Check whether timout oder other faktors are requesting a cancellation.
                If _Po.CancellationToken.IsCancellationRequested Then
                    ' Is cancelled.
                    _Po.CancellationToken.ThrowIfCancellationRequested()
                End If
            End If

            ' Get next filename
            strMatch = Microsoft.VisualBasic.Dir$()

        Loop

        ' Add file list to root file list.
        lstFile.AddRange(lstFile1)
    End Sub

    ''' <summary>
    ''' Add files from directory to list. DOS Parallel version. Get file search pattern and filenames.
    ''' </summary>
    ''' <param name="strDir">Directory to search.</param>
    ''' <param name="strSearchPattern">Search pattern.</param>
    ''' <param name="lstFile">File list.</param>
    Private Sub GetFileSubListVbParallel(strDir As String, strSearchPattern As String, lstFile As List(Of String))

        ' Local list.
        Dim lstFile1 As New List(Of String)

        ' Use search pattern if given otherwise copy all files.

        Dim strDir1 As String = strDir
        Dim strFileMask As String = strSearchPattern

        ' Same default as GetFileSubListVb: an empty or Nothing pattern becomes "*.*" for Dir.
        If String.IsNullOrEmpty(strFileMask) Then
            strFileMask = "*.*"
        End If

        ' File.
        Dim strFile As String = String.Empty
        Dim strMatch As String

        ' Add closing backslash to path, if not found.
        strDir1 = System.IO.Path.Combine(strDir1, strFileMask)

        ' Get first filename
        strMatch = Microsoft.VisualBasic.Dir(strDir1, FileAttribute.Normal)

        Do While Len(strMatch) <> 0

            ' Don't retract file for the current And the all over directory.
            If (strMatch <> "." And strMatch <> "..") Then
                ' Add filename to path.
                strFile = System.IO.Path.Combine(strDir, strMatch)

                ' Is 'Directory' attribut set?
                If (Microsoft.VisualBasic.GetAttr(strFile) And FileAttribute.Directory) = 0 Then
                    ' Add filename to list.
                    lstFile1.Add(strFile)

                    ' Increase files count.
                    Interlocked.Increment(_FilesCount)

                    If Not _ProgressChangedEventArgs Is Nothing Then
                        ' Show progress (Form may collapses at intervalls blocked by the compute-intensive section).
                        _ProgressChangedEventArgs.ProgressFileCount = _FilesCount
                    End If

                End If
            End If

            If Not _Po Is Nothing Then
                ' Check whether timout oder other faktors are requesting a cancellation.
                If _Po.CancellationToken.IsCancellationRequested Then
                    ' Is cancelled.
                    _Po.CancellationToken.ThrowIfCancellationRequested()
                End If
            End If

            ' Get next filename
            strMatch = Microsoft.VisualBasic.Dir$()

        Loop

        ' lstFile is shared across the parallel loop in GetFileList1, so the merge runs under the
        ' file lock.
        SyncLock _lockThisFiles
            ' Add file list to root file list.
            lstFile.AddRange(lstFile1)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Add files from directory to list. API version.
    ''' </summary>
    ''' <param name="strDir"></param>
    ''' <param name="strSearchPattern"></param>
    ''' <param name="lstFile"></param>
    Private Sub GetFileSubListApi(strDir As String, strSearchPattern As String, lstFile As List(Of String))

        ' Local list.
        Dim lstFile1 As New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)

        ' Use search pattern if given otherwise copy all files.

        Dim strFileMask As String = strSearchPattern

        ' As in the Dir routines, an empty or Nothing pattern becomes "*.*", and FindFirstFile
        ' alone applies the mask.
        If String.IsNullOrEmpty(strFileMask) Then
            strFileMask = "*.*"
        End If

        ' Get first filename
        Dim strDirSearch As String
        Dim findData As NativeMethods.WIN32_FIND_DATA
        Dim handle As IntPtr
        Dim strFile As String = String.Empty
        Dim strFiles As New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)

        ' Add search pattern and closing backslash to path (if not found, Combine avoids double ".." ).
        strDirSearch = System.IO.Path.Combine(strDir, strFileMask)

        findData = New NativeMethods.WIN32_FIND_DATA
        handle = NativeMethods.FindFirstFile(strDirSearch, findData)

        ' An invalid handle, which includes a mask that matches nothing, adds no files and records
        ' no error, unlike the API directory walk.
        If handle <> NativeMethods.INVALID_HANDLE_VALUE Then
            Try
                Do
                    ' Every entry without the directory bit counts, hidden and system files included.
                    ' "." and ".." carry the bit and drop out here. lstFile1 is a case-insensitive
                    ' SortedSet, so files reach lstFile sorted by full path.
                    If (findData.dwFileAttributes And NativeMethods.FILE_ATTRIBUTE_DIRECTORY) = 0 Then
                        ' Is 'Directory' attribut not set?

                        ' Add filename to path.
                        strFile = System.IO.Path.Combine(strDir, findData.cFileName)

                        ' Add filename to list.
                        lstFile1.Add(strFile)

                        ' Increase files count.
                        _FilesCount += 1

                        If Not _ProgressChangedEventArgs Is Nothing Then
                            ' Show progress (Form may collapses at intervalls blocked by the compute-intensive section).
                            _ProgressChangedEventArgs.ProgressFileCount = _FilesCount
                        End If

                    End If

                    If Not _Po Is Nothing Then
                        ' Check whether timout oder other faktors are requesting a cancellation.
                        If _Po.CancellationToken.IsCancellationRequested Then
                            ' Is cancelled.
                            _Po.CancellationToken.ThrowIfCancellationRequested()
                        End If
                    End If
                Loop While NativeMethods.FindNextFile(handle, findData)
            Finally
                ' Reached when FindNextFile reports the end or the loop throws. The handle is valid
                ' here because INVALID_HANDLE_VALUE was ruled out above.
                NativeMethods.FindClose(handle)
            End Try
        End If

        ' Add file list to root file list.
        lstFile.AddRange(lstFile1)
    End Sub

    ''' <summary>
    ''' Add files from directory to list. API Parallel version.
    ''' </summary>
    ''' <param name="strDir"></param>
    ''' <param name="strSearchPattern"></param>
    ''' <param name="lstFile"></param>
    Private Sub GetFileSubListApiParallel(strDir As String, strSearchPattern As String, lstFile As List(Of String))

        ' Local list.
        Dim lstFile1 As New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)

        ' Use search pattern if given otherwise copy all files.

        Dim strFileMask As String = strSearchPattern

        If String.IsNullOrEmpty(strFileMask) Then
            strFileMask = "*.*"
        End If

        ' Get first filename
        Dim strDirSearch As String
        Dim findData As NativeMethods.WIN32_FIND_DATA
        Dim handle As IntPtr
        Dim strFile As String = String.Empty
        Dim strFiles As New SortedSet(Of String)(StringComparer.OrdinalIgnoreCase)

        ' Add search pattern and closing backslash to path (if not found, Combine avoids double ".." ).
        strDirSearch = System.IO.Path.Combine(strDir, strFileMask)

        findData = New NativeMethods.WIN32_FIND_DATA
        handle = NativeMethods.FindFirstFile(strDirSearch, findData)

        ' Same handling as GetFileSubListApi: no match or a failed open adds nothing and records
        ' nothing.
        If handle <> NativeMethods.INVALID_HANDLE_VALUE Then
            Try
                Do
                    If (findData.dwFileAttributes And NativeMethods.FILE_ATTRIBUTE_DIRECTORY) = 0 Then
                        ' Is 'Directory' attribut not set?

                        ' Add filename to path.
                        strFile = System.IO.Path.Combine(strDir, findData.cFileName)

                        ' Add filename to list.
                        lstFile1.Add(strFile)

                        ' Increase files count.
                        Interlocked.Increment(_FilesCount)

                        If Not _ProgressChangedEventArgs Is Nothing Then
                            ' Show progress (Form may collapses at intervalls blocked by the compute-intensive section).
                            _ProgressChangedEventArgs.ProgressFileCount = _FilesCount
                        End If

                    End If

                    If Not _Po Is Nothing Then
                        ' Check whether timout oder other faktors are requesting a cancellation.
                        If _Po.CancellationToken.IsCancellationRequested Then
                            ' Is cancelled.
                            _Po.CancellationToken.ThrowIfCancellationRequested()
                        End If
                    End If
                Loop While NativeMethods.FindNextFile(handle, findData)
            Finally
                NativeMethods.FindClose(handle)
            End Try
        End If

        ' lstFile is shared across the parallel loop, so each directory's sorted batch is added
        ' under the file lock.
        SyncLock _lockThisFiles
            ' Add file list to root file list.
            lstFile.AddRange(lstFile1)
        End SyncLock
    End Sub

End Class
