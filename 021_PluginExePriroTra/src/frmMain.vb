' Runs a one-shot import that reads a pipe-delimited CSV file and brings the DATA, ELECTRODE, NEST
' and EXTRA tables of one database in line with it, then pushes changed values into the EXTRA
' table of a second database, while a small form shows progress. Timer1 fires once after load,
' reads the command line and either opens the settings dialog, shows the CSV in a grid, or starts
' BackgroundWorker1, whose DoWork runs DsImport. DsImport reports each stage through
' ReportProgress with an EnumProgressMode value as the percentage. ProgressChanged stores or
' applies those values, and Timer2 copies the per-row ones to the controls every 300 ms. The two
' buttons only set _Action, which DsImport polls through CheckAction between steps, and the form
' closes itself when the worker completes.
Imports System.Windows.Forms
Imports System.Data.Common
Imports System.ComponentModel
Imports System.IO
Imports System.Text
Imports System.Runtime.InteropServices
Imports MelneNor
Imports MelneNorSettings
Imports EvteVik
Imports BrariTro

Public Class frmMain
    ''' <summary>
    ''' Owner window handle from the hwnd command-line argument; stays IntPtr.Zero when absent and
    ''' becomes the owner of the settings dialog.
    ''' </summary>
    Private _Hwnd As IntPtr = IntPtr.Zero
    ''' <summary>
    ''' Raw command line, parsed into named arguments in Timer1_Tick.
    ''' </summary>
    Private _Command As String = ""
    ''' <summary>
    ''' Value of the cmd argument; "settings" and "csv" (any case) select the non-import branches,
    ''' and anything else, including empty, starts the import.
    ''' </summary>
    Private _Cmd As String = ""
    ''' <summary>
    ''' Created on the worker thread when DoWork starts; Timer2 shows its elapsed time once it is
    ''' not Nothing, and RunWorkerCompleted stops it.
    ''' </summary>
    Private _sw As Stopwatch = Nothing
    ''' <summary>
    ''' Shared between UI and worker: 0 = keep running, 1 = stop requested by Button1 (CheckAction
    ''' then asks the user), 2 = abort requested by Button2 or by answering Cancel, after which
    ''' DsImport returns False at its next check.
    ''' </summary>
    Private _Action As Integer = 0
    ''' <summary>
    ''' Mode of the last ReportProgress call; Timer2 copies _ProgressValue to the bar only while
    ''' this is ProgressNext.
    ''' </summary>
    Private _ProgressMode As EnumProgressMode = EnumProgressMode.ProgressMarquee
    ''' <summary>
    ''' Count of ProgressNext steps in the current stage; written by ProgressChanged and pushed to
    ''' ProgressBar1 by Timer2.
    ''' </summary>
    Private _ProgressValue As Integer = 0
    ''' <summary>
    ''' Text of the latest ProgressNext report, shown in ToolStripStatusLabel2 on the next Timer2
    ''' tick.
    ''' </summary>
    Private _ProgressText2 As String = ""

    ''' <summary>
    ''' Values read from the ApplicationNumberDecimalSeparator setting in InitCulture; ndsDefault
    ''' keeps the culture's own separators.
    ''' </summary>
    Private Enum enumNumberDecimalSeparator As Integer
        ndsDefault
        ndsDot
        ndsComma
    End Enum

    ''' <summary>
    ''' Passed as the percentage argument of ReportProgress, so its integer values 0 to 4 carry the
    ''' command while UserState carries the text or count.
    ''' </summary>
    Private Enum EnumProgressMode As Integer
        ProgressMarquee
        ProgressContinuous
        ProgressText
        ProgressNext
        ProgressLast
    End Enum

    ''' <summary>
    ''' Closing is refused while the worker runs, so the window stays until RunWorkerCompleted
    ''' closes it; otherwise Timer2 is stopped before the form goes away.
    ''' </summary>
    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            If BackgroundWorker1.IsBusy = True Then
                e.Cancel = True
            Else
                Timer2.Stop()
            End If
        Catch ex As Exception
            TxtFile.LogWrite(clsGlobal.LogFile, $"Error Method: {clsGlobal.GetMethod()}{vbNewLine}{ex.ToString}{vbNewLine}")
        End Try
    End Sub

    ''' <summary>
    ''' Only sets captions, a default log file in the common documents app directory and the worker
    ''' flags, then arms Timer1 so the real startup runs from the message loop 100 ms later; any
    ''' failure is logged and closes the form.
    ''' </summary>
    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Me.Icon = My.Resources.icPlugin
            Me.Text = My.Resources.frmMain_Text
            Me.Button1.Text = My.Resources.frmMain_Button1_Text
            Me.Button2.Text = My.Resources.frmMain_Button2_Text
            Me.ToolStripStatusLabel1.Text = ""
            Me.ToolStripStatusLabel2.Text = ""
            ' Both buttons stay disabled until Timer2 sees a running worker with no pending
            ' request.
            Me.Button1.Enabled = False
            Me.Button2.Enabled = False
            ' The log name is the assembly name plus a yyMMdd stamp, giving one log per day;
            ' Timer1_Tick may move it to the LogDir setting.
            clsGlobal.LogFile = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppDir(), $"{My.Application.Info.AssemblyName}_{Now.ToString("yyMMdd")}.log")
            With Me.BackgroundWorker1
                .WorkerReportsProgress = True
                .WorkerSupportsCancellation = True
            End With
            Me.ToolStripStatusLabel1.TextAlign = ContentAlignment.MiddleLeft
            Me.ToolStripStatusLabel2.TextAlign = ContentAlignment.MiddleLeft
            Me.ToolStripStatusLabel3.TextAlign = ContentAlignment.MiddleLeft
            With Me.Timer1
                .Stop()
                .Interval = 100
                .Start()
            End With
        Catch ex As Exception
            TxtFile.LogWrite(clsGlobal.LogFile, $"Error Method: {clsGlobal.GetMethod()}{vbNewLine}{ex.ToString}{vbNewLine}")
            Me.Close()
        End Try
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Try
            ' Stopped first so this startup code runs only once.
            Me.Timer1.Stop()
            clsGlobal.IniFile = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppDir(), $"{My.Application.Info.AssemblyName}.ini")
            ' Three settings stores: all-user (StA), per-user (StU) and the store read for the
            ' second database connection and culture (StACam).
            clsGlobal.StA = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile())
            clsGlobal.StU = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.UserSettingsFile())
            clsGlobal.StACam = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFileCam())
            ' Registered here, ahead of every branch below that may open a database.
            System.Data.OleDb.Sqlite.AccessFactory.Register()
            clsAllUserSettings.SettingsDefault(clsGlobal.StA)
            Me._Command = Command()
            ' Arguments come back keyed by name; hwnd is parsed as Long so a 64-bit handle fits
            ' before conversion to IntPtr, and a non-numeric value throws into the catch, which
            ' logs and closes.
            Dim d = MelneNor.Common.GetCommandLineArgs(Me._Command)
            If d.ContainsKey("hwnd") Then Me._Hwnd = CType(CLng(d("hwnd")), IntPtr)
            If d.ContainsKey("cmd") Then Me._Cmd = CStr(d("cmd"))
            ' ToLower makes the match case-insensitive, e.g. "Settings" and "SETTINGS" both open
            ' the dialog.
            If Me._Cmd.ToLower = "settings" Then
                ' StA is saved before the dialog opens, after SettingsDefault above has filled it;
                ' the dialog is owned by the host window from hwnd, and the per-user store is
                ' saved once it closes.
                clsGlobal.StA.Save()
                clsGlobal.Rm = New MelneNorResources.MelneNorResourceManager($"{My.Application.Info.AssemblyName}.Resources", EvteVik.EvteVik.ResDir(), False)
                GalbeVex.LocalizedGlobal.RmE = clsGlobal.Rm
                Dim dlg As New dlgSettings
                dlg.ShowDialog(New MelneNor.WindowWrapper(Me._Hwnd))
                clsGlobal.StU.Save()
                Me.Close()
                Exit Sub
            ElseIf Me._Cmd.ToLower = "csv" Then
                ' Shows the configured CSV in a read-only grid, loaded by the same
                ' ReadCsvToDataTable the import uses, and ends the program when the modal form
                ' closes; a missing or empty file throws into the catch below.
                Dim csvFile = CStr(clsGlobal.StA("CsvFile", ""))
                csvFile = EvteVik.EvteVik.PathReplacePlaceholder(csvFile)
                Dim dt As DataTable = ReadCsvToDataTable(csvFile)
                Dim dgV As New DataGridView
                dgV.DataSource = dt
                dgV.Dock = DockStyle.Fill
                dgV.ReadOnly = True
                Dim frm As New Form With {
                    .Text = String.Format(My.Resources.dlgCsv_Text, csvFile),
                    .Icon = My.Resources.icPlugin
                    }
                frm.Controls.Add(dgV)
                frm.ShowDialog(Me)
                Me.Close()
                Exit Sub
            End If
            ' An empty LogDir keeps the log in the default directory set in frmMain_Load;
            ' otherwise the directory is created if needed and the same daily name is used there.
            Dim s As String = CStr(clsGlobal.StA("LogDir", ""))
            s = EvteVik.EvteVik.PathReplacePlaceholder(s)
            If s.Length > 0 Then
                If Not Directory.Exists(s) Then Directory.CreateDirectory(s)
                clsGlobal.LogFile = EvteVik.EvteVik.PathCombine(s, $"{My.Application.Info.AssemblyName}_{Now.ToString("yyMMdd")}.log")
            End If

            Me.ToolStripStatusLabel1.Text = My.Resources.Msg_Start
            ' Marquee until DsImport reports a row count with ProgressContinuous.
            Me.ProgressBar1.Style = ProgressBarStyle.Marquee
            Me.ProgressBar1.Value = 0
            Me.ProgressBar1.Maximum = 100
            ' The worker starts before Timer2, which then polls it every 300 ms to drive the
            ' buttons, the bar and the elapsed time.
            Me.BackgroundWorker1.RunWorkerAsync()
            With Me.Timer2
                .Stop()
                .Interval = 300
                .Start()
            End With
        Catch ex As Exception
            TxtFile.LogWrite(clsGlobal.LogFile, $"Error Method: {clsGlobal.GetMethod()}{vbNewLine}{ex.ToString}{vbNewLine}")
            Me.Close()
        End Try
    End Sub
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Try
            ' The stopwatch is created here, so the elapsed time covers only the import; the
            ' Boolean from DsImport is not passed on, so RunWorkerCompleted closes the form the
            ' same way on success, abort or error.
            Me._sw = New Stopwatch
            Me._sw.Start()
            Me.DsImport()
            Return
        Catch ex As Exception
            TxtFile.LogWrite(clsGlobal.LogFile, $"Error Method: {clsGlobal.GetMethod()}{vbNewLine}{ex.ToString}{vbNewLine}")
        End Try
    End Sub

    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        Try
            ' Each report carries an EnumProgressMode in ProgressPercentage; controls are set
            ' directly here except the per-row value and text, which are only stored and left to
            ' Timer2.
            Me._ProgressMode = CType(e.ProgressPercentage, EnumProgressMode)
            If e.ProgressPercentage = EnumProgressMode.ProgressMarquee Then
                'ProgressMarquee
                Me.ToolStripStatusLabel1.Text = e.UserState.ToString()
                ' Only a style switch resets the bar, so repeated marquee reports keep the
                ' animation running.
                If Me.ProgressBar1.Style <> ProgressBarStyle.Marquee Then
                    Me.ProgressBar1.Style = ProgressBarStyle.Marquee
                    Me.ProgressBar1.Value = 0
                    Me.ProgressBar1.Minimum = 0
                    Me.ProgressBar1.Maximum = 100
                End If
                Me.ToolStripStatusLabel2.Text = ""
                Me._ProgressValue = 0
                Me._ProgressText2 = ""
            ElseIf e.ProgressPercentage = EnumProgressMode.ProgressContinuous Then
                'ProgressContinuous, Maximum
                Dim d = CInt(Val(e.UserState))
                ' UserState holds a row count; values below 1 become 1 so the bar always has a
                ' positive Maximum, e.g. a count of 0 gives Maximum 1.
                If d < 1 Then d = 1
                ' Minimum, Maximum and Value are reset for every stage.
                If Me.ProgressBar1.Style <> ProgressBarStyle.Continuous Then
                    Me.ProgressBar1.Style = ProgressBarStyle.Continuous
                End If
                Me.ProgressBar1.Value = 0
                Me.ProgressBar1.Minimum = 0
                Me.ProgressBar1.Maximum = d
                Me.ToolStripStatusLabel2.Text = ""
                Me._ProgressValue = 0
                Me._ProgressText2 = ""
            ElseIf e.ProgressPercentage = EnumProgressMode.ProgressText Then
                'ProgressText
                Me.ToolStripStatusLabel1.Text = e.UserState.ToString()
                Me.ToolStripStatusLabel2.Text = ""
            ElseIf e.ProgressPercentage = EnumProgressMode.ProgressNext Then
                ' ProgressNext, Fortschritt erhöhen
                If Me.ProgressBar1.Value < Me.ProgressBar1.Maximum Then
                    ' Counts steps only while the visible bar is below Maximum; the bar itself is
                    ' moved by Timer2.
                    Me._ProgressValue += 1
                End If
                Me._ProgressText2 = e.UserState.ToString()
            ElseIf e.ProgressPercentage = EnumProgressMode.ProgressLast Then
                ' ProgressLast, Fortschritt = 100%
                Me.ProgressBar1.Value = Me.ProgressBar1.Maximum
                ' Sets the bar and the stored value to Maximum together, so both agree when the
                ' next stage begins.
                Me.ToolStripStatusLabel2.Text = e.UserState.ToString()
                Me._ProgressValue = Me.ProgressBar1.Maximum
                Me._ProgressText2 = e.UserState.ToString()
            End If
            Return
        Catch ex As Exception
            TxtFile.LogWrite(clsGlobal.LogFile, $"Error Method: {clsGlobal.GetMethod()}{vbNewLine}{ex.ToString}{vbNewLine}")
        End Try
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        Try
            ' Runs on the UI thread after DoWork returns; IsBusy is already False here, so Close
            ' passes the FormClosing check.
            Me._sw.Stop()
            Me.ToolStripStatusLabel2.Text = My.Resources.Msg_Finish
            Me.Close()
        Catch ex As Exception
            TxtFile.LogWrite(clsGlobal.LogFile, $"Error Method: {clsGlobal.GetMethod()}{vbNewLine}{ex.ToString}{vbNewLine}")
        End Try
    End Sub
    ''' <summary>
    ''' Requests a pause: _Action = 1 makes the next CheckAction in the worker show a question box
    ''' that either resumes (0) or aborts (2); clicks while the worker is idle change nothing.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            'data check stoppen
            If Me.BackgroundWorker1.IsBusy Then Me._Action = 1
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Aborts directly: _Action = 2 makes DsImport return False at its next check, and rows already
    ''' committed stay in place.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            'Abbrechen.
            If Me.BackgroundWorker1.IsBusy Then Me._Action = 2
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Splits each line on "|" with Windows-1252 decoding into string columns named Column_1,
    ''' Column_2 and so on; there is no quote handling, so every "|" inside a value starts a new
    ''' column.
    ''' </summary>
    Private Function ReadCsvToDataTable(csvFile As String) As DataTable
        Dim delimiter = "|"C
        Dim encoding = System.Text.Encoding.GetEncoding(1252)
        Dim lines = File.ReadAllLines(csvFile, encoding)
        Dim dt = New DataTable()
        ' The first line only sets the starting column count; it is also added as a data row like
        ' every other line, and an empty file makes First throw to the caller.
        Dim maxColumns = lines.First().Split(delimiter).Length
        For i = 1 To maxColumns
            dt.Columns.Add(New DataColumn("Column_" & i, GetType(String)))
        Next
        For Each line In lines
            Dim fields = line.Split(delimiter)
            ' Holds the split fields unchanged.
            Dim fieldsWithoutQuotes = From field In fields Select field
            ' A longer line widens the table, e.g. with 3 columns so far a 5-field line adds
            ' Column_4 and Column_5, and earlier rows hold DBNull there; shorter lines leave their
            ' trailing columns DBNull.
            If fieldsWithoutQuotes.Count > maxColumns Then
                For i = maxColumns + 1 To fieldsWithoutQuotes.Count
                    dt.Columns.Add(New DataColumn("Column_" & i, GetType(String)))
                Next
                maxColumns = fieldsWithoutQuotes.Count
            End If
            ' Lines whose fields are all blank, such as "||" or an empty line, are skipped.
            If String.Join("", fieldsWithoutQuotes.ToArray).Trim.Length > 0 Then
                dt.Rows.Add.ItemArray = fieldsWithoutQuotes.ToArray
            End If
        Next
        Return dt
    End Function

    ''' <summary>
    ''' Returns True after all phases finish and False on abort or any uncaught error. Phases: read
    ''' the CSV, load NCDATA keyed by Filename, build a table of the same shape from the CSV, ensure
    ''' the machine row, split by Filename into insert, update and delete sets, write each row in
    ''' its own transaction, then compare against EXTRA in the second database. Per-row write errors
    ''' are rolled back and logged without stopping the loop; anything else ends the run through the
    ''' outer catch, and Finally closes both connections.
    ''' </summary>
    Private Function DsImport() As Boolean
        Dim cnn As System.Data.Common.DbConnection = Nothing
        Dim cnnCam As System.Data.Common.DbConnection = Nothing
        Try
            Dim strError As String = String.Empty

            Dim dc As BrariTroCls = Nothing

            Dim drOldDt As DataTable = Nothing
            Dim dt As DataTable = Nothing
            Dim csvFile = CStr(clsGlobal.StA("CsvFile", ""))
            csvFile = EvteVik.EvteVik.PathReplacePlaceholder(csvFile)
            Me.BackgroundWorker1.ReportProgress(EnumProgressMode.ProgressMarquee, My.Resources.Msg_CsvRead & " " & csvFile)
            ' A read failure such as a missing or empty file ends the import through the outer
            ' catch before any database is opened.
            Dim dtCsv As DataTable = ReadCsvToDataTable(csvFile)
            '--------------------------------------------------------
            Me.CheckAction()
            If Me._Action = 2 Then Return False
            '--------------------------------------------------------

            Dim machine As String = String.Empty
            Dim programNumber As String = String.Empty
            Dim drawingNumber As String = String.Empty
            Dim name As String = String.Empty
            Dim dataComment As String = String.Empty
            Dim fieldText As String = String.Empty

            Dim dcText As New StringBuilder
            Dim comment As New StringBuilder

            ' Placeholders in the DcCnn setting are expanded before BrariTroCls builds the
            ' provider and connection string used below.
            Dim cnnStr As String = EvteVik.EvteVik.PathReplacePlaceholder(CStr(clsGlobal.StA("DcCnn", "")))
            dc = New BrariTroCls(cnnStr)
            dc.Init()

            cnn = dc.Pf.CreateConnection()
            cnn.ConnectionString = dc.CnnStr
            If cnn.State = System.Data.ConnectionState.Closed Then
                cnn.Open()
            End If

            Me.BackgroundWorker1.ReportProgress(EnumProgressMode.ProgressMarquee, My.Resources.Msg_CsvRead & " " & dc.DataSourceFile)

            ' ======================================================
            ' Daten vorbereiten
            ' --------------------------------------------------------
            Dim cmdDatensatz As System.Data.Common.DbCommand = cnn.CreateCommand()
            ' Existing rows are loaded once into memory and keyed by Filename; the CSV-built table
            ' below clones this schema, key included.
            cmdDatensatz.CommandText = "SELECT Filename, DrawingNumber, Text04, Name, DataComment FROM NCDATA"
            drOldDt = New DataTable
            BrariTro.clsDbPf.CommandFix(cmdDatensatz)
            drOldDt.Load(cmdDatensatz.ExecuteReader())
            drOldDt.PrimaryKey = New DataColumn() {drOldDt.Columns("Filename")}
            '--------------------------------------------------------
            Me.CheckAction()
            If Me._Action = 2 Then Return False
            '--------------------------------------------------------

            Me.BackgroundWorker1.ReportProgress(EnumProgressMode.ProgressContinuous, dtCsv.Rows.Count)
            Me.BackgroundWorker1.ReportProgress(EnumProgressMode.ProgressText, My.Resources.Msg_CsvPrepare & " " & csvFile)
            ' Clone copies the columns and the Filename primary key but no rows, so a duplicate
            ' Filename in the CSV (two rows with an empty first column included) makes Rows.Add
            ' throw and ends the import through the outer catch.
            dt = drOldDt.Clone

            For Each dr As DataRow In dtCsv.Rows
                machine = String.Empty
                programNumber = String.Empty
                drawingNumber = String.Empty
                name = String.Empty
                dcText.Clear()

                ' Example: "A1|P7|Z9|Part|x" gives machine A1, programNumber P7, drawingNumber Z9,
                ' name Part and dcText "Part", a line break, then "x"; column 3 and every later
                ' non-blank column are joined this way.
                For n = 0 To dtCsv.Columns.Count - 1
                    If n = 0 Then
                        machine = dr(n).ToString.Trim
                    ElseIf n = 1 Then
                        programNumber = dr(n).ToString.Trim
                    ElseIf n = 2 Then
                        drawingNumber = dr(n).ToString.Trim
                    ElseIf n = 3 Then
                        name = dr(n).ToString.Trim
                        If dr(n).ToString.Trim.Length > 0 Then
                            If dcText.Length > 0 Then
                                dcText.AppendLine()
                            End If
                            dcText.Append(dr(n).ToString)
                        End If
                    ElseIf dr(n).ToString.Trim.Length > 0 Then
                        If dcText.Length > 0 Then
                            dcText.AppendLine()
                        End If
                        dcText.Append(dr(n).ToString)
                    End If

                Next
                Me.BackgroundWorker1.ReportProgress(EnumProgressMode.ProgressNext, machine)
                ' Values go in by position into the NCDATA schema (Filename, DrawingNumber,
                ' Text04, Name, DataComment), so machine lands in Filename, programNumber in
                ' DrawingNumber and drawingNumber in Text04; empty strings become DBNull except
                ' Filename, which stays "".
                dt.Rows.Add(machine, If(programNumber.Length = 0, DBNull.Value, programNumber), If(drawingNumber.Length = 0, DBNull.Value, drawingNumber), If(name.Length = 0, DBNull.Value, name), If(dcText.Length = 0, DBNull.Value, dcText.ToString))

                Me.CheckAction()
                If Me._Action = 2 Then Return False
            Next

            dt.AcceptChanges()
            ' ======================================================
            Me.BackgroundWorker1.ReportProgress(EnumProgressMode.ProgressLast, "")

            ' Rows inserted into DATA always use this fixed machine name, so it is created in
            ' Machine first when the lookup finds no row.
            Dim machineText As String = "BIOS2000"
            Dim cmdMachine As System.Data.Common.DbCommand = cnn.CreateCommand()
            cmdMachine.CommandText = "SELECT Machine FROM Machine WHERE Machine = @Machine"
            cmdMachine.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmdMachine, "@Machine", DbType.String, machineText))
            Dim drMachineDt As DataTable
            drMachineDt = New DataTable
            BrariTro.clsDbPf.CommandFix(cmdMachine)
            drMachineDt.Load(cmdMachine.ExecuteReader())
            drMachineDt.PrimaryKey = New DataColumn() {drMachineDt.Columns("MACHINE")}

            If drMachineDt.Rows.Count = 0 Then
                Dim sql As String = "INSERT INTO Machine (Machine, DirectoryType, PepsDirectory, NcDirectory) VALUES(@Machine, @DirectoryType, @PepsDirectory, @NcDirectory)"
                Dim command As System.Data.Common.DbCommand = cnn.CreateCommand()
                command.CommandText = sql
                command.Parameters.Add(BrariTro.clsDbPf.CreateParameter(command, "@Machine", DbType.String, machineText))
                command.Parameters.Add(BrariTro.clsDbPf.CreateParameter(command, "@DirectoryType", DbType.Int16, 1))
                ' DirectoryType 1 and both directory paths are fixed values with the machine name
                ' appended.
                command.Parameters.Add(BrariTro.clsDbPf.CreateParameter(command, "@PepsDirectory", DbType.String, "$(Temp)\" & machineText))
                command.Parameters.Add(BrariTro.clsDbPf.CreateParameter(command, "@NcDirectory", DbType.String, "$(Temp)\" & machineText))

                BrariTro.clsDbPf.CommandFix(command)
                command.ExecuteNonQuery()
            End If
            ' --------------------------------------------------
            Me.BackgroundWorker1.ReportProgress(EnumProgressMode.ProgressMarquee, "Daten vergleichen " & csvFile)
            ' Insert into Data and Extra
            Dim drInsert = (From drNew In dt.AsEnumerable() Group Join drOld In drOldDt.AsEnumerable() On drNew.Field(Of String)("Filename") Equals drOld.Field(Of String)("Filename") Into match = Group
                Where (Not match.Any)
                Select drNew).ToList
            ' drInsert holds CSV rows whose Filename is absent from NCDATA (a group join with an
            ' empty match group); CopyToDataTable throws on an empty sequence, so Nothing marks
            ' "nothing to insert" and the insert phase is skipped.
            Dim dtInsert As DataTable
            If drInsert.Any Then
                dtInsert = drInsert.CopyToDataTable
            Else
                dtInsert = Nothing
            End If

            ' update
            Dim drUpdate = (From drNew In dt.AsEnumerable() Join drOld In drOldDt.AsEnumerable() On drNew.Field(Of String)("Filename") Equals drOld.Field(Of String)("Filename")
                Where Not DataRowComparer.Default.Equals(drNew, drOld)
                Select drNew).ToList
            ' drUpdate holds CSV rows whose Filename exists in NCDATA but whose values differ;
            ' DataRowComparer compares all five columns in order with DBNull equal to DBNull, so
            ' e.g. a changed Name alone is enough.
            Dim dtUpdate As DataTable
            If drUpdate.Any Then
                dtUpdate = drUpdate.CopyToDataTable
            Else
                dtUpdate = Nothing
            End If

            ' delete
            Dim drDelete = (From drOld In drOldDt.AsEnumerable() Group Join drNew In dt.AsEnumerable() On drOld.Field(Of String)("Filename") Equals drNew.Field(Of String)("Filename") Into match = Group
                Where (Not match.Any)
                Select drOld).ToList
            ' drDelete holds NCDATA rows whose Filename no longer appears in the CSV; matching is
            ' exact and case-sensitive, so "a1" against "A1" yields one insert and one delete.
            Dim dtDelete As DataTable
            If drDelete.Any Then
                dtDelete = drDelete.CopyToDataTable
            Else
                dtDelete = Nothing
            End If
            ' --------------------------------------------------
            '------------------------------------------------------------- 
            Me.CheckAction()
            ' Last stop point before writing; an abort inside a later phase leaves the earlier
            ' phases committed.
            If Me._Action = 2 Then Return False
            If dtInsert IsNot Nothing Then
                ' --------------------------------------------------
                Dim cmdDataInsert As System.Data.Common.DbCommand = cnn.CreateCommand()
                ' Parameters are set by index in the loop below, so the order of these Add calls
                ' must match the indexes used there.
                cmdDataInsert.CommandText = "INSERT INTO DATA (Filename, ProgramNumber, DataType, Machine, DrawingNumber, Name, Adresstext, DataComment) VALUES (@Filename, @ProgramNumber, @DataType, @Machine, @DrawingNumber, @Name, @Adresstext, @DataComment)"
                cmdDataInsert.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmdDataInsert, "@Filename", DbType.String, DBNull.Value))
                cmdDataInsert.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmdDataInsert, "@ProgramNumber", DbType.String, DBNull.Value))
                cmdDataInsert.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmdDataInsert, "@DataType", DbType.Int16, 0))
                cmdDataInsert.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmdDataInsert, "@Machine", DbType.String, machineText))
                cmdDataInsert.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmdDataInsert, "@DrawingNumber", DbType.String, DBNull.Value))
                cmdDataInsert.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmdDataInsert, "@Name", DbType.String, DBNull.Value))
                cmdDataInsert.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmdDataInsert, "@Adresstext", DbType.String, DBNull.Value))
                cmdDataInsert.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmdDataInsert, "@DataComment", DbType.String, DBNull.Value))

                Dim cmdElectrodeInsert As System.Data.Common.DbCommand = cnn.CreateCommand()
                cmdElectrodeInsert.CommandText = "INSERT INTO ELECTRODE (Filename) VALUES (@Filename)"
                cmdElectrodeInsert.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmdElectrodeInsert, "@Filename", DbType.String, ""))

                Dim cmdExtraInsert As System.Data.Common.DbCommand = cnn.CreateCommand()
                cmdExtraInsert.CommandText = "INSERT INTO EXTRA (Filename, Text02, Text04, Memo01) VALUES (@Filename, @Text02, @Text04, @Memo01)"
                cmdExtraInsert.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmdExtraInsert, "@Filename", DbType.String, ""))
                cmdExtraInsert.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmdExtraInsert, "@Text02", DbType.String, ""))
                cmdExtraInsert.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmdExtraInsert, "@Text04", DbType.String, ""))
                cmdExtraInsert.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmdExtraInsert, "@Memo01", DbType.String, ""))

                Dim cmdNestInsert As System.Data.Common.DbCommand = cnn.CreateCommand()
                cmdNestInsert.CommandText = "INSERT INTO NEST (Filename) VALUES (@Filename)"
                cmdNestInsert.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmdNestInsert, "@Filename", DbType.String, ""))

                ' CommandFix runs once per prepared command; the same command objects are reused
                ' for every row with new values.
                BrariTro.clsDbPf.CommandFix(cmdDataInsert)
                BrariTro.clsDbPf.CommandFix(cmdElectrodeInsert)
                BrariTro.clsDbPf.CommandFix(cmdExtraInsert)
                BrariTro.clsDbPf.CommandFix(cmdNestInsert)

                Me.BackgroundWorker1.ReportProgress(EnumProgressMode.ProgressContinuous, dtInsert.Rows.Count)
                Me.BackgroundWorker1.ReportProgress(EnumProgressMode.ProgressText, My.Resources.Msg_CamAdd & " " & dc.DataSourceFile)
                For Each dr As DataRow In dtInsert.Rows
                    ' Adresstext gets the trimmed first three characters of the Filename, e.g. "AB
                    ' 1234" gives "AB"; shorter names are used whole.
                    fieldText = dr(0).ToString
                    If fieldText.Length >= 3 Then
                        dataComment = fieldText.Substring(0, 3).Trim
                    Else
                        dataComment = fieldText
                    End If
                    Me.BackgroundWorker1.ReportProgress(EnumProgressMode.ProgressNext, fieldText)
                    comment.Clear()
                    ' Audit text for EXTRA.Memo01: local date and time, Windows user name, then
                    ' Filename, DrawingNumber, Text04 and Name, separated by ", ".
                    comment.Append(Now.ToShortDateString & " " & Now.ToShortTimeString & ", ")
                    comment.Append(Environment.UserName & ", ")
                    comment.Append(dr(0).ToString & ", ")
                    comment.Append(dr(1).ToString & ", ")
                    comment.Append(dr(2).ToString & ", ")
                    comment.Append(If(dr(3).ToString, ""))

                    ' Filename fills both Filename and ProgramNumber; DataType stays 0 and Machine
                    ' the fixed name; dr(1) is DrawingNumber, dr(3) Name and dr(4) DataComment,
                    ' while EXTRA.Text04 below takes dr(2).
                    cmdDataInsert.Parameters(0).Value = fieldText
                    cmdDataInsert.Parameters(1).Value = fieldText
                    cmdDataInsert.Parameters(4).Value = dr(1)
                    cmdDataInsert.Parameters(5).Value = dr(3)
                    cmdDataInsert.Parameters(6).Value = dataComment
                    cmdDataInsert.Parameters(7).Value = dr(4)

                    cmdElectrodeInsert.Parameters(0).Value = fieldText

                    cmdExtraInsert.Parameters(0).Value = fieldText
                    cmdExtraInsert.Parameters(1).Value = fieldText
                    cmdExtraInsert.Parameters(2).Value = dr(2)
                    cmdExtraInsert.Parameters(3).Value = comment.ToString

                    cmdNestInsert.Parameters(0).Value = fieldText

                    ' All four inserts for one Filename commit or roll back together; a failure is
                    ' logged and the loop moves on, so the other rows are still written.
                    Dim transaction As System.Data.Common.DbTransaction = cnn.BeginTransaction()
                    Try
                        cmdDataInsert.Transaction = transaction
                        cmdElectrodeInsert.Transaction = transaction
                        cmdNestInsert.Transaction = transaction
                        cmdExtraInsert.Transaction = transaction

                        cmdDataInsert.ExecuteNonQuery()
                        cmdElectrodeInsert.ExecuteNonQuery()
                        cmdNestInsert.ExecuteNonQuery()
                        cmdExtraInsert.ExecuteNonQuery()
                        transaction.Commit()
                    Catch ex As Exception
                        transaction.Rollback()
                        strError = $"Error Method: {clsGlobal.GetMethod()}{vbNewLine}" &
                            $"INSERT Filename: '{fieldText}'{vbNewLine}" &
                            $"{ex.ToString}{vbNewLine}"
                        TxtFile.LogWrite(clsGlobal.LogFile, strError)
                    End Try
                    Me.CheckAction()
                    If Me._Action = 2 Then Return False
                Next
                Me.BackgroundWorker1.ReportProgress(EnumProgressMode.ProgressLast, "")
            End If
            '-------------------------------------------------------------
            If dtUpdate IsNot Nothing Then
                '--------------------------------------------------
                Dim cmdDataUpdate As System.Data.Common.DbCommand = cnn.CreateCommand()
                ' Only these columns change for existing files; ProgramNumber, DataType and
                ' Machine in DATA keep their stored values.
                cmdDataUpdate.CommandText = "UPDATE DATA SET DrawingNumber = @DrawingNumber, Name = @Name, Adresstext = @Adresstext, DataComment = @DataComment WHERE Filename = @Filename"
                cmdDataUpdate.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmdDataUpdate, "@DrawingNumber", DbType.String, DBNull.Value))
                cmdDataUpdate.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmdDataUpdate, "@Name", DbType.String, DBNull.Value))
                cmdDataUpdate.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmdDataUpdate, "@Adresstext", DbType.String, DBNull.Value))
                cmdDataUpdate.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmdDataUpdate, "@DataComment", DbType.String, DBNull.Value))
                cmdDataUpdate.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmdDataUpdate, "@Filename", DbType.String, DBNull.Value))

                Dim cmdExtraUpdate As System.Data.Common.DbCommand = cnn.CreateCommand()
                cmdExtraUpdate.CommandText = "UPDATE EXTRA SET Text02 = @Text02, Text04 = @Text04, Memo01 = @Memo01 WHERE Filename = @Filename"
                cmdExtraUpdate.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmdExtraUpdate, "@Text02", DbType.String, DBNull.Value))
                cmdExtraUpdate.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmdExtraUpdate, "@Text04", DbType.String, DBNull.Value))
                cmdExtraUpdate.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmdExtraUpdate, "@Memo01", DbType.String, DBNull.Value))
                cmdExtraUpdate.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmdExtraUpdate, "@Filename", DbType.String, DBNull.Value))

                BrariTro.clsDbPf.CommandFix(cmdDataUpdate)
                BrariTro.clsDbPf.CommandFix(cmdExtraUpdate)
                ' ---------------------------------------------------------------
                Me.BackgroundWorker1.ReportProgress(EnumProgressMode.ProgressContinuous, dtUpdate.Rows.Count)
                Me.BackgroundWorker1.ReportProgress(EnumProgressMode.ProgressText, My.Resources.Msg_CamUpd & " " & dc.DataSourceFile)
                For Each dr As DataRow In dtUpdate.Rows
                    fieldText = dr(0).ToString
                    If fieldText.Length >= 3 Then
                        dataComment = fieldText.Substring(0, 3).Trim
                    Else
                        dataComment = fieldText
                    End If
                    Me.BackgroundWorker1.ReportProgress(EnumProgressMode.ProgressNext, fieldText)

                    comment.Clear()
                    comment.Append(Now.ToShortDateString & " " & Now.ToShortTimeString & ", ")
                    comment.Append(Environment.UserName & ", ")
                    comment.Append(dr(0).ToString & ", ")
                    comment.Append(dr(1).ToString & ", ")
                    comment.Append(dr(2).ToString & ", ")
                    comment.Append(If(dr(3).ToString, ""))

                    ' Same index rule as the insert, with the WHERE Filename added last;
                    ' EXTRA.Memo01 is replaced by a fresh audit line rather than appended to.
                    cmdDataUpdate.Parameters(0).Value = dr(1)
                    cmdDataUpdate.Parameters(1).Value = dr(3)
                    cmdDataUpdate.Parameters(2).Value = dataComment
                    cmdDataUpdate.Parameters(3).Value = dr(4)
                    cmdDataUpdate.Parameters(4).Value = fieldText
                    cmdExtraUpdate.Parameters(0).Value = fieldText
                    cmdExtraUpdate.Parameters(1).Value = dr(2)
                    cmdExtraUpdate.Parameters(2).Value = comment.ToString
                    cmdExtraUpdate.Parameters(3).Value = fieldText

                    ' Both updates share one transaction per row; as with inserts, an error rolls
                    ' back only that row.
                    Dim transaction As System.Data.Common.DbTransaction = cnn.BeginTransaction()
                    Try
                        cmdDataUpdate.Transaction = transaction
                        cmdExtraUpdate.Transaction = transaction
                        cmdDataUpdate.ExecuteNonQuery()
                        cmdExtraUpdate.ExecuteNonQuery()
                        transaction.Commit()
                    Catch ex As Exception
                        transaction.Rollback()
                        strError = $"Error Method: {clsGlobal.GetMethod()}{vbNewLine}" &
                            $"UPDATE Filename: '{fieldText}'{vbNewLine}" &
                            $"{ex.ToString}{vbNewLine}"
                        TxtFile.LogWrite(clsGlobal.LogFile, strError)
                    End Try
                    Me.CheckAction()
                    If Me._Action = 2 Then Return False
                Next
                Me.BackgroundWorker1.ReportProgress(EnumProgressMode.ProgressLast, "")
            End If
            '-------------------------------------------------------------
            If dtDelete IsNot Nothing Then
                ' --------------------------------------------------
                Dim cmdDataDelete As System.Data.Common.DbCommand = cnn.CreateCommand()
                ' Only DATA rows are removed; the ELECTRODE, NEST and EXTRA rows created with the
                ' insert are not touched here.
                cmdDataDelete.CommandText = "DELETE * FROM DATA WHERE Filename = @Filename"
                cmdDataDelete.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmdDataDelete, "@Filename", DbType.String, DBNull.Value))
                BrariTro.clsDbPf.CommandFix(cmdDataDelete)

                Me.BackgroundWorker1.ReportProgress(EnumProgressMode.ProgressContinuous, dtDelete.Rows.Count)
                Me.BackgroundWorker1.ReportProgress(EnumProgressMode.ProgressText, My.Resources.Msg_CamDel & " " & dc.DataSourceFile)
                For Each dr As DataRow In dtDelete.Rows
                    fieldText = dr(0).ToString
                    Me.BackgroundWorker1.ReportProgress(EnumProgressMode.ProgressNext, fieldText)
                    cmdDataDelete.Parameters(0).Value = fieldText
                    Dim transaction As System.Data.Common.DbTransaction = cnn.BeginTransaction()
                    Try
                        cmdDataDelete.Transaction = transaction
                        cmdDataDelete.ExecuteNonQuery()
                        transaction.Commit()
                    Catch ex As Exception
                        transaction.Rollback()
                        strError = $"Error Method: {clsGlobal.GetMethod()}{vbNewLine}" &
                            $"DELETE Filename: '{fieldText}'{vbNewLine}" &
                            $"{ex.ToString}{vbNewLine}"
                        TxtFile.LogWrite(clsGlobal.LogFile, strError)
                    End Try
                    Me.CheckAction()
                    If Me._Action = 2 Then Return False
                Next
                Me.BackgroundWorker1.ReportProgress(EnumProgressMode.ProgressLast, "")
            End If
            ' ======================================================
            If cnn.State = System.Data.ConnectionState.Open Then cnn.Close()

            ' ======================================================
            ' Cam
            Dim dcCam As BrariTroCls = Nothing
            ' The second database uses the DcCnn value of the StACam store; its EXTRA rows are
            ' linked to the import by Text02 holding a Filename.
            Dim cnnCamStr As String = CStr(clsGlobal.StACam("DcCnn", ""))
            dcCam = New BrariTroCls(cnnCamStr)
            dcCam.Init()

            cnnCam = dcCam.Pf.CreateConnection()
            cnnCam.ConnectionString = dcCam.CnnStr
            If cnnCam.State = System.Data.ConnectionState.Closed Then
                cnnCam.Open()
            End If
            ' --------------------------------------------------
            Me.BackgroundWorker1.ReportProgress(EnumProgressMode.ProgressMarquee, "Daten vergleichen " & dcCam.DataSourceFile)
            Dim cmdExtraSelect As System.Data.Common.DbCommand = cnnCam.CreateCommand()
            ' Rows with a NULL Text02 cannot match and are left out.
            cmdExtraSelect.CommandText = "SELECT Filename, Text02, Text04, Memo01 FROM Extra WHERE Text02 IS NOT NULL"
            Dim drExtraDt As New DataTable
            BrariTro.clsDbPf.CommandFix(cmdExtraSelect)
            drExtraDt.Load(cmdExtraSelect.ExecuteReader())
            drExtraDt.PrimaryKey = New DataColumn() {drExtraDt.Columns("Filename")}
            ' --------------------------------------------------
            ' update
            Dim drUpdateCam = (From drNew In drExtraDt.AsEnumerable() Join drOld In dt.AsEnumerable() On drNew.Field(Of String)("Text02") Equals drOld.Field(Of String)("Filename")
                Where Not drNew("Text04").Equals(drOld("Text04"))
                Select New String() {drNew("Filename").ToString, drNew("Memo01").ToString, drOld(0).ToString, drOld(1).ToString, drOld(2).ToString, drOld(3).ToString}).ToList
            ' Matches EXTRA.Text02 to the CSV Filename (taken from the imported table, not from
            ' the database) and keeps pairs whose Text04 differs, with DBNull on both sides
            ' counting as equal; each match becomes an array of EXTRA Filename, old Memo01, then
            ' Filename, DrawingNumber, Text04 and Name from the CSV.
            If drUpdateCam IsNot Nothing Then
                If drUpdateCam.Count > 0 Then
                    Dim cmdExtraUpdateCam As System.Data.Common.DbCommand = cnnCam.CreateCommand()
                    cmdExtraUpdateCam.CommandText = "UPDATE EXTRA SET Integer01 = @Integer01, Text02 = @Text02, Text04 = @Text04, Memo01 = @Memo01 WHERE Filename = @Filename"
                    cmdExtraUpdateCam.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmdExtraUpdateCam, "@Integer01", DbType.Int16, DBNull.Value))
                    cmdExtraUpdateCam.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmdExtraUpdateCam, "@Text02", DbType.String, DBNull.Value))
                    cmdExtraUpdateCam.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmdExtraUpdateCam, "@Text04", DbType.String, DBNull.Value))
                    cmdExtraUpdateCam.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmdExtraUpdateCam, "@Memo01", DbType.String, DBNull.Value))
                    cmdExtraUpdateCam.Parameters.Add(BrariTro.clsDbPf.CreateParameter(cmdExtraUpdateCam, "@Filename", DbType.String, DBNull.Value))

                    BrariTro.clsDbPf.CommandFix(cmdExtraUpdateCam)

                    Me.BackgroundWorker1.ReportProgress(EnumProgressMode.ProgressContinuous, drUpdateCam.Count)
                    Me.BackgroundWorker1.ReportProgress(EnumProgressMode.ProgressText, My.Resources.Msg_CamUpd & " " & dcCam.DataSourceFile)
                    For Each fieldsValue In drUpdateCam
                        fieldText = fieldsValue(0)
                        Me.BackgroundWorker1.ReportProgress(EnumProgressMode.ProgressNext, fieldText)
                        comment.Clear()
                        ' The new audit line goes below the existing Memo01, so Memo01 keeps a
                        ' growing history; an empty memo starts with the audit line itself.
                        If fieldsValue(1).Length > 0 Then
                            comment.Append(fieldsValue(1))
                            comment.AppendLine()
                        End If

                        comment.Append(Now.ToShortDateString & " " & Now.ToShortTimeString & ", ")
                        comment.Append(Environment.UserName & ", ")
                        comment.Append(fieldsValue(2) & ", ")
                        comment.Append(fieldsValue(3) & ", ")
                        comment.Append(fieldsValue(4) & ", ")
                        comment.Append(If(fieldsValue(5), ""))

                        ' Integer01 is set to 1 on every row changed here; empty Filename or
                        ' Text04 values go in as NULL.
                        cmdExtraUpdateCam.Parameters(0).Value = 1
                        cmdExtraUpdateCam.Parameters(1).Value = If(fieldsValue(2).Length = 0, DBNull.Value, fieldsValue(2))
                        cmdExtraUpdateCam.Parameters(2).Value = If(fieldsValue(4).Length = 0, DBNull.Value, fieldsValue(4))
                        cmdExtraUpdateCam.Parameters(3).Value = comment.ToString
                        cmdExtraUpdateCam.Parameters(4).Value = fieldText

                        ' Stop and abort requests are not polled in this loop, so once it starts
                        ' it runs to the end.
                        Dim transaction As System.Data.Common.DbTransaction = cnnCam.BeginTransaction()
                        Try
                            cmdExtraUpdateCam.Transaction = transaction

                            cmdExtraUpdateCam.ExecuteNonQuery()
                            transaction.Commit()
                        Catch ex As Exception
                            transaction.Rollback()
                            strError = $"Error Method: {clsGlobal.GetMethod()}{vbNewLine}" &
                                $"UPDATE2 Filename: '{fieldText}'{vbNewLine}" &
                                $"{ex.ToString}{vbNewLine}"
                            TxtFile.LogWrite(clsGlobal.LogFile, strError)
                        End Try
                    Next
                    Me.BackgroundWorker1.ReportProgress(EnumProgressMode.ProgressLast, "")
                End If
            End If
            '--------------------------------------------------------
            Me.BackgroundWorker1.ReportProgress(EnumProgressMode.ProgressMarquee, My.Resources.Msg_Finish)
            Return True
        Catch ex As Exception
            TxtFile.LogWrite(clsGlobal.LogFile, $"Error Method: {clsGlobal.GetMethod()}{vbNewLine}{ex.ToString}{vbNewLine}")
            Return False
        Finally
            ' Closing in Finally also covers the early Return False paths.
            If cnn IsNot Nothing AndAlso cnn.State = System.Data.ConnectionState.Open Then cnn.Close()
            If cnnCam IsNot Nothing AndAlso cnnCam.State = ConnectionState.Open Then cnnCam.Close()
        End Try
    End Function

    ''' <summary>
    ''' Runs on the worker thread and handles only state 1: OK on the system-modal question sets 0
    ''' and the import continues, any other answer sets 2 and the caller returns False; while the
    ''' box is open the worker waits and Timer2 keeps both buttons disabled because _Action is not
    ''' 0.
    ''' </summary>
    Private Sub CheckAction()
        'data check stoppen
        If Me._Action = 1 Then
            If MyMsgBox.Show(My.Resources.Msg_Stop, MsgBoxStyle.SystemModal + MsgBoxStyle.Question + MsgBoxStyle.OkCancel, My.Resources.Msg_Question) = MsgBoxResult.Ok Then
                Me._Action = 0
            Else
                Me._Action = 2
            End If
        End If

    End Sub

    ''' <summary>
    ''' Every 300 ms the buttons are enabled only while the worker runs with no pending request, the
    ''' bar only moves forward and only during ProgressNext so per-row reports redraw it at most
    ''' this often, and the label shows the stopwatch's elapsed time; errors are swallowed so the
    ''' timer keeps running.
    ''' </summary>
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        Try
            Dim aktiv = False
            If Me.BackgroundWorker1.IsBusy = True And Me._Action = 0 Then aktiv = True
            If Me.Button1.Enabled <> aktiv Then Me.Button1.Enabled = aktiv
            If Me.Button2.Enabled <> aktiv Then Me.Button2.Enabled = aktiv

            If aktiv = True AndAlso Me._ProgressMode = EnumProgressMode.ProgressNext Then
                If Me.ProgressBar1.Value < Me._ProgressValue Then
                    Me.ProgressBar1.Value = Me._ProgressValue
                End If
                Me.ToolStripStatusLabel2.Text = Me._ProgressText2
            End If

            If Me._sw IsNot Nothing Then
                Me.ToolStripStatusLabel3.Text = Me._sw.Elapsed.Duration.ToString
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds a writable copy of the culture named by the ApplicationLanguage setting, falling back
    ''' to the current two-letter language, since GetCultureInfo returns a read-only instance; then
    ''' optionally swaps separators and applies it to the current thread, new threads and the
    ''' application, e.g. with ndsComma 1234.5 formats as "1.234,5" in N1 format.
    ''' </summary>
    Private Sub InitCulture()
        Try
            Dim cultureClone = CType(CType(Globalization.CultureInfo.GetCultureInfo(clsGlobal.StACam("ApplicationLanguage", Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName)), Globalization.CultureInfo).Clone, Globalization.CultureInfo)
            Dim numberDecimalSeparator = CType(clsGlobal.StACam("ApplicationNumberDecimalSeparator", enumNumberDecimalSeparator.ndsDefault), enumNumberDecimalSeparator)
            If numberDecimalSeparator = enumNumberDecimalSeparator.ndsDot Then
                cultureClone.NumberFormat.NumberDecimalSeparator = "."
                cultureClone.NumberFormat.NumberGroupSeparator = ","
            ElseIf numberDecimalSeparator = enumNumberDecimalSeparator.ndsComma Then
                cultureClone.NumberFormat.NumberDecimalSeparator = ","
                cultureClone.NumberFormat.NumberGroupSeparator = "."
            End If
            Threading.Thread.CurrentThread.CurrentCulture = cultureClone
            Threading.Thread.CurrentThread.CurrentUICulture = cultureClone
            Globalization.CultureInfo.DefaultThreadCurrentCulture = cultureClone
            Globalization.CultureInfo.DefaultThreadCurrentUICulture = cultureClone
            Application.CurrentCulture = cultureClone
        Catch ex As Exception
            ' An unknown language name or an unreadable setting lands here and is shown in a
            ' critical message box.
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal + MsgBoxStyle.Critical, Nothing)
        End Try
    End Sub


End Class
