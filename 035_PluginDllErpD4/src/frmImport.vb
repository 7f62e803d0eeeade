' Imports the rows of an Excel order export into the NC database, doing the work on a
' BackgroundWorker while this dialog shows progress. Load reads the settings objects and builds
' the log file path. Shown resets the counters and starts Timer1 and the worker. DoWork checks
' every sheet row and the configured machine first, then decides for each row whether to insert,
' do a full update, do a history-only update or leave it unchanged, and runs each write through
' TransactionRun. Progress comes back through ProgressChanged into _c and _i, which Timer1 paints
' every tick. RunWorkerCompleted reports the outcome, saves the log and a copy of the workbook,
' refreshes the parent and starts Timer2, which closes the form.
Imports PluginIface.PluginDllIface
Imports System.ComponentModel
Imports System.Data.Common
Imports MelneNorSettings
Imports EvteVik
Imports BrariTro

Public Class frmImport

#Region "Variables"
    Private myHost As IPluginHost = Nothing
    Private myPlugin As IPlugin = Nothing

    ''' <summary>
    ''' Total row count used as the progress maximum. The constructor sets it to 100, and it keeps
    ''' that value until DoWork reports the real count with the "max" tag.
    ''' </summary>
    Private _c As Long = 0
    ''' <summary>
    ''' Rows handled so far. DoWork increments it on the worker thread, and ProgressChanged
    ''' overwrites it with the worker's iAll on the UI thread; both end a row on the same number.
    ''' </summary>
    Private _i As Long = 0
    ''' <summary>
    ''' Started in Shown and stopped in RunWorkerCompleted, so every status text reports the time
    ''' since the dialog appeared.
    ''' </summary>
    Private _sw As Stopwatch

    ''' <summary>
    ''' Outcome counters. Shown resets them, DoWork raises them per row and the completion message
    ''' prints them. Full updates and history-only updates both count under _iUpdate.
    ''' </summary>
    Private _iInsert As Long = 0
    Private _iUpdate As Long = 0
    Private _iEqual As Long = 0
    Private _iOverwrite As Long = 0
    Private _iError As Long = 0
    ''' <summary>
    ''' Taken once in Load. It forms part of the log file name and is the time column of every log
    ''' row, so all rows of one run carry the same time.
    ''' </summary>
    Private _dat As DateTime

    'StatusError
    '0 Normale Fehlermeldung
    '1 Fehlermeldung durch frmImport
    Private _iErrorStatus As Integer = 0

    ''' <summary>
    ''' Resolved workbook path. DoWork sets it, and RunWorkerCompleted reads it to copy the workbook
    ''' next to the log.
    ''' </summary>
    Private _XlsFile As String = String.Empty

    ''' <summary>
    ''' Applied as the form's DialogResult on close. No shown code changes it from OK, whatever the
    ''' import outcome.
    ''' </summary>
    Private _DialogResult As DialogResult = Windows.Forms.DialogResult.OK
    ''' <summary>
    ''' Last status or result text. After the dialog closes it holds the final completion, cancel or
    ''' error message for the caller to read through Msg.
    ''' </summary>
    Private _Msg As String = ""

#End Region ' Variables


#Region "Properties"

    ''' <summary>Verweis auf den PluginHost. Wird aus dem PluginHost gesetzt. Nicht neu erzeugen!</summary>
    Public Property PluginHost() As PluginIface.PluginDllIface.IPluginHost
        Get
            Return myHost
        End Get
        Set(value As PluginIface.PluginDllIface.IPluginHost)
            myHost = value
        End Set
    End Property
    ''' <summary>Verweis auf das eigene, instanzierte Plugin</summary>
    Public Property Plugin() As PluginIface.PluginDllIface.IPlugin
        Get
            Return myPlugin
        End Get
        Set(value As PluginIface.PluginDllIface.IPlugin)
            myPlugin = value
        End Set
    End Property

    ''' <summary>
    ''' Lets the caller read the outcome text after ShowDialog returns, because the dialog result
    ''' itself stays OK.
    ''' </summary>
    Public ReadOnly Property Msg As String
        Get
            Return _Msg
        End Get
    End Property

#End Region ' Properties

#Region "Init"

    ''' <summary>
    ''' _c is set to 100 so the progress bar has a nonzero maximum before the worker knows the real
    ''' row count.
    ''' </summary>
    Public Sub New()

        ' Dieser Aufruf ist für den Designer erforderlich.
        InitializeComponent()

        ' Fügen Sie Initialisierungen nach dem InitializeComponent()-Aufruf hinzu.
        _c = 100

    End Sub

    Public Sub Clear()

    End Sub

#End Region ' Init

#Region "Form"

    ''' <summary>
    ''' Goes through BgwCancel, so while the import runs the button asks for cancellation instead of
    ''' closing the form.
    ''' </summary>
    Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
        BgwCancel()
    End Sub

#End Region ' Form

#Region "FormClosing"
    ''' <summary>
    ''' Refuses every close with reason None, and refuses any other close while the worker is busy.
    ''' This keeps the form and its controls alive while DoWork and ProgressChanged still use them.
    ''' </summary>
    Private Sub frmImport_Closing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If e.CloseReason = CloseReason.None Then
            e.Cancel = True
        Else
            ' While busy the close is cancelled, so the user must stop through BgwCancel and wait
            ' for RunWorkerCompleted.
            If BackgroundWorker1.IsBusy Then
                e.Cancel = True
            Else
                '=== Language resources
                clsGlobal.RmI.SaveMissingStrResources()
                '===
                Me.DialogResult = _DialogResult
            End If
        End If

    End Sub
#End Region ' FormClosing

#Region "FormLoad / FormShow"

    ''' <summary>
    ''' Runs before the form is visible. Exceptions are only shown in a box, so the form still opens
    ''' and Shown still starts the worker.
    ''' </summary>
    Private Sub frmImport_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            '=== LOAD StA ===
            clsGlobal.StA = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile())
            ' Applied before any StA lookup such as LogDir, XlsFile or Machine, so those lookups
            ' see the defaults that were set.
            clsAllUserSettings.SettingsDefault(clsGlobal.StA)
            '=== LOAD StU ===
            clsGlobal.StU = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.UserSettingsFile())
            '=== LOAD StACam ===
            clsGlobal.StACam = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile())

            '========================
            Me.Icon = My.Resources.icPluginImport
            Cancel_Button.Image = clsGlobal.RmI.GetImage("Button_Cancel", clsGlobal.Size16)

            'Log
            _dat = Now
            ' An empty LogDir turns logging off: LogFile becomes empty, and RunWorkerCompleted
            ' then skips saving the log and copying the workbook.
            Dim LogDir As String = clsGlobal.StA("LogDir", clsGlobal.LogDirDefault)
            If LogDir.Length > 0 Then
                ' Placeholders in the configured directory are resolved before the existence
                ' check, so the directory that gets created is the real path.
                LogDir = EvteVik.EvteVik.PathReplacePlaceholder(LogDir)
                If Not IO.Directory.Exists(LogDir) Then
                    IO.Directory.CreateDirectory(LogDir)
                End If
                ' The name is the assembly name, an underscore and a 14-digit timestamp from _dat
                ' with ".log", so every run writes its own file.
                clsGlobal.LogFile = EvteVik.EvteVik.PathCombine(LogDir, EvteVik.EvteVik.AsmName & "_" & _dat.ToString("yyyyMMddHHmmss") & ".log")
            Else
                clsGlobal.LogFile = String.Empty
            End If
            ' A fresh log dataset for each load, so one run's log holds only its own rows.
            ' LogWrite appends to it.
            clsGlobal.LogDs = New clsDsLog()

            ' Both flags are needed: without them ReportProgress and CancelAsync throw
            ' InvalidOperationException.
            With BackgroundWorker1
                .WorkerReportsProgress = True
                .WorkerSupportsCancellation = True
            End With
            ToolStripStatusLabel1.TextAlign = ContentAlignment.MiddleLeft

            ' The timers stay stopped until Shown (Timer1) and RunWorkerCompleted (Timer2) start
            ' them. The 100 ms intervals set the status refresh rate and the delay before closing.
            Timer1.Stop()
            Timer1.Interval = 100
            Timer2.Stop()
            Timer2.Interval = 100

        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Runs once the form is visible, so the initial status shows before any work starts.
    ''' </summary>
    Private Sub frmImport_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            Me.UseWaitCursor = True
            ' The button keeps the normal cursor so it still looks clickable for cancelling while
            ' the rest of the form shows the wait cursor.
            Cancel_Button.UseWaitCursor = False

            _sw = New Stopwatch()
            _sw.Start()
            _i = 0
            _iInsert = 0
            _iUpdate = 0
            _iEqual = 0
            _iOverwrite = 0
            _iError = 0
            _iErrorStatus = 0

            With ProgressBar1
                .Value = 0
                ' At this point _c is still the placeholder 100. The real maximum arrives later
                ' through ProgressChanged.
                .Maximum = _c
            End With
            ' The alignment codes pad the counters: with _i=0, _c=100 and 0 ms this gives "      0
            ' / 100 |       0ms | ...".
            _Msg = clsGlobal.RmI.GetString("frmImport_Status_Load", "{0,7} / {1} | {2,7}ms | ...", _i, _c, _sw.ElapsedMilliseconds)
            StatusText(_Msg)

            ' Forces a paint before the worker starts, so the status bar and progress bar are
            ' drawn at their reset values.
            Me.Refresh()

            Timer1.Start()

            '=== Start BackgroundWorker ===
            BackgroundWorker1.RunWorkerAsync()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

#End Region ' FormLoad / FormShow

#Region "BackgroundWorker1"

    ''' <summary>
    ''' Runs on the worker thread and touches the UI only through ReportProgress. Any exception ends
    ''' the import and reaches RunWorkerCompleted as e.Error; rows committed before it stay in the
    ''' database.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork

        Try
            Dim bgw As BackgroundWorker = DirectCast(sender, BackgroundWorker)

            ' The default path contains a $(...) placeholder that PathReplacePlaceholder resolves
            ' on the next line.
            _XlsFile = clsGlobal.StA("XlsFile", "$(ComDocsAppPath)\PluginDllErpD4\Sample\Import\Auftragsbestand.xls")
            _XlsFile = EvteVik.EvteVik.PathReplacePlaceholder(_XlsFile)
            ' The first log row of the run, holding the resolved workbook path.
            LogWrite("Start", "", "", "", "", _XlsFile)

            '=== Hauptprogramm BEGIN ===

            '-Erp-
            Dim XlsCnnStr As Object = clsGlobal.StA("XlsCnnStr", "Provider=" & clsAccdb.FindOleDbProvider() & ";Data Source={0};Extended Properties=""Excel 8.0;HDR=YES;TypeGuessRows=0;ImportMixedTypes=Text""")
            ' Puts the workbook path into the {0} slot of the configured or default string.
            ' HDR=YES makes the first sheet row the column header, and ImportMixedTypes=Text reads
            ' mixed columns as text.
            XlsCnnStr = String.Format(XlsCnnStr, _XlsFile)
            ' This name must exist in the MACHINE table; the checks below abort the import
            ' otherwise.
            Dim Machine As String = clsGlobal.StA("Machine", "SLDWORKS")
            Dim DBaseAuthor As String = clsGlobal.StA("LoginName", "ERP")
            ' The LoginName setting is read but then replaced by the constant "ERP", so Author and
            ' Programmer are always written as "ERP".
            DBaseAuthor = "ERP"

            ' Count of handled rows, sent as progress after each row.
            Dim iAll As Int32 = 0
            Dim Info As String = String.Empty

            '-Cam-
            Dim DataType As Int16 = 0

            '-Erp     - Cam-
            Dim CreateDate As DateTime = DateTime.MinValue
            ' Row fields reused across loop iterations. Each iteration assigns them all again; a
            ' failed Date.TryParse leaves DateTime.MinValue, so no value carries over from the
            ' previous row.
            Dim OrderNumber As String = String.Empty
            Dim Adresstext As String = String.Empty
            Dim QuantityTarget As Int16 = 0
            Dim CurName As String = String.Empty
            Dim F6 As String = String.Empty
            Dim ProjectNumber As String = String.Empty
            Dim DataName As String = String.Empty
            Dim DrawingNumber As String = String.Empty
            Dim PartNumber As String = String.Empty
            Dim Text01 As String = String.Empty
            Dim FarbenNr As Int16 = 0
            Dim ElektrodenNr As Int16 = 0
            Dim AdditiveTo As DateTime = DateTime.MinValue

            '-Db-
            Dim DbOrderNumber As String = String.Empty
            Dim DbProjectNumber As String = String.Empty
            Dim DbName As String = String.Empty
            Dim DbDrawingNumber As String = String.Empty
            Dim DbPartNumber As String = String.Empty
            Dim DbText01 As String = String.Empty
            Dim DbMemo01 As String = String.Empty

            ' Number of the next history entry: 1 for a new record, stored entry count plus one
            ' for an existing record.
            Dim iRow As Int32 = 0
            ' One timestamp for the whole run. It is used for CreateDate, LastEditDate and the
            ' time of every history entry written by this import.
            Dim DatNow As DateTime = Now
            Dim DataComment As String = String.Empty

            ' ErpDs holds the whole sheet. ErpDsTmp holds only the current row, so each log entry
            ' shows only that row.
            Dim ErpDs As New clsDsErp
            ErpDs.DataLoadFromXls(CStr(XlsCnnStr))
            Dim ErpDsTmp As New clsDsErp

            '===========
            If ErpDs.Tables.Count <> 0 Then
                ' Only the first table of the loaded dataset is imported.
                Dim ErpDt As DataTable = ErpDs.Tables(0)

                '-------------------------------------------------------
                'Die XLS-Datei wurde vom ERP-System nicht mehrzeilig exportiert!
                For Each dr As DataRow In ErpDt.Rows
                    ' Checking pass over all rows before the database is opened, so one badly
                    ' split column 5 value aborts the run with nothing written.
                    F6 = dr(5).ToString()
                    ' A return value below 4 from F6Split rejects the file. Setting _iErrorStatus
                    ' to 1 makes RunWorkerCompleted show only this message, without the counters.
                    If clsErp.F6Split(F6, ProjectNumber, DataName, DrawingNumber, PartNumber, Text01) < 4 Then
                        _iErrorStatus = 1 '1 Fehlermeldung durch frmImport
                        Throw New Exception(clsGlobal.RmI.GetString("err_XlsNotMultiline", "Die XLS-Datei wurde vom ERP-System nicht mehrzeilig exportiert!"))
                    End If
                Next
                '-------------------------------------------------------

                Dim Cnn As DbConnection = myPlugin.Parent.DbPf.CreateConnection()
                ' The connection comes from the parent's provider factory and connection string;
                ' the Finally block below closes it on every exit path.
                Cnn.ConnectionString = myPlugin.Parent.dbDc.CnnStr
                If Cnn.State <> ConnectionState.Open Then Cnn.Open()
                Try

                    Dim tblMachines As New DataTable("Machine")
                    Dim CmdMachine As DbCommand = Cnn.CreateCommand()
                    CmdMachine.CommandText = "SELECT MACHINE FROM MACHINE"
                    ' The first column becomes the primary key, which Rows.Find needs. An empty
                    ' table and an unknown machine each abort before any row is written.
                    tblMachines.Load(CmdMachine.ExecuteReader)
                    tblMachines.PrimaryKey = {tblMachines.Columns(0)}
                    If tblMachines.Rows.Count = 0 Then
                        _iErrorStatus = 1 '1 Fehlermeldung durch frmImport
                        Throw New Exception(clsGlobal.RmI.GetString("err_MachinesNotDefinedinDb", "Es sind keine Maschinen in der Datenbank definiert!", {Machine}))
                    End If
                    If tblMachines.Rows.Find(Machine) Is Nothing Then
                        _iErrorStatus = 1 '1 Fehlermeldung durch frmImport
                        Throw New Exception(clsGlobal.RmI.GetString("err_MachineNotExists", "Maschine = '{0}' existiert nicht!", {Machine}))
                    End If

                    Dim CmdDataCount As DbCommand = Cnn.CreateCommand
                    ' Decides per row between the insert path (count 0) and the
                    ' compare-with-history path.
                    CmdDataCount.CommandText = "SELECT COUNT(*) FROM NCDATA WHERE FILENAME=@FILENAME"
                    CmdDataCount.Parameters.Add(clsDbPf.CreateParameter(CmdDataCount, "@FILENAME", DbType.String, 225, ""))
                    ' Every command goes through clsDbPf.CommandFix after its parameters are added
                    ' and before it is first run.
                    clsDbPf.CommandFix(CmdDataCount)

                    Dim CmdData As DbCommand = Cnn.CreateCommand
                    ' Reads the stored record, including the Memo01 history, Integer01 and the key
                    ' columns that the update rules compare.
                    CmdData.CommandText = "SELECT * FROM NCDATA WHERE FILENAME=@FILENAME"
                    CmdData.Parameters.Add(clsDbPf.CreateParameter(CmdData, "@FILENAME", DbType.String, 225, ""))
                    clsDbPf.CommandFix(CmdData)

                    Dim tblData As New DataTable("NCDATA")
                    Dim drD As DataRow = Nothing

                    'Progressbar
                    bgw.ReportProgress(ErpDt.Rows.Count, "max")

                    ' History dataset. It is serialized into EXTRA.Memo01 and read back from it,
                    ' with one entry per distinct version of a row seen in imports.
                    Dim AdditionalData As New clsDsErpCam

                    ' Four inserts, into DATA, ELECTRODE, EXTRA and NEST, all keyed by Filename.
                    ' Values are later set by parameter index, so the order of the Add calls must
                    ' match the index assignments in the loop.
                    Dim CmdInsertD As DbCommand = Cnn.CreateCommand
                    CmdInsertD.CommandText = "INSERT INTO DATA (Filename, Adresstext, Author, DataComment, CreateDate, DrawingNumber, LastEditDate, Machine, Name, OrderNumber, PartNumber, Programmer, ProgramNumber, ProjectNumber, DataType) VALUES (@Filename, @Adresstext, @Author, @DataComment, @CreateDate, @DrawingNumber, @LastEditDate, @Machine, @Name, @OrderNumber, @PartNumber, @Programmer, @ProgramNumber, @ProjectNumber, @DataType)"
                    CmdInsertD.Parameters.Add(clsDbPf.CreateParameter(CmdInsertD, "@Filename", DbType.String, 225, DBNull.Value))
                    CmdInsertD.Parameters.Add(clsDbPf.CreateParameter(CmdInsertD, "@Adresstext", DbType.String, 225, DBNull.Value))
                    CmdInsertD.Parameters.Add(clsDbPf.CreateParameter(CmdInsertD, "@Author", DbType.String, 50, DBaseAuthor))
                    CmdInsertD.Parameters.Add(clsDbPf.CreateParameter(CmdInsertD, "@DataComment", DbType.String, DBNull.Value))
                    CmdInsertD.Parameters.Add(clsDbPf.CreateParameter(CmdInsertD, "@CreateDate", DbType.DateTime, clsDbPf.GetDateTime(DatNow)))
                    CmdInsertD.Parameters.Add(clsDbPf.CreateParameter(CmdInsertD, "@DrawingNumber", DbType.String, 50, DBNull.Value))
                    CmdInsertD.Parameters.Add(clsDbPf.CreateParameter(CmdInsertD, "@LastEditDate", DbType.DateTime, clsDbPf.GetDateTime(DatNow)))
                    CmdInsertD.Parameters.Add(clsDbPf.CreateParameter(CmdInsertD, "@Machine", DbType.String, 100, DBNull.Value))
                    CmdInsertD.Parameters.Add(clsDbPf.CreateParameter(CmdInsertD, "@Name", DbType.String, 100, DBNull.Value))
                    CmdInsertD.Parameters.Add(clsDbPf.CreateParameter(CmdInsertD, "@OrderNumber", DbType.String, 50, DBNull.Value))
                    CmdInsertD.Parameters.Add(clsDbPf.CreateParameter(CmdInsertD, "@PartNumber", DbType.String, 50, DBNull.Value))
                    CmdInsertD.Parameters.Add(clsDbPf.CreateParameter(CmdInsertD, "@Programmer", DbType.String, 50, DBaseAuthor))
                    CmdInsertD.Parameters.Add(clsDbPf.CreateParameter(CmdInsertD, "@ProgramNumber", DbType.String, 225, DBNull.Value))
                    CmdInsertD.Parameters.Add(clsDbPf.CreateParameter(CmdInsertD, "@ProjectNumber", DbType.String, 255, DBNull.Value))
                    ' Index 14. The insert path always writes 0 here.
                    CmdInsertD.Parameters.Add(clsDbPf.CreateParameter(CmdInsertD, "@DataType", DbType.Int16, 0))
                    clsDbPf.CommandFix(CmdInsertD)
                    Dim CmdInsertE As DbCommand = Cnn.CreateCommand
                    ' ELECTRODE and NEST receive only the Filename, so a row exists in each of
                    ' these tables for every imported file.
                    CmdInsertE.CommandText = "INSERT INTO ELECTRODE (Filename) VALUES (@Filename)"
                    CmdInsertE.Parameters.Add(clsDbPf.CreateParameter(CmdInsertE, "@Filename", DbType.String, 225, DBNull.Value))
                    clsDbPf.CommandFix(CmdInsertE)
                    Dim CmdInsertX As DbCommand = Cnn.CreateCommand
                    CmdInsertX.CommandText = "INSERT INTO EXTRA (Filename, Date01, Date02, Integer01, Integer02, Integer03, Integer04, Text01, Memo01) VALUES (@Filename, @Date01, @Date02, @Integer01, @Integer02, @Integer03, @Integer04, @Text01, @Memo01)"
                    CmdInsertX.Parameters.Add(clsDbPf.CreateParameter(CmdInsertX, "@Filename", DbType.String, 225, DBNull.Value))
                    CmdInsertX.Parameters.Add(clsDbPf.CreateParameter(CmdInsertX, "@Date01", DbType.DateTime, DBNull.Value))
                    CmdInsertX.Parameters.Add(clsDbPf.CreateParameter(CmdInsertX, "@Date02", DbType.DateTime, DBNull.Value))
                    CmdInsertX.Parameters.Add(clsDbPf.CreateParameter(CmdInsertX, "@Integer01", DbType.Int16, DBNull.Value))
                    CmdInsertX.Parameters.Add(clsDbPf.CreateParameter(CmdInsertX, "@Integer02", DbType.Int16, DBNull.Value))
                    CmdInsertX.Parameters.Add(clsDbPf.CreateParameter(CmdInsertX, "@Integer03", DbType.Int16, DBNull.Value))
                    CmdInsertX.Parameters.Add(clsDbPf.CreateParameter(CmdInsertX, "@Integer04", DbType.Int16, DBNull.Value))
                    CmdInsertX.Parameters.Add(clsDbPf.CreateParameter(CmdInsertX, "@Text01", DbType.String, 50, DBNull.Value))
                    CmdInsertX.Parameters.Add(clsDbPf.CreateParameter(CmdInsertX, "@Memo01", DbType.String, DBNull.Value))
                    clsDbPf.CommandFix(CmdInsertX)
                    Dim CmdInsertN As DbCommand = Cnn.CreateCommand
                    CmdInsertN.CommandText = "INSERT INTO NEST (Filename) VALUES (@Filename)"
                    CmdInsertN.Parameters.Add(clsDbPf.CreateParameter(CmdInsertN, "@Filename", DbType.String, 225, DBNull.Value))
                    clsDbPf.CommandFix(CmdInsertN)

                    Dim CmdUpdateD As DbCommand = Cnn.CreateCommand
                    ' Filename is added last (index 9) to match the WHERE clause; the loop sets it
                    ' through Parameters(9).
                    CmdUpdateD.CommandText = "UPDATE DATA SET Adresstext=@Adresstext, DataComment=@DataComment, DrawingNumber=@DrawingNumber, LastEditDate=@LastEditDate, Name=@Name, OrderNumber=@OrderNumber, PartNumber=@PartNumber, Programmer=@Programmer, ProjectNumber=@ProjectNumber WHERE Filename=@Filename"
                    CmdUpdateD.Parameters.Add(clsDbPf.CreateParameter(CmdUpdateD, "@Adresstext", DbType.String, 225, DBNull.Value))
                    CmdUpdateD.Parameters.Add(clsDbPf.CreateParameter(CmdUpdateD, "@DataComment", DbType.String, DBNull.Value))
                    CmdUpdateD.Parameters.Add(clsDbPf.CreateParameter(CmdUpdateD, "@DrawingNumber", DbType.String, 50, DBNull.Value))
                    CmdUpdateD.Parameters.Add(clsDbPf.CreateParameter(CmdUpdateD, "@LastEditDate", DbType.DateTime, clsDbPf.GetDateTime(DatNow)))
                    CmdUpdateD.Parameters.Add(clsDbPf.CreateParameter(CmdUpdateD, "@Name", DbType.String, 100, DBNull.Value))
                    CmdUpdateD.Parameters.Add(clsDbPf.CreateParameter(CmdUpdateD, "@OrderNumber", DbType.String, 50, DBNull.Value))
                    CmdUpdateD.Parameters.Add(clsDbPf.CreateParameter(CmdUpdateD, "@PartNumber", DbType.String, 50, DBNull.Value))
                    CmdUpdateD.Parameters.Add(clsDbPf.CreateParameter(CmdUpdateD, "@Programmer", DbType.String, 50, DBaseAuthor))
                    CmdUpdateD.Parameters.Add(clsDbPf.CreateParameter(CmdUpdateD, "@ProjectNumber", DbType.String, 255, DBNull.Value))
                    CmdUpdateD.Parameters.Add(clsDbPf.CreateParameter(CmdUpdateD, "@Filename", DbType.String, 225, DBNull.Value))
                    clsDbPf.CommandFix(CmdUpdateD)
                    ' Left as Nothing because TransactionRun skips null commands, so updates touch
                    ' only DATA and EXTRA.
                    Dim CmdUpdateE As DbCommand = Nothing
                    Dim CmdUpdateX As DbCommand = Cnn.CreateCommand
                    CmdUpdateX.CommandText = "UPDATE EXTRA SET Date01=@Date01, Date02=@Date02, Integer01=@Integer01, Integer02=@Integer02, Integer03=@Integer03, Integer04=@Integer04, Text01=@Text01, Memo01=@Memo01 WHERE Filename=@Filename"
                    CmdUpdateX.Parameters.Add(clsDbPf.CreateParameter(CmdUpdateX, "@Date01", DbType.DateTime, DBNull.Value))
                    CmdUpdateX.Parameters.Add(clsDbPf.CreateParameter(CmdUpdateX, "@Date02", DbType.DateTime, DBNull.Value))
                    CmdUpdateX.Parameters.Add(clsDbPf.CreateParameter(CmdUpdateX, "@Integer01", DbType.Int16, DBNull.Value))
                    CmdUpdateX.Parameters.Add(clsDbPf.CreateParameter(CmdUpdateX, "@Integer02", DbType.Int16, DBNull.Value))
                    CmdUpdateX.Parameters.Add(clsDbPf.CreateParameter(CmdUpdateX, "@Integer03", DbType.Int16, DBNull.Value))
                    CmdUpdateX.Parameters.Add(clsDbPf.CreateParameter(CmdUpdateX, "@Integer04", DbType.Int16, DBNull.Value))
                    CmdUpdateX.Parameters.Add(clsDbPf.CreateParameter(CmdUpdateX, "@Text01", DbType.String, 50, DBNull.Value))
                    CmdUpdateX.Parameters.Add(clsDbPf.CreateParameter(CmdUpdateX, "@Memo01", DbType.String, DBNull.Value))
                    CmdUpdateX.Parameters.Add(clsDbPf.CreateParameter(CmdUpdateX, "@Filename", DbType.String, 225, DBNull.Value))
                    clsDbPf.CommandFix(CmdUpdateX)
                    Dim CmdUpdateN As DbCommand = Nothing
                    ' Writes only the history in Memo01, for rows whose key differs from the
                    ' record's current DATA values.
                    Dim CmdUpdateXErp As DbCommand = Cnn.CreateCommand
                    CmdUpdateXErp.CommandText = "UPDATE EXTRA SET Memo01=@Memo01 WHERE Filename=@Filename"
                    CmdUpdateXErp.Parameters.Add(clsDbPf.CreateParameter(CmdUpdateX, "@Memo01", DbType.String, DBNull.Value))
                    CmdUpdateXErp.Parameters.Add(clsDbPf.CreateParameter(CmdUpdateX, "@Filename", DbType.String, 225, DBNull.Value))
                    clsDbPf.CommandFix(CmdUpdateXErp)

                    ' intUpdateMode means 0 for no write (equal), 1 for a DATA and EXTRA update, and 2 for a
                    ' history-only update of EXTRA.Memo01.
                    Dim intUpdateMode As Integer = 0

                    ' Main pass. Each row is completed, committed and logged before the cancel
                    ' flag is checked.
                    For Each dr As DataRow In ErpDt.Rows

                        ' Incremented on the worker thread. ProgressChanged later writes the same
                        ' value from iAll.
                        _i += 1
                        ' Clear, add and AcceptChanges leave exactly the current row in ErpDsTmp
                        ' for the log text.
                        ErpDsTmp.Clear()
                        ErpDsTmp.Tables(0).Rows.Add(dr.ItemArray)
                        ErpDsTmp.AcceptChanges()

                        '========================================================
                        Date.TryParse(dr(0).ToString.Trim, CreateDate)
                        ' Columns are read by position: 0 create date, 1 order number, 2 address
                        ' text, 3 quantity, 4 file name used as the key, 5 F6, 6 and 7 numbers, 8
                        ' date.
                        OrderNumber = dr(1).ToString
                        Adresstext = dr(2).ToString
                        ' A value that does not parse as an integer becomes 0.
                        If Not Integer.TryParse(dr(3).ToString, QuantityTarget) Then QuantityTarget = 0
                        CurName = dr(4).ToString
                        F6 = dr(5).ToString
                        ' The return value is ignored here because the checking pass already
                        ' rejected any row that splits into fewer than 4 parts.
                        clsErp.F6Split(F6, ProjectNumber, DataName, DrawingNumber, PartNumber, Text01)
                        If Not Integer.TryParse(dr(6).ToString, FarbenNr) Then FarbenNr = 0
                        If Not Integer.TryParse(dr(7).ToString, ElektrodenNr) Then ElektrodenNr = 0
                        Date.TryParse(dr(8).ToString.Trim, AdditiveTo)
                        '========================================================

                        CmdDataCount.Parameters(0).Value = CurName
                        ' Val accepts whatever numeric type the provider returns for COUNT. A
                        ' count of 0 means the file is new; any other count takes the comparison
                        ' path.
                        If CInt(Val(CmdDataCount.ExecuteScalar())) = 0 Then
                            '----------------------------------------------
                            ' A. INSERT
                            '----------------------------------------------

                            DataType = 0

                            ' An empty string resets the history, so a new record starts with
                            ' entry number 1.
                            AdditionalData.DsFromString("")
                            iRow = 1
                            ' Values in order are entry number, import time, then the row fields.
                            ' The Select filters below compare F1–F9 and F6_1–F6_5 against these
                            ' same row fields in this order.
                            AdditionalData.Tables(0).Rows.Add(iRow, DatNow, clsErp.DbNullDateTime(CreateDate), OrderNumber, Adresstext, QuantityTarget, CurName, F6, FarbenNr, ElektrodenNr, clsErp.DbNullDateTime(AdditiveTo), ProjectNumber, DataName, DrawingNumber, PartNumber, Text01)
                            AdditionalData.AcceptChanges()

                            ' The serialized history becomes EXTRA.Memo01 (parameter 8 below),
                            ' while DATA.DataComment receives the raw column 5 text.
                            DataComment = AdditionalData.DsToString()

                            '=== D
                            CmdInsertD.Parameters(0).Value = CurName
                            ' Indices follow the order of the parameter Add calls above. Index 3
                            ' is DataComment, index 12 is ProgramNumber and is filled with the
                            ' file name.
                            CmdInsertD.Parameters(1).Value = clsErp.DbNullString(Adresstext)
                            CmdInsertD.Parameters(2).Value = clsErp.DbNullString(DBaseAuthor)
                            CmdInsertD.Parameters(3).Value = clsErp.DbNullString(F6)
                            CmdInsertD.Parameters(4).Value = clsDbPf.GetDateTime(DatNow)
                            CmdInsertD.Parameters(5).Value = clsErp.DbNullString(DrawingNumber)
                            CmdInsertD.Parameters(6).Value = clsDbPf.GetDateTime(DatNow)
                            CmdInsertD.Parameters(7).Value = clsErp.DbNullString(Machine)
                            CmdInsertD.Parameters(8).Value = clsErp.DbNullString(DataName)
                            CmdInsertD.Parameters(9).Value = clsErp.DbNullString(OrderNumber)
                            CmdInsertD.Parameters(10).Value = clsErp.DbNullString(PartNumber)
                            CmdInsertD.Parameters(11).Value = clsErp.DbNullString(DBaseAuthor)
                            CmdInsertD.Parameters(12).Value = clsErp.DbNullString(CurName)
                            CmdInsertD.Parameters(13).Value = clsErp.DbNullString(ProjectNumber)
                            ' New records always start with DataType 0, written to DATA.DataType
                            ' and again to EXTRA.Integer01 through parameter 3 of the X insert.
                            CmdInsertD.Parameters(14).Value = 0 'DataType

                            '=== E
                            CmdInsertE.Parameters(0).Value = CurName

                            '=== X
                            CmdInsertX.Parameters(0).Value = CurName
                            ' Dates pass through DbNullDateTime. A field that failed to parse
                            ' holds DateTime.MinValue when it gets there.
                            CmdInsertX.Parameters(1).Value = clsErp.DbNullDateTime(CreateDate)
                            CmdInsertX.Parameters(2).Value = clsErp.DbNullDateTime(AdditiveTo)
                            CmdInsertX.Parameters(3).Value = DataType
                            CmdInsertX.Parameters(4).Value = QuantityTarget
                            CmdInsertX.Parameters(5).Value = FarbenNr
                            CmdInsertX.Parameters(6).Value = ElektrodenNr
                            CmdInsertX.Parameters(7).Value = clsErp.DbNullString(Text01)
                            ' Full history of the record, here a single entry.
                            CmdInsertX.Parameters(8).Value = clsErp.DbNullString(DataComment)

                            '=== N
                            CmdInsertN.Parameters(0).Value = CurName

                            ' A failed insert is counted and logged with the exception text and
                            ' the row, then rethrown. This ends the whole import, and rows
                            ' committed earlier remain.
                            Try
                                ' All four inserts commit or roll back together, so a file never
                                ' gets a DATA row without its ELECTRODE, EXTRA and NEST rows.
                                TransactionRun(Cnn, CmdInsertD, CmdInsertE, CmdInsertX, CmdInsertN)

                                _iInsert += 1
                                LogWrite("Insert", CurName, OrderNumber, DrawingNumber, PartNumber, ErpDsTmp.DsToString())

                            Catch ex As Exception
                                _iError += 1
                                LogWrite("ErrorInsert", CurName, OrderNumber, DrawingNumber, PartNumber, ex.Message & vbCrLf & ErpDsTmp.DsToString())
                                Throw
                            End Try

                        Else
                            '----------------------------------------------
                            ' B. FILENAME = NCDATA.FILENAME
                            '----------------------------------------------

                            tblData.Clear()
                            ' The row is reloaded for each file. Clear on the line above keeps
                            ' Rows(0) pointing to this file's record and not a previous one.
                            CmdData.Parameters(0).Value = CurName
                            tblData.Load(CmdData.ExecuteReader)
                            ' The count above guarantees at least one row. If several rows match,
                            ' only the first is used.
                            drD = tblData.Rows(0)

                            DbOrderNumber = drD("OrderNumber").ToString
                            DbProjectNumber = drD("ProjectNumber").ToString
                            DbName = drD("Name").ToString
                            DbDrawingNumber = drD("DrawingNumber").ToString
                            DbPartNumber = drD("PartNumber").ToString
                            DbText01 = drD("Text01").ToString
                            DbMemo01 = drD("Memo01").ToString

                            ' Restores the stored history so the new entry is appended to it and
                            ' the comparisons see earlier imports.
                            AdditionalData.DsFromString(DbMemo01)

                            intUpdateMode = 0
                            ' Example: a history with 2 entries gives the new entry number 3.
                            iRow = AdditionalData.Tables(0).Rows.Count + 1
                            ' No earlier entry has this order, file, drawing and part combination,
                            ' so the row is treated as new content: DataType becomes 1 and a full
                            ' update follows. FilterValue doubles quotes, so O'Neil becomes
                            ' O''Neil inside the filter literal.
                            If AdditionalData.Tables(0).Select(String.Format("F2='{0}' AND F5='{1}' AND F6_3='{2}' AND F6_4='{3}'", FilterValue(OrderNumber), FilterValue(CurName), FilterValue(DrawingNumber), FilterValue(PartNumber))).Count = 0 Then
                                '--------------------------------------------------
                                ' Add
                                '--------------------------------------------------
                                DataType = 1
                                AdditionalData.Tables(0).Rows.Add(iRow, DatNow, clsErp.DbNullDateTime(CreateDate), OrderNumber, Adresstext, QuantityTarget, CurName, F6, FarbenNr, ElektrodenNr, clsErp.DbNullDateTime(AdditiveTo), ProjectNumber, DataName, DrawingNumber, PartNumber, Text01)
                                AdditionalData.AcceptChanges()
                                DataComment = AdditionalData.DsToString()
                                intUpdateMode = 1
                            ElseIf AdditionalData.Tables(0).Select(String.Format("F1{0} AND F2='{1}' AND F3='{2}' AND F4='{3}' AND F5='{4}' AND F6='{5}' AND F7='{6}' AND F8='{7}' AND F9{8} AND F6_1='{9}' AND F6_2='{10}' AND F6_3='{11}' AND F6_4='{12}' AND F6_5='{13}'", clsErp.DbNullDateTime2(CreateDate).ToString, FilterValue(OrderNumber), FilterValue(Adresstext), QuantityTarget, FilterValue(CurName), FilterValue(F6), FarbenNr, ElektrodenNr, clsErp.DbNullDateTime2(AdditiveTo).ToString, FilterValue(ProjectNumber), FilterValue(DataName), FilterValue(DrawingNumber), FilterValue(PartNumber), FilterValue(Text01))).Count = 0 Then
                                '--------------------------------------------------
                                ' Update
                                '--------------------------------------------------
                                AdditionalData.Tables(0).Rows.Add(iRow, DatNow, clsErp.DbNullDateTime(CreateDate), OrderNumber, Adresstext, QuantityTarget, CurName, F6, FarbenNr, ElektrodenNr, clsErp.DbNullDateTime(AdditiveTo), ProjectNumber, DataName, DrawingNumber, PartNumber, Text01)
                                ' Reached when some entry shares the key but none matches every
                                ' field, so a new entry records the changed version. When every
                                ' field matches an entry, the mode stays 0 and the row is counted
                                ' as equal.
                                AdditionalData.AcceptChanges()
                                DataComment = AdditionalData.DsToString()
                                ' If the key fields equal the record's current DATA values, a full
                                ' update keeps the stored Integer01 as DataType. Otherwise only
                                ' the history is written, so DATA keeps its current order, drawing
                                ' and part.
                                If OrderNumber = DbOrderNumber And _
                                DrawingNumber = DbDrawingNumber And _
                                PartNumber = DbPartNumber Then
                                    DataType = CShort(drD("Integer01"))
                                    intUpdateMode = 1 'Update
                                Else
                                    intUpdateMode = 2 'Update Erp
                                End If
                            End If

                            ' Mode 1 covers both the new-key case above and the changed version of
                            ' the current key.
                            If intUpdateMode = 1 Then
                                '----------------------------------------------
                                ' Update
                                '----------------------------------------------
                                CmdUpdateD.Parameters(0).Value = clsErp.DbNullString(Adresstext)
                                ' As on insert, DATA.DataComment receives the raw column 5 text,
                                ' and the history goes to EXTRA.Memo01.
                                CmdUpdateD.Parameters(1).Value = clsErp.DbNullString(F6)
                                CmdUpdateD.Parameters(2).Value = clsErp.DbNullString(DrawingNumber)
                                CmdUpdateD.Parameters(3).Value = clsDbPf.GetDateTime(DatNow)
                                CmdUpdateD.Parameters(4).Value = clsErp.DbNullString(DataName)
                                CmdUpdateD.Parameters(5).Value = clsErp.DbNullString(OrderNumber)
                                CmdUpdateD.Parameters(6).Value = clsErp.DbNullString(PartNumber)
                                CmdUpdateD.Parameters(7).Value = clsErp.DbNullString(DBaseAuthor)
                                CmdUpdateD.Parameters(8).Value = clsErp.DbNullString(ProjectNumber)
                                CmdUpdateD.Parameters(9).Value = CurName

                                CmdUpdateX.Parameters(0).Value = clsErp.DbNullDateTime(CreateDate)
                                CmdUpdateX.Parameters(1).Value = clsErp.DbNullDateTime(AdditiveTo)
                                ' 1 when the key combination was new, otherwise the Integer01
                                ' already stored for the record.
                                CmdUpdateX.Parameters(2).Value = DataType
                                CmdUpdateX.Parameters(3).Value = QuantityTarget
                                CmdUpdateX.Parameters(4).Value = FarbenNr
                                CmdUpdateX.Parameters(5).Value = ElektrodenNr
                                CmdUpdateX.Parameters(6).Value = clsErp.DbNullString(Text01)
                                CmdUpdateX.Parameters(7).Value = clsErp.DbNullString(DataComment)
                                CmdUpdateX.Parameters(8).Value = CurName

                                Try
                                    ' The null E and N commands are skipped, so only DATA and
                                    ' EXTRA change, inside one transaction.
                                    TransactionRun(Cnn, CmdUpdateD, CmdUpdateE, CmdUpdateX, CmdUpdateN)

                                    ' Counted and logged only after the commit succeeds. On
                                    ' failure the error counter goes up and the exception ends the
                                    ' import.
                                    _iUpdate += 1
                                    LogWrite("Update", CurName, OrderNumber, DrawingNumber, PartNumber, ErpDsTmp.DsToString())

                                Catch ex As Exception
                                    _iError += 1
                                    LogWrite("ErrorUpdate", CurName, OrderNumber, DrawingNumber, PartNumber, ex.Message & vbCrLf & ErpDsTmp.DsToString)
                                    Throw
                                End Try

                            ElseIf intUpdateMode = 2 Then
                                '----------------------------------------------
                                ' Update Erp
                                '----------------------------------------------
                                CmdUpdateXErp.Parameters(0).Value = clsErp.DbNullString(DataComment)
                                ' The file name fills the WHERE parameter. Only Memo01 changes, so
                                ' DATA and the other EXTRA fields keep their values.
                                CmdUpdateXErp.Parameters(1).Value = CurName

                                Try
                                    ' Only the EXTRA history update runs, still inside its own
                                    ' transaction.
                                    TransactionRun(Cnn, Nothing, Nothing, CmdUpdateXErp, Nothing)

                                    ' History-only writes are counted with full updates and logged
                                    ' under a separate status, "UpdateErp".
                                    _iUpdate += 1
                                    LogWrite("UpdateErp", CurName, OrderNumber, DrawingNumber, PartNumber, ErpDsTmp.DsToString())

                                Catch ex As Exception
                                    _iError += 1
                                    LogWrite("ErrorUpdateErp", CurName, OrderNumber, DrawingNumber, PartNumber, ex.Message & vbCrLf & ErpDsTmp.DsToString)
                                    Throw
                                End Try

                            Else
                                ' Nothing is written to the database, but the row is still logged
                                ' and counted.
                                _iEqual += 1
                                LogWrite("Equal", CurName, OrderNumber, DrawingNumber, PartNumber, ErpDsTmp.DsToString())
                            End If
                        End If


                        iAll += 1
                        ' The "next" tag makes ProgressChanged copy iAll into _i, which Timer1
                        ' then paints.
                        bgw.ReportProgress(iAll, "next")  'Progressbar


                        ' Checked only between rows, after the current row's transaction
                        ' committed. Setting e.Cancel makes RunWorkerCompleted report Cancelled
                        ' instead of Completed.
                        If bgw.CancellationPending = True Then
                            e.Cancel = True
                            Exit For
                        End If
                    Next
                    '===========


                Finally
                    ' Runs on success, cancel and exception alike, so the connection never stays
                    ' open after DoWork ends.
                    If Cnn.State <> ConnectionState.Closed Then Cnn.Close()
                End Try

            End If
            '=== Hauptprogramm END ===

        Catch ex As Exception
            ' Rethrows unchanged, so RunWorkerCompleted receives the original exception in
            ' e.Error.
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Makes a value usable inside a quoted DataTable.Select literal: Nothing becomes empty and
    ''' each single quote is doubled, for example a'b becomes a''b.
    ''' </summary>
    Private Shared Function FilterValue(ByVal s As String) As String
        Return If(s, String.Empty).Replace("'", "''")
    End Function

    ''' <summary>
    ''' Runs the non-null commands in the order D, E, X, N inside one ReadCommitted transaction and
    ''' commits only after all of them succeed. Any failure rolls back and rethrows to the caller,
    ''' which counts and logs it.
    ''' </summary>
    Private Sub TransactionRun(ByVal dbCnn As DbConnection, ByVal cmdD As DbCommand, ByVal cmdE As DbCommand, _
                               ByVal cmdX As DbCommand, ByVal cmdN As DbCommand)

        Dim dbTrans As DbTransaction = dbCnn.BeginTransaction(IsolationLevel.ReadCommitted)
        Try
            If cmdD IsNot Nothing Then
                ' The command objects are reused for every row, so each call must attach them to
                ' the new transaction before running them.
                cmdD.Transaction = dbTrans
                cmdD.ExecuteNonQuery()
            End If
            If cmdE IsNot Nothing Then
                cmdE.Transaction = dbTrans
                cmdE.ExecuteNonQuery()
            End If
            If cmdX IsNot Nothing Then
                cmdX.Transaction = dbTrans
                cmdX.ExecuteNonQuery()
            End If
            If cmdN IsNot Nothing Then
                cmdN.Transaction = dbTrans
                cmdN.ExecuteNonQuery()
            End If
            dbTrans.Commit()
        Catch ex As Exception
            ' A failed rollback is ignored, so the exception from the command is still the one
            ' that reaches the caller.
            Try
                dbTrans.Rollback()
            Catch ex2 As Exception
            End Try
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the UI thread after DoWork ends. It picks one of three outcomes, reports it, then
    ''' saves the log, refreshes the parent and schedules the close.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        Try
            Me.UseWaitCursor = False
            Timer1.Stop()
            _sw.Stop()

            ' Cancelled is tested first, and DoWork sets it only when it leaves the loop without
            ' an exception.
            If e.Cancelled = True Then
                ' Abbruch
                '1+If language resource missing then missing resource text = {0} replaced with key name
                _Msg = clsGlobal.RmI.GetString("frmImport_Status_Cancel", "CANCELED {0,7} / {1} |TIME: {2,7} ms |INSERTED: {3,4}|UPDATED: {4,4}|EQUAL: {5,4}|ERROR: {6,4}", _i, _c, _sw.ElapsedMilliseconds, _iInsert, _iUpdate, _iEqual, _iError)
                ' Each "|" becomes a line break in the box. With _i=12 and _c=40 the first line
                ' reads "CANCELED      12 / 40 ", the count padded to 7 characters.
                MsgBox(_Msg.Replace("|", vbLf), MsgBoxStyle.Information)
                LogWrite("Cancel", "", "", "", "", _Msg)
            ElseIf e.Error IsNot Nothing Then
                ' Fehler
                If _iErrorStatus = 1 Then '1 Fehlermeldung durch frmImport
                    ' Checking failures such as a bad file or an unknown machine show only their
                    ' own message, without counters.
                    _Msg = e.Error.Message
                    MsgBox(_Msg, MsgBoxStyle.Critical)
                    LogWrite("Error", "", "", "", "", _Msg)
                Else
                    '1+If language resource missing then missing resource text = {0} replaced with key name
                    _Msg = clsGlobal.RmI.GetString("frmImport_Status_Error", "ERROR {0,7} / {1} |TIME: {2,7} ms |INSERTED: {3,4}|UPDATED: {4,4}|EQUAL: {5,4}|ERROR: {6,4}", _i, _c, _sw.ElapsedMilliseconds, _iInsert, _iUpdate, _iEqual, _iError) & vbCrLf & e.Error.Message
                    ' Other errors show the counters followed by the exception message, so the
                    ' user sees how many rows were committed before the failure.
                    MsgBox(_Msg.Replace("|", vbLf), MsgBoxStyle.Critical)
                    LogWrite("Error", "", "", "", "", _Msg)
                End If
            Else
                '1+If language resource missing then missing resource text = {0} replaced with key name
                _Msg = clsGlobal.RmI.GetString("frmImport_Status_Completed", "COMPLETED {0,7} / {1} |TIME: {2,7} ms |INSERTED: {3,4}|UPDATED: {4,4}|EQUAL: {5,4}|ERROR: {6,4}", _i, _c, _sw.ElapsedMilliseconds, _iInsert, _iUpdate, _iEqual, _iError)
                MsgBox(_Msg.Replace("|", vbLf), MsgBoxStyle.Information)
                LogWrite("Completed", "", "", "", "", _Msg)
            End If

            ' Also calls StatusText, so the final _i and the closing message stay in the status
            ' bar until Timer2 closes the form.
            StatusText(_Msg)

            ' Runs only when a log directory was configured. The workbook is copied next to the
            ' log with the log's name and the workbook's extension, for example name.log and
            ' name.xls, overwriting any file of that name.
            If clsGlobal.LogFile.Length > 0 Then
                clsGlobal.LogDs.DataSave(clsGlobal.LogFile)
                If IO.File.Exists(_XlsFile) Then
                    Dim strExtension As String = IO.Path.GetExtension(_XlsFile)
                    Dim LogFileXls As String = IO.Path.ChangeExtension(clsGlobal.LogFile, strExtension)
                    IO.File.Copy(_XlsFile, LogFileXls, True)
                End If

            End If

            ' Runs after every outcome, including cancel and error, because rows may have been
            ' committed before the worker stopped.
            myPlugin.Parent.DataRowsRefresh()

            ' Closes the dialog through Timer2 about 100 ms later, after the message box has been
            ' dismissed.
            Timer2.Start()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try

    End Sub

    ''' <summary>
    ''' Repaints the status from _i, _c and the stopwatch every 100 ms while the worker runs.
    ''' Exceptions are ignored so a failed repaint never stops the timer.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Try
            _Msg = clsGlobal.RmI.GetString("frmImport_Status_Load", "{0,7} / {1} | {2,7} ms | ...", _i, _c, _sw.ElapsedMilliseconds)
            StatusText(_Msg)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        Try
            ' Stopped first so the tick closes the form only once.
            Timer2.Stop()
            Me.DialogResult = _DialogResult
            Me.Close()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Value is assigned before the label text. A value above the bar's Maximum throws, the
    ''' exception is swallowed, and the label keeps its old text for that call.
    ''' </summary>
    Private Sub StatusText(ByVal strText As String)
        Try
            ProgressBar1.Value = _i
            ToolStripStatusLabel1.Text = strText
            StatusStrip1.Refresh()
        Catch ex As Exception
        End Try
    End Sub

    Private Sub frmImport_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' Escape behaves like the cancel button.
        If e.KeyCode = Keys.Escape Then
            BgwCancel()
        End If
    End Sub

    ''' <summary>
    ''' While the import runs this only requests cancellation and disables the button so the request
    ''' is not repeated. When idle it closes the form, which the Closing handler then allows.
    ''' </summary>
    Private Sub BgwCancel()
        If BackgroundWorker1.IsBusy Then
            BackgroundWorker1.CancelAsync()
            Cancel_Button.Enabled = False
        Else
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Runs on the UI thread. The "max" tag sets the total and resets the bar; any other tag sets
    ''' the handled-row count. A missing UserState throws here and is ignored.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        Try
            Dim strTmp As String = e.UserState.ToString
            If strTmp = "max" Then
                _c = e.ProgressPercentage
                With ProgressBar1
                    .Value = 0
                    .Maximum = _c
                End With
            Else
                _i = e.ProgressPercentage
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Appends one row to the run's log dataset. LogId increases with each call, and every row
    ''' carries the run time _dat rather than the moment of the call.
    ''' </summary>
    Private Sub LogWrite(ByVal Status As String, ByVal Filename As String, ByVal Ordernumber As String, ByVal DrawingNumber As String, ByVal Partnumber As String, ByVal Info As String)
        Try
            clsGlobal.LogId += 1

            ' AcceptChanges on the new row leaves it marked unchanged.
            clsGlobal.LogDs.Tables(0).Rows.Add(clsGlobal.LogId, _dat, Status, Filename, Ordernumber, DrawingNumber, Partnumber, Info).AcceptChanges()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub


#End Region ' BackgroundWorker1

End Class
