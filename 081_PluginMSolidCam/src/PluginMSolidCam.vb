' Drives a CAD/CAM host application from a plug-in entry point. Open, Copy and Copy2 each reload
' the settings files, parse the argument string into key/value pairs and pick a mode from the
' "mode" argument. They then fill shared fields from mode-specific setting keys (ProgID,
' executable path, process name, working directory, startup delay, timeout, cRef flag) and hand
' control to the routine for that mode. All state lives in Shared fields, so the mode routines
' read their inputs from these fields rather than from parameters, and any field an entry point
' does not assign keeps what an earlier call left. The private helpers supply NC export
' extensions, property values taken from the CAM data set, deletion of NC output files, a COM
' automation instance and its release, and a temporary-folder lookup in the current user's
' registry.
Imports System.Globalization
Imports System.IO
Imports System.Threading
Imports MelneNor
Imports MelneNorGidsData
Imports EvteVik
Imports EvteVik.EvteVik
Imports MelneNorSettings
Imports Microsoft.Win32

Partial Public Class PluginMSolidCam

#Region "Private Member"

    Private Const swFileLocationsDocumentTemplates As Integer = 6
    Private Shared _cmd As String = ""
    ''' <summary>
    ''' Starts as an empty dictionary, so GetMode returns the default mode even before any entry
    ''' point has parsed arguments.
    ''' </summary>
    Private Shared _args As Dictionary(Of String, String) = New Dictionary(Of String, String)()
    Private Shared _ScProgId As String
    Private Shared _ProgId As String
    Private Shared _programPath As String
    Private Shared _app As String
    Private Shared _workingDirectory As String
    ''' <summary>
    ''' _filePath, _fileExtension and _fileDirectory describe the source document; the extension is
    ''' stored lower-cased so later comparisons, such as against _supportedExtensions, need no case
    ''' handling.
    ''' </summary>
    Private Shared _filePath As String
    Private Shared _fileExtension As String
    Private Shared _fileDirectory As String
    Private Shared _copyPath As String
    Private Shared _dstFileExtension As String
    Private Shared _cRef As Boolean
    Private Shared _startupDelay As Integer
    Private Shared _timeoutMs As Integer
    Private Shared _mode As enumMode
    Private Shared _templatePath As String
    Private Shared _camDataSet As DataSet
    Private Shared _lstCamFilesCopy As List(Of List(Of String))
    ''' <summary>
    ''' Empty until Copy or Copy2 calls GetNcExts; RemoveNcFiles treats an empty value as nothing to
    ''' delete.
    ''' </summary>
    Private Shared _ncExts As String = ""
    ''' <summary>
    ''' COM automation object created by GetScApp from _ScProgId and held by all calls until
    ''' ReleaseScAppCOMReference clears it.
    ''' </summary>
    Private Shared _scApp As Object = Nothing
    Private Shared _supportedExtensions As List(Of String)
    Private Shared _ivApp As Object = Nothing
    Private Shared _inventorExtensions As List(Of String)
    Private Shared _swApp As Object = Nothing
    Private Shared _solidWorksExtensions As List(Of String)
    Private Shared _sdApp As Object = Nothing

#End Region

#Region "Public Methods"

    '**************************************************************************************************
    ' JOBJ
    '**************************************************************************************************
    Public Shared Function Open(ByVal Args As String, ByVal File As String, ByVal Template As String, ByVal dsCam As DataSet) As Integer
        ' Any exception from settings loading, path resolution or the mode routine is caught
        ' below, shown in a critical message box and reported as 0; 1 means the selected routine
        ' returned without throwing.
        Try
            ' Settings are read fresh on every call, and SettingsDefault is applied to
            ' GeneralSettings before any of its values are read below.
            clsGlobal.CamSettings = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFileCam)
            clsGlobal.GeneralSettings = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile)
            clsAllUserSettings.SettingsDefault(clsGlobal.GeneralSettings)
            clsGlobal.UserSettings = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.UserSettingsFile)
            _cmd = Args
            ' _args must be filled before GetMode, which reads only this dictionary; a parsed
            ' "mode" value of "iv", for example, selects enumMode.Inventor.
            _args = Common.GetCommandLineArgs(_cmd)
            _mode = GetMode()
            '-------------------
            _filePath = File
            ' Lower-casing makes ".PRZ" and ".prz" equal for later comparisons; Path.GetExtension
            ' yields an empty string for a name without an extension.
            _fileExtension = Path.GetExtension(_filePath).ToLower()
            _fileDirectory = Path.GetDirectoryName(_filePath)
            _templatePath = Template
            _camDataSet = dsCam
            '-------------------
            _ScProgId = clsGlobal.GeneralSettings("ScProgId", "SolidCAM.Automation")
            _supportedExtensions = New List(Of String)
            ' The list is rebuilt on each call, so it holds exactly these two extensions
            ' regardless of earlier calls.
            _supportedExtensions.AddRange({".prt", ".prz"})
            If _mode = enumMode.SolidCadCam Then
                _ProgId = clsGlobal.GeneralSettings("SdProgId", "SolidCAMCAD2015.Application")
                _programPath = clsGlobal.GeneralSettings("SdPrg", "$(SdPath)\SolidCAME.exe")
                ' Placeholders resolve in two stages: PathReplacePlaceholder runs first, then any
                ' "$(SdPath)" still present is replaced, ignoring case, with
                ' clsSolidCam.GetSdPath. With the default setting and a returned folder C:\Prog,
                ' the result is C:\Prog\SolidCAME.exe.
                _programPath = PathReplacePlaceholder(_programPath)
                If _programPath.IndexOf("$(SdPath)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    _programPath = Replace(_programPath, "$(SdPath)", clsSolidCam.GetSdPath, , , CompareMethod.Text)
                End If
                ' The process name and working directory come from the resolved path:
                ' C:\Prog\SolidCAME.exe gives _app "solidcame" and _workingDirectory C:\Prog.
                _app = Path.GetFileNameWithoutExtension(_programPath).ToLower
                _workingDirectory = Path.GetDirectoryName(_programPath)
                ' Each mode reads its own Wt/To/Cr keys. Where no value is stored, the startup
                ' delay is 300, the timeout 50000 and cRef True.
                _startupDelay = clsGlobal.GeneralSettings("SdWt", 300)
                _timeoutMs = clsGlobal.GeneralSettings("SdTo", 50000)
                _cRef = clsGlobal.GeneralSettings("SdCr", True)
                ' Called only after every shared field above is set, because the routine takes no
                ' arguments and reads them from those fields.
                SdDocOpen()
            ElseIf _mode = enumMode.SolidWorks Then
                ' Same resolution sequence as the first branch, using Sw-prefixed keys and the
                ' "$(SwPath)" placeholder filled from clsSolidCam.GetSwPath.
                _ProgId = clsGlobal.GeneralSettings("SwProgId", "SldWorks.Application")
                _programPath = clsGlobal.GeneralSettings("SwPrg", "$(SwPath)\SldWorks.exe")
                _programPath = PathReplacePlaceholder(_programPath)
                If _programPath.IndexOf("$(SwPath)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    _programPath = Replace(_programPath, "$(SwPath)", clsSolidCam.GetSwPath, , , CompareMethod.Text)
                End If
                _app = Path.GetFileNameWithoutExtension(_programPath).ToLower
                _workingDirectory = Path.GetDirectoryName(_programPath)
                _startupDelay = clsGlobal.GeneralSettings("SwWt", 300)
                _timeoutMs = clsGlobal.GeneralSettings("SwTo", 50000)
                _cRef = clsGlobal.GeneralSettings("SwCr", True)
                SwDocOpen()
            ElseIf _mode = enumMode.Inventor Then
                ' Same sequence again with Iv-prefixed keys and "$(IvPath)". GetMode returns only
                ' the three values tested here, so exactly one branch runs.
                _ProgId = clsGlobal.GeneralSettings("IvProgId", "Inventor.Application")
                _programPath = clsGlobal.GeneralSettings("IvPrg", "$(IvPath)\Inventor.exe")
                _programPath = PathReplacePlaceholder(_programPath)
                If _programPath.IndexOf("$(IvPath)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    _programPath = Replace(_programPath, "$(IvPath)", clsSolidCam.GetIvPath, , , CompareMethod.Text)
                End If
                _app = Path.GetFileNameWithoutExtension(_programPath).ToLower
                _workingDirectory = Path.GetDirectoryName(_programPath)
                _startupDelay = clsGlobal.GeneralSettings("IvWt", 300)
                _timeoutMs = clsGlobal.GeneralSettings("IvTo", 50000)
                _cRef = clsGlobal.GeneralSettings("IvCr", True)
                IvDocOpen()
            End If
            Return 1
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return 0
        End Try
    End Function

    Public Shared Function Copy(
        ByVal Args As String,
        ByVal SrcFilename As String,
        ByVal DstFilename As String,
        ByVal SrcFile As String,
        ByVal DstFile As String,
        lstCamFilesCopy As List(Of List(Of String)),
        ByVal dsCam As DataSet) As Integer
        ' Follows the same setup as Open, but keeps the source in _filePath and the destination in
        ' _copyPath, each with a lower-cased extension.
        Try
            clsGlobal.GeneralSettings = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile)
            clsAllUserSettings.SettingsDefault(clsGlobal.GeneralSettings)
            clsGlobal.UserSettings = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.UserSettingsFile)
            _cmd = Args
            _args = Common.GetCommandLineArgs(_cmd)
            _mode = GetMode()
            '-------------------
            _filePath = SrcFile
            _fileExtension = Path.GetExtension(_filePath).ToLower()
            _copyPath = DstFile
            _dstFileExtension = Path.GetExtension(_copyPath).ToLower()
            _camDataSet = dsCam
            ' Set before the copy routine runs, so that routine and RemoveNcFiles see the
            ' extensions of this call's data set rather than those of a previous call.
            _ncExts = GetNcExts()
            '-------------------
            _ScProgId = clsGlobal.GeneralSettings("ScProgId", "SolidCAM.Automation")
            _supportedExtensions = New List(Of String)
            _supportedExtensions.AddRange({".prt", ".prz"})
            ' Mode dispatch mirrors Open and ends in the copy routine of the selected mode; a
            ' failure again shows a message box and returns 0.
            If _mode = enumMode.SolidCadCam Then
                _ProgId = clsGlobal.GeneralSettings("SdProgId", "SolidCAMCAD2015.Application")
                _programPath = clsGlobal.GeneralSettings("SdPrg", "$(SdPath)\SolidCAME.exe")
                _programPath = PathReplacePlaceholder(_programPath)
                If _programPath.IndexOf("$(SdPath)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    _programPath = Replace(_programPath, "$(SdPath)", clsSolidCam.GetSdPath, , , CompareMethod.Text)
                End If
                _app = Path.GetFileNameWithoutExtension(_programPath).ToLower
                _workingDirectory = Path.GetDirectoryName(_programPath)
                _startupDelay = clsGlobal.GeneralSettings("SdWt", 300)
                _timeoutMs = clsGlobal.GeneralSettings("SdTo", 50000)
                _cRef = clsGlobal.GeneralSettings("SdCr", True)
                SdDocCopy()
            ElseIf _mode = enumMode.SolidWorks Then
                _ProgId = clsGlobal.GeneralSettings("SwProgId", "SldWorks.Application")
                _programPath = clsGlobal.GeneralSettings("SwPrg", "$(SwPath)\SldWorks.exe")
                _programPath = PathReplacePlaceholder(_programPath)
                If _programPath.IndexOf("$(SwPath)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    _programPath = Replace(_programPath, "$(SwPath)", clsSolidCam.GetSwPath, , , CompareMethod.Text)
                End If
                _app = Path.GetFileNameWithoutExtension(_programPath).ToLower
                _workingDirectory = Path.GetDirectoryName(_programPath)
                _startupDelay = clsGlobal.GeneralSettings("SwWt", 300)
                _timeoutMs = clsGlobal.GeneralSettings("SwTo", 50000)
                _cRef = clsGlobal.GeneralSettings("SwCr", True)
                SwDocCopy()
            ElseIf _mode = enumMode.Inventor Then
                _ProgId = clsGlobal.GeneralSettings("IvProgId", "Inventor.Application")
                _programPath = clsGlobal.GeneralSettings("IvPrg", "$(IvPath)\Inventor.exe")
                _programPath = PathReplacePlaceholder(_programPath)
                If _programPath.IndexOf("$(IvPath)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    _programPath = Replace(_programPath, "$(IvPath)", clsSolidCam.GetIvPath, , , CompareMethod.Text)
                End If
                _app = Path.GetFileNameWithoutExtension(_programPath).ToLower
                _workingDirectory = Path.GetDirectoryName(_programPath)
                _startupDelay = clsGlobal.GeneralSettings("IvWt", 300)
                _timeoutMs = clsGlobal.GeneralSettings("IvTo", 50000)
                _cRef = clsGlobal.GeneralSettings("IvCr", True)
                IvDocCopy()
            End If
            Return 1
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return 0
        End Try
    End Function

    Public Shared Function Copy2(
        ByVal Args As String,
        ByVal SrcFilename As String,
        ByVal DstFilename As String,
        lstCamFilesCopy As List(Of List(Of String)),
        ByVal dsCam As DataSet) As Integer
        Try
            clsGlobal.GeneralSettings = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile)
            clsAllUserSettings.SettingsDefault(clsGlobal.GeneralSettings)
            clsGlobal.UserSettings = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.UserSettingsFile)
            _cmd = Args
            _args = Common.GetCommandLineArgs(_cmd)
            _mode = GetMode()
            '-------------------
            _lstCamFilesCopy = lstCamFilesCopy
            _camDataSet = dsCam
            _ncExts = GetNcExts()

            '-------------------
            _ScProgId = clsGlobal.GeneralSettings("ScProgId", "SolidCAM.Automation")
            _supportedExtensions = New List(Of String)
            _supportedExtensions.AddRange({".prt", ".prz"})
            ' Same per-mode resolution as Open and Copy, dispatching to the Copy2 routine of the
            ' selected mode.
            If _mode = enumMode.SolidCadCam Then
                _ProgId = clsGlobal.GeneralSettings("SdProgId", "SolidCAMCAD2015.Application")
                _programPath = clsGlobal.GeneralSettings("SdPrg", "$(SdPath)\SolidCAME.exe")
                _programPath = PathReplacePlaceholder(_programPath)
                If _programPath.IndexOf("$(SdPath)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    _programPath = Replace(_programPath, "$(SdPath)", clsSolidCam.GetSdPath, , , CompareMethod.Text)
                End If
                _app = Path.GetFileNameWithoutExtension(_programPath).ToLower
                _workingDirectory = Path.GetDirectoryName(_programPath)
                _startupDelay = clsGlobal.GeneralSettings("SdWt", 300)
                _timeoutMs = clsGlobal.GeneralSettings("SdTo", 50000)
                _cRef = clsGlobal.GeneralSettings("SdCr", True)
                SdDocCopy2()
            ElseIf _mode = enumMode.SolidWorks Then
                _ProgId = clsGlobal.GeneralSettings("SwProgId", "SldWorks.Application")
                _programPath = clsGlobal.GeneralSettings("SwPrg", "$(SwPath)\SldWorks.exe")
                _programPath = PathReplacePlaceholder(_programPath)
                If _programPath.IndexOf("$(SwPath)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    _programPath = Replace(_programPath, "$(SwPath)", clsSolidCam.GetSwPath, , , CompareMethod.Text)
                End If
                _app = Path.GetFileNameWithoutExtension(_programPath).ToLower
                _workingDirectory = Path.GetDirectoryName(_programPath)
                _startupDelay = clsGlobal.GeneralSettings("SwWt", 300)
                _timeoutMs = clsGlobal.GeneralSettings("SwTo", 50000)
                _cRef = clsGlobal.GeneralSettings("SwCr", True)
                SwDocCopy2()
            ElseIf _mode = enumMode.Inventor Then
                _ProgId = clsGlobal.GeneralSettings("IvProgId", "Inventor.Application")
                _programPath = clsGlobal.GeneralSettings("IvPrg", "$(IvPath)\Inventor.exe")
                _programPath = PathReplacePlaceholder(_programPath)
                If _programPath.IndexOf("$(IvPath)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    _programPath = Replace(_programPath, "$(IvPath)", clsSolidCam.GetIvPath, , , CompareMethod.Text)
                End If
                _app = Path.GetFileNameWithoutExtension(_programPath).ToLower
                _workingDirectory = Path.GetDirectoryName(_programPath)
                _startupDelay = clsGlobal.GeneralSettings("IvWt", 300)
                _timeoutMs = clsGlobal.GeneralSettings("IvTo", 50000)
                _cRef = clsGlobal.GeneralSettings("IvCr", True)
                IvDocCopy2()
            End If
            Return 1
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
            Return 0
        End Try
    End Function

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' Any value other than the listed aliases, and a missing "mode" key, fall back to
    ''' enumMode.SolidCadCam; "solidcam", "xyz" and no mode at all therefore all select the same
    ''' branch.
    ''' </summary>
    Private Shared Function GetMode() As enumMode
        If _args.ContainsKey("mode") Then
            Select Case _args("mode")
                Case "sd", "solidcam"
                    Return enumMode.SolidCadCam
                Case "sw", "sldworks", "solidworks"
                    Return enumMode.SolidWorks
                Case "iv", "inventor"
                    Return enumMode.Inventor
                Case Else
                    Return enumMode.SolidCadCam
            End Select
        Else
            Return enumMode.SolidCadCam
        End If
    End Function

    ''' <summary>
    ''' Follows the thread's current culture, e.g. "," under de-DE and "." under en-US.
    ''' </summary>
    Private Shared Function GetDecimalSeparator() As String
        Return CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
    End Function

    ''' <summary>
    ''' Builds name/value pairs from the first row of MACHINE and NCDATA, keeping only columns whose
    ''' prefixed, upper-cased name is listed in PropsSet with Update = 1.
    ''' </summary>
    Private Shared Function GetDicProps() As Dictionary(Of String, Object)
        Dim fileName = PathCombine(ComDocsAppDir(), "CamCadPropsSet.xml")
        Dim ds = New clsDsPropsSet
        ' If the XML file is missing, the data set stays empty, the filter finds no rows, and the
        ' result is an empty dictionary.
        If File.Exists(fileName) Then ds.ReadXml(fileName)
        Dim dt = ds.Tables("PropsSet")
        Dim cols = New List(Of String)
        ' These names are compared by List.IndexOf below, which is case-sensitive, so entries must
        ' be written in upper case to match.
        For Each dr As DataRow In dt.Select("Update = 1")
            cols.Add(CStr(dr("Name")))
        Next
        Dim dic = New Dictionary(Of String, Object)()
        If _camDataSet IsNot Nothing Then
            If _camDataSet.Tables.Contains("MACHINE") AndAlso _camDataSet.Tables("MACHINE").Rows.Count > 0 Then
                Dim dr = _camDataSet.Tables("MACHINE").Rows(0)
                For Each dc As DataColumn In _camDataSet.Tables("MACHINE").Columns
                    ' A MACHINE column "Name" becomes key "CAM_M_NAME", while NCDATA columns get
                    ' "CAM_D_", so the two tables never produce the same key.
                    Dim s = "CAM_M_" + dc.ColumnName.ToUpper
                    If cols.IndexOf(s) > -1 Then
                        ' DBNull is stored as Nothing, so consumers of the dictionary get a plain
                        ' null rather than a DBNull value.
                        If IsDBNull(dr(dc.ColumnName)) Then
                            dic.Add(s, Nothing)
                        Else
                            dic.Add(s, dr(dc.ColumnName))
                        End If
                    End If
                Next
            End If
            If _camDataSet.Tables.Contains("NCDATA") AndAlso _camDataSet.Tables("NCDATA").Rows.Count > 0 Then
                Dim dr = _camDataSet.Tables("NCDATA").Rows(0)
                For Each dc As DataColumn In _camDataSet.Tables("NCDATA").Columns
                    Dim s = "CAM_D_" + dc.ColumnName.ToUpper
                    If cols.IndexOf(s) > -1 Then
                        If IsDBNull(dr(dc.ColumnName)) Then
                            dic.Add(s, Nothing)
                        Else
                            dic.Add(s, dr(dc.ColumnName))
                        End If
                    End If
                Next
            End If
        End If
        Return dic
    End Function

    ''' <summary>
    ''' Returns the NcExportFileExtensions text of the first MACHINE row only. No data set, no
    ''' MACHINE table, no rows or a DBNull value all yield "".
    ''' </summary>
    Private Shared Function GetNcExts() As String
        Dim s = ""
        If _camDataSet IsNot Nothing AndAlso _camDataSet.Tables.Contains("MACHINE") Then
            For Each dr As DataRow In _camDataSet.Tables("MACHINE").Rows
                If IsDBNull(dr("NcExportFileExtensions")) Then Exit For
                s = CStr(dr("NcExportFileExtensions"))
                Exit For
            Next
        End If
        Return s
    End Function

    Private Shared Sub RemoveNcFiles(ByRef strTemporaryfolder As String, ByVal dst As String)
        If _ncExts.Length = 0 Then Exit Sub
        Dim ncExts = GetExtentionsWithStarDot(_ncExts)
        ' Entries ending in one of these project or CAD extensions are dropped from the pattern
        ' list, so such files are never deleted here even when listed as NC exports.
        Dim exclExts = ".prz;.sldasm;.slddrw;.sldprt;.iam;.idw;.ipt"
        Dim arr = ncExts.Split(";"c).ToList
        ' Iterates backwards so that RemoveAt does not shift the indexes still to be visited.
        For i As Integer = arr.Count - 1 To 0 Step -1
            Dim ss = arr(i)
            If StrEndsWith(ss, exclExts) Then arr.RemoveAt(i)
        Next
        ncExts = String.Join(";", arr.ToArray).Trim
        ' If every entry was excluded, the method stops before touching the file system.
        If ncExts.Length = 0 Then Exit Sub
        ' The target folder is named after dst without its extension: dst "D:\Jobs\Part1.prz"
        ' targets the subfolder Part1 of strTemporaryfolder, and only that folder is searched,
        ' with ncExts as the pattern filter.
        Dim folder = Path.Combine(strTemporaryfolder, Path.GetFileNameWithoutExtension(dst))
        If Directory.Exists(folder) Then
            Dim fileList = GetFileListSearchPatternLike(folder, -1, enumFileSearchMode.Files, "*.*", ncExts)
            FilesDelete(fileList, True, False, False, Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Splits vals on ";" and returns True as soon as str ends with any part, ignoring case under
    ''' the current culture; an empty str or vals gives False. For example, "*.sldprt" matches
    ''' ".sldprt" from exclExts.
    ''' </summary>
    Private Shared Function StrEndsWith(ByVal str As String, ByVal vals As String) As Boolean
        Try
            If str.Length = 0 Or vals.Length = 0 Then Return False
            Dim arr = vals.Split(";"c)
            For Each ss In arr
                If str.EndsWith(ss, StringComparison.CurrentCultureIgnoreCase) Then Return True
            Next
            Return False
        Catch ex As Exception
            Throw
        End Try
    End Function

    '**************************************************************************************************
    ' Hilfsfunktionen. Wird aib hier direkt benötigt, weil die Anwendung oft bereit auf 'normem' Weg
    ' geöffnet ist.
    '**************************************************************************************************
    Private Shared Function GetScApp() As Boolean
        ' Type.GetTypeFromProgID returns Nothing for an unregistered ProgID, so CreateInstance
        ' then throws; the exception is rethrown to the caller unchanged.
        Try
            _scApp = Activator.CreateInstance(Type.GetTypeFromProgID(_ScProgId))
            ' Pauses 500 ms after creation before the caller can use the instance.
            Thread.Sleep(500)
            Return True
        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' FinalReleaseComObject drops every wrapper reference at once. The collect, wait, collect
    ''' sequence then finalizes any other wrappers still pending, so this process no longer holds
    ''' the COM server.
    ''' </summary>
    Private Shared Sub ReleaseScAppCOMReference()
        If Not _scApp Is Nothing Then
            System.Runtime.InteropServices.Marshal.FinalReleaseComObject(_scApp)
            _scApp = Nothing
            GC.Collect()
            GC.WaitForPendingFinalizers()
            GC.Collect()
        End If
    End Sub

    ''' <summary>
    ''' Scans the subkeys of the key stored in key under the current user for names starting with
    ''' strKey, keeping the greatest by lower-cased text comparison (for example, "SME 4" and "SME
    ''' 5" yield "SME 5"). That subkey's "Single Source" child then supplies the "Temporary folder"
    ''' value.
    ''' </summary>
    Private Shared Function GetSolidCamTemporaryFolder(ByRef strKey As String) As String
        Dim key As String
        Dim subKey As String
        Dim softwareKey As RegistryKey
        Dim registrySource As RegistryKey
        Dim currentUser As RegistryKey
        Dim value As String
        'SOFTWARE\SolidCAM\SME 5\Single Source 'Temp' folder - this one
        'SOFTWARE\SolidCAM\SME 5\Single Source Filters\Mill\Verisurf 'Temp' folder - not this one
        key = "Software\SolidCAM"
        value = ""
        ' RegistryView.Default opens the view that matches the bitness of the running process.
        currentUser = RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.CurrentUser, RegistryView.Default)
        If currentUser IsNot Nothing Then
            softwareKey = currentUser.OpenSubKey(key, False)
            If softwareKey IsNot Nothing Then
                subKey = ""
                Dim arr = softwareKey.GetSubKeyNames()
                For Each ssubkey As String In arr
                    If ssubkey.StartsWith(strKey, StringComparison.CurrentCultureIgnoreCase) Then
                        If subKey.ToLower < ssubkey.ToLower Then
                            subKey = ssubkey
                        End If
                    End If
                Next
                registrySource = softwareKey.OpenSubKey(subKey + "\Single Source", False)
                If Not registrySource Is Nothing Then
                    ' A missing Single Source key or value leaves the result as "", and each
                    ' opened key is closed once it has been read.
                    value = CStr(registrySource.GetValue("Temporary folder", ""))
                    registrySource.Close()
                End If
                softwareKey.Close()
            End If
            currentUser.Close()
        End If
        Return value
    End Function

#End Region

End Class
