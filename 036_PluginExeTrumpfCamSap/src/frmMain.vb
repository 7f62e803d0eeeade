' Runs a one-shot import form that turns pairs of ready (.rdy) and XML files from an import folder
' into new numbered records in the DATA, ELECTRODE, NEST and EXTRA tables, then runs an external
' command once per configured machine to produce job and NC files. A timer started in Load reads
' the settings and the command line, then either shows the settings dialog or starts the
' background worker. DoWork runs optional sample creation, DsImport and DsRemove in that order,
' and the form closes when the worker ends. DsImport loads shared schema and machine tables into
' fields and hands each file to DsImportSub. DsImportSub fills a placeholder dictionary from the
' file name and XML, builds the insert parameters and the external parameter file from it, and
' records each outcome in Status rows, the EXTRA status column and nest comments. The buttons only
' set the shared _Action flag, which the worker loops poll between steps.
Imports System.Collections.ObjectModel
Imports System.Data.Common
Imports System.IO
Imports System.Reflection
Imports System.Xml
Imports GalsaRen
Imports MelneNor
Imports JalleLia
Imports BrariTro
Imports MelneNorIniFile
Imports EvteVik
Imports GalbeVex
Imports MelneNorResources
Imports MelneNorSettings
Imports PluginExeTrumpfCamSap.My.Resources

Public Class frmMain


  '------------------------------------------------------------------------------------------
  Private _Hwnd As IntPtr = IntPtr.Zero
  ''' <summary>
  ''' Raw command line as returned by Command(), kept so Timer1_Tick can parse it into name/value
  ''' pairs.
  ''' </summary>
  Private _Command As String = String.Empty
  ''' <summary>
  ''' Value of the "cmd" argument; "settings" in any case switches the run to the settings dialog
  ''' instead of an import.
  ''' </summary>
  Private _Cmd As String = ""
  ''' <summary>
  ''' Shared between the UI thread and the worker. 0 means keep going, 1 means Button1 asked to stop
  ''' and the worker must ask the user before it continues, and 2 means cancel, which every worker
  ''' loop checks so it can leave early.
  ''' </summary>
  Private _Action As Integer = 0
  '------------------------------------------------------------------------------------------
  Private _dbDc As BrariTroCls = Nothing
  ''' <summary>
  ''' Connection source for the Status table, read from the separate DcCnnStatus setting, so status
  ''' rows can go to a different database than the job data.
  ''' </summary>
  Private _dbDcStatus As BrariTroCls = Nothing
  '------------------------------------------------------------------------------------------
  Private _Country As String = "049"
  ''' <summary>
  ''' Dictionary key whose value is the confirmation number that is checked for duplicates and
  ''' written to the Status table. DsImport fills it from the RNR setting and falls back to
  ''' "$(LT_VORGANG\CONF_NO)", the key XmlReadNodeToDic produces for a CONF_NO element inside an
  ''' LT_VORGANG item.
  ''' </summary>
  Private _RNR As String = ""
  '------------------------------------------------------------------------------------------
  Private _TestCmd As String = ""
  ''' <summary>
  ''' Optional text from the Kbf setting. When it is non-empty, it is written to CamSap.kbf in the
  ''' Temp folder and that path is appended to each machine command after -k.
  ''' </summary>
  Private _TestKbf As String = ""
  '------------------------------------------------------------------------------------------
  Private Const _iFnMin As Long = 2000
  Private Const _iFnMax As Long = 7999
  '------------------------------------------------------------------------------------------
  Private _dtD As DataTable = Nothing
  Private _dtE As DataTable = Nothing
  Private _dtX As DataTable = Nothing
  Private _dtN As DataTable = Nothing
  ''' <summary>
  ''' Machines with Machineextra01 &gt;= 1, keyed on MACHINE so DsImportSub and DsRemoveSub can
  ''' Rows.Find the row for a machine name and hand it to CamData.
  ''' </summary>
  Private _dtM As DataTable = Nothing
  '------------------------------------------------------------------------------------------
  Private _r1 As Random = New Random()
  Private _r2 As Random = New Random()
  Private _r3 As Random = New Random()
  Private _r4 As Random = New Random()
  Private _r5 As Random = New Random()
  ''' <summary>
  ''' From the SimulationPeps setting. A non-zero value replaces the external command with a random
  ''' dummy .nc file and makes the job-file count include the copied drawing.
  ''' </summary>
  Private _SimulationPeps As Integer = 0
  ''' <summary>
  ''' From the Simulation setting. Above zero, DoWork first creates sample import files; the value 2
  ''' asks for the sample count instead of drawing it at random.
  ''' </summary>
  Private _Simulation As Integer = 0

  '------------------------------------------------------------------------------------------
  Private Enum enumNumberDecimalSeparator
    ndsDefault = 0
    ndsDot = 1
    ndsComma = 2
  End Enum

  '------------------------------------------------------------------------------------------
  Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    ' Refusing to close while the worker runs keeps the form and its controls alive for
    ' ProgressChanged and RunWorkerCompleted. RunWorkerCompleted closes the form once IsBusy is
    ' false, and that close goes through.
    Try
      Timer2.Stop()
      If BackgroundWorker1.IsBusy Then
        e.Cancel = True
      End If
    Catch ex As Exception
      TxtFile.LogWrite(LogFile, "Error Method: " & GetMethod() & vbCrLf & ex.ToString & vbCrLf)
    End Try
  End Sub

  '------------------------------------------------------------------------------------------
  Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    ' Load only prepares the window and the logs. Timer1 fires after Load has returned, so the
    ' form is displayed before settings are read and work starts.
    Try
      ' Pfad der INI-Datei festlegen
      StACam = New MelneNorSettings.MelneNorSettings(AllUserSettingsFileCam)
      ' The culture is applied before any resource string is read, so the window texts below come
      ' from the chosen language.
      InitCulture()
      LayoutSave = StACam("LayoutSave", True)
      ' Fenster
      Me.Icon = My.Resources.icPlugin
      Me.Text = My.Resources.frmMain_Text
      Me.Button1.Text = My.Resources.frmMain_Button1_Text
      Me.Button2.Text = My.Resources.frmMain_Button2_Text
      '------------------------------------------------------------------------------------------
      ToolStripStatusLabel1.Text = ""
      ToolStripStatusLabel2.Text = ""
      '------------------------------------------------------------------------------------------
      Button1.Enabled = False
      Button2.Enabled = False
      '------------------------------------------------------------------------------------------
      LogFile = PathCombine(EvteVik.ComDocsAppDir, My.Application.Info.AssemblyName & "_" & Now.ToString("yyMMdd") & ".log")
      LogFileDebug = PathCombine(EvteVik.ComDocsAppDir, My.Application.Info.AssemblyName & "_" & Now.ToString("yyMMddHHmmss") & ".log")
      '------------------------------------------------------------------------------------------
      With BackgroundWorker1
        ' Progress reports drive the status bar. Cancellation support is switched on, but the
        ' worker loops read _Action rather than CancellationPending.
        .WorkerReportsProgress = True
        .WorkerSupportsCancellation = True
      End With
      '------------------------------------------------------------------------------------------
      With Timer1
        ' A 100 ms delay that Timer1_Tick turns into a single tick by stopping the timer first.
        .Stop()
        .Interval = 100
        .Start()
      End With
    Catch ex As Exception
      TxtFile.LogWrite(LogFile, "Error Method: " & GetMethod() & vbCrLf & ex.ToString & vbCrLf)
      ' A failure here closes the form without starting any work.
      Me.Close()
    End Try
  End Sub

  '------------------------------------------------------------------------------------------
  Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
    Try
      ' Stopped first so that message processing in the modal settings dialog further down cannot
      ' trigger a second tick.
      Timer1.Stop()
      '------------------------------------------------------------------------------------------
      IniFile = PathCombine(EvteVik.ComDocsAppDir, My.Application.Info.AssemblyName & ".ini")
      StA = New MelneNorSettings.MelneNorSettings(AllUserSettingsFile)
      StU = New MelneNorSettings.MelneNorSettings(UserSettingsFile)
      ' Defaults are applied to StA before the CAM overrides below, so the overrides win.
      SettingsDefault(StA)
      ' CamSap OverRide
      If File.Exists(AllUserSettingsFileCam) Then
        StACam = New MelneNorSettings.MelneNorSettings(AllUserSettingsFileCam)
        Dim bChg As Boolean = False
        Dim s1 As String = StACam("DcCnn", "")
        Dim s2 As String = StA("DcCnn", "")
        If s1.ToLower <> s2.ToLower Then
          StA("DcCnn") = s1
          bChg = True
        End If
        Dim i1 As Integer = StACam("FileSearchDepth", -1)
        Dim i2 As Integer = StA("FileSearchDepth", -1)
        If i1 <> i2 Then
          StA("FileSearchDepth") = i1
          bChg = True
        End If
        Dim f1 As Integer = StACam("FileSearchMode", EvteVik.enumFileSearchMode.None)
        Dim f2 As Integer = StA("FileSearchMode", EvteVik.enumFileSearchMode.None)
        If f1 <> f2 Then
          StA("FileSearchMode") = f1
          bChg = True
        End If
        If bChg Then
          StA.Save()
        End If
      End If
      '------------------------------------------------------------------------------------------
      _Command = Command()
      ' Parse the command line arguments.
      Dim dicArgument As Dictionary(Of String, String) = MelneNor.Common.GetCommandLineArgs(_Command)
      If dicArgument.ContainsKey("hwnd") Then
        ' The text is converted to a number and then to IntPtr for WindowWrapper.
        _Hwnd = CLng(dicArgument("hwnd"))
      End If
      If dicArgument.ContainsKey("cmd") Then
        _Cmd = dicArgument("cmd")
      End If

      '------------------------------------------------------------------------------------------
      If _Cmd.ToLower = "settings" Then
        StA.Save()
        ' Rm and LocalizedGlobal.RmE are assigned before dlgSettings is created.
        Rm = New MelneNorResourceManager(EvteVik.AsmName & ".Resources", EvteVik.ResDir, False)
        LocalizedGlobal.RmE = Rm
        Dim dlg As dlgSettings = New dlgSettings()
        'Das Formular wird als modaler Dialog angezeigt.
        dlg.ShowDialog(New WindowWrapper(_Hwnd))
        StU.Save()
        Me.Close()
        Exit Sub
      End If

      '------------------------------------------------------------------------------------------
      Dim sLogDir As String = StA("LogDir", "")
      sLogDir = EvteVik.PathReplacePlaceholder(sLogDir)
      CheckDir(sLogDir)
      If sLogDir.Length > 0 AndAlso IO.Directory.Exists(sLogDir) Then
        LogFile = PathCombine(sLogDir, My.Application.Info.AssemblyName & "_" & Now.ToString("yyMMdd") & ".log")
        LogFileDebug = PathCombine(sLogDir, My.Application.Info.AssemblyName & "__" & Now.ToString("yyMMddHHmmss") & ".log")
      End If

      '------------------------------------------------------------------------------------------
      _SimulationPeps = StA("SimulationPeps", 0)
      '------------------------------------------------------------------------------------------
      _Simulation = StA("Simulation", 0)

      '------------------------------------------------------------------------------------------
      ToolStripStatusLabel1.Text = "Start"
      ProgressBar1.Maximum = 100
      ' Starts DoWork on a worker thread. RunWorkerCompleted closes the form when the work ends.
      BackgroundWorker1.RunWorkerAsync()
      '------------------------------------------------------------------------------------------
      With Timer2
        .Stop()
        .Interval = 300
        .Start()
      End With

    Catch ex As Exception
      ' An error here requests a close; if the worker has already started, FormClosing cancels
      ' that close and RunWorkerCompleted closes the form later.
      TxtFile.LogWrite(LogFile, "Error Method: " & GetMethod() & vbCrLf & ex.ToString & vbCrLf)
      Me.Close()
    End Try
  End Sub

  '------------------------------------------------------------------------------------------
  Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
    Try
      ' Parameter aus Datenbank/Datei ermitteln
      If _Simulation > 0 AndAlso _Action = 0 Then
        SimulationCreateSamples()
      End If
      ' The result of DsImport is ignored, so DsRemove also runs when there were no ready files or
      ' the import failed.
      If _Action = 0 Then
        DsImport()
      End If
      ' Action = 2 => Cancel
      If _Action = 0 Then
        DsRemove()
      End If
    Catch ex As Exception
      TxtFile.LogWrite(LogFile, "Error Method: " & GetMethod() & vbCrLf & ex.ToString & vbCrLf)
    End Try
  End Sub

  '------------------------------------------------------------------------------------------
  Private Sub BackgroundWorker1_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
    Try
      ' Codes come in groups per phase. 11, 41 and 51 start the import, simulation and removal
      ' phases and reset the bar with the step count in UserState, using at least 1. 21 and 61 set
      ' the detail text, and 31 and 71 advance the bar by one step.
      If e.ProgressPercentage = 11 Then
        ToolStripStatusLabel1.Text = My.Resources.Msg_Import01
        ProgressBar1.Value = 0
        ProgressBar1.Minimum = 0
        ' Val reads the leading number of UserState's text form; the senders pass their counts
        ' plus one.
        Dim i As Integer = Val(e.UserState)
        If i < 1 Then i = 1
        ProgressBar1.Maximum = i
        ToolStripStatusLabel2.Text = ""
      ElseIf e.ProgressPercentage = 21 Then
        ToolStripStatusLabel2.Text = e.UserState.ToString
      ElseIf e.ProgressPercentage = 31 Then
        ' The cap keeps Value within Maximum, because each phase sends one more step report after
        ' its loop.
        If ProgressBar1.Value < ProgressBar1.Maximum Then
          ProgressBar1.Value += 1
        End If
      ElseIf e.ProgressPercentage = 41 Then
        ToolStripStatusLabel1.Text = My.Resources.Msg_Simulation01
        ProgressBar1.Value = 0
        ProgressBar1.Minimum = 0
        Dim i As Integer = Val(e.UserState)
        If i < 1 Then i = 1
        ProgressBar1.Maximum = i
        ToolStripStatusLabel2.Text = ""
      ElseIf e.ProgressPercentage = 51 Then
        ToolStripStatusLabel1.Text = My.Resources.Msg_Remove01
        ProgressBar1.Value = 0
        ProgressBar1.Minimum = 0
        Dim i As Integer = Val(e.UserState)
        If i < 1 Then i = 1
        ProgressBar1.Maximum = i
        ToolStripStatusLabel2.Text = ""
      ElseIf e.ProgressPercentage = 61 Then
        ToolStripStatusLabel2.Text = e.UserState.ToString
      ElseIf e.ProgressPercentage = 71 Then
        If ProgressBar1.Value < ProgressBar1.Maximum Then
          ProgressBar1.Value += 1
        End If
      End If
      ' Refresh repaints the bars at once instead of waiting for the next paint cycle.
      StatusStrip1.Refresh()
      StatusStrip2.Refresh()
      ProgressBar1.Refresh()
    Catch ex As Exception
      TxtFile.LogWrite(LogFile, "Error Method: " & GetMethod() & vbCrLf & ex.ToString & vbCrLf)
    End Try
  End Sub

  '------------------------------------------------------------------------------------------
  Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
    Try
      ' DoWork catches its own errors, so this runs after every run. IsBusy is already false here,
      ' so the close is not cancelled by FormClosing.
      ToolStripStatusLabel2.Text = My.Resources.Msg_Finish
      Me.Close()
    Catch ex As Exception
      TxtFile.LogWrite(LogFile, "Error Method: " & GetMethod() & vbCrLf & ex.ToString & vbCrLf)
    End Try
  End Sub

  '------------------------------------------------------------------------------------------
  Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
    Try
      ' Only a running worker takes the request. DsImportSub, DsRemove, DsRemove2 and
      ' SimulationCreateSamples see 1 at their next check and ask the user: OK resets the flag to
      ' 0, Cancel turns it into 2.
      If BackgroundWorker1.IsBusy Then
        _Action = 1
      End If
    Catch ex As Exception

    End Try
  End Sub

  '------------------------------------------------------------------------------------------
  Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
    Try
      ' Cancel: the worker loops leave at their next check, and DoWork skips its remaining steps.
      If BackgroundWorker1.IsBusy Then
        _Action = 2
      End If
    Catch ex As Exception

    End Try
  End Sub
  
  '------------------------------------------------------------------------------------------
  Private Function DsImport() As Boolean
    ' Reads all settings, opens both connections, loads the shared tables, frees numbers if needed
    ' and imports each .rdy file. It returns False on missing configuration, no ready files, a
    ' cancel while freeing numbers, or an exception. The Finally closes both connections in every
    ' case.
    Dim dbCnn As DbConnection = Nothing
    Dim dbCnnStatus As DbConnection = Nothing
    Try
      '------------------------------------------------------------------------------------------
      _TestCmd = StA("Cmd", "")
      _TestKbf = StA("Kbf", "")
      '------------------------------------------------------------------------------------------
      _Country = StA("PepsCountry", "044")
      '------------------------------------------------------------------------------------------
      Dim sDirImport As String = StA("FolderPaths", "")
      sDirImport = EvteVik.PathReplacePlaceholder(sDirImport)
      If sDirImport.Length = 0 Then
        TxtFile.LogWrite(LogFile, "Error Method: " & GetMethod() & vbCrLf &
                         "Importverzeichnis fehlt!" & vbCrLf)
        Return (False)
      End If
      If Not CheckDir(sDirImport) Then
        Return (False)
      End If
      '------------------------------------------------------------------------------------------
      Dim sDirJob As String = StA("DirJob", "")
      sDirJob = EvteVik.PathReplacePlaceholder(sDirJob)
      If sDirJob.Length = 0 Then
        TxtFile.LogWrite(LogFile, "Error Method: " & GetMethod() & vbCrLf &
                         "JOB-TEMP-Verzeichnis fehlt!" & vbCrLf)
        Return (False)
      End If
      If Not CheckDir(sDirJob) Then
        Return (False)
      End If
      '------------------------------------------------------------------------------------------
      Dim sDirNc As String = StA("DirNc", "")
      sDirNc = EvteVik.PathReplacePlaceholder(sDirNc)
      If sDirNc.Length = 0 Then
        TxtFile.LogWrite(LogFile, "Error Method: " & GetMethod() & vbCrLf &
                         "NC-TEMP-Verzeichnis fehlt!" & vbCrLf)
        Return (False)
      End If
      If Not CheckDir(sDirNc) Then
        Return (False)
      End If
      '------------------------------------------------------------------------------------------
      Dim sDirMove As String = StA("DirMove", "")
      sDirMove = EvteVik.PathReplacePlaceholder(sDirMove)
      If Not CheckDir(sDirMove) Then
        Return (False)
      End If
      '------------------------------------------------------------------------------------------
      Dim sDirError As String = StA("DirError", "")
      sDirError = EvteVik.PathReplacePlaceholder(sDirError)
      If Not CheckDir(sDirError) Then
        Return (False)
      End If
      '------------------------------------------------------------------------------------------
      Dim bXmlCopy As Boolean = StA("XmlCopy", True)
      '------------------------------------------------------------------------------------------
      _RNR = StA("RNR", "")
      If _RNR.Length = 0 Then
        _RNR = "$(LT_VORGANG\CONF_NO)"
      End If
      '------------------------------------------------------------------------------------------
      Dim lTimeOut As Long = StA("TimeOut", 0)
      Dim lSleep1 As Long = StA("SleepAfterPepsStart", 0)
      If lSleep1 <= 0 Then lSleep1 = 500
      Dim lSleep2 As Long = StA("SleepAfterPepsCmd", 0)
      If lSleep2 <= 0 Then lSleep2 = 100
      '------------------------------------------------------------------------------------------
      ' Datenbank-Verbindung für Job-Daten
      Dim sDcCnn As String = StA("DcCnn", "")
      ' Both connections are created from _dbDc and _dbDcStatus and opened below; DsImportSub and
      ' the Set* helpers receive them ByRef.
      _dbDc = New BrariTroCls(sDcCnn)
      _dbDc.Init()
      dbCnn = _dbDc.Pf.CreateConnection
      dbCnn.ConnectionString = _dbDc.CnnStr
      ' Datenbank-Verbindung für Status-Daten
      Dim sDcCnnStatus As String = StA("DcCnnStatus", "")
      _dbDcStatus = New BrariTroCls(sDcCnnStatus)
      _dbDcStatus.Init()
      dbCnnStatus = _dbDcStatus.Pf.CreateConnection
      dbCnnStatus.ConnectionString = _dbDcStatus.CnnStr

      If dbCnn.State = ConnectionState.Closed Then
        dbCnn.Open()
      End If
      If dbCnnStatus.State = ConnectionState.Closed Then
        dbCnnStatus.Open()
      End If

      ' Sorted list of numbers already taken in the 2000–7999 range. GetNewFilename reads it, and
      ' AddNewFilename extends it after each successful insert.
      Dim iLFnNo As New List(Of Integer)
      Call GetLFnNo(iLFnNo, dbCnn)

      '------------------------------------------------------------------------------------------
      Dim dtmMachine As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
      Dim dbCmd As DbCommand
      dbCmd = dbCnn.CreateCommand
      dbCmd.CommandText = "Select * from Machine Where Machineextra01 >= @Machineextra01 Order By Machineextra01"
      dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Machineextra01", DbType.Int32, 1))
      _dtM = New DataTable
      _dtM.Load(dbCmd.ExecuteReader)
      ' Duplicate machine names throw here or at the Add below, and the Catch of this method then
      ' ends the import.
      _dtM.PrimaryKey = New DataColumn() {_dtM.Columns("MACHINE")}
      For Each dr As DataRow In _dtM.Rows
        dtmMachine.Add(NZ(dr("Machine"), ""), NZ(dr("PepsCall"), ""))
      Next

      '------------------------------------------------------------------------------------------
      dbCmd = Nothing
      dbCmd = dbCnn.CreateCommand
      ' Only the column layout of these four tables matters here; their rows are not read.
      dbCmd.CommandText = "SELECT * FROM DATA WHERE FILENAME IS NULL"
      _dtD = New DataTable
      _dtD.Load(dbCmd.ExecuteReader)
      '------------------------------------------------------------------------------------------
      dbCmd = dbCnn.CreateCommand
      dbCmd.CommandText = "SELECT * FROM ELECTRODE WHERE FILENAME IS NULL"
      _dtE = New DataTable
      _dtE.Load(dbCmd.ExecuteReader)
      '------------------------------------------------------------------------------------------
      dbCmd = dbCnn.CreateCommand
      dbCmd.CommandText = "SELECT * FROM NEST WHERE FILENAME IS NULL"
      _dtN = New DataTable
      _dtN.Load(dbCmd.ExecuteReader)
      '------------------------------------------------------------------------------------------
      dbCmd = dbCnn.CreateCommand
      dbCmd.CommandText = "SELECT * FROM EXTRA WHERE FILENAME IS NULL"
      _dtX = New DataTable
      _dtX.Load(dbCmd.ExecuteReader)

      '------------------------------------------------------------------------------------------
      Dim lstRdyFiles As New List(Of String)
      ' Only top-level .rdy files count, and each one stands for an XML and a drawing with the
      ' same base name. With none found the import returns False, and DoWork goes on to DsRemove.
      lstRdyFiles.AddRange(Directory.GetFiles(sDirImport, "*" & ".rdy", SearchOption.TopDirectoryOnly))
      If lstRdyFiles.Count = 0 Then
        Return (False)
      End If

      '------------------------------------------------------------------------------------------
      Dim iRemoveCount As Integer = StA("RemoveCount", 0)
      Dim iRemoveBuffer As Integer = StA("RemoveBuffer", 0)
      If iRemoveBuffer < 0 Then iRemoveBuffer = 0
      Dim oRemoveStatusValues As ObservableCollection(Of Integer) = StA("RemoveStatusValues", New ObservableCollection(Of Integer))
      '------------------------------------------------------------------------------------------
      Dim iNcDataMax As Integer = 6000
      '------------------------------------------------------------------------------------------
      If iRemoveCount > 0 And oRemoveStatusValues.Count > 0 Then
        If (iLFnNo.Count + lstRdyFiles.Count + iRemoveBuffer) > iNcDataMax Then
          If iRemoveCount < lstRdyFiles.Count Then iRemoveCount = lstRdyFiles.Count
          Call DsRemove2(dbCnn, iRemoveCount, oRemoveStatusValues)
          Call GetLFnNo(iLFnNo, dbCnn)
          ' A cancel chosen during removal also ends the import before any file is processed.
          If _Action = 2 Then
            Return (False)
          End If
        End If
      End If


      '------------------------------------------------------------------------------------------
      Dim lstD As ObservableCollection(Of String) = StA("Values", New ObservableCollection(Of String))
      '------------------------------------------------------------------------------------------
      Dim oDDef As Dictionary(Of String, String) = INIGetDValues(lstD)

      '------------------------------------------------------------------------------------------
      BackgroundWorker1.ReportProgress(11, lstRdyFiles.Count * dtmMachine.Count + 1)
      '------------------------------------------------------------------------------------------
      Dim lPos As Long
      Dim sFileRdy As String, sFileXml As String, sLogMsg As String
      For lPos = 0 To lstRdyFiles.Count - 1
        sFileRdy = lstRdyFiles(lPos)
        sFileXml = System.IO.Path.ChangeExtension(sFileRdy, ".xml")
        ' The message shows a 1-based position, for example "3 of 10", and names the XML derived
        ' from the .rdy.
        sLogMsg = String.Format(My.Resources.Msg_Import02, lPos + 1, lstRdyFiles.Count, sFileXml)
        BackgroundWorker1.ReportProgress(21, sLogMsg)
        ' DsImportSub returns True after a per-file error, because that file has already gone to
        ' the error folder, so the next file is processed. False means a cancel or a failure while
        ' handling an error, and it stops the loop.
        If Not DsImportSub(dbCnn, dbCnnStatus, sFileRdy, sDirJob, sDirNc, sDirMove, sDirError, bXmlCopy, oDDef, iLFnNo, dtmMachine, lTimeOut, lSleep1, lSleep2) Then
          ' Beim Aktions-Fehler abbrechen
          Exit For
        End If
      Next
      BackgroundWorker1.ReportProgress(31, "")
      BackgroundWorker1.ReportProgress(21, "")

      ' True only means the loop ran; individual files may still have failed.
      Return (True)
    Catch ex As Exception
      TxtFile.LogWrite(LogFile, "Error Method: " & GetMethod() & vbCrLf & ex.ToString & vbCrLf)
      Return (False)
    Finally
      ' Both connections are closed whether the import finished, returned early or threw.
      If dbCnn IsNot Nothing AndAlso dbCnn.State <> ConnectionState.Closed Then
        dbCnn.Close()
      End If
      If dbCnnStatus IsNot Nothing AndAlso dbCnnStatus.State <> ConnectionState.Closed Then
        dbCnnStatus.Close()
      End If
    End Try
  End Function

  '------------------------------------------------------------------------------------------
  Private Function CheckDir(sDir As String) As Boolean
    ' An empty path counts as success without touching the disk, which is what makes DirMove and
    ' DirError optional. A failing CreateDirectory is logged and returns False.
    Try
      If sDir.Length > 0 AndAlso Not Directory.Exists(sDir) Then
        Directory.CreateDirectory(sDir)
      End If
      Return (True)
    Catch ex As Exception
      TxtFile.LogWrite(LogFile, "Error Method: " & GetMethod() & vbCrLf & "Directory: " & sDir & vbCrLf & ex.ToString & vbCrLf)
      Return (False)
    End Try
  End Function

  '------------------------------------------------------------------------------------------
  Public Function INIGetDValues(ByRef c As ObservableCollection(Of String)) As Dictionary(Of String, String)
    ' Splits each non-empty entry at its first "=": for "Ordernumber=$(FN_P1)" the key is
    ' "Ordernumber" and the value "$(FN_P1)". An entry without "=" becomes a key with an empty
    ' value. Keys compare without case, and the first occurrence of a key wins.
    Dim dicValues As Dictionary(Of String, String) = New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
    For Each cString As String In c
      If cString.Length > 0 Then
        Dim iPos As Integer = cString.IndexOf("=")
        Dim sKey As String = cString
        Dim sVal As String = ""
        If iPos > -1 Then
          sKey = cString.Substring(0, iPos)
          sVal = cString.Substring(iPos + 1)
        End If
        If Not dicValues.ContainsKey(sKey) Then
          dicValues.Add(sKey, sVal)
        End If
      End If
    Next
    Return (dicValues)
  End Function

  '------------------------------------------------------------------------------------------
  Private Function DsImportSub(ByRef dbCnn As DbConnection, ByRef dbCnnStatus As DbConnection, ByRef sFileRdy As String,
                               ByRef sDirJob As String, ByRef sDirNc As String, ByRef sDirMove As String, ByRef sDirError As String,
                               ByRef bXmlCopy As Boolean,
                               ByRef oDDef As Dictionary(Of String, String),
                               ByRef oLFnNo As List(Of Integer),
                               ByRef oDMachine As Dictionary(Of String, String),
                               ByRef lTimeOut As Long, ByRef lSleep1 As Long, ByRef lSleep2 As Long) As Boolean
    ' Imports one ready file. It builds placeholders, validates the XML, the confirmation number
    ' and the drawing, inserts the four records under a new number, runs each machine's command,
    ' moves the results and sets the final status. Per-file errors are logged, the inputs go to
    ' the error folder, and the method returns True. sErrConfNo and sErrFilename stay empty until
    ' the inserts commit, so the outer Catch marks a record as failed only when one exists.
    Dim sErrConfNo As String = "", sErrFilename As String = ""
    Try
      Dim sLogMsg As String = ""
      ' interne Variablen
      Dim strCmd As String = "", vCmd() As String
      Dim lNr As Long, strKey As String, i As Long
      Dim sSql As String, sCmd As String, dbErr As Exception
      Dim strSql As String
      Dim dbCmd As DbCommand = Nothing
      Dim dbTbl As DataTable = Nothing
      ' Laufvariablen für Parameter
      Dim strMachine As String = "", sTestCmd As String = ""
      Dim sLogComment As String = "", sParameterFile As String = "", sStatusFile As String = ""
      Dim nCmd As Integer = 0, sCmdErr As String = ""
      ' Files
      Dim lstFiles As List(Of String)
      Dim sFileDummy As String, sParamKey As String
      ' Parameter für die Dateinamen
      Dim sExt As String, sFileNameNew As String
      Dim sDxfExt As String, sVdmExt As String, sCmdExt As String, sIniExt As String, sDatExt As String
      Dim oCamData As CamData = Nothing
      '------------------------------------------------------------------------------------------
      If _Action = 1 Then
        If MyMsgBox.Show(My.Resources.Msg_Stop,
                               Microsoft.VisualBasic.MsgBoxStyle.OkCancel Or
                               Microsoft.VisualBasic.MsgBoxStyle.Question,
                               My.Resources.Msg_Question) = MsgBoxResult.Ok Then
          _Action = 0
        Else
          _Action = 2
        End If
      End If
      ' Action = 2 => Cancel
      If _Action = 2 Then
        Return (False)
      End If

      '------------------------------------------------------------------------------------------
      ' Vorbereitungen für Cam-Jobs
      sExt = "xml"
      sDxfExt = "dxf"
      sVdmExt = "vdm"
      sCmdExt = "cmd"
      sIniExt = "ini"
      sDatExt = "dat"

      '------------------------------------------------------------------------------------------
      Dim oDVal As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
      strKey = "$(DirJob)"
      If Not oDVal.ContainsKey(strKey) Then
        oDVal.Add(strKey, sDirJob)
      End If
      '----
      strKey = "$(DirNc)"
      If Not oDVal.ContainsKey(strKey) Then
        oDVal.Add(strKey, sDirNc)
      End If
      '----
      strKey = "$(Dir)"
      If Not oDVal.ContainsKey(strKey) Then
        oDVal.Add(strKey, IO.Path.GetDirectoryName(sFileRdy))
      End If

      '-------------------------------------------------------------------------------------
      ' Partnummer ermitteln
      strKey = "$(FN)"
      If Not oDVal.ContainsKey(strKey) Then
        sFileNameNew = Path.GetFileNameWithoutExtension(sFileRdy)
        oDVal.Add(strKey, sFileNameNew)
        '----
        vCmd = sFileNameNew.Split("-"c)
        For i = vCmd.GetLowerBound(0) To vCmd.GetUpperBound(0)
          strKey = "$(FN_P" & (i + 1) & ")"
          If Not oDVal.ContainsKey(strKey) Then
            oDVal.Add(strKey, Trim(vCmd(i)))
          End If
        Next
      End If

      '------------------------------------------------------------------------------------------
      Dim sFileXml As String = Path.GetDirectoryName(sFileRdy) & "\" & IO.Path.GetFileNameWithoutExtension(sFileRdy) & "." & sExt
      If Not File.Exists(sFileXml) Then
        sLogMsg = "Error Method: " & GetMethod() & vbCrLf &
                  String.Format("XML-Datei fehlt!") & vbCrLf &
                  String.Format("RDY-Datei: {0}", sFileRdy) & vbCrLf
        TxtFile.LogWrite(LogFile, sLogMsg)
        SetDirError(sLogMsg, sDirError, sFileRdy, "", "")
        Return (True)
      End If

      '------------------------------------------------------------------------------------------
      XmlSapToCamRead(sFileXml, oDVal)

      '------------------------------------------------------------------------------------------
      Dim sConfNo As String = ""
      Dim bError As Boolean = False
      ' The confirmation number is the value of the placeholder named by _RNR. Without it the file
      ' cannot be tracked, so it goes to the error folder and no Status row is written.
      If oDVal.ContainsKey(_RNR) Then
        sConfNo = oDVal.Item(_RNR)
      End If
      If sConfNo.Length = 0 Then
        sLogMsg = "Error Method: " & GetMethod() & vbCrLf &
                  String.Format("Die SAP-Rückmeldenummer (CONF_NO) fehlt!") & vbCrLf &
                  String.Format("XML-Datei: {0}", sFileXml) & vbCrLf
        TxtFile.LogWrite(LogFile, sLogMsg)
        SetDirError(sLogMsg, sDirError, sFileRdy, sFileXml, "")
        Return (True)
      End If

      '------------------------------------------------------------------------------------------
      ' Wenn die SAP-Rückmeldenummer = $(CONF_NO)
      ' Prüfen ob die übergebene SAP-Rückmeldenummer bereits existiert. Manuell löschen.
      sSql = ""
      ' Finds the column whose template is exactly the _RNR placeholder, ignoring case, and counts
      ' NcData rows holding the same confirmation number. When no column has that template, the
      ' duplicate check is skipped.
      For Each strKey In oDDef.Keys
        If StrComp(oDDef(strKey), _RNR, CompareMethod.Text) = 0 Then
          sSql = "Select Count(*) From NcData Where " & strKey & "=@RNR"
          Exit For
        End If
      Next
      If sSql.Length > 0 Then
        dbCmd = dbCnn.CreateCommand
        dbCmd.CommandText = sSql
        dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@RNR", DbType.String, sConfNo))
        clsDbPf.CommandFix(dbCmd)
        dbTbl = New DataTable
        dbTbl.Load(dbCmd.ExecuteReader)
        For Each dbRow As DataRow In dbTbl.Rows
          lNr = dbRow(0)
          Exit For
        Next

        ' A duplicate keeps the existing record. It logs an NcError status for the confirmation
        ' number and moves the inputs to the error folder.
        If lNr > 0 Then
          SetNcStatus(dbCnnStatus, sConfNo, Now, enumSapStatus.NcError, "CAMMAN")
          sLogMsg = "Error Method: " & GetMethod() & vbCrLf &
                  String.Format("Zur SAP-Rückmeldenummer (CONF_NO): '{0}' existiert bereits ein Datensatz im CAMMAN!", sConfNo) & vbCrLf &
                  String.Format("XML-Datei: {0}", sFileXml) & vbCrLf
          TxtFile.LogWrite(LogFile, sLogMsg)
          SetDirError(sLogMsg, sDirError, sFileRdy, sFileXml, "")
          Return (True)
        End If
      End If

      '------------------------------------------------------------------------------------------
      Dim sDxfPath As String = ""
      ' The drawing folder and file name both come from the LT_PROZESS item of the XML; each must
      ' be present, and both must exist on disk.
      If oDVal.ContainsKey("$(LT_PROZESS\DXFPATH)") Then
        sDxfPath = oDVal.Item("$(LT_PROZESS\DXFPATH)")
      End If
      If sDxfPath.Length = 0 Then
        sLogMsg = "Error Method: " & GetMethod() & vbCrLf &
                  String.Format("Der DXFPATH fehlt!") & vbCrLf &
                  String.Format("XML-Datei: {0}", sFileXml) & vbCrLf
        TxtFile.LogWrite(LogFile, sLogMsg)
        SetDirError(sLogMsg, sDirError, sFileRdy, sFileXml, "")
        Return (True)
      End If
      If Not Directory.Exists(sDxfPath) Then
        sLogMsg = "Error Method: " & GetMethod() & vbCrLf &
                  String.Format("Der DXFPATH: '{0}' existiert nicht!", sDxfPath) & vbCrLf &
                  String.Format("XML-Datei: {0}", sFileXml) & vbCrLf
        TxtFile.LogWrite(LogFile, sLogMsg)
        SetDirError(sLogMsg, sDirError, sFileRdy, sFileXml, "")
        Return (True)
      End If

      '------------------------------------------------------------------------------------------
      Dim sDxfFile As String = ""
      If oDVal.ContainsKey("$(LT_PROZESS\DXFFILE)") Then
        sDxfFile = oDVal.Item("$(LT_PROZESS\DXFFILE)")
      End If
      If sDxfFile.Length = 0 Then
        sLogMsg = "Error Method: " & GetMethod() & vbCrLf &
                  String.Format("Der DXFFILE fehlt!") & vbCrLf &
                  String.Format("XML-Datei: {0}", sFileXml) & vbCrLf
        TxtFile.LogWrite(LogFile, sLogMsg)
        SetDirError(sLogMsg, sDirError, sFileRdy, sFileXml, "")
        Return (True)
      End If
      '------------------------------------------------------------------------------------------
      Dim sFileDxf As String = Path.Combine(sDxfPath, sDxfFile)
      If Not File.Exists(sFileDxf) Then
        sLogMsg = "Error Method: " & GetMethod() & vbCrLf &
                  String.Format("Die DXF-Datei: '{0}' existiert nicht!", sFileDxf) & vbCrLf &
                  String.Format("XML-Datei: {0}", sFileXml) & vbCrLf
        TxtFile.LogWrite(LogFile, sLogMsg)
        SetDirError(sLogMsg, sDirError, sFileRdy, sFileXml, "")
        Return (True)
      End If

      '------------------------------------------------------------------------------------------
      sFileNameNew = GetNewFilename(oLFnNo)
      '------------------------------------------------------------------------------------------
      If sFileNameNew = "-1" Then
        sLogMsg = "Error Method: " & GetMethod() & vbCrLf &
                  String.Format("Es existiert keine freie Nummer zwischen {0} und {1}!", _iFnMin, _iFnMax) & vbCrLf &
                  String.Format("XML-Datei: {0}", sFileXml) & vbCrLf
        TxtFile.LogWrite(LogFile, sLogMsg)
        SetDirError(sLogMsg, sDirError, sFileRdy, sFileXml, "")
        SetNcStatus(dbCnnStatus, sConfNo, Now, enumSapStatus.NcError, "CAMMAN")
        Return (True)
      End If

      '------------------------------------------------------------------------------------------
      sSql = "Select Count(*) from Data Where Filename=@Filename"

      '------------------------------------------------------------------------------------------
      ' Für Io.File
      strKey = "$(TmpFilename)"
      If Not oDVal.ContainsKey(strKey) Then
        oDVal.Add(strKey, sFileNameNew)
      End If
      strKey = "$(TmpMachine)"
      If Not oDVal.ContainsKey(strKey) Then
        oDVal.Add(strKey, "")
      End If

      '------------------------------------------------------------------------------------------
      dbCmd = dbCnn.CreateCommand
      dbCmd.CommandText = sSql
      dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, sFileNameNew))
      clsDbPf.CommandFix(dbCmd)
      dbTbl = New DataTable
      dbTbl.Load(dbCmd.ExecuteReader)
      For Each dbRow As DataRow In dbTbl.Rows
        lNr = dbRow(0)
        Exit For
      Next
      ' A Data row that already holds this number is reported as an error; nothing is overwritten.
      If lNr <> 0 Then
        sLogMsg = "Error Method: " & GetMethod() & vbCrLf &
                  String.Format("Filename: '{0}'", sFileNameNew) & vbCrLf &
                  String.Format("Datensatz: '{0}' existiert bereits!", sFileNameNew) & vbCrLf &
                  String.Format("XML-Datei: {0}", sFileXml) & vbCrLf
        TxtFile.LogWrite(LogFile, sLogMsg)
        SetDirError(sLogMsg, sDirError, sFileRdy, sFileXml, "")
        SetNcStatus(dbCnnStatus, sConfNo, Now, enumSapStatus.NcError, "CAMMAN")
        Return (True)
      End If

      '------------------------------------------------------------------------------------------
      Dim dbCmdData As DbCommand = dbCnn.CreateCommand
      Dim dbCmdElectrode As DbCommand = dbCnn.CreateCommand
      Dim dbCmdNest As DbCommand = dbCnn.CreateCommand
      Dim dbCmdExtra As DbCommand = dbCnn.CreateCommand
      '------------------------------------------------------------------------------------------
      Dim lstParaDColumns As New List(Of String)
      Dim lstParaEColumns As New List(Of String)
      Dim lstParaNColumns As New List(Of String)
      Dim lstParaXColumns As New List(Of String)
      '------------------------------------------------------------------------------------------
      Dim sVal As String
      ' Einfügemethode: Auflisten der zu Importierenden Spalten(für Job-Daten, aus Def-Spalten)
      For Each dc As DataColumn In _dtD.Columns
        If dc.ColumnName.ToLower = "filename" Then
          lstParaDColumns.Add("@" & dc.ColumnName)
          dbCmdData.Parameters.Add(clsDbPf.CreateParameter(dbCmdData, "@Filename", DbType.String, 225, sFileNameNew))
        ElseIf dc.ColumnName.ToLower = "programnumber" Then
          lstParaDColumns.Add("@" & dc.ColumnName)
          dbCmdData.Parameters.Add(clsDbPf.CreateParameter(dbCmdData, "@ProgramNumber", DbType.String, 225, sFileNameNew))
        Else
          sVal = GetDVal(dc.ColumnName, oDDef, oDVal)
          If sVal.Length > 0 Then
            lstParaDColumns.Add("@" & dc.ColumnName)
            Dim dbParameter As DbParameter = dbCmdData.CreateParameter
            dbParameter.ParameterName = "@" & dc.ColumnName
            ' SetDbVal sets DbType and converts the text to the column's type. Text that cannot be
            ' converted, such as an unreadable date, throws, and the Catch of this method sends
            ' the file to the error folder.
            SetDbVal(dc, dbParameter, sVal)
            dbCmdData.Parameters.Add(dbParameter)
          End If
        End If
      Next
      '------------------------------------------------------------------------------------------
      For Each dc As DataColumn In _dtE.Columns
        If dc.ColumnName.ToLower = "filename" Then
          lstParaEColumns.Add("@" & dc.ColumnName)
          dbCmdElectrode.Parameters.Add(clsDbPf.CreateParameter(dbCmdElectrode, "@Filename", DbType.String, 225, sFileNameNew))
        Else
          sVal = GetDVal(dc.ColumnName, oDDef, oDVal)
          If sVal.Length > 0 Then
            lstParaEColumns.Add("@" & dc.ColumnName)
            Dim dbParameter As DbParameter = dbCmdElectrode.CreateParameter
            dbParameter.ParameterName = "@" & dc.ColumnName
            SetDbVal(dc, dbParameter, sVal)
            dbCmdElectrode.Parameters.Add(dbParameter)
          End If
        End If
      Next
      '------------------------------------------------------------------------------------------
      For Each dc As DataColumn In _dtN.Columns
        If dc.ColumnName.ToLower = "filename" Then
          lstParaNColumns.Add("@" & dc.ColumnName)
          dbCmdNest.Parameters.Add(clsDbPf.CreateParameter(dbCmdNest, "@Filename", DbType.String, 225, sFileNameNew))
        Else
          sVal = GetDVal(dc.ColumnName, oDDef, oDVal)
          If sVal.Length > 0 Then
            lstParaNColumns.Add("@" & dc.ColumnName)
            Dim dbParameter As DbParameter = dbCmdNest.CreateParameter
            dbParameter.ParameterName = "@" & dc.ColumnName
            SetDbVal(dc, dbParameter, sVal)
            dbCmdNest.Parameters.Add(dbParameter)
          End If
        End If
      Next
      '------------------------------------------------------------------------------------------
      For Each dc As DataColumn In _dtX.Columns
        If dc.ColumnName.ToLower = "filename" Then
          lstParaXColumns.Add("@" & dc.ColumnName)
          dbCmdExtra.Parameters.Add(clsDbPf.CreateParameter(dbCmdExtra, "@Filename", DbType.String, 225, sFileNameNew))
        Else
          sVal = GetDVal(dc.ColumnName, oDDef, oDVal)
          If sVal.Length > 0 Then
            lstParaXColumns.Add("@" & dc.ColumnName)
            Dim dbParameter As DbParameter = dbCmdExtra.CreateParameter
            dbParameter.ParameterName = "@" & dc.ColumnName
            SetDbVal(dc, dbParameter, sVal)
            dbCmdExtra.Parameters.Add(dbParameter)
          End If
        End If
      Next

      '------------------------------------------------------------------------------------------
      strSql = String.Join(", ", lstParaDColumns.ToArray)
      dbCmdData.CommandText = "INSERT INTO DATA (" & strSql.Replace("@", "") & ") VALUES(" & strSql & ")"
      strSql = String.Join(", ", lstParaEColumns.ToArray)
      dbCmdElectrode.CommandText = "INSERT INTO ELECTRODE (" & strSql.Replace("@", "") & ") VALUES(" & strSql & ")"
      strSql = String.Join(", ", lstParaNColumns.ToArray)
      dbCmdNest.CommandText = "INSERT INTO NEST (" & strSql.Replace("@", "") & ") VALUES(" & strSql & ")"
      strSql = String.Join(", ", lstParaXColumns.ToArray)
      dbCmdExtra.CommandText = "INSERT INTO EXTRA (" & strSql.Replace("@", "") & ") VALUES(" & strSql & ")"

      '------------------------------------------------------------------------------------------
      clsDbPf.CommandFix(dbCmdData)
      clsDbPf.CommandFix(dbCmdElectrode)
      clsDbPf.CommandFix(dbCmdNest)
      clsDbPf.CommandFix(dbCmdExtra)

      '------------------------------------------------------------------------------------------
      Dim dbTrans As DbTransaction = dbCnn.BeginTransaction()
      Try
        dbCmdData.Transaction = dbTrans
        dbCmdElectrode.Transaction = dbTrans
        dbCmdNest.Transaction = dbTrans
        dbCmdExtra.Transaction = dbTrans
        '----
        dbCmdData.ExecuteNonQuery()
        dbCmdElectrode.ExecuteNonQuery()
        dbCmdNest.ExecuteNonQuery()
        dbCmdExtra.ExecuteNonQuery()
        '----
        dbTrans.Commit()
        AddNewFilename(oLFnNo, sFileNameNew)
        sErrConfNo = sConfNo
        sErrFilename = sFileNameNew
      Catch dbErr
        ' Rollback leaves no record, so the number stays free for the next file; the confirmation
        ' number is marked NcError.
        dbTrans.Rollback()
        sLogMsg = "Error Method: " & GetMethod() & vbCrLf &
                  String.Format("Filename: '{0}'", sFileNameNew) & vbCrLf &
                  dbErr.ToString & vbCrLf &
                  String.Format("XML-Datei: {0}", sFileXml) & vbCrLf
        TxtFile.LogWrite(LogFile, sLogMsg)
        SetDirError(sLogMsg, sDirError, sFileRdy, sFileXml, "")
        SetNcStatus(dbCnnStatus, sConfNo, Now, enumSapStatus.NcError, "CAMMAN")
        Return (True)
      End Try

      '------------------------------------------------------------------------------------------
      Dim sbError As New System.Text.StringBuilder
      bError = False

      ' NcInProcess is written to Status and to EXTRA.Integer01 before any machine runs, so a run
      ' that stops part-way leaves that state behind.
      SetNcStatus(dbCnnStatus, sConfNo, Now, enumSapStatus.NcInProcess, "CAMMAN")
      SetNcDataInteger01(dbCnn, sFileNameNew, enumSapStatus.NcInProcess)

      Dim sNewDxfFile As String = ""
      Dim sNewVdmFile As String = ""
      Dim sNewXmlFile As String = ""

      ' Reads back the inserted record by file name. Rows(0) needs NCDATA to return it, and that
      ' row is handed to every CamData built below.
      Dim drD As DataRow = GetDtNcDataWhereFilename(dbCnn, sFileNameNew).Rows(0)
      ' Pro Maschine einen Job erzeugen
      For i = 0 To oDMachine.Count - 1
        ' Statusmeldung
        BackgroundWorker1.ReportProgress(31, sFileNameNew)

        '--------------------------------------------------------------------------------------
        ' Maschine
        strMachine = oDMachine.Keys(i)
        strCmd = oDMachine(strMachine)
        sTestCmd = ""
        Dim drM As DataRow = _dtM.Rows.Find(strMachine)
        '----
        strKey = "$(TmpMachine)"
        If oDVal.ContainsKey(strKey) Then
          oDVal(strKey) = strMachine
        End If
        '--------------------------------------------------------------------------------------
        ' Modellbezogene Dateien löschen
        Dim lstFilesDel As New List(Of String)
        lstFilesDel.AddRange(Directory.GetFiles(sDirJob, sFileNameNew & ".*", SearchOption.TopDirectoryOnly))
        lstFilesDel.AddRange(Directory.GetFiles(sDirNc, sFileNameNew & ".*", SearchOption.TopDirectoryOnly))
        lstFilesDel = lstFilesDel.Distinct.ToList
        ' Dateien Löschen
        For Each fd As String In lstFilesDel
          EvteVik.FileDelete(fd)
        Next

        '------------------------------------------------------------------------------------------
        If _Action = 1 Then
          If MyMsgBox.Show(My.Resources.Msg_Stop,
                                 Microsoft.VisualBasic.MsgBoxStyle.OkCancel Or
                                 Microsoft.VisualBasic.MsgBoxStyle.Question,
                                 My.Resources.Msg_Question) = MsgBoxResult.Ok Then
            _Action = 0
          Else
            _Action = 2
          End If
        End If
        If _Action = 2 Then
          nCmd = 2 : sCmdErr = "Cancel!"
          If sCmdErr.Length > 0 Then
            bError = True
            sLogMsg = "Error Method: " & GetMethod() & vbCrLf &
                "Filename: " & sFileNameNew & vbCrLf & "Machine: " & strMachine & vbCrLf &
                sCmdErr & vbCrLf
            sbError.AppendLine(sLogMsg)
            TxtFile.LogWrite(LogFile, sLogMsg)
            SetNcDataNestComment(dbCnn, sFileNameNew, String.Format(My.Resources.Msg_Error01, strMachine, sCmdErr))
          End If
          Exit For
        End If

        '------------------------------------------------------------------------------------------
        If i = 0 Then
          ' First machine: the drawing is copied into CamData's job folder under CamData.Filename,
          ' and from there into sDirJob as <number>.dxf, the input for the external command.
          oCamData = New CamData(_Country, drD, drM)
          '----
          If Not Directory.Exists(oCamData.DirJob) Then
            Directory.CreateDirectory(oCamData.DirJob)
          End If
          If Not Directory.Exists(oCamData.DirNc) Then
            Directory.CreateDirectory(oCamData.DirNc)
          End If
          '----
          sNewDxfFile = oCamData.DirJob & "\" & oCamData.Filename & "." & sDxfExt
          ' Kept across iterations: after the first run its .vdm has been moved into this folder,
          ' and later machines copy it back into sDirJob.
          sNewVdmFile = oCamData.DirJob & "\" & oCamData.Filename & "." & sVdmExt
          '----
          If File.Exists(sFileDxf) Then
            File.Copy(sFileDxf, sNewDxfFile, True)
          End If
          '----
          If File.Exists(sNewDxfFile) Then
            File.Copy(sNewDxfFile, sDirJob & "\" & sFileNameNew & "." & sDxfExt, True)
          End If
          '----
          If bXmlCopy Then
            sNewXmlFile = oCamData.DirJob & "\" & oCamData.Filename & "." & sExt
            If File.Exists(sFileXml) Then
              File.Copy(sFileXml, sNewXmlFile, True)
            End If
          End If
          '----
          sCmd = "[PARAMETER]" & vbCrLf & "CMD=0"

        Else
          oCamData = New CamData(_Country, drD, drM)
          '----
          If Not Directory.Exists(oCamData.DirJob) Then
            Directory.CreateDirectory(oCamData.DirJob)
          End If
          If Not Directory.Exists(oCamData.DirNc) Then
            Directory.CreateDirectory(oCamData.DirNc)
          End If
          '----
          If File.Exists(sNewVdmFile) Then
            ' Later machines get the first run's .vdm back in sDirJob as <number>.vdm. If it is
            ' missing, the command still runs and the NC check below decides the outcome.
            File.Copy(sNewVdmFile, sDirJob & "\" & sFileNameNew & "." & sVdmExt, True)
          End If
          sCmd = "[PARAMETER]" & vbCrLf & "CMD=1"
        End If

        '------------------------------------------------------------------------------------------
        ' Parameterdatei zusammenstellen
        ' Parameter
        For Each strKey In oDVal.Keys
          sParamKey = strKey
          sParamKey = Replace(sParamKey, "$(", "", , , CompareMethod.Text)
          sParamKey = Replace(sParamKey, ")", "", , , CompareMethod.Text)
          If StrComp(strKey, "$(Comment)", CompareMethod.Text) <> 0 Then
            ' Der Kommentar wird nicht in die Parameterdatei übernommen
            sCmd &= vbCrLf & sParamKey & "=" & oDVal(strKey)
          End If
        Next
        ' The parameter file <number>.cmd is written before the run, and <number>.ini is read back
        ' afterwards as the status file; both live in sDirJob.
        sParameterFile = sDirJob & "\" & sFileNameNew & "." & sCmdExt
        sStatusFile = sDirJob & "\" & sFileNameNew & "." & sIniExt

        '------------------------------------------------------------------------------------------
        ' Peps Befehl ersetzen
        ' $(Output)
        '------------------------------------------------------------------------------------------
        strCmd = oCamData.ReplaceParams(strCmd, sDirJob & "\" & sFileNameNew & "." & sVdmExt, Nothing, Nothing)
        sTestCmd = _TestCmd
        ' $(DxfFile) and $(VdmFile) in the test command are matched without case and point to the
        ' files in sDirJob under the new number.
        If _TestCmd.Length > 0 Then
          ' Befehl zum Test Teilen
          If sTestCmd.IndexOf("$(DxfFile)", System.StringComparison.CurrentCultureIgnoreCase) > -1 Then
            sTestCmd = Replace(sTestCmd, "$(DxfFile)", sDirJob & "\" & sFileNameNew & "." & sDxfExt, , , CompareMethod.Text)
          End If
          If sTestCmd.IndexOf("$(VdmFile)", System.StringComparison.CurrentCultureIgnoreCase) > -1 Then
            sTestCmd = Replace(sTestCmd, "$(VdmFile)", sDirJob & "\" & sFileNameNew & "." & sVdmExt, , , CompareMethod.Text)
          End If
        End If
        '----
        vCmd = sTestCmd.Split(";"c)
        If _TestKbf.Length > 0 Then
          ' The Kbf text is rewritten to the same temp file for every machine, and the quoted path
          ' is added with -k.
          Dim sFileKBF As String = EvteVik.PathCombine(System.Environment.GetEnvironmentVariable("Temp"), "CamSap.kbf")
          TxtFile.Write(sFileKBF, _TestKbf, False)
          strCmd = strCmd & " -k " & Chr(34) & sFileKBF & Chr(34)
        End If

        ' Parameterdatei erzeugen
        TxtFile.Write(sParameterFile, sCmd, True)

        ' SetCurrentDirectory
        IO.Directory.SetCurrentDirectory(sDirJob)

        sCmdErr = ""
        Dim iPluginFilesCount As Integer = 0, iPluginFilesMoved As Integer = 0
        ' Ausführen mit Anhalte-Warteschleife
        If _SimulationPeps = 0 Then
          If Not clsPepsSim.ShellAndWaitForTermination(strCmd,
                                                       ProcessWindowStyle.Normal,
                                                       sCmdErr,
                                                       lTimeOut, lSleep1, lSleep2, vCmd) Then
            bError = True
            sLogMsg = "Error Method: " & GetMethod() & ".ShellAndWaitForTermination" & vbCrLf &
                "Filename: " & sFileNameNew & vbCrLf & "Machine: " & strMachine & vbCrLf &
                sCmdErr & vbCrLf
            sbError.AppendLine(sLogMsg)
            TxtFile.LogWrite(LogFile, sLogMsg)
            SetNcDataNestComment(dbCnn, sFileNameNew, String.Format(My.Resources.Msg_Error01, strMachine, sCmdErr))
          End If
        Else
          ' Simulation: 8 of the 10 values 0–9 write a dummy <number>.nc, so about one run in five
          ' produces no NC output and fails the NC check for later machines.
          Dim x As Integer = _r5.Next(0, 10)
          If 0 <= x And x <= 7 Then
            File.WriteAllText(IO.Path.Combine(sDirNc, sFileNameNew & ".nc"), "NC-Simulation")
          End If
        End If


        '------------------------------------------------------------------------------------------
        nCmd = 0 : sCmdErr = ""
        ' The status file can report a numeric cmd and an err text. A non-empty err marks the file
        ' as failed and logs the whole status file, and a cmd above 0 ends the machine loop after
        ' this machine.
        If File.Exists(sStatusFile) Then
          nCmd = Val(GetINIValue(sStatusFile, "PARAMETER", "cmd"))
          sCmdErr = GetINIValue(sStatusFile, "PARAMETER", "err")
          sLogComment = TxtFile.ReadToEnd(sStatusFile)
          If sCmdErr.Length > 0 Then
            bError = True
            sLogMsg = "Error Method: " & GetMethod() & ".PEPS-LOG" & vbCrLf &
                  "Filename: " & sFileNameNew & vbCrLf & "Machine: " & strMachine & vbCrLf &
                  sLogComment & vbCrLf
            sbError.AppendLine(sLogMsg)
            TxtFile.LogWrite(LogFile, sLogMsg)
            SetNcDataNestComment(dbCnn, sFileNameNew, String.Format(My.Resources.Msg_Error01, strMachine, sCmdErr))
          End If
        End If
        '----
        If File.Exists(sParameterFile) Then
          EvteVik.FileDelete(sParameterFile)
        End If
        If File.Exists(sStatusFile) Then
          EvteVik.FileDelete(sStatusFile)
        End If


        '------------------------------------------------------------------------------------------
        ' Alle Dateien in den Produktions-Pfad verschieben
        lstFiles = New List(Of String)
        lstFiles.AddRange(Directory.GetFiles(sDirJob, sFileNameNew & ".*", SearchOption.TopDirectoryOnly))
        ' Moves everything under the new number from sDirJob to this machine's job folder. The
        ' count is the success check for the first machine; the drawing copied in before the run
        ' counts only in simulation, which writes no job files.
        lstFiles = lstFiles.Distinct.ToList
        For Each sFileDummy In lstFiles
          If _SimulationPeps <> 0 OrElse Not String.Equals(Path.GetFileName(sFileDummy), sFileNameNew & "." & sDxfExt, StringComparison.OrdinalIgnoreCase) Then
            iPluginFilesCount += 1
          End If
          MoveFile(sFileDummy, oCamData.DirJob & "\" & Path.GetFileName(sFileDummy), True)
        Next
        '----
        lstFiles = New List(Of String)
        ' NC output: every <number>.* file in sDirNc, plus the files listed in any .dat among
        ' them, goes to CamData's NC folder. The number of files moved decides the NC check for
        ' later machines.
        lstFiles.AddRange(Directory.GetFiles(sDirNc, sFileNameNew & ".*", SearchOption.TopDirectoryOnly))
        Dim lstDatFiles As New List(Of String)
        For Each sFileDummy In lstFiles
          If sFileDummy.EndsWith(sDatExt, System.StringComparison.CurrentCultureIgnoreCase) Then
            DatFilesAdd(lstDatFiles, sFileDummy)
          End If
        Next
        '----
        If lstDatFiles.Count > 0 Then
          lstFiles.AddRange(lstDatFiles)
        End If
        lstFiles = lstFiles.Distinct.ToList
        For Each sFileDummy In lstFiles
          iPluginFilesMoved += 1
          MoveFile(sFileDummy, oCamData.DirNc & "\" & Path.GetFileName(sFileDummy), True)
        Next

        '------------------------------------------------------------------------------------------
        oCamData = Nothing

        ' The first machine needs at least one job file, and each later machine needs at least one
        ' NC file. A missing result marks the file as failed, but the loop continues.
        If i = 0 And iPluginFilesCount = 0 Then
          bError = True
          sCmdErr = "JOB-Files are missing!"
          sLogMsg = "Error Method: " & GetMethod() & vbCrLf &
                "Filename: " & sFileNameNew & vbCrLf & "Machine: " & strMachine & vbCrLf &
                sCmdErr & vbCrLf
          sbError.AppendLine(sLogMsg)
          TxtFile.LogWrite(LogFile, sLogMsg)
          SetNcDataNestComment(dbCnn, sFileNameNew, String.Format(My.Resources.Msg_Error01, strMachine, sCmdErr))
        ElseIf i > 0 And iPluginFilesMoved = 0 Then
          bError = True
          sCmdErr = "NC-Files are missing!"
          sLogMsg = "Error Method: " & GetMethod() & vbCrLf &
                "Filename: " & sFileNameNew & vbCrLf & "Machine: " & strMachine & vbCrLf &
                sCmdErr & vbCrLf
          sbError.AppendLine(sLogMsg)
          TxtFile.LogWrite(LogFile, sLogMsg)
          SetNcDataNestComment(dbCnn, sFileNameNew, String.Format(My.Resources.Msg_Error01, strMachine, sCmdErr))
        End If

        '------------------------------------------------------------------------------------------
        ' Abruch => Pos 1 exit
        If nCmd > 0 Then
          Exit For
        End If
      Next
      '------------------------------------------------------------------------------------------
      If bError Then
        SetDirError(sbError.ToString, sDirError, sFileRdy, sFileXml, sFileDxf)
      Else
        If Directory.Exists(sDirMove) Then
          If File.Exists(sFileRdy) Then
            MoveFile(sFileRdy, sDirMove & "\" & Path.GetFileName(sFileRdy), True)
          End If
          If File.Exists(sFileXml) Then
            MoveFile(sFileXml, sDirMove & "\" & Path.GetFileName(sFileXml), True)
          End If
          If File.Exists(sFileDxf) Then
            MoveFile(sFileDxf, sDirMove & "\" & Path.GetFileName(sFileDxf), True)
          End If
        Else
          If File.Exists(sFileRdy) Then
            EvteVik.FileDelete(sFileRdy)
          End If
          If File.Exists(sFileXml) Then
            EvteVik.FileDelete(sFileXml)
          End If
          If File.Exists(sFileDxf) Then
            EvteVik.FileDelete(sFileDxf)
          End If
        End If
      End If

      '------------------------------------------------------------------------------------------
      If bError Then
        SetNcStatus(dbCnnStatus, sConfNo, Now, enumSapStatus.NcError, "CAMMAN")
        SetNcDataInteger01(dbCnn, sFileNameNew, enumSapStatus.NcError)
      Else
        SetNcStatus(dbCnnStatus, sConfNo, Now, enumSapStatus.NcCreate, "CAMMAN")
        SetNcDataInteger01(dbCnn, sFileNameNew, enumSapStatus.NcCreate)
      End If

      '------------------------------------------------------------------------------------------
      ' Action = 2 => Cancel
      If _Action = 2 Then
        Return (False)
      End If

      Return (True)
    Catch ex As Exception
      ' An unexpected failure moves the inputs to the error folder and, if the inserts had
      ' committed, marks the record as failed. True lets the next file run; if this handling fails
      ' too, False stops the import.
      Try
        SetDirError("Error Method: " & GetMethod() & vbCrLf & "RDY-File: " & sFileRdy & vbCrLf & ex.ToString & vbCrLf, sDirError, sFileRdy, "", "")
        TxtFile.LogWrite(LogFile, "Error Method: " & GetMethod() & vbCrLf & "RDY-File: " & sFileRdy & vbCrLf & ex.ToString & vbCrLf)
        If sErrFilename.Length > 0 Then
          SetNcStatus(dbCnnStatus, sErrConfNo, Now, enumSapStatus.NcError, "CAMMAN")
          SetNcDataInteger01(dbCnn, sErrFilename, enumSapStatus.NcError)
        End If
        Return (True)
      Catch ex1 As Exception
        TxtFile.LogWrite(LogFile, "Error Method: " & GetMethod() & vbCrLf & "RDY-File: " & sFileRdy & vbCrLf & ex1.ToString & vbCrLf)
        Return (False)
      End Try
    End Try
  End Function

  '------------------------------------------------------------------------------------------
  Private Sub SetDirError(sLogMsg As String, sDirError As String, sFileRdy As String, sFileXml As String, sFileDxf As String)
    ' When the error folder exists, the .rdy, the XML and the drawing are moved there and the log
    ' is <rdy name>.log inside it. Otherwise nothing moves and the log is written beside the .rdy
    ' with extension .log.
    Dim sLogFileError As String = ""
    If Directory.Exists(sDirError) Then
      sLogFileError = Path.Combine(sDirError, Path.GetFileNameWithoutExtension(sFileRdy) & ".log")
      ' 1. Rdy-Datei
      If File.Exists(sFileRdy) Then
        MoveFile(sFileRdy, sDirError & "\" & Path.GetFileName(sFileRdy), True)
      End If
      ' 2.Xml-Datei
      If sFileXml.Length = 0 Then
        sFileXml = IO.Path.ChangeExtension(sFileRdy, ".xml")
      End If
      If File.Exists(sFileXml) Then
        MoveFile(sFileXml, sDirError & "\" & Path.GetFileName(sFileXml), True)
      End If
      ' 3. Dxf-Datei (kann fehlen!)
      If sFileDxf.Length = 0 Then
        sFileDxf = IO.Path.ChangeExtension(sFileRdy, ".dxf")
      End If
      If File.Exists(sFileDxf) Then
        MoveFile(sFileDxf, sDirError & "\" & Path.GetFileName(sFileDxf), True)
      End If
    Else
      sLogFileError = IO.Path.ChangeExtension(sFileRdy, ".log")
    End If
    ' Fehler Log
    TxtFile.Write(sLogFileError, sLogMsg, False)
  End Sub

  '------------------------------------------------------------------------------------------
  Public Function XmlSapToCamRead(ByVal sFullFile As String, ByRef oDic As Dictionary(Of String, String)) As Boolean
    ' Parses the whole file and walks its nodes recursively from the top. It returns False only
    ' for a missing file; malformed XML throws to the caller.
    Dim doc As New XmlDocument
    ' Without a resolver, external DTDs and entities are not loaded.
    doc.XmlResolver = Nothing
    doc.PreserveWhitespace = False
    If Not File.Exists(sFullFile) Then
      Return (False)
    End If
    doc.Load(sFullFile)
    Dim ndlChilds As XmlNodeList
    ndlChilds = doc.ChildNodes()
    Dim strParentKey As String = ""
    XmlReadNodeToDic(ndlChilds, strParentKey, oDic)
    Return (True)
  End Function

  '------------------------------------------------------------------------------------------
  Private Sub XmlReadNodeToDic(ByRef oNodes As XmlNodeList, ByRef sParentKey As String, ByRef oDic As Dictionary(Of String, String))
    ' Builds a backslash path of element names, such as ROOT\LT_VORGANG\item\CONF_NO, and stores
    ' elements below an item of the four known lists as placeholders. The path must contain
    ' "\LT_...\item\", so the list element cannot be the root. The test is a substring match that
    ' ignores case, so deeper descendants of an item match too.
    Dim xmlNode As XmlNode
    Dim sCurKey As String = ""
    Dim sKey As String = "", sVal As String = ""
    Dim sATNAM As String = "", sATWRT As String = "", sATBEZ As String = ""
    '----
    Dim dic As New Dictionary(Of String, String)(StringComparer.InvariantCultureIgnoreCase)
    For Each xmlNode In oNodes
      If xmlNode.NodeType = XmlNodeType.Element Then
        ' sCurKey is built fresh from the parent path for each element, so sibling paths do not
        ' pile up.
        If Len(sParentKey) = 0 Then
          sCurKey = xmlNode.Name
        Else
          sCurKey = sParentKey & "\" & xmlNode.Name
        End If

        ' An element below an LT_HEADER item becomes $(LT_HEADER\<element name>) with the
        ' element's full inner text; the first occurrence wins.
        If InStr(1, sCurKey, "\LT_HEADER\item\", CompareMethod.Text) > 0 Then
          '------------------------------------------------------------------------------------------
          sKey = "$(LT_HEADER\" & xmlNode.Name & ")"
          sVal = xmlNode.InnerText
          '----
          If Not oDic.ContainsKey(sKey) Then
            oDic.Add(sKey, sVal)
          End If

        ElseIf InStr(1, sCurKey, "\LT_KONFI\item\", CompareMethod.Text) > 0 Then
          '------------------------------------------------------------------------------------------
          If UCase(xmlNode.Name) = "ATNAM" Then
            sKey = "$(LT_KONFI\" & xmlNode.InnerText & ")"
            sATNAM = xmlNode.InnerText
          ElseIf UCase(xmlNode.Name) = "ATBEZ" Then
            sATBEZ = xmlNode.InnerText
          ElseIf UCase(xmlNode.Name) = "ATWRT" Then
            sVal = xmlNode.InnerText
            '----
            If Not oDic.ContainsKey(sKey) Then
              oDic.Add(sKey, sVal)
            End If
            If Not oDic.ContainsKey("$(Comment)") Then
              oDic.Add("$(Comment)", StrFillLeft(sATNAM, 31) & vbTab & StrFillLeft(sATBEZ, 31) & vbTab & sVal)
            Else
              oDic("$(Comment)") &= vbCrLf & StrFillLeft(sATNAM, 31) & vbTab & StrFillLeft(sATBEZ, 31) & vbTab & sVal
            End If
          End If

        ElseIf InStr(1, sCurKey, "\LT_VORGANG\item\", CompareMethod.Text) > 0 Then
          '------------------------------------------------------------------------------------------
          sKey = "$(LT_VORGANG\" & xmlNode.Name & ")"
          sVal = xmlNode.InnerText
          If Not oDic.ContainsKey(sKey) Then
            oDic.Add(sKey, sVal)
          End If

        ElseIf InStr(1, sCurKey, "\LT_PROZESS\item\", CompareMethod.Text) > 0 Then
          '------------------------------------------------------------------------------------------
          sKey = "$(LT_PROZESS\" & xmlNode.Name & ")"
          sVal = xmlNode.InnerText
          If Not oDic.ContainsKey(sKey) Then
            oDic.Add(sKey, sVal)
          End If
        End If
        '----
        Dim oChildNodes As XmlNodeList = xmlNode.ChildNodes
        XmlReadNodeToDic(oChildNodes, sCurKey, oDic)
      End If
    Next
  End Sub

  '------------------------------------------------------------------------------------------
  Private Function StrFillLeft(sStr As String, iLen As Integer, Optional sChr As String = " ") As String
    ' Pads on the right, then cuts to exactly iLen: "ABC" with 5 gives "ABC  ", and "ABCDEFG" with
    ' 5 gives "ABCDE".
    Return (sStr.PadRight(iLen, CChar(sChr)).Substring(0, iLen))
  End Function

  '------------------------------------------------------------------------------------------
  Private Function GetNewFilename(ByRef oLFnNo As List(Of Integer)) As String
    ' Starts at the largest taken number, since the list is sorted, and searches up to 7999, then
    ' wraps to 2000. For {2000, 2001, 7999} the first pass finds nothing and the second returns
    ' "2002". An empty list returns "2000", and a full range returns "-1".
    Dim i As Integer = 0, iLast As Integer = 0
    If oLFnNo.Count = 0 Then
      iLast = _iFnMin
    Else
      iLast = oLFnNo.Item(oLFnNo.Count - 1)
    End If
    For i = iLast To _iFnMax
      If Not oLFnNo.Contains(i) Then
        Return (i.ToString)
      End If
    Next
    For i = _iFnMin To iLast
      If Not oLFnNo.Contains(i) Then
        Return (i.ToString)
      End If
    Next
    Return (-1.ToString)
  End Function

  '------------------------------------------------------------------------------------------
  Private Sub AddNewFilename(ByRef oLFnNo As List(Of Integer), i As Integer)
    ' The caller passes the number as text, which is converted to Integer on the call. Sorting
    ' keeps the last element the largest, which GetNewFilename relies on.
    If Not oLFnNo.Contains(i) Then
      oLFnNo.Add(i)
      oLFnNo.Sort()
    End If
  End Sub

  '------------------------------------------------------------------------------------------
  Private Sub GetLFnNo(ByRef oLFnNo As List(Of Integer), ByRef dbCnn As DbConnection)
    ' Rebuilds the list from NCDATA using only digit-only file names, converted to integers,
    ' limited to 2000–7999, each taken once and sorted.
    oLFnNo.Clear()

    '------------------------------------------------------------------------------------------
    ' Nur mit Select Distinct und Where Filename<>"" (bei reinem Select Filename From NcData) werden nur 5Sek. für 5000 Rec. benötigt.
    ' Ohne Distinct ca. 2.5 Min.
    Dim dbCmd As DbCommand = dbCnn.CreateCommand
    ' Each dialect filters digit-only names before converting. The Sql branch rejects any
    ' non-digit with PATINDEX, the Oracle branch deletes digits with TRANSLATE and keeps names
    ' where nothing is left, and the other branch uses IsNumeric and CINT.
    If _dbDc.DataProviderType = enumDcPfType.Sql Then
      dbCmd.CommandText = "SELECT V FROM (SELECT DISTINCT CONVERT(int,Filename) as V FROM NCDATA WHERE PATINDEX('%[^0-9]%', Filename) = 0) AS T WHERE T.V>=@FnMin and T.V<=@FnMax"
    ElseIf _dbDc.DataProviderType = enumDcPfType.Oracle Then
      dbCmd.CommandText = "SELECT V FROM (SELECT DISTINCT CAST (Filename AS INT) as V FROM NCDATA WHERE LENGTH(TRIM(TRANSLATE(Filename, ' 0123456789', ' '))) Is Null) T WHERE T.V>=@FnMin and T.V<=@FnMax"
    Else
      dbCmd.CommandText = "SELECT V FROM (SELECT DISTINCT CINT(Filename) as V FROM NCDATA WHERE IsNumeric(Filename)) AS T WHERE T.V>=@FnMin and T.V<=@FnMax"
    End If
    dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@FnMin", DbType.Int32, _iFnMin))
    dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@FnMax", DbType.Int32, _iFnMax))

    clsDbPf.CommandFix(dbCmd)
    Dim dbTbl As New DataTable
    dbTbl.Load(dbCmd.ExecuteReader)
    For Each dbRow As DataRow In dbTbl.Rows
      Dim o As Integer = CInt(dbRow(0))
      If Not oLFnNo.Contains(o) Then
        oLFnNo.Add(o)
      End If
    Next
    oLFnNo.Sort()
  End Sub

  '------------------------------------------------------------------------------------------
  Private Sub SetNcStatus(ByRef dbCnn As DbConnection, sRNR As String, dDate As Date, iStatus As enumSapStatus, sKennung As String)
    ' Appends a history row for the confirmation number instead of updating one, so every state
    ' change stays visible. It runs in its own transaction, and a failure is rolled back and
    ' rethrown to the caller.
    Dim dbCmd As DbCommand = Nothing
    dbCmd = dbCnn.CreateCommand
    dbCmd.CommandText = "Insert Into Status (RNR, [Date], [Status], Kennung) Values(@RNR, @Date, @Status, @Kennung)"
    dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@RNR", DbType.String, sRNR))
    dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Date", DbType.DateTime, clsDbPf.GetDateTime(dDate)))
    dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Status", DbType.Int32, iStatus))
    dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Kennung", DbType.String, sKennung))

    clsDbPf.CommandFix(dbCmd)
    dbCmd.Transaction = dbCnn.BeginTransaction
    Try
      dbCmd.ExecuteNonQuery()
      dbCmd.Transaction.Commit()
    Catch ex As Exception
      dbCmd.Transaction.Rollback()
      Throw
    End Try
  End Sub

  '------------------------------------------------------------------------------------------
  Private Sub SetNcDataInteger01(ByRef dbCnn As DbConnection, sFilename As String, iStatus As enumSapStatus)
    ' Stores the state in EXTRA.Integer01 of the record. DsRemove and DsRemove2 select NCDATA rows
    ' by Integer01 values, such as SapBooked, to decide what to delete.
    Dim dbCmd As DbCommand = Nothing
    dbCmd = dbCnn.CreateCommand
    dbCmd.CommandText = "UPDATE Extra SET Integer01=@Integer01 Where Filename=@Filename"
    dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Integer01", DbType.Int32, iStatus))
    dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, sFilename))

    clsDbPf.CommandFix(dbCmd)
    dbCmd.Transaction = dbCnn.BeginTransaction
    Try
      dbCmd.ExecuteNonQuery()
      dbCmd.Transaction.Commit()
    Catch ex As Exception
      dbCmd.Transaction.Rollback()
      Throw
    End Try
  End Sub

  '------------------------------------------------------------------------------------------
  Private Sub SetNcDataNestComment(ByRef dbCnn As DbConnection, sFilename As String, sNestComment As String)
    ' Appends the new message below any existing nest comment, so several machine errors for one
    ' file end up as separate lines. The read and the update are two separate commands, and only
    ' the update runs in a transaction.
    Dim dbCmd As DbCommand = Nothing
    Dim strFrom As String = ""

    dbCmd = dbCnn.CreateCommand
    dbCmd.CommandText = "SELECT NestComment FROM NEST Where Filename=@Filename"
    dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, sFilename))
    clsDbPf.CommandFix(dbCmd)
    Dim dt As New DataTable
    dt.Load(dbCmd.ExecuteReader)
    For Each dr As DataRow In dt.Rows
      strFrom = NZ(dr(0), "")
      Exit For
    Next
    If strFrom.Length > 0 Then
      sNestComment = strFrom & vbCrLf & sNestComment
    End If
    '------------------------------------------------------------------------------------------
    dbCmd = dbCnn.CreateCommand
    dbCmd.CommandText = "UPDATE Nest SET NestComment=@NestComment Where Filename=@Filename"
    dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@NestComment", DbType.String, sNestComment))
    dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, sFilename))

    clsDbPf.CommandFix(dbCmd)
    dbCmd.Transaction = dbCnn.BeginTransaction
    Try
      dbCmd.ExecuteNonQuery()
      dbCmd.Transaction.Commit()
    Catch ex As Exception
      dbCmd.Transaction.Rollback()
      Throw
    End Try
  End Sub

  '------------------------------------------------------------------------------------------
  Private Function GetDtNcDataWhereFilename(ByRef dbCnn As DbConnection, sFilename As String) As DataTable
    Dim dbCmd As DbCommand = Nothing
    Dim dbTbl As DataTable

    dbCmd = dbCnn.CreateCommand
    ' Returns every NCDATA row with this file name; DsImportSub uses the first.
    dbCmd.CommandText = "SELECT * FROM NCDATA Where Filename=@Filename"
    dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Filename", DbType.String, sFilename))
    clsDbPf.CommandFix(dbCmd)
    dbTbl = New DataTable
    dbTbl.Load(dbCmd.ExecuteReader)
    Return (dbTbl)
  End Function

  '------------------------------------------------------------------------------------------
  Private Function GetDVal(ByVal sFieldname As String, ByRef oDDef As Dictionary(Of String, String), ByRef oDVal As Dictionary(Of String, String)) As String
    ' Looks up the column's template and replaces every known placeholder, ignoring case. It then
    ' replaces $(Now) with the current time as text and cuts out any "$(...)" still left. With
    ' FN_P1 = "4711", "$(FN_P1)-$(Unknown)" becomes "4711-". A column without a template gives ""
    ' and is left out of the insert.
    Dim sParameter As String = ""
    If oDDef.ContainsKey(sFieldname) Then
      sParameter = oDDef(sFieldname)
    End If
    Dim lPos1 As Long, lPos2 As Long, sDummyKey As String = ""
    For Each sDummyKey In oDVal.Keys
      If InStr(1, sParameter, sDummyKey, CompareMethod.Text) > 0 Then
        sParameter = Replace(sParameter, sDummyKey, oDVal(sDummyKey), , , CompareMethod.Text)
      End If
    Next
    '----
    If InStr(1, sParameter, "$(Now)", CompareMethod.Text) <> 0 Then
      sParameter = Replace(sParameter, "$(Now)", Now, , , CompareMethod.Text)
    End If
    ' Evtl. Restpatterns löschen
    Do
      lPos1 = InStr(1, sParameter, "$(")
      lPos2 = InStr(1, sParameter, ")")
      If 0 < lPos1 And lPos1 < lPos2 Then
        sParameter = sParameter.Substring(0, lPos1 - 1) & sParameter.Substring(lPos2)
      Else
        Exit Do
      End If
    Loop
    Return (sParameter)
  End Function

  '------------------------------------------------------------------------------------------
  Private Sub SetDbVal(ByRef dc As DataColumn, ByRef dbPara As DbParameter, sVal As String)
    ' Val reads only the leading number and ignores the rest: "12abc" gives 12 and "abc" gives 0,
    ' so text alone does not throw for numeric columns. For doubles a comma is first turned into a
    ' dot, because Val only accepts a dot, so "3,5" becomes 3.5. Dates go through CDate, which
    ' follows the current culture and throws on unreadable text.
    If dc.DataType Is GetType(Int16) Then
      dbPara.DbType = DbType.Int16
      dbPara.Value = CInt(Val(sVal))
    ElseIf dc.DataType Is GetType(Int32) Then
      dbPara.DbType = DbType.Int32
      dbPara.Value = CLng(Val(sVal))
    ElseIf dc.DataType Is GetType(Double) Then
      dbPara.DbType = DbType.Double
      dbPara.Value = CDbl(Val(Replace(sVal, ",", ".", , , CompareMethod.Text)))
    ElseIf dc.DataType Is GetType(Date) Then
      dbPara.DbType = DbType.DateTime
      dbPara.Value = clsDbPf.GetDateTime(CDate(sVal))
    ElseIf dc.DataType Is GetType(String) AndAlso dc.MaxLength >= 0 AndAlso dc.MaxLength <= 255 Then
      dbPara.DbType = DbType.String
      dbPara.Value = Strings.Left(sVal, dc.MaxLength)
    Else
      dbPara.DbType = DbType.String
      dbPara.Value = sVal
    End If
  End Sub

  '------------------------------------------------------------------------------------------
  Private Sub DatFilesAdd(ByRef oCRsFiles As List(Of String), ByVal sDatFile As String)
    ' Each non-blank line of the .dat file names a file. Relative names resolve against the .dat's
    ' folder, and only files that exist are added, as full paths.
    Dim sDirInit As String = IO.Path.GetDirectoryName(sDatFile)
    Using oFile As New StreamReader(sDatFile)
      Do While oFile.Peek() >= 0
        Dim sFile As String = oFile.ReadLine().Trim
        If sFile.Length > 0 Then
          If IO.Path.GetPathRoot(sFile).Length = 0 Then
            sFile = Path.Combine(sDirInit, sFile)
          End If
          Dim oFileInfo As New System.IO.FileInfo(sFile)
          If oFileInfo.Exists Then
            oCRsFiles.Add(oFileInfo.FullName)
          End If
        End If
      Loop
    End Using
  End Sub

  '------------------------------------------------------------------------------------------
  Private Sub MoveFile(ByVal src As String, ByVal dst As String, ByVal ow As Boolean)
    ' File.Move does not overwrite, so an existing target is deleted first when ow is True; with
    ' ow False, an existing target makes the move throw.
    If ow And File.Exists(dst) Then
      EvteVik.FileDelete(dst, False)
    End If
    File.Move(src, dst)
  End Sub

  '------------------------------------------------------------------------------------------
  Private Function DsRemove() As Boolean
    ' Deletes every record whose Integer01 equals SapBooked, together with its CAM files, when
    ' SapBookedPartsRemove is on. It returns True without doing anything when that setting is off
    ' or when no job database was set up during this run.
    Dim dbCnn As DbConnection = Nothing
    Try
      If _dbDc Is Nothing Then
        Return (True)
      End If
      Dim bRemove As Boolean = StA("SapBookedPartsRemove", False)
      If Not bRemove Then
        Return (True)
      End If
      '------------------------------------------------------------------------------------------
      Dim iDepth As Integer = StA("FileSearchDepth", -1)
      '------------------------------------------------------------------------------------------
      Dim nMode As EvteVik.enumFileSearchMode = StA("FileSearchMode", EvteVik.enumFileSearchMode.None)
      '------------------------------------------------------------------------------------------
      Dim strStatus As String = ""
      '------------------------------------------------------------------------------------------
      dbCnn = _dbDc.Pf.CreateConnection
      dbCnn.ConnectionString = _dbDc.CnnStr
      '------------------------------------------------------------------------------------------
      If dbCnn.State = ConnectionState.Closed Then
        dbCnn.Open()
      End If

      '------------------------------------------------------------------------------------------
      Dim dbCmd As DbCommand = Nothing
      Dim dbTbl As DataTable = Nothing
      Dim strSql As String, strFilename As String

      ' Wenn Integer01 = SapBooked
      strSql = "Select * From NCDATA Where Integer01=@Integer01"
      dbCmd = dbCnn.CreateCommand
      dbCmd.CommandText = strSql
      dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Integer01", DbType.Int16, enumSapStatus.SapBooked))
      clsDbPf.CommandFix(dbCmd)
      dbTbl = New DataTable
      dbTbl.Load(dbCmd.ExecuteReader)
      Dim tCount As Long = dbTbl.Rows.Count
      Dim iCounter As Long
      ' tCount + 1 steps: one per record plus the closing report.
      BackgroundWorker1.ReportProgress(51, tCount + 1)
      ' Stop and cancel are checked before each record. A failed record is logged by DsRemoveSub
      ' and does not stop the loop.
      If tCount > 0 Then
        For Each dbRow As DataRow In dbTbl.Rows
          ' Action = 1 => Stop
          If _Action = 1 Then
            If MyMsgBox.Show(My.Resources.Msg_Stop,
                                        Microsoft.VisualBasic.MsgBoxStyle.OkCancel Or
                                        Microsoft.VisualBasic.MsgBoxStyle.Question,
                                        My.Resources.Msg_Question) = MsgBoxResult.Ok Then
              _Action = 0
            Else
              _Action = 2
            End If
          End If
          ' Action = 2 => Cancel
          If _Action = 2 Then
            Exit For
          End If
          ' The file name is read as text and used both for the file search and for the DELETE.
          strFilename = CStr(dbRow("Filename"))
          strStatus = String.Format(My.Resources.Msg_Remove02, strFilename)
          BackgroundWorker1.ReportProgress(61, strStatus)
          ' Statusmeldung
          BackgroundWorker1.ReportProgress(71, iCounter + 1)
          DsRemoveSub(dbCnn, dbRow, strFilename, iDepth, nMode)
        Next
      End If

      '------------------------------------------------------------------------------------------
      BackgroundWorker1.ReportProgress(71, tCount + 1)
      BackgroundWorker1.ReportProgress(61, "")

      Return (True)
    Catch ex As Exception
      TxtFile.LogWrite(LogFile, "Error Method: " & GetMethod() & vbCrLf & ex.ToString & vbCrLf)
      Return (False)
    Finally
      If dbCnn IsNot Nothing AndAlso dbCnn.State <> ConnectionState.Closed Then
        dbCnn.Close()
      End If
    End Try
  End Function

  '------------------------------------------------------------------------------------------
  Private Function DsRemoveSub(ByRef dbCnn As DbConnection, ByRef drD As DataRow, sFileName As String, intDepth As Integer, intFileSearchMode As EvteVik.enumFileSearchMode) As Boolean
    ' Deletes the files CamFiles lists for the record's machine and number, then deletes the
    ' record itself in its own transaction. Errors are logged and give False, and the caller
    ' continues with the next record.
    Try
      ' CAM-Files aus Plugin löschen
      Dim strMachine As String = drD("Machine")
      ' The machine row comes from _dtM, which DsImport loaded; a machine that is not in it gives
      ' Nothing for CamData.
      Dim drM As DataRow = _dtM.Rows.Find(strMachine)
      Dim oCamData As CamData = New CamData(_Country, drD, drM)
      Dim oCamFiles As CamFiles = New CamFiles(oCamData, intDepth, intFileSearchMode)
      Dim lstFiles As List(Of String) = oCamFiles.GetLstFileWithoutZipEntries()
      For Each sItem As String In lstFiles
        EvteVik.FileDelete(sItem)
      Next

      '------------------------------------------------------------------------------------------
      Dim dbCmd As DbCommand = Nothing
      dbCmd = dbCnn.CreateCommand
      dbCmd.CommandText = "DELETE FROM NCDATA WHERE FILENAME=@FILENAME"
      ' The DELETE target depends on the provider: Odbc and Oledb delete from NCDATA, and all
      ' other providers delete from DATA.
      Select Case _dbDc.DataProviderType
        Case enumDcPfType.Odbc
          dbCmd.CommandText = "DELETE FROM NCDATA WHERE FILENAME=@FILENAME"
        Case enumDcPfType.Oledb
          dbCmd.CommandText = "DELETE FROM NCDATA WHERE FILENAME=@FILENAME"
        Case Else
          dbCmd.CommandText = "DELETE FROM DATA WHERE FILENAME=@FILENAME"
      End Select
      dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@FILENAME", DbType.String, sFileName))
      clsDbPf.CommandFix(dbCmd)
      dbCmd.Transaction = dbCnn.BeginTransaction
      Try
        dbCmd.ExecuteNonQuery()
        dbCmd.Transaction.Commit()
      Catch ex As Exception
        dbCmd.Transaction.Rollback()
        Throw
      End Try

      Return (True)
    Catch ex As Exception
      TxtFile.LogWrite(LogFile, "Error Method: " & GetMethod() & vbCrLf & "Filename: " & sFileName & vbCrLf & ex.ToString & vbCrLf)
      Return (False)
    End Try
  End Function

  '------------------------------------------------------------------------------------------
  Private Function DsRemove2(ByRef dbCnn As DbConnection, iRemoveCount As Integer, ByRef oRemoveStatusValues As ObservableCollection(Of Integer)) As Boolean
    ' Removes at most iRemoveCount of the oldest records, ordered by CreateDate, whose Integer01
    ' is one of the given status values, to free numbers before an import. It runs on the caller's
    ' open connection and counts failed deletions in iErr without stopping.
    Try
      If _dbDc Is Nothing Then
        Return (True)
      End If
      Dim iErr As Integer = 0
      Dim intDepth As Integer = StA("FileSearchDepth", -1)
      Dim enuMode As EvteVik.enumFileSearchMode = StA("FileSearchMode", EvteVik.enumFileSearchMode.None)
      Dim strStatus As String = "", strFilename As String
      '------------------------------------------------------------------------------------------
      ' Datensätze mit den angegebenen Status-Werten
      Dim dbCmd As DbCommand = Nothing
      Dim dbTbl As DataTable = Nothing
      dbCmd = dbCnn.CreateCommand
      Dim lstWhere As New List(Of String)
      Dim i As Integer = 0
      ' One numbered parameter per status value: for the values {5, 7}, the condition is
      ' "Integer01=@Integer01_01 OR Integer01=@Integer01_02". DsImport calls this only when the
      ' collection has entries.
      For Each iv As Integer In oRemoveStatusValues
        i += 1
        lstWhere.Add("Integer01=@Integer01_" & i.ToString("00"))
        dbCmd.Parameters.Add(clsDbPf.CreateParameter(dbCmd, "@Integer01_" & i.ToString("00"), DbType.Int32, iv))
      Next
      dbCmd.CommandText = "SELECT * FROM NCDATA WHERE " & String.Join(" OR ", lstWhere.ToArray) & " ORDER BY CreateDate ASC"
      clsDbPf.CommandFix(dbCmd)
      dbTbl = New DataTable
      dbTbl.Load(dbCmd.ExecuteReader)
      Dim tCount As Long = dbTbl.Rows.Count
      ' Without a cancel, iLen is the number actually removed: the smaller of the number of
      ' matches and iRemoveCount. It serves as the progress maximum and appears in the status
      ' text.
      Dim iLen As Integer = tCount
      If iLen > iRemoveCount Then iLen = iRemoveCount
      ' Statusmeldung
      Dim iCounter As Long
      BackgroundWorker1.ReportProgress(51, iLen + 1)
      If tCount > 0 Then
        Dim iPos As Integer = 0
        For Each dbRow As DataRow In dbTbl.Rows
          ' Action = 1 => Stop
          If _Action = 1 Then
            If MyMsgBox.Show(My.Resources.Msg_Stop,
                             Microsoft.VisualBasic.MsgBoxStyle.OkCancel Or Microsoft.VisualBasic.MsgBoxStyle.Question,
                             My.Resources.Msg_Question) = MsgBoxResult.Ok Then
              _Action = 0
            Else
              _Action = 2
            End If
          End If
          ' Action = 2 => Cancel
          If _Action = 2 Then
            Exit For
          End If
          strFilename = CStr(dbRow("Filename"))
          strStatus = String.Format(My.Resources.Msg_Remove02, iPos + 1, iLen, strFilename)
          BackgroundWorker1.ReportProgress(61, strStatus)
          ' Statusmeldung
          BackgroundWorker1.ReportProgress(71, iCounter + 1)
          If Not DsRemoveSub(dbCnn, dbRow, strFilename, intDepth, enuMode) Then
            iErr += 1
          End If
          iPos += 1
          ' Stops after iRemoveCount records, even if more match.
          If iPos >= iRemoveCount Then
            Exit For
          End If
        Next
      End If
      '------------------------------------------------------------------------------------------
      BackgroundWorker1.ReportProgress(71, iLen + 1)
      BackgroundWorker1.ReportProgress(61, "")
      Return (True)
    Catch ex As Exception
      TxtFile.LogWrite(LogFile, "Error Method: " & GetMethod() & vbCrLf & ex.ToString & vbCrLf)
      Return (False)
    End Try
  End Function

  '------------------------------------------------------------------------------------------
  Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
    ' The buttons are enabled only while the worker runs and no request is pending. After either
    ' button is pressed, both stay disabled until the worker's dialog resets _Action to 0.
    Try
      Dim b As Boolean = False
      If BackgroundWorker1.IsBusy And _Action = 0 Then
        b = True
      End If
      If Button1.Enabled <> b Then
        Button1.Enabled = b
      End If
      If Button2.Enabled <> b Then
        Button2.Enabled = b
      End If
    Catch ex As Exception

    End Try
  End Sub

  '------------------------------------------------------------------------------------------
  Private Sub InitCulture()
    Try
      ' The language comes from ApplicationLanguage in the CAM settings and defaults to the
      ' current culture's two-letter code. An unknown name throws, the error is shown in a message
      ' box, and the culture stays unchanged.
      Dim ci As System.Globalization.CultureInfo = System.Globalization.CultureInfo.GetCultureInfo(StACam("ApplicationLanguage", Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName))
      ' A clone of the culture is created because the original culture is read-only.
      ci = DirectCast(ci.Clone(), System.Globalization.CultureInfo)
      ' Zahlenformat abhängig vom übergebenen Trennzeichen
      Dim intNumberDecimalSeparator As enumNumberDecimalSeparator = StACam("ApplicationNumberDecimalSeparator", enumNumberDecimalSeparator.ndsDefault)
      ' ndsDot formats 1234.5 as 1,234.5 and ndsComma as 1.234,5; ndsDefault keeps the culture's
      ' own separators.
      If intNumberDecimalSeparator = enumNumberDecimalSeparator.ndsDot Then
        ci.NumberFormat.NumberDecimalSeparator = "."
        ci.NumberFormat.NumberGroupSeparator = ","
      ElseIf intNumberDecimalSeparator = enumNumberDecimalSeparator.ndsComma Then
        ci.NumberFormat.NumberDecimalSeparator = ","
        ci.NumberFormat.NumberGroupSeparator = "."
      End If
      ' Set for the current thread and as the default for new threads, so work on other threads
      ' formats and parses with the same culture.
      System.Threading.Thread.CurrentThread.CurrentCulture = ci
      System.Threading.Thread.CurrentThread.CurrentUICulture = ci
      System.Globalization.CultureInfo.DefaultThreadCurrentCulture = ci
      System.Globalization.CultureInfo.DefaultThreadCurrentUICulture = ci
      Application.CurrentCulture = ci
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
    End Try
  End Sub

  '------------------------------------------------------------------------------------------
  Private Function SimulationCreateSamples() As Boolean
    ' Creates lMaxSim sample inputs before the import. Each copy is named with the next order
    ' number above the largest Data.Ordernumber, starting from 10000000 when there is none. Its
    ' XML is rewritten so the drawing, confirmation number and order fields refer to that copy.
    Dim dbCnn As DbConnection = Nothing
    Try
      ' Test mode copies randomly picked sample sets into the import folder under new numbers.
      Dim sDirImport As String = StA("FolderPaths", "")
      sDirImport = EvteVik.PathReplacePlaceholder(sDirImport)
      If sDirImport.Length = 0 Then
        TxtFile.LogWrite(LogFile, "Error Method: " & GetMethod() & vbCrLf &
                         "Importverzeichnis fehlt!" & vbCrLf)
        Return (False)
      End If
      If Not CheckDir(sDirImport) Then
        Return (False)
      End If

      '------------------------------------------------------------------------------------------
      Dim sDirSimulationSample As String = StA("SimulationDirSample", "")
      sDirSimulationSample = EvteVik.PathReplacePlaceholder(sDirSimulationSample)
      If Not Directory.Exists(sDirSimulationSample) Then
        TxtFile.LogWrite(LogFile, "Error Method: " & GetMethod() & vbCrLf &
                         "Beispielverzeichnis fehlt!" & vbCrLf)
        Return (False)
      End If

      ' Datenbank-Verbindung für Job-Daten
      Dim sDcCnn As String = StA("DcCnn", "")
      ' Sets _dbDc too, so DsRemove can still run when DsImport returns before creating its own.
      _dbDc = New BrariTroCls(sDcCnn)
      _dbDc.Init()
      dbCnn = _dbDc.Pf.CreateConnection
      dbCnn.ConnectionString = _dbDc.CnnStr
      If dbCnn.State = ConnectionState.Closed Then
        dbCnn.Open()
      End If

      Dim dbCmd As DbCommand
      '----
      dbCmd = dbCnn.CreateCommand
      dbCmd.CommandText = "Select Max(CreateDate) from Data"
      Dim dTimeMax As Date = Now.Date
      Dim dbTbl As New DataTable
      dbTbl.Load(dbCmd.ExecuteReader)
      For Each dbRow As DataRow In dbTbl.Rows
        If Not IsDBNull(dbRow(0)) Then
          dTimeMax = dbRow(0)
          dTimeMax = dTimeMax.Date
          dTimeMax = dTimeMax.AddDays(1)
        End If
      Next
      '----
      dbCmd = dbCnn.CreateCommand
      dbCmd.CommandText = "Select Max(Integer02) from Extra"
      Dim iOrdernumberMax As Integer = 0
      dbTbl = New DataTable
      dbTbl.Load(dbCmd.ExecuteReader)
      For Each dbRow As DataRow In dbTbl.Rows
        If Not IsDBNull(dbRow(0)) Then
          iOrdernumberMax = dbRow(0)
        End If
      Next
      iOrdernumberMax += 1
      '----
      dbCmd = dbCnn.CreateCommand
      dbCmd.CommandText = "Select Max(Ordernumber) from Data"
      ' Starting value when Data has no Ordernumber. Each sample adds 1 before use, so with an
      ' empty table the first file is 10000001.
      Dim iFilenameOrdernummer As Long = 10000000
      dbTbl = New DataTable
      dbTbl.Load(dbCmd.ExecuteReader)
      For Each dbRow As DataRow In dbTbl.Rows
        If Not IsDBNull(dbRow(0)) Then
          iFilenameOrdernummer = dbRow(0)
        End If
      Next

      '------------------------------------------------------------------------------------------
      Dim lstRdyFiles As New List(Of String)
      lstRdyFiles.AddRange(Directory.GetFiles(sDirSimulationSample, "*" & ".rdy", SearchOption.TopDirectoryOnly))
      If lstRdyFiles.Count = 0 Then
        Return (False)
      End If

      ' Random.Next(1, 100) excludes 100, so 1 to 99 samples are drawn. In mode 2 the user types
      ' the count, and 0, a negative number or non-numeric text (Val gives 0) ends without
      ' creating files.
      Dim lPos As Long, lMaxSim As Integer = _r4.Next(1, 100)
      If _Simulation = 2 Then
        lMaxSim = Val(InputBox("Anz.", "Beispiele", lMaxSim.ToString))
      End If
      If lMaxSim <= 0 Then
        Return (False)
      End If
      Dim sRdyFile As String, sXmlFile As String, sLogMsg As String, sDxfFile As String
      BackgroundWorker1.ReportProgress(41, lMaxSim)
      For lPos = 0 To lMaxSim - 1
        ' Action = 1 => Stop
        If _Action = 1 Then
          If MyMsgBox.Show(My.Resources.Msg_Stop,
                                Microsoft.VisualBasic.MsgBoxStyle.OkCancel Or
                                Microsoft.VisualBasic.MsgBoxStyle.Question,
                                My.Resources.Msg_Question) = MsgBoxResult.Ok Then
            _Action = 0
          Else
            _Action = 2
          End If
        End If
        ' Action = 2 => Cancel
        If _Action = 2 Then
          Return (False)
        End If

        iFilenameOrdernummer += 1
        sRdyFile = Path.Combine(sDirImport, iFilenameOrdernummer.ToString & ".rdy")
        sXmlFile = Path.ChangeExtension(sRdyFile, ".xml")
        sDxfFile = Path.ChangeExtension(sRdyFile, ".dxf")

        ' Next(0, Count) always gives a valid index, and the same sample may be picked more than
        ' once.
        Dim lPosSamples As Integer = _r3.Next(0, lstRdyFiles.Count)
        Dim sRdyFileSample As String = lstRdyFiles(lPosSamples)
        Dim sXmlFileSample As String = Path.ChangeExtension(sRdyFileSample, ".xml")
        Dim sDxfFileSample As String = Path.ChangeExtension(sRdyFileSample, ".dxf")

        File.Copy(sRdyFileSample, sRdyFile, True)
        '----
        Dim sXmlText As String = File.ReadAllText(sXmlFileSample, System.Text.Encoding.UTF8)
        Dim sPattern As String
        ' The lookbehind and lookahead patterns replace only the text between the tags: AUFNR gets
        ' the number, DXFPATH the import folder and DXFFILE "<number>.dxf". The AUFNR pattern
        ' matches digits only.
        sPattern = "(?<=<AUFNR>)[0-9]*(?=<\/AUFNR>)"
        sXmlText = MelneNor.Text.GetRegexReplace(sXmlText, sPattern, iFilenameOrdernummer)
        sPattern = "(?<=<DXFPATH>).*(?=<\/DXFPATH>)"
        sXmlText = MelneNor.Text.GetRegexReplace(sXmlText, sPattern, sDirImport)
        sPattern = "(?<=<DXFFILE>).*(?=<\/DXFFILE>)"
        sXmlText = MelneNor.Text.GetRegexReplace(sXmlText, sPattern, iFilenameOrdernummer.ToString & ".dxf")

        ' Both values are zero-padded: for 10000001, CONF_NO becomes "0010000001" (10 digits) and
        ' ORDERID "000010000001" (12 digits), so each sample carries its own confirmation number.
        sPattern = "(?<=<CONF_NO>).*(?=<\/CONF_NO>)"
        sXmlText = MelneNor.Text.GetRegexReplace(sXmlText, sPattern, iFilenameOrdernummer.ToString.PadLeft(10, "0"c))
        sPattern = "(?<=<ORDERID>).*(?=<\/ORDERID>)"
        sXmlText = MelneNor.Text.GetRegexReplace(sXmlText, sPattern, iFilenameOrdernummer.ToString.PadLeft(12, "0"c))

        File.WriteAllText(sXmlFile, sXmlText, System.Text.Encoding.UTF8)

        ' The drawing is copied into the import folder under the new name, which is where the
        ' rewritten DXFPATH and DXFFILE point.
        File.Copy(sDxfFileSample, sDxfFile, True)


        sLogMsg = String.Format(My.Resources.Msg_Simulation02, lPos + 1, lMaxSim, sXmlFile)
        BackgroundWorker1.ReportProgress(21, sLogMsg)
      Next
      ' During the loop only the detail text changes; this single step report (31) is the only bar
      ' update after the reset by 41, and then the text is cleared.
      BackgroundWorker1.ReportProgress(31, "")
      BackgroundWorker1.ReportProgress(21, "")

      Return (True)
    Catch ex As Exception
      TxtFile.LogWrite(LogFile, "Error Method: " & GetMethod() & vbCrLf & ex.ToString & vbCrLf)
      Return (False)
    Finally
      If dbCnn IsNot Nothing AndAlso dbCnn.State <> ConnectionState.Closed Then
        dbCnn.Close()
      End If
    End Try
  End Function

End Class
