' Runs one command-line task per start and then closes the window. The task is one of these: edit
' a configuration table in a dialog; import NC program files from each machine's transfer
' directory into versioned job folders and the CAM database; copy archived files back with a new
' drawing index; or build an NC file from a file and its NCDATA record into a machine directory
' chosen by file name. Run parses the switches and picks the branch. RunImport and
' NextDrawingIndex share a setup that reads the XML configuration and checks the log directory,
' and both guard against a concurrent run by calling LogRunCheck, LogRunWrite and LogRunDelete in
' that order. The import caches the MACHINE and NCDATA tables once, groups each machine's files by
' base name, and hands each group to ImportFileToMachine, which validates the file, updates the
' database and moves the files. Problems are collected in the shared log, which Run writes as HTML
' and may show in a dialog at the end.
Option Explicit On
Option Infer Off

Imports System.Data.Common
Imports System.Text

Imports SolreTix.clsGlobal
Imports SolreTix.clsDbPf


''' <summary>
''' Run ends by closing the form, so only one branch runs per process. Each branch therefore fills
''' the fields it needs from the configuration itself, and no task depends on field values left by
''' another task.
''' </summary>
Public Class frmMain

    ''' <summary>
    ''' Raw argument text from Command(), without the program path, which GetCommandLineArgs splits
    ''' into switches.
    ''' </summary>
    Private _Command As String = ""
    ''' <summary>
    ''' Log directory after placeholder replacement; it holds the run marker file and the HTML
    ''' reports.
    ''' </summary>
    Private _LogDir As String = ""
    ''' <summary>
    ''' Read through Val, so missing or non-numeric text gives 0. Above 0, the log dialog is shown
    ''' whenever entries exist, not only when writing the HTML log fails.
    ''' </summary>
    Private _LogErrorMode As Int32 = 0
    ''' <summary>
    ''' Full path of LogRun.xml in the log directory. It stays empty when the log directory does not
    ''' exist, because LogRunCheck returns before setting it.
    ''' </summary>
    Private _LogRun As String = ""
    ''' <summary>
    ''' True when the marker file belongs to another user or machine. The task then stops, and
    ''' LogRunDelete leaves that marker in place.
    ''' </summary>
    Private _LogRunLog As Boolean = False
    ''' <summary>
    ''' Invariant provider name handed to DbProviderFactories.GetFactory.
    ''' </summary>
    Private _CamProviderName As String = ""
    ''' <summary>
    ''' Connection string; placeholders are replaced only when it contains a "$".
    ''' </summary>
    Private _CamCnnStr As String = ""
    ''' <summary>
    ''' Factory and connection are opened by RunImport or RunNcExport and closed in their Finally
    ''' blocks.
    ''' </summary>
    Private _dbPf As DbProviderFactory = Nothing
    Private _dbCnn As DbConnection = Nothing
    Private _XlsxFile As String = ""
    Private _ClampingpartsFile As String = ""
    ''' <summary>
    ''' 0 means a failed CheckMaxLength rejects the file with error code 6; any other value skips
    ''' that check entirely.
    ''' </summary>
    Private _MaxLengthErrorMode As Int32 = 0
    ''' <summary>
    ''' Code page number passed to Encoding.GetEncoding for reading and writing NC text, 1252 when
    ''' the key is absent. It is read with CInt, so non-numeric text throws, unlike LogErrorMode
    ''' which goes through Val.
    ''' </summary>
    Private _NcFileEncoding As Int32 = 0

    ''' <summary>
    ''' Machine and PDF directory tables from CfgDsFile. If the file is missing the tables stay
    ''' empty, and RunImport has then already logged the problem.
    ''' </summary>
    Private _DsCfg As DataSet = Nothing
    ''' <summary>
    ''' Database MACHINE rows keyed on MACHINE, so each configured machine ID can be found with
    ''' Rows.Find.
    ''' </summary>
    Private _dtM As DataTable = Nothing
    ''' <summary>
    ''' Cached NCDATA keyed on FILENAME. The import inserts and updates rows here as well as in the
    ''' database, so later files of the same run see new rows and raised versions without querying
    ''' again.
    ''' </summary>
    Private _dtD As DataTable = Nothing

    ''' <summary>
    ''' The title comes from a resource key built from the form name, for example "frmMain_Text".
    ''' </summary>
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            Me.Icon = My.Resources.SolreTix
            Me.Text = clsGlobal.GetString(Me.Name & "_Text")
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Work starts in Shown rather than Load so the window is already visible. Refresh forces it to
    ''' paint, because Run blocks the UI thread until it finishes.
    ''' </summary>
    Private Sub frmMain_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Try
            Me.Refresh()
            Run()
        Catch ex As Exception
            clsGlobal.LogWriteException(ex, TraceEventType.Error, clsGlobal.GetMethod(), clsGlobal.GetString("MsgStackTrace", ex.StackTrace))
        End Try
    End Sub

    ''' <summary>
    ''' Steps the outer bar and wraps back to Minimum once Maximum is reached. Example: with Minimum
    ''' 0, Maximum 4 and Value 4, the next call sets 0. Refresh is needed because no messages are
    ''' pumped during the synchronous work.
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
    ''' Same stepping for the inner bar, which counts file groups within one machine while
    ''' ProgressBar1 counts machines.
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

    ''' <summary>
    ''' Status line text, usually a localized message such as the machine currently being imported.
    ''' </summary>
    Private Sub StatusText(ByVal strText As String)
        Me.ToolStripStatusLabel1.Text = strText
    End Sub




#Region "Run"


    ''' <summary>
    ''' Tests the switches in the order written, so the first match wins; /cfg beats /ncfile when
    ''' both are given. Keys come lower-cased from GetCommandLineArgs, so /CFG and /cfg are the same
    ''' switch. Every branch returns early, and Finally closes the form.
    ''' </summary>
    Private Sub Run()

        Try
            Me.UseWaitCursor = True

            ' Kept in a field because GetCommandLineArgs reads it from there rather than taking a
            ' parameter.
            Me._Command = Command()
            Dim ArgsDic As Dictionary(Of String, String) = GetCommandLineArgs()
            ' The Config schema is built in code so the editor lists every known key even for a
            ' new file. Values from an existing file are read on top, and AcceptChanges makes them
            ' the baseline for later edits.
            If ArgsDic.ContainsKey("cfg") Then
                Dim strFile As String = clsGlobal.CfgFile
                Dim Ds As DataSet = GetDsCfg()
                ' Without a file the editor starts with an empty table, and saving creates the
                ' file.
                If System.IO.File.Exists(strFile) Then
                    Ds.ReadXml(strFile)
                    Ds.AcceptChanges()
                End If
                clsGlobal.DsLocalize(Ds)
                Dim dlg As New dlgCfg()
                dlg.Text = strFile
                dlg.UltraGridInit(Ds.Tables(0), 1)
                ' On OK the target folder is created first, because WriteXml fails on a missing
                ' directory; CreateDirectory does nothing if the folder exists. On Cancel nothing
                ' is created or written.
                If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(strFile)) : Ds.WriteXml(strFile)
                Exit Sub
            ElseIf ArgsDic.ContainsKey("machine") Then
                Dim DsFile As String = clsGlobal.CfgDsFile
                Dim Ds As New clsDsCfg()

                Ds.ReadXml(DsFile)
                Ds.AcceptChanges()
                clsGlobal.DsLocalize(Ds)
                Dim dlg As New dlgCfg()
                dlg.Text = DsFile
                dlg.UltraGridInit(Ds.Tables(0), 2)
                If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then Ds.WriteXml(DsFile)
                Exit Sub
            ElseIf ArgsDic.ContainsKey("pdf") Then
                Dim DsFile As String = clsGlobal.CfgDsFile
                Dim Ds As New clsDsCfg()

                Ds.ReadXml(DsFile)
                Ds.AcceptChanges()
                clsGlobal.DsLocalize(Ds)
                Dim dlg As New dlgCfg()
                dlg.Text = DsFile
                dlg.UltraGridInit(Ds.Tables(1), 2)
                If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then Ds.WriteXml(DsFile)
                Exit Sub
            ElseIf ArgsDic.ContainsKey("xlsx") Then
                Dim ht As myHashtable = Me.ReadXmlCfgToHashTable()
                Me._XlsxFile = CStr(ht.GetItem("Xlsx", ""))
                Me._XlsxFile = clsGlobal.PathReplacePlaceholder(Me._XlsxFile)
                clsGlobal.DtXlsx = New clsDtXlsx(Me._XlsxFile)
                Dim dlg As New dlgCfg()
                dlg.Text = Me._XlsxFile
                dlg.UltraGridInit(clsGlobal.DtXlsx, 0)
                dlg.ShowDialog(Me)
                Exit Sub
            ElseIf ArgsDic.ContainsKey("clampingparts") Then
                Dim ht As myHashtable = Me.ReadXmlCfgToHashTable()
                Me._ClampingpartsFile = CStr(ht.GetItem("clampingparts", ""))
                Me._ClampingpartsFile = clsGlobal.PathReplacePlaceholder(Me._ClampingpartsFile)
                clsGlobal.DsClampingparts = New clsDsClampingparts()
                If System.IO.File.Exists(Me._ClampingpartsFile) Then
                    clsGlobal.DsClampingparts.ReadXml(Me._ClampingpartsFile)
                End If
                Dim dlg As New dlgCfg()
                dlg.Text = Me._ClampingpartsFile
                dlg.UltraGridInit(clsGlobal.DsClampingparts.Tables(0), 2)
                If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then clsGlobal.DsClampingparts.WriteXml(Me._ClampingpartsFile)
                Exit Sub
            ElseIf ArgsDic.ContainsKey("lic") Then
                Dim lic As New clsGicLic()
                lic.Info(Me.Handle)
                Exit Sub
            ElseIf ArgsDic.ContainsKey("nextdrawingindex") Then
                clsGlobal.LogInit()
                Me.NextDrawingIndex()
                If clsGlobal.LogDs.Tables("ITEM").Rows.Count > 0 Then
                    Dim blnRc As Boolean = clsGlobal.LogToHtml(Me._LogDir)
                    If Me._LogErrorMode > 0 Or Not blnRc Then
                        Dim dlg As New dlgLog()
                        dlg.ShowDialog(Me)
                    End If
                End If
                ' The log is dropped once reported, so nothing stays attached to clsGlobal after
                ' the form closes.
                clsGlobal.LogDs = Nothing
                Exit Sub
            ElseIf ArgsDic.ContainsKey("error") Then
                Dim ht As myHashtable = Me.ReadXmlCfgToHashTable()
                Me._XlsxFile = CStr(ht.GetItem("Xlsx", ""))
                Me._XlsxFile = clsGlobal.PathReplacePlaceholder(Me._XlsxFile)
                clsGlobal.DtXlsx = New clsDtXlsx(Me._XlsxFile)
                Me._ClampingpartsFile = CStr(ht.GetItem("clampingparts", ""))
                Me._ClampingpartsFile = clsGlobal.PathReplacePlaceholder(Me._ClampingpartsFile)
                clsGlobal.DsClampingparts = New clsDsClampingparts()
                If System.IO.File.Exists(Me._ClampingpartsFile) Then
                    clsGlobal.DsClampingparts.ReadXml(Me._ClampingpartsFile)
                End If
                ' Same 1252 fallback as the import, so the dialog reads NC text with the same
                ' encoding.
                Me._NcFileEncoding = CInt(ht.GetItem("NcFileEncoding", "1252"))

                Dim dlg As New dlgError()
                dlg._NcFileEncoding = Me._NcFileEncoding
                dlg._Editor = clsGlobal.PathReplacePlaceholder(CStr(ht.GetItem("Editor", "")))
                dlg._EditorArgs = CStr(ht.GetItem("EditorArgs", ""))
                dlg._Compare = clsGlobal.PathReplacePlaceholder(CStr(ht.GetItem("Compare", "")))
                dlg._CompareArgs = CStr(ht.GetItem("CompareArgs", ""))
                dlg.ShowDialog(Me)
                Exit Sub
            ElseIf ArgsDic.ContainsKey("ncfile") Then
                Dim strFilenameOrg As String = ArgsDic("filename")
                ' GetCommandLineArgs keeps quotes, so every double quote is removed here. Example:
                ' "C:\a b\x.nc" with quotes becomes C:\a b\x.nc.
                strFilenameOrg = strFilenameOrg.Replace("""", "")
                Dim strFileNcOrg As String = clsGlobal.PathReplacePlaceholder(ArgsDic("ncfile"))
                strFileNcOrg = strFileNcOrg.Replace("""", "")

                Dim bolCompare As Boolean = ArgsDic.ContainsKey("compare")

                Me.RunNcExport(strFilenameOrg, strFileNcOrg, bolCompare)
                Exit Sub
            End If

            ' With no recognised switch the import runs only when the license check returns a
            ' positive value; zero or less ends the run silently, and the form closes.
            Dim lic2 As New clsGicLic()
            If lic2.Msg(Me.Handle, 0) <= 0 Then
                Exit Sub
            End If

            ' The log must exist before RunImport, whose checks and per-file results all write
            ' into it.
            clsGlobal.LogInit()

            Me.RunImport()

            ' Reporting works as in the nextdrawingindex branch: HTML first, then the dialog if
            ' LogErrorMode asks for it or the HTML failed.
            If clsGlobal.LogDs.Tables("ITEM").Rows.Count > 0 Then
                Dim blnRc As Boolean = clsGlobal.LogToHtml(Me._LogDir)
                If Me._LogErrorMode > 0 Or Not blnRc Then
                    Dim dlg As New dlgLog()
                    dlg.ShowDialog(Me)
                End If
            End If
            clsGlobal.LogDs = Nothing

        Catch ex As Exception
            ' Reached mainly by the dialog branches, because RunImport, NextDrawingIndex and
            ' RunNcExport catch their own exceptions.
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
            ' Closing in Finally ends the process after success, early exit or error alike.
            Close()
        End Try

    End Sub

#End Region

#Region "RunImport"
    ''' <summary>
    ''' Steps in order: read the settings, check the log directory, check the run marker, load the
    ''' machine/PDF dataset, check the workbook, load clamping parts, read the modes. The run stops
    ''' if anything was logged so far; otherwise it writes the marker and does the database work.
    ''' Finally closes the connection and removes the marker, so the marker exists only while an
    ''' import is running.
    ''' </summary>
    Private Sub RunImport()
        Try
            Me.UseWaitCursor = True

            Me.StatusText(clsGlobal.GetString("msg_start"))

            Dim ht As myHashtable = Me.ReadXmlCfgToHashTable()

            Me._LogDir = CStr(ht.GetItem("LogDir", ""))
            Me._LogDir = clsGlobal.PathReplacePlaceholder(Me._LogDir)
            ' A missing log directory is logged rather than thrown; LogRunCheck then returns
            ' without setting the marker path.
            If Not System.IO.Directory.Exists(_LogDir) Then
                clsGlobal.LogWriteEntry(clsGlobal.GetString("MsgLogDirIsMissing", Me._LogDir), System.Diagnostics.TraceEventType.Error, clsGlobal.GetMethod(), clsGlobal.GetString("MsgLog", Me._LogDir))
            End If
            ' Val turns an empty or non-numeric setting into 0 instead of throwing.
            Me._LogErrorMode = CInt(Val(ht.GetItem("LogErrorMode", "")))

            Me.LogRunCheck()
            ' Exit Sub inside Try still runs Finally. There LogRunDelete sees _LogRunLog set and
            ' leaves the other run's marker alone.
            If Me._LogRunLog Then Exit Sub

            Me._DsCfg = New clsDsCfg
            Dim strFile As String = clsGlobal.CfgDsFile
            ' A missing dataset file is logged, and _DsCfg keeps only its empty schema.
            If Not System.IO.File.Exists(strFile) Then

                clsGlobal.LogWriteEntry(clsGlobal.GetString("MsgXmlDsIsMissing", strFile), TraceEventType.Error, clsGlobal.GetMethod(), clsGlobal.GetString("MsgXmlDs", strFile))
            Else
                Me._DsCfg.ReadXml(strFile)
                Me._DsCfg.AcceptChanges()
            End If

            Me._XlsxFile = CStr(ht.GetItem("Xlsx", ""))
            Me._XlsxFile = clsGlobal.PathReplacePlaceholder(Me._XlsxFile)
            ' Only logged here; the workbook is actually loaded further down, once the log check
            ' has passed.
            If Not System.IO.File.Exists(Me._XlsxFile) Then
                clsGlobal.LogWriteEntry(clsGlobal.GetString("MsgXlsxFileIsMissing", Me._XlsxFile), TraceEventType.Error, clsGlobal.GetMethod(), clsGlobal.GetString("MsgXlsxFile", Me._XlsxFile))
            End If

            Me._ClampingpartsFile = CStr(ht.GetItem("clampingparts", ""))
            Me._ClampingpartsFile = clsGlobal.PathReplacePlaceholder(Me._ClampingpartsFile)
            ' Clamping parts are optional: a missing file leaves an empty table and writes no log
            ' entry, unlike a missing workbook.
            clsGlobal.DsClampingparts = New clsDsClampingparts()
            If System.IO.File.Exists(Me._ClampingpartsFile) Then
                clsGlobal.DsClampingparts.ReadXml(Me._ClampingpartsFile)
            End If

            ' CInt on the setting text throws for non-numeric values, which sends the run to the
            ' Catch below.
            Me._MaxLengthErrorMode = CInt(ht.GetItem("MaxLengthErrorMode", "0"))
            Me._NcFileEncoding = CInt(ht.GetItem("NcFileEncoding", "1252"))

            ' Any entry already in the ITEM table, such as one written by the missing-file checks
            ' above, ends the run here. At that point no marker has been written and no connection
            ' opened.
            If clsGlobal.LogDs.Tables("ITEM").Rows.Count > 0 Then Exit Sub

            ' Written only after every check has passed; LogRunDelete in Finally removes it again.
            Me.LogRunWrite()

            Me._CamProviderName = CStr(ht.GetItem("CamProviderName", ""))
            Me._CamCnnStr = CStr(ht.GetItem("CamCnnStr", ""))
            ' Placeholder replacement runs only when a "$" is present, so plain connection strings
            ' are passed on unchanged.
            If Me._CamCnnStr.IndexOf("$") > -1 Then
                Me._CamCnnStr = clsGlobal.PathReplacePlaceholder(Me._CamCnnStr)
            End If


            ' Import to Machine:

            With Me.ProgressBar1
                ' Both bars start with a single step; the real maxima are set once the machine and
                ' file counts are known.
                .Minimum = 0
                .Maximum = 1
                .Value = 0
            End With
            With Me.ProgressBar2
                .Minimum = 0
                .Maximum = 1
                .Value = 0
            End With

            Me._XlsxFile = clsGlobal.PathReplacePlaceholder(Me._XlsxFile)
            ' Loads the workbook into the shared DtXlsx that ImportFileToMachine filters by
            ' project and drawing number.
            clsGlobal.DtXlsx = New clsDtXlsx(Me._XlsxFile)

            ' DB Verbindung
            Me._dbPf = DbProviderFactories.GetFactory(Me._CamProviderName)
            ' GetFactory throws for an unregistered provider name, and Open throws for a bad
            ' connection string; both end in the Catch, which logs them.
            Me._dbCnn = Me._dbPf.CreateConnection()
            Me._dbCnn.ConnectionString = Me._CamCnnStr
            Me._dbCnn.Open()

            Dim cmd As DbCommand = Nothing

            ' DataTable Machine anlegen
            cmd = Nothing
            cmd = Me._dbCnn.CreateCommand()
            ' Only three columns are needed; PEPSDIRECTORY supplies each machine's job directory.
            cmd.CommandText = "SELECT MACHINE, PEPSDIRECTORY, MACHINEEXTRA03 FROM MACHINE"
            clsDbPf.CommandFix(cmd)
            Me._dtM = New DataTable("MACHINE")
            Me._dtM.Load(cmd.ExecuteReader())
            ' The key is set after Load so Rows.Find can look up machine IDs. Duplicate MACHINE
            ' values would make setting the key throw.
            Me._dtM.PrimaryKey = New DataColumn() {Me._dtM.Columns("MACHINE")}

            ' DataTable NCDATA anlegen
            cmd = Nothing
            cmd = Me._dbCnn.CreateCommand()
            ' NCDATA is read once for the whole run. Each file's version and memo history then
            ' come from this cache instead of a query per file.
            cmd.CommandText = "SELECT FILENAME, MACHINE, VERSION, DATACOMMENT, MEMO01, MEMO02, MEMO03 FROM NCDATA"
            clsDbPf.CommandFix(cmd)
            Me._dtD = New DataTable("NCDATA")
            Me._dtD.Load(cmd.ExecuteReader())
            ' FILENAME is the key, matching the grouping key used for file names in
            ' ImportFileToMachine.
            Me._dtD.PrimaryKey = New DataColumn() {Me._dtD.Columns("FILENAME")}


            ' Configured machines carry ID, DIRT (transfer), DIRC (done) and DIRE (error). They
            ' are matched against the database MACHINE table by ID.
            Dim dtM As DataTable = Me._DsCfg.Tables("MACHINE")
            Dim dtP As DataTable = Me._DsCfg.Tables("PDF")

            For Each dr As DataRow In dtP.Rows
                ' PDF directories are expanded once here so GetLstPdfDirFromDrawingNumber returns
                ' usable paths. AcceptChanges then marks these edits as unchanged.
                If Not IsDBNull(dr("DIR")) Then dr("Dir") = clsGlobal.PathReplacePlaceholder(CStr(clsDbPf.NZ(dr("Dir"), "")))
            Next
            Me._DsCfg.AcceptChanges()

            ' One step per machine plus one spare. Example: 3 machines give Maximum 4.
            ProgressBar1.Maximum = dtM.Rows.Count + 1
            For Each drM As DataRow In dtM.Rows
                Me.ProgressBar1NextValue()
                Dim strMachine As String = CStr(clsDbPf.NZ(drM("ID"), ""))
                Me.StatusText(clsGlobal.GetString("msg_imp_machine", strMachine))

                Dim strDirT As String = CStr(clsDbPf.NZ(drM("DIRT"), ""))
                Dim strDirC As String = CStr(clsDbPf.NZ(drM("DIRC"), ""))
                Dim strDirE As String = CStr(clsDbPf.NZ(drM("DIRE"), ""))

                strDirT = clsGlobal.PathReplacePlaceholder(strDirT)
                strDirC = clsGlobal.PathReplacePlaceholder(strDirC)
                strDirE = clsGlobal.PathReplacePlaceholder(strDirE)

                ' The error directory is checked first because rejected files are moved there. A
                ' missing directory skips the whole machine and writes only an Information entry,
                ' which still makes the log appear at the end.
                If Not System.IO.Directory.Exists(strDirE) Then
                    clsGlobal.LogWriteEntry(clsGlobal.GetString("msg_imp_dir_error_is_missing", strMachine, strDirE), TraceEventType.Information, clsGlobal.GetMethod(), clsGlobal.GetString("MsgMachine", strMachine) & vbNewLine & clsGlobal.GetString("MsgDirE", strDirE))
                    Continue For
                End If

                ' Without a transfer directory there is nothing to import for this machine.
                If Not System.IO.Directory.Exists(strDirT) Then
                    clsGlobal.LogWriteEntry(clsGlobal.GetString("msg_imp_dir_tranfer_is_missing", strMachine, strDirT), TraceEventType.Information, clsGlobal.GetMethod(), clsGlobal.GetString("MsgMachine", strMachine) & vbNewLine & clsGlobal.GetString("MsgDirT", strDirT))
                    Continue For
                End If
                ' The configured ID must also exist in the database MACHINE table. The lookup uses
                ' the primary key, and a standalone DataTable compares case-insensitively by
                ' default.
                Dim drMachine As DataRow = Me._dtM.Rows.Find(strMachine)
                If drMachine Is Nothing Then
                    clsGlobal.LogWriteEntry(clsGlobal.GetString("msg_imp_machine_is_missing", strMachine), TraceEventType.Information, clsGlobal.GetMethod(), clsGlobal.GetString("MsgMachine", strMachine))
                    Continue For
                End If

                ' Pfad zu den Haupt-NC-Programmen ist nicht fest vorgegeben
                Dim strDirJob As String = CStr(clsDbPf.NZ(drMachine("PEPSDIRECTORY"), ""))
                ' The job directory comes from the database rather than from the configuration,
                ' with placeholders expanded the same way.
                strDirJob = clsGlobal.PathReplacePlaceholder(strDirJob)

                ' NC-Files dieser Machine importieren
                Me.ImportFilesToMachineFromNcDir(strMachine, strDirJob, strDirT, strDirC, strDirE)
            Next

            ' The two extra steps move the outer bar past the last machine when the run finishes.
            Me.ProgressBar1NextValue()
            Me.ProgressBar1NextValue()

            Me.StatusText(clsGlobal.GetString("msg_ready"))

        Catch ex As Exception
            ' Errors are logged rather than shown, and Run then presents them through the log.
            clsGlobal.LogWriteException(ex, TraceEventType.Error, clsGlobal.GetMethod(), clsGlobal.GetString("MsgStackTrace", ex.StackTrace))
        Finally
            ' The connection is closed even when the import failed midway. LogRunDelete removes
            ' the marker unless it belongs to another run.
            If Me._dbCnn IsNot Nothing Then Me._dbCnn.Close()
            Me.LogRunDelete()
            Me.UseWaitCursor = False
        End Try
    End Sub

    ''' <summary>
    ''' Flattens the configuration XML into a case-insensitive table of name and text. It remembers
    ''' the last element name and the last text node, and stores the pair when an end tag closes.
    ''' Example: &lt;Config&gt;&lt;LogDir&gt;C:\Log&lt;/LogDir&gt;&lt;/Config&gt; gives LogDir =
    ''' C:\Log, which GetItem("logdir") also finds. A missing file makes the reader throw, and the
    ''' exception is passed on to the caller.
    ''' </summary>
    Private Function ReadXmlCfgToHashTable() As myHashtable
        Try
            Dim strFile As String = clsGlobal.CfgFile
            Dim ht As myHashtable = New myHashtable(StringComparer.OrdinalIgnoreCase)
            ' Using closes the file even when parsing throws partway.
            Using reader As New System.Xml.XmlTextReader(strFile)
                Dim strName As String = ""
                Dim strValue As String = ""

                Do While reader.Read()
                    Select Case reader.NodeType
                        Case Xml.XmlNodeType.Element
                            strName = reader.Name
                        Case Xml.XmlNodeType.Text
                            strValue = reader.Value
                        Case Xml.XmlNodeType.EndElement
                            ' The first value stored for a name is kept, so a repeated element
                            ' further down does not override it.
                            If Not ht.ContainsKey(strName) Then ht.Add(strName, strValue)
                    End Select
                Loop
            End Using

            Return ht
        Catch ex As Exception

            Throw ex
        End Try
    End Function
    ''' <summary>
    ''' Decides whether another run holds the import. A marker written by the same user on the same
    ''' machine counts as this user's own leftover, so the run continues and LogRunWrite later
    ''' overwrites it.
    ''' </summary>
    Private Sub LogRunCheck()
        ' Cleared first so a value from an earlier call cannot block this run.
        Me._LogRunLog = False

        ' Pr?fe ob Log-Verzeichnis existiert:
        If Not System.IO.Directory.Exists(Me._LogDir) Then Exit Sub

        ' Pr?fe ob es eine Datei .\LOG\LogRun.XML gibt; wenn ja lies User, Machine und Time; wenn nein neue Datei mit akt. User, Machine und Time anlegen
        ' Wenn Datei .\LOG\LogRun.XML - User and Machine abweichen dann Eitnrag in Log
        Me._LogRun = System.IO.Path.Combine(Me._LogDir, "LogRun.xml")
        Dim strUser As String = System.Environment.UserName
        Dim strMachine As String = System.Environment.MachineName
        Dim DsLogRun As New clsDsLogRun()

        If System.IO.File.Exists(Me._LogRun) Then
            DsLogRun.ReadXml(Me._LogRun)

            ' An existing but empty marker file does not block the run.
            If DsLogRun.Tables(0).Rows.Count > 0 Then
                Dim strU As String = CStr(clsDbPf.NZ(DsLogRun.Tables(0).Rows(0)("UserName"), ""))
                Dim strM As String = CStr(clsDbPf.NZ(DsLogRun.Tables(0).Rows(0)("MachineName"), ""))
                Dim strT As String = CStr(clsDbPf.NZ(DsLogRun.Tables(0).Rows(0)("Date"), ""))
                ' Names are compared lower-cased, so a difference in case alone does not block. A
                ' different user or a different machine does. The marker's date goes into the
                ' message so users can see how old it is.
                If strUser.ToLower <> strU.ToLower Or strMachine.ToLower <> strM.ToLower Then
                    clsGlobal.LogWriteEntry(clsGlobal.GetString("MsgImportIsRunning", strU, strM, strT), TraceEventType.Information, clsGlobal.GetMethod(), clsGlobal.GetString("MsgLogRun", Me._LogRun))
                    Me._LogRunLog = True
                    Exit Sub
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Records the current user, machine and time as the only row and overwrites any earlier
    ''' marker. It depends on LogRunCheck having set _LogRun.
    ''' </summary>
    Private Sub LogRunWrite()

        Dim DsLogRun As New clsDsLogRun()

        DsLogRun.Tables(0).Rows.Add(Environment.UserName, Environment.MachineName, Now())
        DsLogRun.AcceptChanges()
        DsLogRun.WriteXml(Me._LogRun)

    End Sub

    ''' <summary>
    ''' Removal errors are logged rather than thrown, so the rest of the Finally cleanup still runs.
    ''' </summary>
    Private Sub LogRunDelete()

        Try
            ' A marker owned by another run is never deleted here, because _LogRunLog is True in
            ' that case.
            If Not Me._LogRunLog Then
                If System.IO.File.Exists(Me._LogRun) Then System.IO.File.Delete(Me._LogRun)
            End If
        Catch ex As Exception
            clsGlobal.LogWriteException(ex, TraceEventType.Error, clsGlobal.GetMethod(), clsGlobal.GetString("MsgStackTrace", ex.StackTrace))
        End Try

    End Sub

    Private Sub ImportFilesToMachineFromNcDir(ByVal strMachine As String, ByVal strDirJob As String, ByVal strDirT As String, ByVal strDirC As String, ByVal strDirE As String)

        Try

            ' Clear Transfer Directory Version File
            Dim strVersionFiles As String() = System.IO.Directory.GetFiles(strDirT, "version.*", System.IO.SearchOption.TopDirectoryOnly)
            ' version.* files are deleted before listing so they are never picked up as NC
            ' programs.
            For Each strVersionFile As String In strVersionFiles
                System.IO.File.Delete(strVersionFile)
            Next

            Dim lstFile As New List(Of String)
            ' Only the top level of the transfer directory is read; subfolders are ignored.
            lstFile.AddRange(System.IO.Directory.GetFiles(strDirT, "*.*", System.IO.SearchOption.TopDirectoryOnly))
            Dim lstToolFile As New List(Of String)
            ' Runs backwards so RemoveAt does not shift entries that have not been visited yet.
            ' Tool files are moved into their own list so they never open a group of their own.
            For i As Int32 = lstFile.Count - 1 To 0 Step -1
                If clsGlobal.IsToolFile(lstFile(i)) Then
                    lstToolFile.Add(lstFile(i))
                    lstFile.RemoveAt(i)
                End If
            Next

            ' Groups the remaining files by name without extension, ignoring case. Example: A1.nc
            ' and a1.txt form one group under the key first seen, with the files in GetFiles
            ' order. The first file of each group is treated as the NC program.
            Dim dic As New Dictionary(Of String, List(Of String))(StringComparer.OrdinalIgnoreCase)
            For Each strFile As String In lstFile
                Dim strFilenameWo As String = clsGlobal.MyGetFileNameWithoutExtension(strFile)
                Dim strExt As String = clsGlobal.MyGetExtension(strFile).ToLower
                Dim blnExtL As Boolean = False

                If dic.ContainsKey(strFilenameWo) Then
                    If blnExtL Then
                        dic(strFilenameWo).Insert(0, strFile)
                    Else
                        dic(strFilenameWo).Add(strFile)
                    End If
                Else
                    dic(strFilenameWo) = New List(Of String)(New String() {strFile})
                End If
            Next

            ' A matching tool file is attached to each group by the name derived from its first
            ' file. Find returns the path with the spelling stored on disk.
            For Each kvp As KeyValuePair(Of String, List(Of String)) In dic
                Dim strNcFileOrg As String = kvp.Value(0)
                Dim strToolFileOrg As String = clsGlobal.GetToolFileFromNcFile(strNcFileOrg)
                If lstToolFile.Contains(strToolFileOrg, StringComparer.OrdinalIgnoreCase) Then
                    kvp.Value.Add(lstToolFile.Find(Function(s) s.Equals(strToolFileOrg, StringComparison.OrdinalIgnoreCase)))
                End If
            Next

            ' One step per group plus one spare, as for the machine bar.
            ProgressBar2.Maximum = dic.Count + 1
            For Each kvp As KeyValuePair(Of String, List(Of String)) In dic
                Me.ProgressBar2NextValue()

                Dim strFilename As String = kvp.Key
                ' The group key becomes the NCDATA FILENAME. ImportFileToMachine catches its own
                ' errors, so one bad group does not stop the others.
                Me.ImportFileToMachine(strFilename, strMachine, strDirJob, kvp, strDirC, strDirE)
            Next

            Me.ProgressBar2NextValue()

        Catch ex As Exception
            ' Reached when listing or deleting in the transfer directory fails; only this machine
            ' is abandoned, and the outer loop goes on.
            clsGlobal.LogWriteException(ex, TraceEventType.Error, clsGlobal.GetMethod(), clsGlobal.GetString("MsgErrorImportFilesToMachineFromNcDir", strMachine, strDirJob, strDirT, strDirC) & vbNewLine & clsGlobal.GetString("MsgStackTrace", ex.StackTrace))
        End Try
    End Sub

    ''' <summary>
    ''' Reads the NC file's header values, fills gaps from the workbook and validates project and
    ''' drawing numbers. A valid file is recorded in the database, archived under its version,
    ''' staged as current when not older, and moved to the done directory. A rejected file goes to
    ''' the error directory with an HTML report of its log row.
    ''' </summary>
    Private Sub ImportFileToMachine(ByVal strFilename As String, ByVal strMachine As String, ByVal strDirJob As String, ByVal kvpNcFile As KeyValuePair(Of String, List(Of String)), ByVal strDirC As String, ByVal strDirE As String)

        ' The group's first file is the NC program; the remaining ones are companions such as the
        ' tool file.
        Dim strFileNcOrg As String = kvpNcFile.Value(0)

        Try
            Dim oNc As New clsNc()

            ' The start time is stored as DATE01 in the update below.
            Dim dtBegin As DateTime = Now()

            oNc.Item("#FILENAME").NcValue = strFilename
            ' The project number is derived from the group key, not read from the file.
            oNc.Item("ProjectNumber").NcValue = clsGlobal.GetProjectNumber(kvpNcFile.Key)

            ' Text01 gets a clamping part for every file except ones ending in .h.
            If Not strFileNcOrg.EndsWith(".h", StringComparison.CurrentCultureIgnoreCase) Then

                oNc.Item("Text01").NcValue = clsGlobal.GetClampingpart(kvpNcFile.Key)
            End If

            ' A found row means the file was imported before, so no creation inserts are needed.
            Dim drD As DataRow = Me._dtD.Rows.Find(strFilename)

            Dim intDExists As Int32 = 0
            If drD IsNot Nothing Then
                intDExists = 1
            End If

            ' Each program gets its own folder, strDirJob\filename, holding the current copy and
            ' one subfolder per version.
            Dim strDirJobFilename As String = System.IO.Path.Combine(strDirJob, strFilename)

            Dim strFileNcC As String = ""
            Dim strFileNcE As String = ""
            Dim strFileNcVersionJ As String = ""
            Dim strFileNcVersionV As String = ""
            Dim intDbVersion As Int32 = 0
            Dim strFilePdfOrg As String = ""
            Dim strFilePdfT As String = ""
            Dim strFilePdfJ As String = ""
            Dim strFilePdfE As String = ""
            Dim strFileHtmlE As String = ""
            Dim strFileToolOrg As String = clsGlobal.GetToolFileFromList(kvpNcFile.Value)
            Dim strFileToolT As String = ""
            Dim strFileToolJ As String = ""
            Dim strFileToolE As String = ""

            ' Ext in Kleinbuchstaben wandeln:
            Dim strNcExt As String = clsGlobal.MyGetExtension(strFileNcOrg).ToLower

            Dim intNcMode As Int32 = 0

            ' GetEncoding throws for an unknown code page; the Catch below then logs the failure
            ' and the files stay in the transfer directory.
            Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(Me._NcFileEncoding)
            Dim intErrorCode As Int32 = 0
            Dim strFileNcOrgL As String = ""

            If intNcMode = 0 Then
                ' The whole file is read, and its header values are parsed into oNc.
                Dim strText As String = System.IO.File.ReadAllText(strFileNcOrg, enc)
                oNc.GetValsFromTxtFile(strText)
            End If

            ' Mit Daten aus XLSX anreichern

            Dim drsXlsx As DataRow() = clsGlobal.DtXlsx.Select("ProjectNumber='" & oNc.Item("ProjectNumber").NcValue.Replace("'", "''") & "'")
            ' Single quotes are doubled because the filter is a DataTable expression. The workbook
            ' fills the drawing number and name only when the file left them empty, and always
            ' from the first matching row.
            If oNc.Item("DrawingNumber").NcValue.Length = 0 And drsXlsx.Count > 0 Then
                oNc.Item("DrawingNumber").NcValue = CStr(clsDbPf.NZ(drsXlsx(0)("DrawingNumber"), ""))
            End If
            ' Name anreichern, wenn aktuell leer:
            If oNc.Item("Name").NcValue.Length = 0 And drsXlsx.Count > 0 Then
                oNc.Item("Name").NcValue = CStr(clsDbPf.NZ(drsXlsx(0)("Name"), ""))
            End If

            ' Normalises the version text before it is parsed and compared below.
            oNc.Item("Version").NcValue = clsGlobal.GetVersion(oNc.Item("Version").NcValue)

            Dim strTextOrg As String = ""

            ' Fehlerprüfungen, nur wenn kein Error Code gesetzt wurde:
            If intErrorCode = 0 Then

                ' Error codes: 3 when there is no drawing number; 1 when the drawing number is in
                ' the workbook only under other projects; 2 when it is not there at all. Example:
                ' project P1 with drawing D9, where the workbook lists D9 under P2 and P3, gives
                ' code 1 and the text "P2, P3".
                If oNc.Item("DrawingNumber").NcValue.Length > 0 Then
                    If clsGlobal.DtXlsx.Select("ProjectNumber='" & oNc.Item("ProjectNumber").NcValue.Replace("'", "''") & "' AND DrawingNumber='" & oNc.Item("DrawingNumber").NcValue.Replace("'", "''") & "'").Length = 0 Then
                        Dim drsXlsx2 As DataRow() = clsGlobal.DtXlsx.Select("DrawingNumber='" & oNc.Item("DrawingNumber").NcValue.Replace("'", "''") & "'")
                        If drsXlsx2.Length > 0 Then
                            For Each drX As DataRow In drsXlsx2
                                Dim strPN As String = CStr(clsDbPf.NZ(drX("ProjectNumber"), ""))
                                If strPN.Length > 0 Then
                                    If strTextOrg.Length = 0 Then
                                        strTextOrg = strPN
                                    Else
                                        strTextOrg &= ", " & strPN
                                    End If
                                End If
                            Next
                            ' The collected project numbers go into the error memo so the user can
                            ' see which projects do list the drawing.
                            intErrorCode = 1
                        Else
                            intErrorCode = 2
                        End If
                    End If
                Else
                    intErrorCode = 3
                End If
            End If
            If Me._MaxLengthErrorMode = 0 Then
                ' Runs only after the project checks passed and only when MaxLengthErrorMode is 0.
                If intErrorCode = 0 AndAlso Not oNc.CheckMaxLength() Then
                    intErrorCode = 6
                End If
            End If

            If intErrorCode = 0 Then

                ' Alles OK Datei wird importiert:
                Dim dbTran As DbTransaction = Nothing
                Dim cmdD As DbCommand = Nothing

                ' A first import inserts the base rows into DATA, ELECTRODE, EXTRA and NEST in one
                ' transaction, so either all four exist or none do.
                If intDExists = 0 Then
                    dbTran = Me._dbCnn.BeginTransaction()
                    Try
                        Dim cmd As DbCommand = Me._dbCnn.CreateCommand()
                        cmd.Transaction = dbTran
                        ' DATATYPE 0 and the literal UNKNOWN author and programmer are creation
                        ' values; the NCDATA update below overwrites its author and programmer
                        ' from the file.
                        cmd.CommandText = "INSERT INTO DATA (FILENAME, PROGRAMNUMBER, MACHINE, DATATYPE, AUTHOR, CREATEDATE, PROGRAMMER, LASTEDITDATE) VALUES (@FILENAME, @PROGRAMNUMBER, @MACHINE, @DATATYPE, @AUTHOR, @CREATEDATE, @PROGRAMMER, @LASTEDITDATE)"
                        cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@FILENAME", strFilename))
                        cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@PROGRAMNUMBER", strFilename))
                        cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@MACHINE", strMachine))
                        cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@DATATYPE", 0))
                        cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@AUTHOR", "UNKNOWN"))
                        cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@CREATEDATE", clsDbPf.GetDateTime(Now())))
                        cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@PROGRAMMER", "UNKNOWN"))
                        cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@LASTEDITDATE", clsDbPf.GetDateTime(Now())))
                        cmd.ExecuteNonQuery()

                        Dim cmd2 As DbCommand = Me._dbCnn.CreateCommand()
                        cmd2.Transaction = dbTran
                        cmd2.CommandText = "INSERT INTO ELECTRODE (FILENAME) VALUES (@FILENAME)"
                        cmd2.Parameters.Add(clsDbPf.CreatePara(cmd2, "@FILENAME", strFilename))
                        cmd2.ExecuteNonQuery()

                        Dim cmd3 As DbCommand = Me._dbCnn.CreateCommand()
                        cmd3.Transaction = dbTran
                        cmd3.CommandText = "INSERT INTO EXTRA (FILENAME) VALUES (@FILENAME)"
                        cmd3.Parameters.Add(clsDbPf.CreatePara(cmd3, "@FILENAME", strFilename))
                        cmd3.ExecuteNonQuery()

                        Dim cmd4 As DbCommand = Me._dbCnn.CreateCommand()
                        cmd4.Transaction = dbTran
                        cmd4.CommandText = "INSERT INTO NEST (FILENAME) VALUES (@FILENAME)"
                        cmd4.Parameters.Add(clsDbPf.CreatePara(cmd4, "@FILENAME", strFilename))
                        cmd4.ExecuteNonQuery()

                        ' The new row also goes into the cached NCDATA table, so the version read
                        ' below and later files of the run find it.
                        drD = Me._dtD.NewRow()
                        drD("FILENAME") = strFilename
                        drD("MACHINE") = strMachine
                        drD("VERSION") = oNc.Item("Version").DbValue
                        Me._dtD.Rows.Add(drD)
                        Me._dtD.AcceptChanges()

                        intDExists = 1

                        dbTran.Commit()
                    Catch ex As Exception
                        dbTran.Rollback()
                        Throw
                    End Try
                End If

                ' Val reads the stored version leniently: empty gives 0 and "5" gives 5.
                intDbVersion = CInt(Val(CStr(clsDbPf.NZ(drD("Version"), ""))))

                Dim intV As Int32 = 0
                ' A non-numeric version in the file leaves intV at 0 and selects the memo message
                ' for an unreadable version.
                Dim blnVP As Boolean = Int32.TryParse(oNc.Item("Version").NcValue, intV)
                If Not blnVP Then intV = 0

                Dim strMemo01 As String = CStr(clsDbPf.NZ(drD("Memo01"), ""))
                Dim strMemo01New As String = ""
                Dim intMemo01I As Int32 = 0

                ' Example: file version 3 against stored version 5 selects the message for an
                ' older version with code 1; file version 5 or higher selects code 0.
                If Not blnVP Then
                    strMemo01New = clsGlobal.GetString("msg_Memo01_02", Now(), oNc.Item("Version").NcValue, intDbVersion)
                    intMemo01I = 2
                ElseIf intV >= intDbVersion Then
                    strMemo01New = clsGlobal.GetString("msg_Memo01_00", Now(), intV)
                    intMemo01I = 0
                Else
                    strMemo01New = clsGlobal.GetString("msg_Memo01_01", Now(), intV, intDbVersion)
                    intMemo01I = 1
                End If


                ' New memo entries are put in front, so the history reads newest first.
                If strMemo01.Length = 0 Then
                    strMemo01 = strMemo01New
                Else
                    strMemo01 = strMemo01New & vbNewLine & strMemo01
                End If


                Dim strMemo02 As String = CStr(clsDbPf.NZ(drD("Memo02"), ""))
                Dim strMemo02New As String = ""
                ' INTEGER02 stores the error code.
                Dim intMemo02I As Int32 = intErrorCode
                If intErrorCode = 0 Then
                    strMemo02New = clsGlobal.GetString("msg_Memo02_00", Now())
                ElseIf intErrorCode = 1 Then
                    strMemo02New = clsGlobal.GetString("msg_Memo02_01", Now(), oNc.Item("ProjectNumber").NcValue, oNc.Item("DrawingNumber").NcValue, strTextOrg)
                ElseIf intErrorCode = 2 Then
                    strMemo02New = clsGlobal.GetString("msg_Memo02_02", Now(), oNc.Item("ProjectNumber").NcValue, oNc.Item("DrawingNumber").NcValue)
                ElseIf intErrorCode = 3 Then
                    strMemo02New = clsGlobal.GetString("msg_Memo02_03", Now(), oNc.Item("ProjectNumber").NcValue)
                ElseIf intErrorCode = 4 Then
                    strMemo02New = clsGlobal.GetString("msg_Memo02_04", Now(), strFileNcOrg)
                ElseIf intErrorCode = 5 Then
                    strMemo02New = clsGlobal.GetString("msg_Memo02_05", Now(), strFileNcOrg)
                ElseIf intErrorCode = 6 Then
                    strMemo02New = clsGlobal.GetString("msg_Memo02_06", Now(), strFileNcOrg)
                Else
                    strMemo02New = clsGlobal.GetString("msg_Memo02_07", Now())
                End If

                If strMemo02.Length = 0 Then
                    strMemo02 = strMemo02New
                Else
                    strMemo02 = strMemo02New & vbNewLine & strMemo02
                End If


                ' An Information log entry is written when the version is older than stored or
                ' cannot be read, so the user sees it without the file being rejected.
                If intMemo01I > 0 Or intErrorCode > 0 Then
                    Dim strLoggingSource As String = ""
                    If intErrorCode > 0 Then
                        strLoggingSource = strMemo02New & vbNewLine & clsGlobal.GetString("msg_Memo02_0X", strDirE)
                    End If
                    If intMemo01I > 0 Then
                        If strLoggingSource.Length = 0 Then
                            strLoggingSource = strMemo01New
                        Else
                            strLoggingSource = strLoggingSource & vbNewLine & strMemo01New
                        End If

                    End If

                    clsGlobal.LogWriteEntry(strLoggingSource, TraceEventType.Information, clsGlobal.GetMethod(), _
                                            clsGlobal.GetString("MsgErrorImportFileToMachine", strFilename, strMachine, strDirJob, strFileNcOrg))

                End If

                ' Memo03 gets a timestamp line, followed by oNc's text when it has any. INTEGER04
                ' is 1 when there was text and 0 when there was only the timestamp.
                Dim strMemo03 As String = CStr(clsDbPf.NZ(drD("Memo03"), ""))
                Dim strMemo03New As String = oNc.DbMemo03
                Dim intInteger04 As Int32 = 0
                If strMemo03New.Length = 0 Then
                    strMemo03New = CStr(Now)
                    intInteger04 = 0
                Else
                    strMemo03New = CStr(Now) & vbNewLine & strMemo03New
                    intInteger04 = 1
                End If
                If strMemo03.Length = 0 Then
                    strMemo03 = strMemo03New
                Else
                    ' Memo03 blocks are separated by a blank line, not just a line break as in the
                    ' other memos.
                    strMemo03 = strMemo03New & vbNewLine & vbNewLine & strMemo03
                End If

                ' The update uses a separate transaction, so a failure here leaves a newly
                ' inserted base row in place.
                dbTran = Me._dbCnn.BeginTransaction()
                Try
                    cmdD = Me._dbCnn.CreateCommand()
                    cmdD.Transaction = dbTran

                    ' Only an UPDATE is needed, because the row either existed already or was
                    ' inserted above.
                    cmdD.CommandText = "UPDATE NCDATA SET PROJECTNUMBER=@PROJECTNUMBER, NAME=@NAME, DRAWINGNUMBER=@DRAWINGNUMBER, MATERIAL=@MATERIAL, MATERIALFORMAT=@MATERIALFORMAT, AUTHOR=@AUTHOR, CREATEDATE=@CREATEDATE, PROGRAMMER=@PROGRAMMER, LASTEDITDATE=@LASTEDITDATE, DATACOMMENT=@DATACOMMENT, PROJECTNAME=@PROJECTNAME, VERSION=@VERSION, ORDERNUMBER=@ORDERNUMBER, INTEGER03=@INTEGER03, TEXT01=@TEXT01, MEMO04=@MEMO04, MEMO01=@MEMO01, INTEGER01=@INTEGER01, MEMO02=@MEMO02, INTEGER02=@INTEGER02, DOUBLE02=@DOUBLE02, DOUBLE03=@DOUBLE03, DATE01=@DATE01, MEMO03=@MEMO03, INTEGER04=@INTEGER04 WHERE FILENAME=@FILENAME"
                    cmdD.Parameters.Add(clsDbPf.CreatePara(cmdD, "@PROJECTNUMBER", oNc.Item("ProjectNumber").DbValue))
                    cmdD.Parameters.Add(clsDbPf.CreatePara(cmdD, "@NAME", oNc.Item("Name").DbValue))
                    cmdD.Parameters.Add(clsDbPf.CreatePara(cmdD, "@DRAWINGNUMBER", oNc.Item("DrawingNumber").DbValue))
                    cmdD.Parameters.Add(clsDbPf.CreatePara(cmdD, "@MATERIAL", oNc.Item("Material").DbValue))
                    cmdD.Parameters.Add(clsDbPf.CreatePara(cmdD, "@MATERIALFORMAT", oNc.Item("MaterialFormat").DbValue))
                    cmdD.Parameters.Add(clsDbPf.CreatePara(cmdD, "@AUTHOR", oNc.Item("Author").DbValue))
                    cmdD.Parameters.Add(clsDbPf.CreatePara(cmdD, "@CREATEDATE", oNc.Item("CreateDate").DbValue))
                    ' PROGRAMMER and LASTEDITDATE take the same Author and CreateDate values as
                    ' AUTHOR and CREATEDATE.
                    cmdD.Parameters.Add(clsDbPf.CreatePara(cmdD, "@PROGRAMMER", oNc.Item("Author").DbValue))
                    cmdD.Parameters.Add(clsDbPf.CreatePara(cmdD, "@LASTEDITDATE", oNc.Item("CreateDate").DbValue))
                    cmdD.Parameters.Add(clsDbPf.CreatePara(cmdD, "@DATACOMMENT", oNc.DbDataComment))
                    cmdD.Parameters.Add(clsDbPf.CreatePara(cmdD, "@PROJECTNAME", oNc.Item("ProjectName").DbValue))
                    ' The stored version never goes down. Example: file 3 and stored 5 keep 5;
                    ' file 7 writes 7.
                    If intV > intDbVersion Then
                        cmdD.Parameters.Add(clsDbPf.CreatePara(cmdD, "@VERSION", oNc.Item("Version").DbValue))
                    Else
                        cmdD.Parameters.Add(clsDbPf.CreatePara(cmdD, "@VERSION", intDbVersion))
                    End If
                    cmdD.Parameters.Add(clsDbPf.CreatePara(cmdD, "@ORDERNUMBER", oNc.Item("OrderNumber").DbValue))
                    cmdD.Parameters.Add(clsDbPf.CreatePara(cmdD, "@INTEGER03", oNc.Item("Integer03").DbValue))
                    cmdD.Parameters.Add(clsDbPf.CreatePara(cmdD, "@TEXT01", oNc.Item("TEXT01").DbValue))
                    cmdD.Parameters.Add(clsDbPf.CreatePara(cmdD, "@MEMO04", oNc.Item("MEMO04").DbValue))
                    ' Empty memo text is stored as NULL rather than an empty string.
                    cmdD.Parameters.Add(clsDbPf.CreatePara(cmdD, "@MEMO01", IIf(strMemo01.Length = 0, DBNull.Value, strMemo01)))
                    cmdD.Parameters.Add(clsDbPf.CreatePara(cmdD, "@INTEGER01", intMemo01I))
                    cmdD.Parameters.Add(clsDbPf.CreatePara(cmdD, "@MEMO02", IIf(strMemo02.Length = 0, DBNull.Value, strMemo02)))
                    cmdD.Parameters.Add(clsDbPf.CreatePara(cmdD, "@INTEGER02", intMemo02I))
                    cmdD.Parameters.Add(clsDbPf.CreatePara(cmdD, "@DOUBLE02", oNc.Item("Double02").DbValue))
                    cmdD.Parameters.Add(clsDbPf.CreatePara(cmdD, "@DOUBLE03", oNc.Item("Double03").DbValue))
                    cmdD.Parameters.Add(clsDbPf.CreatePara(cmdD, "@DATE01", clsDbPf.GetDateTime(dtBegin)))

                    cmdD.Parameters.Add(clsDbPf.CreatePara(cmdD, "@MEMO03", IIf(strMemo03.Length = 0, DBNull.Value, strMemo03)))
                    cmdD.Parameters.Add(clsDbPf.CreatePara(cmdD, "@INTEGER04", intInteger04))

                    cmdD.Parameters.Add(clsDbPf.CreatePara(cmdD, "@FILENAME", strFilename))

                    CommandFix(cmdD)

                    cmdD.ExecuteNonQuery()

                    ' The cached row is updated to match the database, so a later file with the
                    ' same key compares against the new version.
                    If intV > intDbVersion Then
                        drD("VERSION") = intV
                    Else
                        drD("VERSION") = intDbVersion
                    End If

                    drD("DATACOMMENT") = oNc.DbDataComment
                    drD("MEMO01") = IIf(strMemo01.Length = 0, DBNull.Value, strMemo01)
                    drD("MEMO02") = IIf(strMemo02.Length = 0, DBNull.Value, strMemo02)
                    drD("MEMO03") = IIf(strMemo03.Length = 0, DBNull.Value, strMemo03)
                    drD.AcceptChanges()

                    dbTran.Commit()
                Catch ex As Exception
                    dbTran.Rollback()
                    Throw
                End Try

                Dim strFilePdfC2 As String = ""

                ' The PDF search runs only with a drawing number, taken from the file or filled
                ' from the workbook.
                If oNc.Item("DrawingNumber").NcValue.Length > 0 Then

                    Dim lstPdfDir As List(Of String) = Me.GetLstPdfDirFromDrawingNumber(oNc.Item("DrawingNumber").NcValue)

                    For Each strPdfDir As String In lstPdfDir
                        Dim strDrawing As String = oNc.Item("DrawingNumber").NcValue
                        ' A slash cannot appear in a file name, so it is replaced before
                        ' searching. Example: drawing AB12/3 searches for AB12-3*.pdf.
                        If strDrawing.IndexOf("/") > -1 Then
                            strDrawing = strDrawing.Replace("/", "-")
                        End If

                        Dim lstPdf As New List(Of String)
                        lstPdf.AddRange(System.IO.Directory.GetFiles(strPdfDir, strDrawing & "*.pdf"))
                        ' Files are sorted and the last one is taken. The first directory that has
                        ' any match ends the search.
                        lstPdf.Sort()
                        If lstPdf.Count = 0 Then
                            strFilePdfC2 = ""
                        Else
                            strFilePdfC2 = lstPdf(lstPdf.Count - 1)
                            Exit For
                        End If

                    Next

                End If

                ' The version folder name has at least two digits: version 3 gives "03", 12 gives
                ' "12", and an unreadable version gives "00".
                strFileNcVersionJ = System.IO.Path.Combine(strDirJobFilename, intV.ToString("00"))
                If Not System.IO.Directory.Exists(strFileNcVersionJ) Then System.IO.Directory.CreateDirectory(strFileNcVersionJ)


                ' copy Files to Backup Directory

                ' NC --> Version Backup Dir
                strFileNcC = ""
                ' Copies into the version folder overwrite files of an earlier import of the same
                ' version.
                If strFileNcOrg.Length > 0 Then
                    strFileNcC = System.IO.Path.Combine(strFileNcVersionJ, System.IO.Path.GetFileName(strFileNcOrg))
                    System.IO.File.Copy(strFileNcOrg, strFileNcC, True)
                End If

                ' *.PDF --> Version Backup Dir
                Dim strFilePdfC As String = ""
                ' The PDF found for the drawing is archived next to the NC file.
                If strFilePdfC2.Length > 0 Then
                    strFilePdfC = System.IO.Path.Combine(strFileNcVersionJ, System.IO.Path.GetFileName(strFilePdfC2))
                    System.IO.File.Copy(strFilePdfC2, strFilePdfC, True)
                End If

                ' *.L02/*.L03 --> Version Backup Dir
                Dim strFileNcOrgLC As String = ""
                If strFileNcOrgL.Length > 0 Then
                    strFileNcOrgLC = System.IO.Path.Combine(strFileNcVersionJ, clsGlobal.MyGetFileNameWithoutExtension(strFileNcOrg) & clsGlobal.MyGetExtension(strFileNcOrgL))
                    System.IO.File.Copy(strFileNcOrgL, strFileNcOrgLC, True)
                End If

                strFilePdfJ = ""
                If strFilePdfOrg.Length > 0 Then
                    strFilePdfJ = System.IO.Path.Combine(strFileNcVersionJ, System.IO.Path.GetFileName(strFilePdfOrg))
                    System.IO.File.Copy(strFilePdfOrg, strFilePdfJ, True)
                End If

                ' *.H --> Version Backup Dir
                strFileToolJ = ""
                ' The tool file is archived in the same version folder.
                If strFileToolOrg.Length > 0 Then
                    strFileToolJ = System.IO.Path.Combine(strFileNcVersionJ, System.IO.Path.GetFileName(strFileToolOrg))
                    System.IO.File.Copy(strFileToolOrg, strFileToolJ, True)
                End If

                ' Wenn akt. NC-Version gr??er oder gleich Version der Maschine:
                If intV >= intDbVersion Then

                    ' NC --> Staging Dir
                    strFileNcVersionV = ""
                    ' The current copy in the program folder is replaced only when the file's
                    ' version is not older than the stored one. An older version is archived but
                    ' does not overwrite the current copy.
                    If strFileNcOrg.Length > 0 Then
                        strFileNcVersionV = System.IO.Path.Combine(strDirJobFilename, System.IO.Path.GetFileName(strFileNcOrg))
                        System.IO.File.Copy(strFileNcOrg, strFileNcVersionV, True)
                    End If

                    ' *.PDF --> Staging Dir
                    Dim strFilePdfCV As String = ""
                    If strFilePdfC2.Length > 0 Then
                        strFilePdfCV = System.IO.Path.Combine(strDirJobFilename, System.IO.Path.GetFileName(strFilePdfC2))
                        System.IO.File.Copy(strFilePdfC2, strFilePdfCV, True)
                    End If

                    ' *.L02/*.L03 --> Staging Dir
                    Dim strFileNcOrgLV As String = ""
                    If strFileNcOrgL.Length > 0 Then
                        strFileNcOrgLV = System.IO.Path.Combine(strDirJobFilename, clsGlobal.MyGetFileNameWithoutExtension(strFileNcOrg) & clsGlobal.MyGetExtension(strFileNcOrgL))
                        System.IO.File.Copy(strFileNcOrgL, strFileNcOrgLV, True)
                    End If

                    strFilePdfT = ""
                    If strFilePdfOrg.Length > 0 Then
                        strFilePdfT = System.IO.Path.Combine(strDirJobFilename, System.IO.Path.GetFileName(strFilePdfOrg))
                        System.IO.File.Copy(strFilePdfOrg, strFilePdfT, True)
                    End If

                    ' *.H --> Staging Dir
                    strFileToolT = ""
                    If strFileToolOrg.Length > 0 Then
                        strFileToolT = System.IO.Path.Combine(strDirJobFilename, System.IO.Path.GetFileName(strFileToolOrg))
                        System.IO.File.Copy(strFileToolOrg, strFileToolT, True)
                    End If
                End If


                ' NC --> Done Dir
                strFileNcE = ""
                ' Moves the NC file to the done directory by copying with overwrite and then
                ' deleting the original, which also removes it from the transfer directory for the
                ' next run.
                If strFileNcOrg.Length > 0 Then
                    strFileNcE = System.IO.Path.Combine(strDirC, System.IO.Path.GetFileName(strFileNcOrg))
                    System.IO.File.Copy(strFileNcOrg, strFileNcE, True)
                    System.IO.File.Delete(strFileNcOrg)
                End If

                strFilePdfE = ""
                If strFilePdfOrg.Length > 0 Then
                    strFilePdfE = System.IO.Path.Combine(strDirC, System.IO.Path.GetFileName(strFilePdfOrg))
                    System.IO.File.Copy(strFilePdfOrg, strFilePdfE, True)
                    System.IO.File.Delete(strFilePdfOrg)
                End If

                ' *.H --> Done Dir
                strFileToolE = ""
                ' The tool file leaves the transfer directory the same way.
                If strFileToolOrg.Length > 0 Then
                    strFileToolE = System.IO.Path.Combine(strDirC, System.IO.Path.GetFileName(strFileToolOrg))
                    System.IO.File.Copy(strFileToolOrg, strFileToolE, True)
                    System.IO.File.Delete(strFileToolOrg)
                End If
            Else
                Dim intOncVersion As Int32 = 0
                Dim blnCanConvert As Boolean = Int32.TryParse(oNc.Item("Version").NcValue, intOncVersion)
                ' For a file not yet in the database the stored version stays 0, so any numeric
                ' version compares as not older.
                If drD IsNot Nothing Then intDbVersion = CInt(Val(CStr(clsDbPf.NZ(drD("Version"), ""))))

                ' copy Files to Error Directory
                strFileNcE = ""
                If strFileNcOrg.Length > 0 Then
                    ' A rejected NC file is moved into the error directory, and its report gets
                    ' the same name with .html.
                    strFileNcE = System.IO.Path.Combine(strDirE, System.IO.Path.GetFileName(strFileNcOrg))
                    System.IO.File.Copy(strFileNcOrg, strFileNcE, True)
                    System.IO.File.Delete(strFileNcOrg)
                    strFileHtmlE = System.IO.Path.ChangeExtension(strFileNcE, ".html")

                    Dim strMemo01New As String = ""
                    Dim intMemo01I As Int32 = 0
                    ' The version note uses the same rules as on the success path, so the error
                    ' report also states whether the version was older.
                    If Not blnCanConvert Then
                        strMemo01New = clsGlobal.GetString("msg_Memo01_02", Now(), oNc.Item("Version").NcValue, intDbVersion)
                        intMemo01I = 2
                    ElseIf intOncVersion >= intDbVersion Then
                        strMemo01New = clsGlobal.GetString("msg_Memo01_00", Now(), intOncVersion)
                        intMemo01I = 0
                    Else
                        strMemo01New = clsGlobal.GetString("msg_Memo01_01", Now(), intOncVersion, intDbVersion)
                        intMemo01I = 1
                    End If

                    Dim strMemo02New As String = ""
                    If intErrorCode = 0 Then
                        strMemo02New = clsGlobal.GetString("msg_Memo02_00", Now())
                    ElseIf intErrorCode = 1 Then
                        strMemo02New = clsGlobal.GetString("msg_Memo02_01", Now(), oNc.Item("ProjectNumber").NcValue, oNc.Item("DrawingNumber").NcValue, strTextOrg)
                    ElseIf intErrorCode = 2 Then
                        strMemo02New = clsGlobal.GetString("msg_Memo02_02", Now(), oNc.Item("ProjectNumber").NcValue, oNc.Item("DrawingNumber").NcValue)
                    ElseIf intErrorCode = 3 Then
                        strMemo02New = clsGlobal.GetString("msg_Memo02_03", Now(), oNc.Item("ProjectNumber").NcValue)
                    ElseIf intErrorCode = 4 Then
                        strMemo02New = clsGlobal.GetString("msg_Memo02_04", Now(), strFileNcOrg)
                    ElseIf intErrorCode = 5 Then
                        strMemo02New = clsGlobal.GetString("msg_Memo02_05", Now(), strFileNcOrg)
                    ElseIf intErrorCode = 6 Then
                        strMemo02New = clsGlobal.GetString("msg_Memo02_06", Now(), strFileNcOrg)
                    Else
                        strMemo02New = clsGlobal.GetString("msg_Memo02_07", Now())
                    End If

                    Dim strLoggingSource As String = ""
                    If intErrorCode > 0 Then
                        strLoggingSource = strMemo02New & vbNewLine & clsGlobal.GetString("msg_Memo02_0X", strDirE)
                    End If
                    ' The version note is left out for error code 4 but included for every other
                    ' code.
                    If intMemo01I > 0 And Not intErrorCode = 4 Then
                        If strLoggingSource.Length = 0 Then
                            strLoggingSource = strMemo01New
                        Else
                            strLoggingSource = strLoggingSource & vbNewLine & strMemo01New
                        End If
                    End If
                    ' oNc's Memo03 text is added to the report, because a rejected file never
                    ' reaches the database memo.
                    Dim strMemo03New As String = oNc.DbMemo03
                    If strMemo03New.Length > 0 Then
                        If strLoggingSource.Length = 0 Then
                            strLoggingSource = strMemo03New
                        Else
                            strLoggingSource = strLoggingSource & vbNewLine & strMemo03New
                        End If
                    End If

                    ' Logged as Error. The returned row index lets LogRowToHtml write just this
                    ' file's entry next to the moved file.
                    Dim intLogRow As Int32 = clsGlobal.LogWriteEntry(strLoggingSource, TraceEventType.Error, clsGlobal.GetMethod(), _
                                            clsGlobal.GetString("MsgErrorImportFileToMachine", strFilename, strMachine, strDirJob, strFileNcOrg))
                    clsGlobal.LogRowToHtml(Me._LogDir, strFileHtmlE, intLogRow)
                End If

                strFilePdfE = ""
                If strFilePdfOrg.Length > 0 Then
                    strFilePdfE = System.IO.Path.Combine(strDirE, System.IO.Path.GetFileName(strFilePdfOrg))
                    System.IO.File.Copy(strFilePdfOrg, strFilePdfE, True)
                    System.IO.File.Delete(strFilePdfOrg)
                End If

                ' *.H --> Error Dir
                strFileToolE = ""
                ' The tool file follows the NC file into the error directory.
                If strFileToolOrg.Length > 0 Then
                    strFileToolE = System.IO.Path.Combine(strDirE, System.IO.Path.GetFileName(strFileToolOrg))
                    System.IO.File.Copy(strFileToolOrg, strFileToolE, True)
                    System.IO.File.Delete(strFileToolOrg)
                End If
            End If

        Catch ex As Exception
            ' The context names file, machine, job directory and source path. Files not yet moved
            ' remain in the transfer directory and are tried again on the next run.
            clsGlobal.LogWriteException(ex, TraceEventType.Error, clsGlobal.GetMethod(), clsGlobal.GetString("MsgErrorImportFileToMachine", strFilename, strMachine, strDirJob, strFileNcOrg) & vbNewLine & clsGlobal.GetString("MsgStackTrace", ex.StackTrace))
        End Try
    End Sub
    ''' <summary>
    ''' The lookup prefix is the drawing number up to the first digit or underscore; every PDF
    ''' configuration row whose ID starts with that prefix supplies a directory. Example: AB12_3
    ''' gives prefix AB, XYZ has no digit and is used whole, and 123 gives an empty prefix that
    ''' matches every row.
    ''' </summary>
    Private Function GetLstPdfDirFromDrawingNumber(ByVal strDrawingNumber As String) As List(Of String)
        Dim ret As New List(Of String)

        Dim strDrawingNumberPrefix As String = ""
        Dim intDn As Int32 = strDrawingNumber.IndexOfAny("0123456789_".ToCharArray)
        If intDn > -1 Then
            strDrawingNumberPrefix = strDrawingNumber.Substring(0, intDn)
        Else
            strDrawingNumberPrefix = strDrawingNumber
        End If

        ' Single quotes are doubled for the DataTable filter. The directories come back in the
        ' order Select returns them, which decides where a PDF is found first.
        Dim drs As DataRow() = Me._DsCfg.Tables("PDF").Select(String.Format("ID like '{0}%'", strDrawingNumberPrefix.Replace("'", "''")))
        For Each dr As DataRow In drs
            ret.Add(CStr(clsDbPf.NZ(dr("DIR"), "")))
        Next

        Return ret
    End Function

#End Region

#Region "NextDrawingIndex"
    ''' <summary>
    ''' Uses the same setup and run marker as RunImport, but no database or clamping parts. Each
    ''' machine's files are copied from the ALT folder back into its transfer directory, with the
    ''' #11 index rewritten. The next import then picks them up like new files.
    ''' </summary>
    Private Sub NextDrawingIndex()
        Try
            Me.UseWaitCursor = True

            Me.StatusText(clsGlobal.GetString("msg_start"))

            Dim ht As myHashtable = Me.ReadXmlCfgToHashTable()

            Me._LogDir = CStr(ht.GetItem("LogDir", ""))
            Me._LogDir = clsGlobal.PathReplacePlaceholder(Me._LogDir)
            If Not System.IO.Directory.Exists(_LogDir) Then
                clsGlobal.LogWriteEntry(clsGlobal.GetString("MsgLogDirIsMissing", Me._LogDir), TraceEventType.Error, clsGlobal.GetMethod, clsGlobal.GetString("MsgLog", Me._LogDir))
            End If
            Me._LogErrorMode = CInt(Val(ht.GetItem("LogErrorMode", "")))

            Me.LogRunCheck()
            ' As in RunImport, a foreign marker stops the task, and LogRunDelete in Finally leaves
            ' it alone.
            If Me._LogRunLog Then Exit Sub

            Me._DsCfg = New clsDsCfg
            Dim strFile As String = clsGlobal.CfgDsFile
            If Not System.IO.File.Exists(strFile) Then

                clsGlobal.LogWriteEntry(clsGlobal.GetString("MsgXmlDsIsMissing", strFile), TraceEventType.Error, clsGlobal.GetMethod(), clsGlobal.GetString("MsgXmlDs", strFile))
            Else
                Me._DsCfg.ReadXml(strFile)
                Me._DsCfg.AcceptChanges()
            End If

            Me._XlsxFile = CStr(ht.GetItem("Xlsx", ""))
            Me._XlsxFile = clsGlobal.PathReplacePlaceholder(Me._XlsxFile)
            If Not System.IO.File.Exists(Me._XlsxFile) Then
                clsGlobal.LogWriteEntry(clsGlobal.GetString("MsgXlsxFileIsMissing", Me._XlsxFile), TraceEventType.Error, clsGlobal.GetMethod(), clsGlobal.GetString("MsgXlsxFile", Me._XlsxFile))
            End If

            Me._NcFileEncoding = CInt(ht.GetItem("NcFileEncoding", "1252"))

            ' Logged configuration problems stop the task before the marker is written and before
            ' any files are copied.
            If clsGlobal.LogDs.Tables("ITEM").Rows.Count > 0 Then Exit Sub

            Me.LogRunWrite()

            Me._CamProviderName = CStr(ht.GetItem("CamProviderName", ""))
            Me._CamCnnStr = CStr(ht.GetItem("CamCnnStr", ""))
            If Me._CamCnnStr.IndexOf("$") > -1 Then
                Me._CamCnnStr = clsGlobal.PathReplacePlaceholder(Me._CamCnnStr)
            End If


            With Me.ProgressBar1
                .Minimum = 0
                .Maximum = 1
                .Value = 0
            End With
            With Me.ProgressBar2
                .Minimum = 0
                .Maximum = 1
                .Value = 0
            End With

            Dim dtM As DataTable = Me._DsCfg.Tables("MACHINE")

            Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(Me._NcFileEncoding)


            ' Cancel returns an empty string, which skips all copying. "-1" copies the files
            ' without rewriting the index; any other text is written as the new index.
            Dim strI As String = InputBox("Index", "Zeichnung", CStr(1))
            If strI.Length > 0 Then

                ProgressBar1.Maximum = dtM.Rows.Count + 1
                For Each drM As DataRow In dtM.Rows
                    Me.ProgressBar1NextValue()
                    Dim strMachine As String = CStr(clsDbPf.NZ(drM("ID"), ""))
                    Me.StatusText(clsGlobal.GetString("msg_imp_machine", strMachine))

                    Dim strDirT As String = CStr(clsDbPf.NZ(drM("DIRT"), ""))
                    strDirT = clsGlobal.PathReplacePlaceholder(strDirT)

                    Dim strDirC As String = CStr(clsDbPf.NZ(drM("DIRC"), ""))
                    ' ALT sits beside the done directory. Example: DIRC D:\m1\done gives
                    ' D:\m1\ALT, but with a trailing backslash it gives D:\m1\done\ALT.
                    Dim strDirCDirAlt As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(PathReplacePlaceholder(strDirC)), "ALT")

                    ' A machine without either directory is skipped with no log entry.
                    If System.IO.Directory.Exists(strDirT) And System.IO.Directory.Exists(strDirCDirAlt) Then

                        Dim lstFile As New List(Of String)
                        lstFile.AddRange(System.IO.Directory.GetFiles(strDirCDirAlt, "*.*", System.IO.SearchOption.TopDirectoryOnly))
                        Dim lstToolFile As New List(Of String)
                        For i As Int32 = lstFile.Count - 1 To 0 Step -1
                            If clsGlobal.IsToolFile(lstFile(i)) Then
                                lstToolFile.Add(lstFile(i))
                                lstFile.RemoveAt(i)
                            End If
                        Next

                        ' The inner bar counts only NC files, since tool files travel with their
                        ' NC file.
                        ProgressBar2.Maximum = lstFile.Count + 1
                        For Each strFile2 As String In lstFile
                            Me.ProgressBar2NextValue()

                            Dim strFileCopy As String = System.IO.Path.Combine(strDirT, System.IO.Path.GetFileName(strFile2))
                            ' Overwrites a file of the same name still waiting in the transfer
                            ' directory.
                            System.IO.File.Copy(strFile2, strFileCopy, True)

                            If strI <> "-1" Then
                                Dim strText As String = System.IO.File.ReadAllText(strFileCopy, enc)
                                ' Handles the bracketed form first. Example: with index 3, "(#11
                                ' 2)" becomes "(#11 3)". Replace changes every identical
                                ' occurrence in the text, not only the first.
                                Dim intPos1 As Int32 = strText.IndexOf("(#11")
                                If intPos1 > -1 Then
                                    Dim intPos2 As Int32 = strText.IndexOf(")", intPos1)
                                    If intPos1 < intPos2 Then
                                        Dim strDraw1 As String = strText.Substring(intPos1, intPos2 - intPos1 + 1)
                                        Dim strDraw2 As String = "(#11 " & strI & ")"
                                        strText = strText.Replace(strDraw1, strDraw2)
                                        System.IO.File.WriteAllText(strFileCopy, strText, enc)
                                    End If
                                Else
                                    ' Without the bracketed form, the semicolon form is rewritten
                                    ' from ";#11" up to the next line feed, or to the end of the
                                    ' text when there is none.
                                    intPos1 = strText.IndexOf(";#11")
                                    If intPos1 > -1 Then
                                        Dim intPos2 As Int32 = strText.IndexOf(ControlChars.Lf, intPos1)
                                        If intPos2 < 0 Then intPos2 = strText.Length
                                        Dim strDraw1 As String = strText.Substring(intPos1, intPos2 - intPos1)
                                        Dim strDraw2 As String = ";#11 " & strI
                                        strText = strText.Replace(strDraw1, strDraw2)
                                        System.IO.File.WriteAllText(strFileCopy, strText, enc)
                                    End If
                                End If
                            End If

                            ' The tool file is copied unchanged next to its NC file so the import
                            ' can attach it again.
                            Dim strFileTool As String = clsGlobal.GetToolFileFromNcFile(strFile2)
                            If lstToolFile.Contains(strFileTool, StringComparer.OrdinalIgnoreCase) Then
                                strFileTool = lstToolFile.Find(Function(s) s.Equals(strFileTool, StringComparison.OrdinalIgnoreCase))

                                Dim strFileCopyTool As String = System.IO.Path.Combine(strDirT, System.IO.Path.GetFileName(strFileTool))
                                System.IO.File.Copy(strFileTool, strFileCopyTool, True)
                            End If
                        Next
                        Me.ProgressBar2NextValue()

                    End If
                Next
                Me.ProgressBar1NextValue()
            End If

            Me.ProgressBar1NextValue()

            Me.StatusText(clsGlobal.GetString("msg_ready"))


        Catch ex As Exception
            clsGlobal.LogWriteException(ex, TraceEventType.Error, clsGlobal.GetMethod(), clsGlobal.GetString("MsgStackTrace", ex.StackTrace))
        Finally
            Me.LogRunDelete()
            Me.UseWaitCursor = False
        End Try


    End Sub
#End Region

    ''' <summary>
    ''' Runs interactively, so errors go to a message box instead of the log. The new file goes into
    ''' the DIRC of the machine whose EXTS patterns match the file name.
    ''' </summary>
    Private Sub RunNcExport(ByVal strFilenameOrg As String, ByVal strFileNcOrg As String, ByVal bolCompare As Boolean)

        Try

            Me.UseWaitCursor = True

            Me.StatusText(clsGlobal.GetString("msg_start"))

            Dim ht As myHashtable = Me.ReadXmlCfgToHashTable()


            ' xml-Datei einlesen:
            Me._DsCfg = New clsDsCfg
            Dim strFile As String = clsGlobal.CfgDsFile
            ' A missing dataset is reported but does not stop the task. No machine then matches,
            ' and the selection dialog opens empty.
            If Not System.IO.File.Exists(strFile) Then
                MsgBox(clsGlobal.GetString("MsgXmlDsIsMissing", strFile), MsgBoxStyle.Critical)
            Else
                Me._DsCfg.ReadXml(strFile)
                Me._DsCfg.AcceptChanges()
            End If

            Me._NcFileEncoding = CInt(ht.GetItem("NcFileEncoding", "1252"))

            Me._CamProviderName = CStr(ht.GetItem("CamProviderName", ""))
            Me._CamCnnStr = CStr(ht.GetItem("CamCnnStr", ""))
            If Me._CamCnnStr.IndexOf("$") > -1 Then
                Me._CamCnnStr = PathReplacePlaceholder(Me._CamCnnStr)
            End If


            With Me.ProgressBar1
                .Minimum = 0
                .Maximum = 1
                .Value = 0
            End With
            With Me.ProgressBar2
                .Minimum = 0
                .Maximum = 1
                .Value = 0
            End With


            ' Applied before the dialog reads the ID and DIRC column captions for its headers.
            clsGlobal.DsLocalize(Me._DsCfg)

            Dim dtM As DataTable = Me._DsCfg.Tables("MACHINE")

            ' DB Verbindung
            Me._dbPf = DbProviderFactories.GetFactory(Me._CamProviderName)
            Me._dbCnn = Me._dbPf.CreateConnection()
            Me._dbCnn.ConnectionString = Me._CamCnnStr
            Me._dbCnn.Open()

            Dim cmd As DbCommand = Nothing

            ' DataTable NCDATA anlegen
            cmd = Nothing
            cmd = Me._dbCnn.CreateCommand()
            ' Only the one NCDATA row for the program is loaded, with a parameter instead of
            ' string concatenation.
            cmd.CommandText = "SELECT * FROM NCDATA WHERE FILENAME = @FILENAME"
            cmd.Parameters.Add(clsDbPf.CreatePara(cmd, "@FILENAME", strFilenameOrg))
            clsDbPf.CommandFix(cmd)
            Me._dtD = New DataTable("NCDATA")
            Me._dtD.Load(cmd.ExecuteReader())
            Me._dtD.PrimaryKey = New DataColumn() {Me._dtD.Columns("FILENAME")}
            ' The connection is needed only for this read and is closed right away.
            Me._dbCnn.Close()

            ' A file name missing from NCDATA makes Rows(0) throw, and the user sees that message.
            Dim drD As DataRow = Me._dtD.Rows(0)

            Dim ncCamDb As New clsNc()
            Dim ncFileOrg As New clsNc()

            ncFileOrg.Item("Filename").NcValue = strFilenameOrg
            ncFileOrg.Item("ProjectNumber").NcValue = clsGlobal.GetProjectNumber(strFilenameOrg)

            Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding(Me._NcFileEncoding)
            Dim strText As String = System.IO.File.ReadAllText(strFileNcOrg, enc)
            ncFileOrg.GetValsFromTxtFile(strText)

            ' Felder mergen:
            Dim kvpNcCam As KeyValuePair(Of String, clsNcItem)
            ' For each field parsed from the file, the file value is taken first and then replaced
            ' by the database column of the same name when that column exists. A NULL column
            ' therefore ends up as an empty string.
            For Each kvpNcCam In ncFileOrg.DicDb
                ncCamDb.DicDb(kvpNcCam.Key).NcValue = kvpNcCam.Value.NcValue
                If drD.Table.Columns.Contains(kvpNcCam.Key) Then
                    ncCamDb.DicDb(kvpNcCam.Key).NcValue = CStr(clsDbPf.NZ(drD(kvpNcCam.Key), ""))
                End If
            Next

            Dim strMachine As String = ""
            Dim strDirC As String = ""
            Dim intRow As Int32 = -1
            Dim intEqIndex As Int32 = -1
            Dim strExts As String = ""

            Dim strFileNcOrgFilename As String = System.IO.Path.GetFileName(strFileNcOrg)

            Dim lstDr As New List(Of DataRow)

            For Each drM As DataRow In dtM.Rows

                strExts = CStr(clsDbPf.NZ(drM("EXTS"), ""))
                ' Each machine's EXTS list is matched against the file name alone.
                intRow = StrLikeValPos(strFileNcOrgFilename, strExts)

                If intRow > -1 Then
                    lstDr.Add(drM)
                    ' intEqIndex remembers the first machine matched by its first pattern, and the
                    ' dialog preselects it.
                    If intRow = 0 And intEqIndex = -1 Then
                        intEqIndex = lstDr.Count - 1
                    End If
                End If
            Next

            ' A single match is used without asking the user.
            If lstDr.Count = 1 Then
                For Each dr As DataRow In lstDr
                    strMachine = CStr(clsDbPf.NZ(dr("ID"), ""))
                    strDirC = PathReplacePlaceholder(CStr(clsDbPf.NZ(dr("DIRC"), "")))
                Next
            Else

                ' With zero or several matches, the user chooses from the matching machines.
                Dim dlgDir As New dlgDirC()
                dlgDir.ListView1.Items.Clear()
                dlgDir.ListView1.Columns.Add(dtM.Columns("ID").Caption)
                dlgDir.ListView1.Columns.Add(dtM.Columns("DIRC").Caption)
                For Each drFileNc As DataRow In lstDr

                    strMachine = CStr(clsDbPf.NZ(drFileNc("ID"), ""))
                    strDirC = PathReplacePlaceholder(CStr(clsDbPf.NZ(drFileNc("DIRC"), "")))
                    ' The item key joins machine and directory with ";". The second column shows
                    ' the expanded directory that is read back on OK.
                    dlgDir.ListView1.Items.Add(strMachine & ";" & strDirC, strMachine, 0).SubItems.Add(strDirC)
                Next
                strMachine = ""
                strDirC = ""
                If dlgDir.ListView1.Items.Count > 0 Then
                    dlgDir.ListView1.Items(0).Selected = True
                    ' The first item is selected by default, and the first-pattern match replaces
                    ' it when there is one.
                    If intEqIndex > -1 AndAlso dlgDir.ListView1.Items.Count > intEqIndex Then
                        dlgDir.ListView1.Items(0).Selected = False
                        dlgDir.ListView1.Items(intEqIndex).Selected = True
                    End If
                End If

                ' Cancel or an empty selection leaves strDirC empty, and the check below ends the
                ' task.
                If dlgDir.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                    If dlgDir.ListView1.SelectedItems.Count > 0 Then
                        strMachine = dlgDir.ListView1.SelectedItems(0).Text
                        strDirC = dlgDir.ListView1.SelectedItems(0).SubItems(1).Text
                    End If
                End If
            End If

            If strDirC.Length = 0 Then
                Exit Sub
            End If

            Dim strFileNcTNew As String = System.IO.Path.Combine(strDirC, System.IO.Path.GetFileName(strFileNcOrg))

            ' The new NC file gets the original file name inside the chosen machine's DIRC, built
            ' from both the database and the file values.
            NcFileCreateNew(strFileNcTNew, strFileNcOrg, ncCamDb, ncFileOrg, Me._NcFileEncoding)

            Dim strToolFile As String = clsGlobal.GetToolFileFromNcFile(strFileNcOrg)
            If System.IO.File.Exists(strToolFile) Then
                Dim strToolFilename As String = System.IO.Path.GetFileName(strToolFile)
                ' GetFiles with the exact name returns the file name as spelled on disk, and that
                ' spelling is used for the copy.
                strToolFile = System.IO.Directory.GetFiles(System.IO.Path.GetDirectoryName(strToolFile), strToolFilename, System.IO.SearchOption.TopDirectoryOnly)(0)
                Dim strToolFileC As String = System.IO.Path.Combine(strDirC, System.IO.Path.GetFileName(strToolFile))
                System.IO.File.Copy(strToolFile, strToolFileC, True)
            End If

            ' Compare
            If bolCompare Then

                Dim strCompare As String = clsGlobal.PathReplacePlaceholder(CStr(ht.GetItem("Compare", "")))
                Dim strCompareArgs As String = CStr(ht.GetItem("CompareArgs", ""))
                ' CompareArgs is a format string: {0} receives the new file and {1} the original.
                ' Example: "{0} {1}".
                clsGlobal.ShellNew(strCompare, String.Format(strCompareArgs, strFileNcTNew, strFileNcOrg), ProcessWindowStyle.Maximized)

            End If


            Me.ProgressBar1NextValue()
            Me.StatusText(clsGlobal.GetString("msg_ready"))

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        Finally
            Me.UseWaitCursor = False
            If Me._dbCnn IsNot Nothing Then Me._dbCnn.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the zero-based position of the first ";"-separated pattern that matches, using VB
    ''' Like with both sides lower-cased, or -1 for no match. Example: file a.H with patterns
    ''' "*.nc;*.h" gives 1. An empty name or pattern list gives 0, so a machine without EXTS counts
    ''' as a first-pattern match.
    ''' </summary>
    Public Function StrLikeValPos(ByVal str As String, ByVal vals As String) As Int32

        Try

            If str.Length = 0 Or vals.Length = 0 Then Return 0

            str = str.ToLower
            vals = vals.ToLower

            Dim strVals() As String = vals.Split(";"c)
            Dim intI As Int32 = -1
            For Each strVal As String In strVals
                intI += 1
                ' Like treats *, ?, # and [...] as wildcards, so every pattern is a glob and not
                ' an exact extension.
                If str Like strVal Then Return intI
            Next

            Return -1

        Catch ex As Exception
            Throw
        End Try

    End Function

    ''' <summary>
    ''' Defines the keys shown in the cfg editor. A new setting needs a column here to become
    ''' editable. The DocumentElement and Config names fix the XML element names, which
    ''' ReadXmlCfgToHashTable then reads back as flat key and value pairs.
    ''' </summary>
    Private Function GetDsCfg() As DataSet
        Dim ds As New DataSet("DocumentElement")
        Dim dtCfg As DataTable = ds.Tables.Add("Config")

        dtCfg.Columns.Add("LogErrorMode")
        dtCfg.Columns.Add("LogDir")
        dtCfg.Columns.Add("CamProviderName")
        dtCfg.Columns.Add("CamCnnStr")
        dtCfg.Columns.Add("Xlsx")
        dtCfg.Columns.Add("Clampingparts")
        dtCfg.Columns.Add("MaxLengthErrorMode")
        dtCfg.Columns.Add("NcFileEncoding")

        dtCfg.Columns.Add("Compare")
        dtCfg.Columns.Add("CompareArgs")
        dtCfg.Columns.Add("Editor")
        dtCfg.Columns.Add("EditorArgs")

        Return ds
    End Function

#Region "Command Line Args"

    ''' <summary>
    ''' Splits the raw command line at every switch, then splits each piece at its first space into
    ''' key and value. Keys are lower-cased and the first occurrence wins. Example: /ncfile "C:\a\b.nc"
    ''' /filename B /compare gives ncfile with its quotes still on, filename = B and compare = "".
    ''' </summary>
    Private Function GetCommandLineArgs() As Dictionary(Of String, String)
        Dim dic As New Dictionary(Of String, String)

        ' A switch is a word that starts with "/" and holds no other "/", so paths stay whole.
        Dim strArgs() As String = System.Text.RegularExpressions.Regex.Split(" " & Me._Command, "\s/(?=[^\s/]*(?:\s|$))")
        For Each strArg As String In strArgs

            ' The leading space added before splitting produces an empty first piece, which this
            ' test skips.
            If strArg.Trim.Length > 0 Then
                Dim strPair() As String = strArg.Split(New Char() {" "c}, 2)
                If strPair.Length = 1 Then
                    Dim strNewKey As String = strPair(0).Trim.ToLower
                    If Not dic.ContainsKey(strNewKey) Then
                        dic.Add(strNewKey, "")
                    End If
                ElseIf strPair.Length = 2 Then
                    Dim strNewKey As String = strPair(0).Trim.ToLower
                    If Not dic.ContainsKey(strNewKey) Then
                        dic.Add(strNewKey, strPair(1).Trim)
                    End If
                End If
            End If
        Next

        Return dic
    End Function

#End Region

#Region "Compare"
    Private Function FileCompare(ByVal file1 As String, ByVal file2 As String) As Boolean

        If file1 = file2 Then
            Return True
        End If

        Dim fs1 As System.IO.FileStream
        fs1 = New System.IO.FileStream(file1, System.IO.FileMode.Open)

        Dim fs2 As System.IO.FileStream
        fs2 = New System.IO.FileStream(file2, System.IO.FileMode.Open)

        ' Check Length first, as this is fastest
        If fs1.Length <> fs2.Length Then
            fs1.Close()
            fs2.Close()
            Return False
        End If

        Dim file1byte As Int32
        Dim file2byte As Int32

        Do
            file1byte = fs1.ReadByte()
            file2byte = fs2.ReadByte()
        Loop While (file1byte = file2byte AndAlso file1byte <> -1)

        fs1.Close()
        fs2.Close()

        Return ((file1byte - file2byte) = 0)

    End Function

#End Region

End Class
