' When the form is shown, it reads an XML configuration into a case-insensitive table and collects
' protocol files from one directory using semicolon-separated patterns. For each file it derives
' an order number from the file name and looks up NCDATA rows for it. It copies the file into each
' row's machine job directory, then moves the original into the backup directory. Progress bars
' and the status label follow the loop, and errors are logged per file so one bad file does not
' stop the others. Load prepares logging, Shown calls Run, and Run always closes the form when it
' ends.
Imports System.Data.Common
Imports System.IO

Public Class frmMain

    ''' <summary>
    ''' Each run writes to its own log in the temp folder, named after the assembly plus a
    ''' timestamp. AutoFlush keeps entries on disk even if the process ends abruptly.
    ''' </summary>
    Private Sub frmMain_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Try
            My.Application.Log.DefaultFileLogWriter.BaseFileName = System.IO.Path.Combine(System.IO.Path.GetTempPath, My.Application.Info.AssemblyName & "_" & Now.ToString("yyyyMMddHHmmss"))
            My.Application.Log.DefaultFileLogWriter.AutoFlush = True

            Me.Icon = My.Resources.CamLornetixIfaceProtocol
            Me.Text = GetString(Me.Name & "_Text")
        Catch ex As Exception
            LogWriteException(ex, TraceEventType.Error, GetMethod, "")
        End Try
    End Sub

    ''' <summary>
    ''' Run is started from Shown rather than Load so the window is already visible, and Refresh
    ''' paints it before the blocking work begins.
    ''' </summary>
    Private Sub frmMain_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            Me.Refresh()
            Run()

        Catch ex As Exception
            LogWriteException(ex, TraceEventType.Error, GetMethod, "")
        End Try
    End Sub


    ''' <summary>
    ''' Advances one step and wraps to Minimum at Maximum. With 3 files Run sets Maximum to 4: the
    ''' loop moves the value 0→1→2→3, and the call after the loop reaches 4, so the bar ends full.
    ''' </summary>
    Private Sub ProgressBar1NextValue()
        With ProgressBar1
            If .Value < .Maximum Then
                .Value += 1
            Else
                .Value = .Minimum
            End If
            .Refresh()
        End With
    End Sub

    ''' <summary>
    ''' Wraps in the same way as ProgressBar1NextValue; Run gives this bar the range 0..1.
    ''' </summary>
    Private Sub ProgressBar2NextValue()
        With ProgressBar2
            If .Value < .Maximum Then
                .Value += 1
            Else
                .Value = .Minimum
            End If
            .Refresh()
        End With
    End Sub

    Private Sub StatusText(strText As String)
        ToolStripStatusLabel1.Text = strText
    End Sub


    Private _LogShow As Boolean = False
    Private _DirProtocol As String = ""
    Private _DirBak As String = ""
    Private _CamProviderName As String = ""
    Private _CamCnnStr As String = ""
    ''' <summary>
    ''' These are fixed PARTNUMBER and PROJECTNAME filters for the NCDATA query; Run does not take
    ''' them from the configuration.
    ''' </summary>
    Private _CamPartnumber As String = "00000"
    Private _CamProjectName As String = "S"
    Private _CamJobSubDirProtocol As String = ""
    Private _FiltersProtocol As String = ""

    ''' <summary>
    ''' Run opens this connection once, and every command in the file loop shares it.
    ''' </summary>
    Private _dbPf As DbProviderFactory = Nothing
    Private _dbCnn As DbConnection = Nothing


    ''' <summary>
    ''' Any case-insensitive occurrence of _PathFind1 in a machine directory is replaced, e.g.
    ''' "m:\NC" becomes "\\fileserver.example\Camman-Daten\NC". No replacement happens if either
    ''' value is empty.
    ''' </summary>
    Private _PathFind1 As String = ""
    Private _PathReplacement1 As String = ""


    ''' <summary>
    ''' Every early Exit Sub and every exception still passes through Finally, so the form closes
    ''' after exactly one pass in all cases.
    ''' </summary>
    Private Sub Run()
        Try
            Me.Cursor = Cursors.WaitCursor
            StatusText(GetString("msg_start"))


            ' A missing or malformed configuration file throws here. The outer handler logs it,
            ' and nothing is processed.
            Dim myCfg As myHashtable = ReadXmlCfgToHashTable()

            _LogShow = myCfg.GetItem("LogShow", False)
            _DirProtocol = myCfg.GetItem("DirProtocol", "C:\Projects\VS2022\Lornetix\CamLornetixIface\Data\Pdf")
            _DirBak = myCfg.GetItem("DirBak", "C:\Projects\VS2022\Lornetix\CamLornetixIface\Data\Bak")

            _CamProviderName = myCfg.GetItem("CamProviderName", "System.Data.OleDb")
            _CamCnnStr = myCfg.GetItem("CamCnnStr", "Provider=" & BrariTro.clsAccdb.FindOleDbProvider & ";Data Source=C:\Projects\VS2022\Lornetix\CamLornetixIface\Data\Lornetix50.mdb")
            _CamJobSubDirProtocol = myCfg.GetItem("CamJobSubDirProtocol", "Pruef")

            _FiltersProtocol = myCfg.GetItem("FiltersProtocol", "*p.*")

            _PathFind1 = myCfg.GetItem("PathFind1", "M:")
            _PathReplacement1 = myCfg.GetItem("PathReplacement1", "\\fileserver.example\Camman-Daten")

            ' Both directories and the connection string may contain placeholders, so they are
            ' resolved before the empty checks and before use.
            _DirProtocol = EvteVik.EvteVik.PathReplacePlaceholder(_DirProtocol)
            _DirBak = EvteVik.EvteVik.PathReplacePlaceholder(_DirBak)
            _CamCnnStr = EvteVik.EvteVik.PathReplacePlaceholder(_CamCnnStr)


            If _DirProtocol.Length = 0 Then
                LogWriteEntry(GetString("msg_ProtocolIsMissing", _DirProtocol), TraceEventType.Information, GetMethod, "")
                Exit Sub
            End If

            If _DirBak.Length = 0 Then
                LogWriteEntry(GetString("msg_BakIsMissing", _DirBak), TraceEventType.Information, GetMethod, "")
                Exit Sub
            End If
            ' The backup directory is created on demand. The protocol directory is not, so if it
            ' is missing, GetFiles throws and the outer handler logs the error.
            If Not Directory.Exists(_DirBak) Then
                Directory.CreateDirectory(_DirBak)
            End If


            'files
            '-----
            StatusText(GetString("msg_GetFiles", _DirProtocol))
            Dim listProtocolFiles As New List(Of String)
            ' Several patterns may be separated by semicolons, e.g. "*p.*;*.pdf". A file that
            ' matches more than one pattern is listed only once.
            For Each strFilter As String In _FiltersProtocol.Split(";")
                For Each strFound As String In IO.Directory.GetFiles(_DirProtocol, strFilter, SearchOption.TopDirectoryOnly)
                    If Not listProtocolFiles.Contains(strFound) Then
                        listProtocolFiles.Add(strFound)
                    End If
                Next
            Next

            ' With no files, the run ends before any database connection is opened.
            If listProtocolFiles.Count = 0 Then
                Exit Sub
            End If

            With ProgressBar1
                .Minimum = 0
                ' The extra step is kept for the ProgressBar1NextValue call after the loop.
                .Maximum = listProtocolFiles.Count + 1
                .Value = 0
            End With
            With ProgressBar2
                .Minimum = 0
                .Maximum = 1
                .Value = 0
            End With

            ' This runs before GetFactory so that a provider it registers can be found under
            ' _CamProviderName.
            System.Data.OleDb.Sqlite.AccessFactory.Register()
            _dbPf = DbProviderFactories.GetFactory(_CamProviderName)
            _dbCnn = _dbPf.CreateConnection()
            _dbCnn.ConnectionString = _CamCnnStr
            _dbCnn.Open()

            Dim cmd As System.Data.Common.DbCommand = Nothing
            Dim strDirJob As String = ""
            Dim strFileName As String = ""
            Dim strOrderNumber As String = ""
            Dim strMachineNumber As String = ""
            Dim fileCount As Integer = listProtocolFiles.Count
            Dim fileCounter As Integer = 0

            For Each file As String In listProtocolFiles
                'progress bar1
                ProgressBar1NextValue()

                'loop
                fileCounter += 1
                StatusText(GetString("msg_loop", fileCounter, fileCount, file))
                Try
                    ' The order number is the file name without its extension, minus one trailing
                    ' P in either case. For example, "12345p.pdf" → "12345p" → "12345", which fits
                    ' the default filter "*p.*".
                    strOrderNumber = System.IO.Path.GetFileNameWithoutExtension(file)
                    If strOrderNumber.EndsWith("P", StringComparison.CurrentCultureIgnoreCase) Then
                        strOrderNumber = strOrderNumber.Substring(0, strOrderNumber.Length - 1)
                    End If


                    cmd = _dbCnn.CreateCommand
                    cmd.CommandText = "SELECT FILENAME, MACHINE " _
                                     & "FROM NCDATA " _
                                     & "WHERE PARTNUMBER=@PARTNUMBER AND PROJECTNAME=@PROJECTNAME AND ORDERNUMBER=@ORDERNUMBER"
                    cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@PARTNUMBER", Data.DbType.String, _CamPartnumber))
                    cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@PROJECTNAME", Data.DbType.String, _CamProjectName))
                    cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@ORDERNUMBER", Data.DbType.String, strOrderNumber))
                    ' clsDbPf.CommandFix is applied to each command after its parameters are added
                    ' and before it runs.
                    clsDbPf.CommandFix(cmd)

                    Dim dt As New DataTable("NCDATA")
                    ' All NCDATA rows are read into memory before the nested MACHINE queries run
                    ' on the same connection.
                    dt.Load(cmd.ExecuteReader)

                    ' A file with no matching rows is only logged; it is still moved to the backup
                    ' directory below.
                    If dt.Rows.Count = 0 Then
                        LogWriteEntry(GetString("msg_CamNcDataDsIsMissing", _CamPartnumber, _CamProjectName, strOrderNumber), TraceEventType.Information, GetMethod, "")
                    Else

                        For Each row As DataRow In dt.Rows
                            ' A DBNull in FILENAME or MACHINE fails the conversion to String. The
                            ' per-file handler logs it, and the file stays in the protocol
                            ' directory.
                            strFileName = row("FILENAME")
                            strMachineNumber = row("MACHINE")

                            cmd = _dbCnn.CreateCommand
                            cmd.CommandText = "SELECT PEPSDIRECTORY " _
                                             & "FROM MACHINE " _
                                             & "WHERE MACHINE=@MACHINE"
                            cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@MACHINE", Data.DbType.String, strMachineNumber))
                            clsDbPf.CommandFix(cmd)
                            Dim strDirJobId As String = clsDbPf.NZ(cmd.ExecuteScalar, "")
                            ' An empty machine directory throws. This skips the remaining rows and
                            ' the move to backup, so the file is picked up again on the next run.
                            If strDirJobId Is Nothing OrElse strDirJobId.Length = 0 Then
                                Throw New Exception(GetString("msg_DirJobIsMissing", strMachineNumber, strFileName))
                            End If
                            strDirJobId = EvteVik.EvteVik.PathReplacePlaceholder(strDirJobId)


                            'replacement
                            '-----------
                            If _PathFind1.Length > 0 And _PathReplacement1.Length > 0 Then
                                If strDirJobId.IndexOf(_PathFind1, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                                    ' Start 1 and count -1 replace every occurrence, and
                                    ' CompareMethod.Text matches regardless of case, like the
                                    ' IndexOf check before it.
                                    strDirJobId = Replace(strDirJobId, _PathFind1, _PathReplacement1, 1, -1, CompareMethod.Text)
                                End If
                            End If


                            'copy to dirjob
                            '--------------
                            Try
                                ' The target is machine dir\FILENAME\subdir\file. For example,
                                ' "\\srv\Jobs", "A100", "Pruef" and "12345p.pdf" give
                                ' "\\srv\Jobs\A100\Pruef\12345p.pdf".
                                strDirJob = System.IO.Path.Combine(strDirJobId, strFileName)
                                If _CamJobSubDirProtocol.Length > 0 Then
                                    strDirJob = System.IO.Path.Combine(strDirJob, _CamJobSubDirProtocol)
                                End If
                                If Not Directory.Exists(strDirJob) Then
                                    Directory.CreateDirectory(strDirJob)
                                End If
                                strDirJob = System.IO.Path.Combine(strDirJob, System.IO.Path.GetFileName(file))
                                FileCopy(file, strDirJob)
                            Catch ex As Exception
                                LogWriteException(ex, TraceEventType.Error, GetMethod, "FileCopy: '" & file & "'")
                            End Try

                        Next
                    End If


                    'move to bak
                    '-----------
                    strDirJob = System.IO.Path.Combine(_DirBak, System.IO.Path.GetFileName(file))
                    ' The file leaves the protocol directory once its rows are handled, even when
                    ' there were no rows or a copy failed. A name clash in backup gets a timestamp
                    ' suffix.
                    FileMove(file, strDirJob)

                Catch ex As Exception
                    LogWriteException(ex, TraceEventType.Error, GetMethod, "File: '" & file & "'")
                End Try
            Next

            ' The connection is closed here, after all files are processed.
            _dbCnn.Close()

            'progress end
            '------------
            ProgressBar1NextValue()

            StatusText(GetString("msg_ready"))
        Catch ex As Exception
            LogWriteException(ex, TraceEventType.Error, GetMethod, "")
        Finally
            ' Runs after normal completion, after an early exit or after an exception. The log
            ' dialog appears only when LogShow is set and something was logged.
            If _LogShow AndAlso clsGlobal.Log.Length > 0 Then
                Dim dlg As New dlgLog()
                dlg.ShowDialog(Me)
            End If
            Me.Cursor = Cursors.Default
            Me.Close()
        End Try
    End Sub

    ''' <summary>
    ''' If the destination exists, a millisecond timestamp is inserted before the extension:
    ''' "name.pdf" becomes "name_yyyyMMddHHmmssfff.pdf" with the current time. The existing file is
    ''' never overwritten.
    ''' </summary>
    Private Sub FileMove(srcFile As String, dstFile As String)
        If File.Exists(dstFile) Then
            dstFile = Path.Combine(Path.GetDirectoryName(dstFile), Path.GetFileNameWithoutExtension(dstFile) & Now.ToString("_yyyyMMddHHmmssfff") & Path.GetExtension(dstFile))
        End If
        File.Move(srcFile, dstFile)
    End Sub

    Private Sub FileCopy(srcFile As String, dstFile As String)
        If File.Exists(dstFile) Then
            dstFile = Path.Combine(Path.GetDirectoryName(dstFile), Path.GetFileNameWithoutExtension(dstFile) & Now.ToString("_yyyyMMddHHmmssfff") & Path.GetExtension(dstFile))
        End If
        ' Overwrite is False, so if the timestamped name also exists, File.Copy throws instead of
        ' replacing it.
        File.Copy(srcFile, dstFile, False)
    End Sub

    ''' <summary>
    ''' Creates dir\fileName, then one folder under it for each semicolon-separated entry in
    ''' dirSubs. Entries are trimmed and empty ones skipped, so " Pruef ;;NC" yields Pruef and NC.
    ''' Errors are logged, not thrown.
    ''' </summary>
    Private Sub CreateSubDirs(fileName As String, dir As String, dirSubs As String)
        Try
            dir = System.IO.Path.Combine(dir, fileName)
            If Not Directory.Exists(dir) Then
                Directory.CreateDirectory(dir)
            End If

            For Each sub1 In dirSubs.Split(";"c)
                sub1 = sub1.Trim
                If sub1.Length > 0 Then
                    sub1 = System.IO.Path.Combine(dir, sub1)
                    If Not Directory.Exists(sub1) Then
                        Directory.CreateDirectory(sub1)
                    End If
                End If
            Next
        Catch ex As Exception
            LogWriteException(ex, TraceEventType.Error, GetMethod, "DIR: '" & dir & "\" & fileName & "\" & dirSubs & "'")
        End Try
    End Sub


    ''' <summary>
    ''' The configuration file is named "&lt;assembly&gt;_config.xml". It is read from the
    ''' executable's folder when that folder lies under ComDocsAppDir (prefix match ignoring case),
    ''' otherwise from ComDocsAppDir itself.
    ''' </summary>
    Private Function ReadXmlCfgToHashTable() As myHashtable
        Try
            Dim XmlCfgFile As String = ""
            If My.Application.Info.DirectoryPath.StartsWith(EvteVik.EvteVik.ComDocsAppDir, StringComparison.CurrentCultureIgnoreCase) Then
                XmlCfgFile = System.IO.Path.Combine(My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName & "_config.xml")
            Else
                XmlCfgFile = Path.Combine(EvteVik.EvteVik.ComDocsAppDir, My.Application.Info.AssemblyName & "_config.xml")
            End If
            Dim hashTable As New myHashtable(StringComparer.OrdinalIgnoreCase)
            Using reader As New System.Xml.XmlTextReader(XmlCfgFile)
                ' With no resolver, external DTDs and entities referenced by the file are not
                ' fetched.
                reader.XmlResolver = Nothing
                Dim strName As String = ""
                Dim strValue As String = ""

                ' Each element name is paired with the last text read before its end tag. strValue is
                ' reset at each element, so an element without text gets an empty value; a
                ' self-closing element has no end tag and is not added. Keys ignore case, and the
                ' first occurrence wins.
                While (reader.Read())
                    Select Case reader.NodeType
                        Case Xml.XmlNodeType.Element
                            strName = reader.Name
                            strValue = ""
                        Case Xml.XmlNodeType.Text
                            strValue = reader.Value
                        Case Xml.XmlNodeType.EndElement
                            If Not hashTable.ContainsKey(strName) Then
                                hashTable.Add(strName, strValue)
                            End If
                    End Select
                End While
            End Using

            Return hashTable
        Catch ex As Exception
            ' Exceptions pass on to Run, whose outer handler logs them and lets Finally close the
            ' form.
            Throw ex
        End Try
    End Function

End Class
