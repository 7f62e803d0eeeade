Imports System.IO
Imports System.IO.Compression
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography
Imports System.Threading

''' <summary>
''' The program's folders and settings files, path helpers, file and folder operations, file lists
''' and zip archives, shared by Camman, its plug-ins and its programs.
''' </summary>
Public Module EvteVik

#Region "Folders"
    ''' <summary>
    ''' Folder names that come from a build output or this layout's app folder, not from an install.
    ''' </summary>
    Private ReadOnly _BuildDirs As String() = {"bin", "debug", "release", "x86", "x64", "app", "net48"}

    Private ReadOnly Property IsUnix As Boolean
        Get
            Return Environment.OSVersion.Platform = PlatformID.Unix OrElse Environment.OSVersion.Platform = PlatformID.MacOSX
        End Get
    End Property

    Private Function DirCreate(ByVal strDir As String) As String
        If Not Directory.Exists(strDir) Then Directory.CreateDirectory(strDir)
        Return strDir
    End Function

    ''' <summary>
    ''' The folder of the running program, which also holds its plug-ins and programs.
    ''' </summary>
    Public Function AppDir() As String
        Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd(Path.DirectorySeparatorChar)
    End Function

    ''' <summary>
    ''' The running program's file.
    ''' </summary>
    Public Function AsmFile() As String
        Return If(Assembly.GetEntryAssembly(), Assembly.GetCallingAssembly()).Location
    End Function

    ''' <summary>
    ''' The name of the calling plug-in or program, so each one gets its own command keys and
    ''' settings files.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Function AsmName() As String
        Return Assembly.GetCallingAssembly().GetName().Name
    End Function

    ''' <summary>
    ''' The common documents folder. Where the system has none (Mono), the user's Documents folder.
    ''' </summary>
    Public Function ComDocsDir() As String
        Dim strDir As String = Environment.GetFolderPath(Environment.SpecialFolder.CommonDocuments)
        If strDir.Length = 0 Then strDir = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "Documents")
        Return strDir
    End Function

    ''' <summary>
    ''' The application's folder below the common documents folder, named after the install folder,
    ''' e.g. C:\Program Files\CAMMAN10 gives ComDocsDir\CAMMAN10. A build output folder gives CAMMAN.
    ''' </summary>
    Public Function ComDocsAppDir() As String
        Return DirCreate(ComDocsAppDirFromExeFile(Path.Combine(AppDir(), "Camman.exe")))
    End Function

    ''' <summary>
    ''' The ComDocsAppDir that belongs to the program file exeFile (e.g. of another install).
    ''' </summary>
    Public Function ComDocsAppDirFromExeFile(ByVal exeFile As String) As String
        Dim strName As String = Path.GetFileName(Path.GetDirectoryName(exeFile))
        If Array.IndexOf(_BuildDirs, strName.ToLower) > -1 Then strName = "CAMMAN"
        Return Path.Combine(ComDocsDir(), strName)
    End Function

    ''' <summary>
    ''' The folder that holds one folder per user.
    ''' </summary>
    Public Function ComDocsAppUsersDir() As String
        Return DirCreate(PathCombine(ComDocsAppDir(), "User"))
    End Function

    ''' <summary>
    ''' The current user's folder (layouts, user settings); created on first use.
    ''' </summary>
    Public Function ComDocsAppUserDir() As String
        Return DirCreate(PathCombine(ComDocsAppUsersDir(), Username))
    End Function

    ''' <summary>
    ''' The files a new user starts with. Not created: it exists only where it was filled.
    ''' </summary>
    Public Function ComDocsAppUserDefaultDir() As String
        Return PathCombine(ComDocsAppUsersDir(), "Default")
    End Function

    Public Function ComDocsAppBackUp() As String
        Return DirCreate(PathCombine(ComDocsAppDir(), "BackUp"))
    End Function

    ''' <summary>
    ''' The common application data folder. Under Mono that one is not writable for a user, so the
    ''' user's local application data folder stands for it.
    ''' </summary>
    Public Function ComAppDataDir() As String
        If IsUnix Then Return Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData)
        Return Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
    End Function

    ''' <summary>
    ''' The 32-bit program files folder; where the system has none (Mono), the folder above AppDir.
    ''' </summary>
    Public Function Pf32Dir() As String
        Dim strDir As String = Environment.GetEnvironmentVariable("ProgramFiles(x86)")
        If String.IsNullOrEmpty(strDir) Then strDir = Environment.GetEnvironmentVariable("ProgramFiles")
        If String.IsNullOrEmpty(strDir) Then strDir = Path.GetDirectoryName(AppDir())
        Return strDir
    End Function

    ''' <summary>
    ''' The 64-bit program files folder; where the system has none (Mono), the folder above AppDir.
    ''' </summary>
    Public Function Pf64Dir() As String
        Dim strDir As String = Environment.GetEnvironmentVariable("ProgramW6432")
        If String.IsNullOrEmpty(strDir) Then strDir = Environment.GetEnvironmentVariable("ProgramFiles")
        If String.IsNullOrEmpty(strDir) Then strDir = Path.GetDirectoryName(AppDir())
        Return strDir
    End Function

    Public Function TmpDir() As String
        Return Path.GetTempPath()
    End Function

    ''' <summary>
    ''' CAMMAN's own temporary folder (unpacked zip entries); Camman empties it when it closes.
    ''' </summary>
    Public Function TmpDirCam() As String
        Return DirCreate(Path.Combine(TmpDir(), "CAMMAN"))
    End Function

    ''' <summary>
    ''' The resource files beside the programs.
    ''' </summary>
    Public Function ResDir() As String
        Return Path.Combine(AppDir(), "Resources")
    End Function

    ''' <summary>
    ''' The recycle bin folder of a setting: placeholders replaced and the folder created. An empty
    ''' setting stays empty.
    ''' </summary>
    Public Function RecycleBinDirInitialize(ByVal strDir As String) As String
        strDir = PathReplacePlaceholder(strDir).Trim
        If strDir.Length > 0 Then DirCreate(strDir)
        Return strDir
    End Function
#End Region

#Region "Settings and data files"
    Private _Username As String = String.Empty

    ''' <summary>
    ''' The user whose folder and settings are used. Setting it empty makes it read the login name
    ''' again.
    ''' </summary>
    Public Property Username As String
        Get
            If _Username.Length = 0 Then _Username = Environment.UserName
            Return _Username
        End Get
        Set(value As String)
            _Username = If(value, String.Empty)
        End Set
    End Property

    ''' <summary>
    ''' With True the machine XML files carry the data connection key in their names.
    ''' </summary>
    Public Property MachineXmlWithDcKey As Boolean = False

    ''' <summary>
    ''' The calling plug-in's or program's settings for all users, ComDocsAppDir\&lt;asm&gt;.xml.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Function AllUserSettingsFile() As String
        Return PathCombine(ComDocsAppDir(), Assembly.GetCallingAssembly().GetName().Name & ".xml")
    End Function

    ''' <summary>
    ''' The calling plug-in's or program's settings for the current user.
    ''' </summary>
    <MethodImpl(MethodImplOptions.NoInlining)>
    Public Function UserSettingsFile() As String
        Return PathCombine(ComDocsAppUserDir(), Assembly.GetCallingAssembly().GetName().Name & ".xml")
    End Function

    ''' <summary>
    ''' Camman's settings, which its plug-ins and programs read too.
    ''' </summary>
    Public Function AllUserSettingsFileCam() As String
        Return PathCombine(ComDocsAppDir(), "Camman.xml")
    End Function

    Public Function AllSettingsFileLayoutCam() As String
        Return PathCombine(ComDocsAppDir(), "cammanLayout.xml")
    End Function

    ''' <summary>
    ''' The data connections file.
    ''' </summary>
    Public Function DcXml() As String
        Return PathCombine(ComDocsAppDir(), "Dc.xml")
    End Function

    Public Function DbStd() As String
        Return PathCombine(PathCombine(ComDocsAppDir(), "Db"), "Camman.accdb")
    End Function

    Public Function DbDemo() As String
        Return PathCombine(PathCombine(ComDocsAppDir(), "DEMO"), "CammanDemo.accdb")
    End Function

    ''' <summary>
    ''' The column layout (fields) file.
    ''' </summary>
    Public Function GetFileLayCols() As String
        Return PathCombine(ComDocsAppDir(), "LayCols.xml")
    End Function

    ''' <summary>
    ''' A grid layout file of the current user.
    ''' </summary>
    Public Function GetFileUg(ByVal fileName As String) As String
        Return PathCombine(ComDocsAppUserDir(), fileName & ".xml")
    End Function

    ''' <summary>
    ''' This workstation's file of a machine table, e.g. MachineLocal_PC1.xml, with the data
    ''' connection key when MachineXmlWithDcKey is set (MachineLocal_PC1_Std.xml).
    ''' </summary>
    Private Function GetFileMachine(ByVal strTable As String, ByVal strDcKey As String) As String
        Dim strName As String = strTable & "_" & Environment.MachineName
        If MachineXmlWithDcKey AndAlso Not String.IsNullOrEmpty(strDcKey) Then strName &= "_" & ReplaceFileNameInvalidChars2(strDcKey)
        Return PathCombine(ComDocsAppDir(), strName & ".xml")
    End Function

    Public Function GetFileMachineLocal(ByVal strDcKey As String) As String
        Return GetFileMachine("MachineLocal", strDcKey)
    End Function

    Public Function GetFileMachineLocalDnc(ByVal strDcKey As String) As String
        Return GetFileMachine("MachineLocalDnc", strDcKey)
    End Function

    Public Function GetFileMachineDirJob(ByVal strDcKey As String) As String
        Return GetFileMachine("MachineDirJob", strDcKey)
    End Function

    Public Function GetFileMachineDirNc(ByVal strDcKey As String) As String
        Return GetFileMachine("MachineDirNc", strDcKey)
    End Function

    Public Function GetFileMachineDirOpt(ByVal strDcKey As String) As String
        Return GetFileMachine("MachineDirOpt", strDcKey)
    End Function
#End Region

#Region "Paths"
    ''' <summary>
    ''' Joins two parts with one separator. An empty part gives the other; a rooted second part
    ''' stands alone.
    ''' </summary>
    Public Function PathCombine(ByVal path1 As String, ByVal path2 As String) As String
        If String.IsNullOrEmpty(path1) Then Return If(path2, String.Empty)
        If String.IsNullOrEmpty(path2) Then Return path1
        If Path.IsPathRooted(path2) AndAlso Not path2.StartsWith("\") Then Return path2
        Return path1.TrimEnd("\"c, "/"c) & Path.DirectorySeparatorChar & path2.TrimStart("\"c, "/"c)
    End Function

    ''' <summary>
    ''' Replaces the folder placeholders ($(AppPath), $(ComDocsAppPath), $(Temp) ...), the PEPS
    ''' placeholders (MelneNorPeps) and %VAR% variables.
    ''' </summary>
    Public Function PathReplacePlaceholder(ByVal strPath As String) As String
        If String.IsNullOrEmpty(strPath) OrElse (strPath.IndexOf("$(") = -1 AndAlso strPath.IndexOf("%") = -1) Then Return strPath
        Dim placeholders As New List(Of KeyValuePair(Of String, Func(Of String))) From {
            New KeyValuePair(Of String, Func(Of String))("$(AppPath)", AddressOf AppDir),
            New KeyValuePair(Of String, Func(Of String))("$(ComDocsPath)", AddressOf ComDocsDir),
            New KeyValuePair(Of String, Func(Of String))("$(ComDocsAppPath)", AddressOf ComDocsAppDir),
            New KeyValuePair(Of String, Func(Of String))("$(ComDocsAppUserPath)", AddressOf ComDocsAppUserDir),
            New KeyValuePair(Of String, Func(Of String))("$(ComAppDataPath)", AddressOf ComAppDataDir),
            New KeyValuePair(Of String, Func(Of String))("$(PfPath)", AddressOf Pf64Dir),
            New KeyValuePair(Of String, Func(Of String))("$(Pf32Path)", AddressOf Pf32Dir),
            New KeyValuePair(Of String, Func(Of String))("$(Pf64Path)", AddressOf Pf64Dir),
            New KeyValuePair(Of String, Func(Of String))("$(TmpPath)", AddressOf TmpDir),
            New KeyValuePair(Of String, Func(Of String))("$(Temp)", AddressOf TmpDir),
            New KeyValuePair(Of String, Func(Of String))("$(WinPath)", Function() Environment.GetFolderPath(Environment.SpecialFolder.Windows)),
            New KeyValuePair(Of String, Func(Of String))("$(UserName)", Function() Username)}
        For Each kvp In placeholders
            If strPath.IndexOf(kvp.Key, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                strPath = Replace(strPath, kvp.Key, kvp.Value.Invoke().TrimEnd("\"c, "/"c), 1, -1, CompareMethod.Text)
            End If
        Next
        strPath = MelneNorPeps.PathReplacePlaceholder(strPath)
        If strPath.IndexOf("%") > -1 Then strPath = Environment.ExpandEnvironmentVariables(strPath)
        ' Folders written as "$(Filename)\Job" take this system's separator, as zip entries and files do.
        Return strPath.Replace("\"c, Path.DirectorySeparatorChar)
    End Function

    ''' <summary>
    ''' The reverse of PathReplacePlaceholder for the program's own folders: a path below one of
    ''' them gets the placeholder in its place, so it becomes shorter.
    ''' </summary>
    Public Function PathInsertPlaceholder(ByVal strPath As String) As String
        If String.IsNullOrEmpty(strPath) Then Return strPath
        For Each kvp In New Dictionary(Of String, String) From {{"$(ComDocsAppUserPath)", ComDocsAppUserDir()}, {"$(ComDocsAppPath)", ComDocsAppDir()}, {"$(AppPath)", AppDir()}, {"$(TmpPath)", TmpDir()}}
            Dim strDir As String = kvp.Value.TrimEnd("\"c, "/"c)
            If strDir.Length > 0 AndAlso strPath.StartsWith(strDir, StringComparison.CurrentCultureIgnoreCase) Then Return kvp.Key & strPath.Substring(strDir.Length)
        Next
        Return strPath
    End Function

    ''' <summary>
    ''' Drops trailing backslashes and reduces repeated backslashes to one; the first two characters
    ''' stay, so "\\server" keeps its UNC start. "C:\\A\\\B\" gives "C:\A\B".
    ''' </summary>
    Public Function PathPurge(ByVal strPath As String) As String
        If strPath Is Nothing Then Return String.Empty
        strPath = strPath.TrimEnd("\"c)
        If strPath.Length <= 2 Then Return strPath
        Dim rest As String = strPath.Substring(2)
        While rest.IndexOf("\\") > -1
            rest = rest.Replace("\\", "\")
        End While
        Return strPath.Substring(0, 2) & rest
    End Function

    Private ReadOnly _InvalidPathChars As Char() = ("<>|""*?" & New String(Enumerable.Range(0, 32).Select(Function(i) ChrW(i)).ToArray)).ToCharArray
    Private ReadOnly _InvalidFileNameChars As Char() = _InvalidPathChars.Concat({":"c, "/"c, "\"c}).ToArray

    Private Function ReplaceChars(ByVal strVal As String, ByVal chars As Char()) As String
        If strVal Is Nothing Then Return String.Empty
        For Each c As Char In chars
            strVal = strVal.Replace(c, "_"c)
        Next
        Return strVal
    End Function

    ''' <summary>
    ''' Replaces each character that no Windows path may hold by "_".
    ''' </summary>
    Public Function ReplacePathInvalidChars(ByVal strPath As String) As String
        Return ReplaceChars(strPath, _InvalidPathChars)
    End Function

    ''' <summary>
    ''' Replaces each character that no Windows file name may hold (also \ / :) by "_".
    ''' </summary>
    Public Function ReplaceFileNameInvalidChars2(ByVal strFileName As String) As String
        Return ReplaceChars(strFileName, _InvalidFileNameChars)
    End Function

    Public Function HasPathInvalidChars(ByVal strPath As String) As Boolean
        Return strPath IsNot Nothing AndAlso strPath.IndexOfAny(_InvalidPathChars) > -1
    End Function

    ''' <summary>
    ''' True for a non-empty path without invalid characters that the system can resolve.
    ''' </summary>
    Public Function IsPathValid(ByVal strPath As String) As Boolean
        If String.IsNullOrEmpty(strPath) OrElse HasPathInvalidChars(strPath) Then Return False
        Try
            Path.GetFullPath(strPath)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' "nc;.txt;*.pdf" gives "*.nc;*.txt;*.pdf", the form Like patterns take.
    ''' </summary>
    Public Function GetExtentionsWithStarDot(ByVal strExts As String) As String
        If strExts Is Nothing Then Return String.Empty
        Dim lst As New List(Of String)
        For Each ext As String In strExts.Split({";"c, "|"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
            ext = ext.Trim
            ' A like-pattern with a folder or wildcards of its own (e.g. *\Kd_CAD_Zg\*) stays as it is.
            If ext.IndexOfAny({"\"c, "/"c, "?"c}) >= 0 OrElse ext.TrimStart("*"c).Contains("*") Then lst.Add(ext) : Continue For
            ext = ext.TrimStart("*"c).TrimStart("."c)
            If ext.Length > 0 Then lst.Add("*." & ext)
        Next
        Return String.Join(";", lst.ToArray)
    End Function

    ''' <summary>
    ''' True when the executable file is built for x64 (PE machine type).
    ''' </summary>
    Public Function CheckIsFile64Bit(ByVal sFile As String) As Boolean
        Using br As New BinaryReader(File.OpenRead(sFile))
            br.BaseStream.Seek(&H3C, SeekOrigin.Begin)
            br.BaseStream.Seek(br.ReadInt32() + 4, SeekOrigin.Begin)
            Dim machine As UShort = br.ReadUInt16()
            Return machine = &H8664US OrElse machine = &H200US
        End Using
    End Function

    ''' <summary>
    ''' The target of a Windows shortcut (.lnk): the local base path of its link info.
    ''' </summary>
    Public Function ReadShortcut(ByVal lnk As String) As String
        Dim b As Byte() = File.ReadAllBytes(lnk)
        Dim flags As Integer = BitConverter.ToInt32(b, &H14)
        Dim pos As Integer = &H4C
        If (flags And 1) <> 0 Then pos += 2 + BitConverter.ToUInt16(b, pos)
        If (flags And 2) = 0 Then Return String.Empty
        Dim infoStart As Integer = pos
        Dim basePath As Integer = infoStart + BitConverter.ToInt32(b, infoStart + &H10)
        Dim e As Integer = Array.IndexOf(b, CByte(0), basePath)
        Return System.Text.Encoding.Default.GetString(b, basePath, e - basePath)
    End Function
#End Region

#Region "Files and folders"
    ''' <summary>
    ''' How long (ms) DirectoryExists waits for an unreachable drive or share.
    ''' </summary>
    Public Property DirectoryTimeout As Integer = 5000

    ''' <summary>
    ''' Directory.Exists with a time limit, so an unreachable share does not hang the caller.
    ''' status tells NotExists, Exists or Timeout.
    ''' </summary>
    Public Function DirectoryExists(ByVal strDir As String, Optional ByRef status As enumRootStatus = enumRootStatus.NotExists) As Boolean
        status = enumRootStatus.NotExists
        If String.IsNullOrEmpty(strDir) Then Return False
        Dim t As Task(Of Boolean) = Task.Run(Function() Directory.Exists(strDir))
        If Not t.Wait(DirectoryTimeout) Then
            status = enumRootStatus.Timeout
            Return False
        End If
        If t.Result Then status = enumRootStatus.Exists
        Return t.Result
    End Function

    ''' <summary>
    ''' File.Exists behind the same time limit for its folder.
    ''' </summary>
    Public Function FileExists(ByVal strFile As String, Optional ByRef status As enumRootStatus = enumRootStatus.NotExists) As Boolean
        If String.IsNullOrEmpty(strFile) Then Return False
        Return DirectoryExists(Path.GetDirectoryName(strFile), status) AndAlso File.Exists(strFile)
    End Function

    ''' <summary>
    ''' True when no file can be written into the folder.
    ''' </summary>
    Public Function DirectoryLocked(ByVal strDir As String) As Boolean
        Try
            Dim strFile As String = Path.Combine(strDir, Guid.NewGuid.ToString & ".tmp")
            File.WriteAllText(strFile, String.Empty)
            File.Delete(strFile)
            Return False
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Deletes the folder with all it holds.
    ''' </summary>
    Public Function DirectoryDelete(ByVal strDir As String) As Boolean
        Try
            If Directory.Exists(strDir) Then Directory.Delete(strDir, True)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes the folders that are empty, the deepest first, so emptied parents go too. Folders
    ''' that still hold something stay.
    ''' </summary>
    Public Sub DirectoriesDelete(ByVal dirs As List(Of String))
        If dirs Is Nothing Then Return
        For Each strDir As String In dirs.OrderByDescending(Function(d) d.Length)
            Try
                If Directory.Exists(strDir) AndAlso Not Directory.EnumerateFileSystemEntries(strDir).Any Then Directory.Delete(strDir)
            Catch ex As Exception
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Creates the folder of a file.
    ''' </summary>
    Public Function FileDirectoryCreate(ByVal strFile As String) As Boolean
        Dim strDir As String = Path.GetDirectoryName(strFile)
        If strDir.Length > 0 Then DirCreate(strDir)
        Return True
    End Function

    Public Function FileIsReadOnly(ByVal strFile As String) As Boolean
        Return File.Exists(strFile) AndAlso (File.GetAttributes(strFile) And FileAttributes.ReadOnly) = FileAttributes.ReadOnly
    End Function

    ''' <summary>
    ''' True when another process holds the file open.
    ''' </summary>
    Public Function FileInUse(ByVal strFile As String) As Boolean
        Try
            Using fs As New FileStream(strFile, FileMode.Open, FileAccess.ReadWrite, FileShare.None)
            End Using
            Return False
        Catch ex As IOException
            Return File.Exists(strFile)
        Catch ex As UnauthorizedAccessException
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes a file (also a read-only one). A missing file counts as deleted. showMsg shows the
    ''' error.
    ''' </summary>
    Public Function FileDelete(ByVal strFile As String, Optional ByVal showMsg As Boolean = False) As Boolean
        Try
            If File.Exists(strFile) Then
                File.SetAttributes(strFile, FileAttributes.Normal)
                File.Delete(strFile)
            End If
            Return True
        Catch ex As Exception
            If showMsg Then MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deletes the files; moveToRecycleBin sends them to the recycle bin (where the system has one),
    ''' secureDelete overwrites them first. Errors go to errors, or are thrown with
    ''' cancelWithException. Successful when all are gone.
    ''' </summary>
    Public Function FilesDelete(ByVal files As List(Of String), Optional ByVal moveToRecycleBin As Boolean = False, Optional ByVal secureDelete As Boolean = False,
                                Optional ByVal cancelWithException As Boolean = False, Optional ByRef errors As List(Of String) = Nothing) As enumCamIoStatus
        If errors Is Nothing Then errors = New List(Of String)
        Dim intErrors As Integer = errors.Count
        If files Is Nothing Then Return enumCamIoStatus.Successful
        For Each strFile As String In files
            Try
                If Not File.Exists(strFile) Then Continue For
                File.SetAttributes(strFile, FileAttributes.Normal)
                If secureDelete Then File.WriteAllBytes(strFile, New Byte(CInt(New FileInfo(strFile).Length) - 1) {})
                If moveToRecycleBin AndAlso Not IsUnix Then
                    FileIO.FileSystem.DeleteFile(strFile, FileIO.UIOption.OnlyErrorDialogs, FileIO.RecycleOption.SendToRecycleBin)
                Else
                    File.Delete(strFile)
                End If
            Catch ex As Exception
                If cancelWithException Then Throw
                errors.Add(String.Format("{0}: {1}", strFile, ex.Message))
            End Try
        Next
        Return If(errors.Count = intErrors, enumCamIoStatus.Successful, enumCamIoStatus.OperationError)
    End Function

    ''' <summary>
    ''' Copies files(0) to files(1), creating the target folder. overWrite replaces an existing
    ''' target; showMsg shows an error.
    ''' </summary>
    Public Function FileCopy(ByVal files As List(Of String), Optional ByVal showMsg As Boolean = False, Optional ByVal overWrite As Boolean = True) As Boolean
        Try
            FileDirectoryCreate(files(1))
            File.Copy(files(0), files(1), overWrite)
            Return True
        Catch ex As Exception
            If showMsg Then MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Copies a file over its target, as the FileCopy statement does.
    ''' </summary>
    Public Sub FileCopy(ByVal source As String, ByVal destination As String)
        File.Copy(source, destination, True)
    End Sub

    ''' <summary>
    ''' Moves files(0) to files(1) as FileCopy copies, then deletes the source.
    ''' </summary>
    Public Function FileMove(ByVal files As List(Of String), Optional ByVal showMsg As Boolean = False, Optional ByVal overWrite As Boolean = True) As Boolean
        Return FileCopy(files, showMsg, overWrite) AndAlso FileDelete(files(0), showMsg)
    End Function

    ''' <summary>
    ''' Copies each {source, target} pair; a source "zip;entry" is taken from the archive. An
    ''' existing target is replaced only with overWriteAll or overWrite, else it is listed in
    ''' errors. New targets are added to filesNew. Successful when every pair was copied.
    ''' </summary>
    Public Function FilesCopy(ByVal files As List(Of List(Of String)), ByVal overWriteAll As Boolean, ByVal overWrite As Boolean, ByVal errIterate As Boolean, ByVal errIgnore As Boolean,
                              ByVal errors As List(Of String), Optional ByVal filesNew As List(Of String) = Nothing) As enumCamIoStatus
        Return FilesCopyOrMove(files, overWriteAll Or overWrite, False, errors, filesNew)
    End Function

    ''' <summary>
    ''' As FilesCopy, deleting each source that was copied; an existing target is never replaced.
    ''' </summary>
    Public Function FilesMove(ByVal files As List(Of List(Of String)), ByVal skip As Boolean, ByVal dialogTitle As Boolean, ByVal dialogProgress As Boolean, ByVal dialogWarning As Boolean,
                              ByVal errors As List(Of String), Optional ByVal filesNew As List(Of String) = Nothing) As enumCamIoStatus
        Return FilesCopyOrMove(files, False, True, errors, filesNew)
    End Function

    Private Function FilesCopyOrMove(ByVal files As List(Of List(Of String)), ByVal overWrite As Boolean, ByVal move As Boolean,
                                     ByVal errors As List(Of String), ByVal filesNew As List(Of String)) As enumCamIoStatus
        If errors Is Nothing Then errors = New List(Of String)
        Dim intErrors As Integer = errors.Count
        If files Is Nothing Then Return enumCamIoStatus.Successful
        For Each pair As List(Of String) In files
            Dim strSrc As String = pair(0), strDst As String = pair(1)
            Try
                If File.Exists(strDst) AndAlso Not overWrite Then
                    errors.Add(String.Format("{0}: exists", strDst))
                    Continue For
                End If
                FileDirectoryCreate(strDst)
                Dim intSep As Integer = strSrc.IndexOf(";")
                If intSep > -1 Then
                    Using za As ZipArchive = ZipFile.OpenRead(strSrc.Substring(0, intSep))
                        ZipFind(za, strSrc.Substring(intSep + 1)).ExtractToFile(strDst, True)
                    End Using
                Else
                    If File.Exists(strDst) Then File.SetAttributes(strDst, FileAttributes.Normal)
                    File.Copy(strSrc, strDst, True)
                    If move Then File.Delete(strSrc)
                End If
                If filesNew IsNot Nothing Then filesNew.Add(strDst)
            Catch ex As Exception
                errors.Add(String.Format("{0}: {1}", strSrc, ex.Message))
            End Try
        Next
        Return If(errors.Count = intErrors, enumCamIoStatus.Successful, enumCamIoStatus.OperationError)
    End Function

    ''' <summary>
    ''' The MD5 hash of a file as 32 hex digits.
    ''' </summary>
    Public Function GetMD5HashFromFile(ByVal strFile As String) As String
        Using md5 As MD5 = MD5.Create, fs As FileStream = File.OpenRead(strFile)
            Return BitConverter.ToString(md5.ComputeHash(fs)).Replace("-", String.Empty).ToLower
        End Using
    End Function

    ''' <summary>
    ''' The files below strDir (depth 0: the folder only, -1: all levels, n: n levels) that match
    ''' searchPattern and, by file name, one of the Like patterns in likes (separated by ";" or "|").
    ''' Searched by EvteVikFileSearch in the given mode; a name that is no search method searches
    ''' normally.
    ''' </summary>
    Public Function GetFileListSearchPatternLike(ByVal strDir As String, ByVal depth As Integer, ByVal fileSearchMode As enumFileSearchMode,
                                                 ByVal searchPattern As String, ByVal likes As String) As List(Of String)
        If fileSearchMode < enumFileSearchMode.Normal OrElse fileSearchMode > enumFileSearchMode.ParallelwSp Then fileSearchMode = enumFileSearchMode.Normal
        Dim fileSearch As New EvteVikFile
        Dim retVal As Boolean = True
        Dim msg As String = String.Empty
        fileSearch.GetFiles(Nothing, strDir, depth, searchPattern, fileSearchMode, retVal, msg)
        Dim patterns As String() = If(likes, "*").ToLower.Split({";"c, "|"c}, StringSplitOptions.RemoveEmptyEntries)
        Return fileSearch.Files.Where(Function(f) patterns.Any(Function(p) Path.GetFileName(f).ToLower Like p.Trim)).ToList
    End Function
#End Region

#Region "Zip"
    ''' <summary>
    ''' The entry of an archive by name, ignoring case and "\" or "/"; Nothing if missing.
    ''' </summary>
    Private Function ZipFind(ByVal za As ZipArchive, ByVal strEntry As String) As ZipArchiveEntry
        strEntry = strEntry.Replace("\", "/").TrimStart("/"c)
        Return za.Entries.FirstOrDefault(Function(e) String.Equals(e.FullName.Replace("\", "/"), strEntry, StringComparison.OrdinalIgnoreCase))
    End Function

    ''' <summary>
    ''' The entry name of a file name inside an archive, e.g. "C:\a\job.zip\sub\p.nc" gives
    ''' "sub\p.nc"; other names stay.
    ''' </summary>
    Private Function ZipEntryName(ByVal strZipFile As String, ByVal strEntry As String) As String
        If strEntry.StartsWith(strZipFile & "\", StringComparison.OrdinalIgnoreCase) OrElse
           strEntry.StartsWith(strZipFile & "/", StringComparison.OrdinalIgnoreCase) Then Return strEntry.Substring(strZipFile.Length + 1)
        Return strEntry
    End Function

    ''' <summary>
    ''' True for an existing file that is a zip archive (starts with "PK").
    ''' </summary>
    Public Function IsZipFile(ByVal strFile As String) As Boolean
        If Not File.Exists(strFile) Then Return False
        Using fs As FileStream = File.OpenRead(strFile)
            Return fs.ReadByte() = &H50 AndAlso fs.ReadByte() = &H4B
        End Using
    End Function

    ''' <summary>
    ''' The entry names of an archive ("/" separated, folders end in "/").
    ''' </summary>
    Public Function ZipEntries(ByVal strZipFile As String) As List(Of String)
        Using za As ZipArchive = ZipFile.OpenRead(strZipFile)
            Return za.Entries.Select(Function(e) e.FullName).ToList
        End Using
    End Function

    ''' <summary>
    ''' The text of an entry; empty when the archive has no such entry.
    ''' </summary>
    Public Function ZipEntryToString(ByVal strZipFile As String, ByVal strEntry As String) As String
        Using za As ZipArchive = ZipFile.OpenRead(strZipFile)
            Dim ze As ZipArchiveEntry = ZipFind(za, ZipEntryName(strZipFile, strEntry))
            If ze Is Nothing Then Return String.Empty
            Using sr As New StreamReader(ze.Open())
                Return sr.ReadToEnd
            End Using
        End Using
    End Function

    Public Function ZipFileEntryToMs(ByVal strZipFile As String, ByVal strEntry As String) As MemoryStream
        Dim ms As New MemoryStream
        Using za As ZipArchive = ZipFile.OpenRead(strZipFile), s As Stream = ZipFind(za, ZipEntryName(strZipFile, strEntry)).Open()
            s.CopyTo(ms)
        End Using
        ms.Position = 0
        Return ms
    End Function

    ''' <summary>
    ''' For a file inside an archive ("C:\a\job.zip\sub\p.nc") the entry unpacked into strDir, else
    ''' the name itself.
    ''' </summary>
    Public Function GetFileIfZipFileEntry(ByVal strFullName As String, ByVal strDir As String) As String
        Dim intZip As Integer = strFullName.IndexOf(".zip\", StringComparison.OrdinalIgnoreCase)
        If intZip = -1 Then intZip = strFullName.IndexOf(".zip/", StringComparison.OrdinalIgnoreCase)
        If intZip = -1 Then Return strFullName
        Dim strZipFile As String = strFullName.Substring(0, intZip + 4)
        Dim strFile As String = PathCombine(strDir, Path.GetFileName(strFullName.Replace("\", "/")))
        Using za As ZipArchive = ZipFile.OpenRead(strZipFile)
            ZipFind(za, strFullName.Substring(intZip + 5)).ExtractToFile(strFile, True)
        End Using
        Return strFile
    End Function

    Private Sub ZipAdd(ByVal za As ZipArchive, ByVal strFile As String, ByVal strEntry As String)
        za.CreateEntryFromFile(strFile, strEntry.Replace("\", "/").TrimStart("/"c))
    End Sub

    ''' <summary>
    ''' Creates the archive from {file, entry} pairs, or {Nothing, entry, text} for text written
    ''' straight into it (NcData.xml). Errors go to errors; progress (with ProgressValue) counts the
    ''' entries. Successful when every entry was written, Cancel when cancelled.
    ''' </summary>
    Public Function ZipCompressDs(ByVal strZipFile As String, ByVal files As List(Of List(Of String)), ByVal errIterate As Boolean, ByVal errIgnore As Boolean,
                                  ByVal errors As List(Of String), Optional ByVal ct As CancellationToken = Nothing, Optional ByVal progress As Object = Nothing) As enumCamIoStatus
        If errors Is Nothing Then errors = New List(Of String)
        Dim intErrors As Integer = errors.Count
        FileDirectoryCreate(strZipFile)
        Using za As ZipArchive = ZipFile.Open(strZipFile, ZipArchiveMode.Create)
            For Each item As List(Of String) In files
                If ct.IsCancellationRequested Then Return enumCamIoStatus.Cancel
                Try
                    If item(0) Is Nothing Then
                        Using sw As New StreamWriter(za.CreateEntry(item(1).Replace("\", "/")).Open())
                            sw.Write(item(2))
                        End Using
                    Else
                        ZipAdd(za, item(0), item(1))
                    End If
                Catch ex As Exception
                    errors.Add(String.Format("{0}: {1}", If(item(0), item(1)), ex.Message))
                End Try
                If progress IsNot Nothing Then progress.ProgressValue += 1
            Next
        End Using
        Return If(errors.Count = intErrors, enumCamIoStatus.Successful, enumCamIoStatus.OperationError)
    End Function

    ''' <summary>
    ''' Unpacks {entry, target} pairs from the archive (an entry may be "zip;entry"); an existing
    ''' target is replaced only with overWriteAll or overWrite, else listed in errors.
    ''' </summary>
    Public Function ZipUncompressDb(ByVal strZipFile As String, ByVal files As List(Of List(Of String)), ByVal overWriteAll As Boolean, ByVal overWrite As Boolean,
                                    ByVal errIterate As Boolean, ByVal errIgnore As Boolean, ByVal errors As List(Of String)) As enumCamIoStatus
        If errors Is Nothing Then errors = New List(Of String)
        Dim intErrors As Integer = errors.Count
        Using za As ZipArchive = ZipFile.OpenRead(strZipFile)
            For Each pair As List(Of String) In files
                Dim strEntry As String = pair(0), strDst As String = pair(1)
                Try
                    If strEntry.IndexOf(";") > -1 Then strEntry = strEntry.Substring(strEntry.IndexOf(";") + 1)
                    If File.Exists(strDst) AndAlso Not (overWriteAll Or overWrite) Then
                        errors.Add(String.Format("{0}: exists", strDst))
                        Continue For
                    End If
                    FileDirectoryCreate(strDst)
                    ZipFind(za, ZipEntryName(strZipFile, strEntry)).ExtractToFile(strDst, True)
                Catch ex As Exception
                    errors.Add(String.Format("{0}: {1}", strEntry, ex.Message))
                End Try
            Next
        End Using
        Return If(errors.Count = intErrors, enumCamIoStatus.Successful, enumCamIoStatus.OperationError)
    End Function

    ''' <summary>
    ''' As ZipUncompressDb, run from a task (objMyTask may be Nothing).
    ''' </summary>
    Public Function ZipUncompressDb(ByVal objMyTask As SolmeFen.MyTask, ByVal strZipFile As String, ByVal files As List(Of List(Of String)), ByVal overWriteAll As Boolean, ByVal overWrite As Boolean,
                                    ByVal errIterate As Boolean, ByVal errIgnore As Boolean, ByVal errors As List(Of String)) As enumCamIoStatus
        If objMyTask IsNot Nothing AndAlso objMyTask.Cts IsNot Nothing AndAlso objMyTask.Cts.IsCancellationRequested Then Return enumCamIoStatus.Cancel
        Return ZipUncompressDb(strZipFile, files, overWriteAll, overWrite, errIterate, errIgnore, errors)
    End Function

    ''' <summary>
    ''' Packs files; each entry is named by its path below the first of the folders that holds it,
    ''' else by its file name.
    ''' </summary>
    Private Function ZipCompressBelow(ByVal files As List(Of String), ByVal strZipFile As String, ByVal dirs As String()) As Boolean
        If File.Exists(strZipFile) Then File.Delete(strZipFile)
        FileDirectoryCreate(strZipFile)
        Using za As ZipArchive = ZipFile.Open(strZipFile, ZipArchiveMode.Create)
            For Each strFile As String In files
                Dim strEntry As String = Path.GetFileName(strFile)
                For Each strDir As String In dirs
                    If Not String.IsNullOrEmpty(strDir) AndAlso strFile.StartsWith(strDir.TrimEnd("\"c, "/"c) & Path.DirectorySeparatorChar, StringComparison.OrdinalIgnoreCase) Then
                        strEntry = strFile.Substring(strDir.TrimEnd("\"c, "/"c).Length + 1)
                        Exit For
                    End If
                Next
                ZipAdd(za, strFile, strEntry)
            Next
        End Using
        Return True
    End Function

    ''' <summary>
    ''' Packs a job's files, named below its job, NC or option folder.
    ''' </summary>
    Public Function ZipCompress2(ByVal files As List(Of String), ByVal strZipFile As String, ByVal dirJob As String, ByVal dirNc As String, ByVal dirOpt As String) As Boolean
        Return ZipCompressBelow(files, strZipFile, {dirJob, dirNc, dirOpt})
    End Function

    ''' <summary>
    ''' Packs files, named below strSourceDir.
    ''' </summary>
    Public Function ZipCompress3(ByVal files As List(Of String), ByVal strZipFile As String, ByVal strSourceDir As String) As Boolean
        Return ZipCompressBelow(files, strZipFile, {strSourceDir})
    End Function

    ''' <summary>
    ''' Packs files (path, entry name) under their entry names; an empty entry name is the file name.
    ''' </summary>
    Public Function ZipCompress4(ByVal files As Dictionary(Of String, String), ByVal strZipFile As String) As Boolean
        If File.Exists(strZipFile) Then File.Delete(strZipFile)
        FileDirectoryCreate(strZipFile)
        Using za As ZipArchive = ZipFile.Open(strZipFile, ZipArchiveMode.Create)
            For Each kv As KeyValuePair(Of String, String) In files
                ZipAdd(za, kv.Key, If(String.IsNullOrEmpty(kv.Value), Path.GetFileName(kv.Key), kv.Value))
            Next
        End Using
        Return True
    End Function
#End Region

End Module
