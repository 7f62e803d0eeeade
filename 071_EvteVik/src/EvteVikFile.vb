' Gathers files and directories from one or more search roots by handing the walk to a shared
' EvteVikFileSearch object and then merging the per-root results it holds. The five-argument
' GetFiles appends root items to FileSearches and calls the four-argument overload, which runs
' GetFiles2 and turns any collected exceptions into message text. Items stay in FileSearches
' across calls, so repeated calls add to earlier roots. The Files, Dirs, StdDirs and FilesCount
' properties read that list afterwards. When a MyTask is given, a timer reports progress while the
' search runs.
Imports System.IO
Imports System.Threading
Imports SolmeFen
Public Class EvteVikFile
    Private _FileSearch As EvteVikFileSearch = Nothing

    Public Sub New()
        _FileSearch = New EvteVikFileSearch
    End Sub

    Public Property FileSearch() As EvteVikFileSearch
        Get
            Return _FileSearch
        End Get
        Set(ByVal value As EvteVikFileSearch)
            _FileSearch = value
        End Set
    End Property

    ''' <summary>
    ''' Adds up the per-item file counts without building the merged list that Files builds.
    ''' </summary>
    Public ReadOnly Property FilesCount() As Integer
        Get
            Dim Count As Integer = 0
            For Each fsi As EvteVikFileSearchItem In _FileSearch.FileSearches
                Count += fsi.Files.Count
            Next
            Return Count
        End Get
    End Property

    ''' <summary>
    ''' Concatenates every item's files and sorts the result; a file found under two overlapping
    ''' roots appears twice.
    ''' </summary>
    Public ReadOnly Property Files() As List(Of String)
        Get
            Dim FileList As New List(Of String)
            For Each fsi As EvteVikFileSearchItem In _FileSearch.FileSearches
                FileList.AddRange(fsi.Files)
            Next
            FileList.Sort()
            Return FileList
        End Get
    End Property

    Public ReadOnly Property Dirs() As List(Of String)
        Get
            Dim DirList As New List(Of String)
            For Each fsi As EvteVikFileSearchItem In _FileSearch.FileSearches
                DirList.AddRange(fsi.Dirs)
            Next
            DirList.Sort()
            Return DirList
        End Get
    End Property

    ''' <summary>
    ''' For an existing root searched with "*.*", the item's own Dirs are used. For any other
    ''' pattern, the list gets the root plus the parent folder of each matched file. For example,
    ''' root C:\a with pattern *.txt and matches C:\a\x.txt and C:\a\b\y.txt gives C:\a and C:\a\b.
    ''' A root whose status is not Exists is listed as given.
    ''' </summary>
    Public ReadOnly Property StdDirs() As List(Of String)
        Get
            Dim DirList As New List(Of String)
            For Each fsi As EvteVikFileSearchItem In _FileSearch.FileSearches
                If fsi.RootStatus = enumRootStatus.Exists Then
                    If fsi.SearchPattern = "*.*" Then
                        DirList.AddRange(fsi.Dirs)
                    Else
                        If DirList.IndexOf(fsi.Root) = -1 Then
                            DirList.Add(fsi.Root)
                        End If
                        Dim tmpDir As String = String.Empty
                        For Each file As String In fsi.Files
                            tmpDir = Path.GetDirectoryName(file)
                            If DirList.IndexOf(tmpDir) = -1 Then
                                DirList.Add(tmpDir)
                            End If
                        Next
                    End If
                Else
                    DirList.Add(fsi.Root)
                End If
            Next
            DirList.Sort()
            Return DirList
        End Get
    End Property

    ''' <summary>
    ''' A root containing ";" is split, and Distinct drops repeats, so "a;b;a" becomes items for a
    ''' and b. Empty pieces, such as the one after a trailing ";", still become items. Every item
    ''' shares the same depth and pattern.
    ''' </summary>
    Public Function GetFiles(ByVal objMyTask As MyTask, ByVal root As String, ByVal depth As Integer, ByVal searchPattern As String, ByVal fileSearchMode As enumFileSearchMode, ByRef retVal As Boolean, ByRef msg As String) As Boolean
        If root.IndexOf(";") = -1 Then
            _FileSearch.FileSearches.Add(New EvteVikFileSearchItem(root, depth, searchPattern))
        Else
            Dim DirList() As String = root.Split(";"c).Distinct.ToArray
            For Each Dir As String In DirList
                _FileSearch.FileSearches.Add(New EvteVikFileSearchItem(Dir, depth, searchPattern))
            Next
        End If
        Return GetFiles(objMyTask, fileSearchMode, retVal, msg)
    End Function

    Public Function GetFiles(ByVal objMyTask As MyTask, ByVal fileSearchMode As enumFileSearchMode, ByRef retVal As Boolean, ByRef msg As String) As Boolean
        Dim UT As Timer = Nothing

        Try
            Dim sw0 As New Stopwatch

            Dim sw1 As New Stopwatch
            Dim sw2 As New Stopwatch
            Dim sw3 As New Stopwatch
            Dim sw4 As New Stopwatch

            Dim msgI As String = String.Empty

            sw0.Start()
            sw1.Start()

            _FileSearch.FileSearchMode = fileSearchMode

            If objMyTask IsNot Nothing Then
                ' Task.CurrentId is Nothing outside a running Task, so .Value throws there; the
                ' Catch below turns that into a False result.
                Dim intTaskId As Integer = Task.CurrentId.Value
                Dim Cts As CancellationTokenSource = objMyTask.Cts
                Dim Prog As IProgress(Of LorvotroProgressChangedEventArgs) = objMyTask.Prog

                ' The task's progress args are looked up by the current task id. The search
                ' updates this same object, and the timer reports it.
                _FileSearch.ProgressChangedEventArgs = objMyTask(intTaskId)
                ' Ensures the GetProgress and LongRunning flags are set without clearing any flags
                ' already present.
                If (_FileSearch.ProgressChangedEventArgs.ProgressState And enumLorvotroProgressState.GetProgress) <> enumLorvotroProgressState.GetProgress _
                            Then _FileSearch.ProgressChangedEventArgs.ProgressState = _FileSearch.ProgressChangedEventArgs.ProgressState Or enumLorvotroProgressState.GetProgress
                If (_FileSearch.ProgressChangedEventArgs.ProgressState And enumLorvotroProgressState.LongRunning) <> enumLorvotroProgressState.LongRunning _
                            Then _FileSearch.ProgressChangedEventArgs.ProgressState = _FileSearch.ProgressChangedEventArgs.ProgressState Or enumLorvotroProgressState.LongRunning
                If _FileSearch.ProgressChangedEventArgs.ProgressText.Length = 0 Then _FileSearch.ProgressChangedEventArgs.ProgressText = "SearchFiles"
                _FileSearch.ProgressChangedEventArgs.ProgressFileCount = 0

                _FileSearch.Cts = Cts
                _FileSearch.Progress = Prog
                ' The first report comes after 100 ms and then every 100 ms, on a thread-pool
                ' thread, while GetFiles2 runs.
                UT = New Timer(Sub()
                                   _FileSearch.Progress.Report(_FileSearch.ProgressChangedEventArgs)
                               End Sub, Nothing, 100, 100)
            End If

            sw2.Start()
            _FileSearch.GetFiles2()
            sw2.Stop()
            ' The timer is disposed right after the search, before the results are processed.
            If UT IsNot Nothing Then
                UT.Dispose()
                UT = Nothing
            End If

            sw3.Start()
            ' Each exception is flattened with its inner chain, and retVal is set to False. The
            ' exception texts are appended after the timing lines, and the function then returns
            ' False.
            If _FileSearch.Exeptions.Count > 0 Then
                Dim exl As New List(Of String)
                For Each ex As Exception In _FileSearch.Exeptions
                    exl.Add(GetInnerException(ex, True))
                Next
                retVal = False
                If msgI.Length > 0 Then msgI &= vbCrLf
                msgI &= String.Join(vbCrLf, exl.ToArray)
            End If
            sw3.Stop()

            sw4.Start()
            sw4.Stop()

            sw0.Stop()

            ' Elapsed times are placed at the top of msg, and the caller's incoming msg is kept
            ' after "MSG: ".
            msg = String.Format("sw1: {2} {0}sw2: {3} {0}sw3: {4} {0}sw4: {5} {0}sw0: {1} {0}MSG: {6}", vbCrLf, sw0.ElapsedMilliseconds, sw1.ElapsedMilliseconds, sw2.ElapsedMilliseconds, sw3.ElapsedMilliseconds, sw4.ElapsedMilliseconds, msg)
            If msgI.Length > 0 Then
                msg &= vbCrLf & msgI
                Return False
            End If
            Return True
        Catch ex As Exception
            ' Only the exception's own message is returned here; the timing text is dropped.
            If UT IsNot Nothing Then UT.Dispose()
            retVal = False
            msg = ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' With bAll, each inner message goes on a new line indented one more space than the one
    ''' before: "Outer", " Inner", "  Innermost". Without bAll, only the innermost message is kept.
    ''' </summary>
    Private Function GetInnerException(ex As Exception, ByVal bAll As Boolean) As String
        Dim msg As String = String.Empty
        Dim i As Integer = 0
        Do While ex IsNot Nothing
            If bAll Then
                If msg.Length = 0 Then
                    msg &= ex.Message
                Else
                    i += 1 : msg &= vbCrLf & New String(CChar(" "), i) & ex.Message
                End If
            Else
                msg = ex.Message
            End If
            ex = ex.InnerException
        Loop
        Return msg
    End Function
End Class
