' Checks, for each NC data record, whether the configured CAM subfolders under its machine
' directory hold any file, and writes a 0 or 1 flag per folder back into NCDATA. On load, the form
' reads its XML configuration into a hashtable and parses the /hwnd and /f switches, then starts a
' one-shot timer. The timer's tick starts the background worker, which opens the database through
' a provider factory. The worker loads the MACHINE table and the records, and updates each record
' in its own transaction. Progress reports drive the progress bar, completion closes the form, and
' closing is refused while the worker runs.
Imports System.Xml
Imports System.Data.Common
Imports EvteVik
Imports CamLornetixExistFilesInDir.BrariTro


Public Class frmMain
  '
  Private _Hwnd As IntPtr = IntPtr.Zero
  ''' <summary>
  ''' Raw command line, split into switches by GetCommandLineArgs.
  ''' </summary>
  Private _Command As String = ""
  Private _Cmd As String = ""
  ''' <summary>
  ''' Set from the LogShow setting, and forced to True when /f names an existing file.
  ''' </summary>
  Private _LogShow As Boolean = True
  ''' <summary>
  ''' Path from the /f switch; when it is non-empty, records come from this XML file instead of
  ''' NCDATA.
  ''' </summary>
  Private _XmlFile As String = ""
  ''' <summary>
  ''' Records processed by the worker; each row needs FILENAME and MACHINE columns.
  ''' </summary>
  Private _dtD As DataTable = Nothing
  ''' <summary>
  ''' Configuration keyed by element name without regard to case, filled once in Load before the
  ''' worker starts.
  ''' </summary>
  Private _objHtCfg As myHashtable
  '
  Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    Try
      ' bei Klick auf [x] FormClosing mit e.Cancel = True abbrechen
      If BackgroundWorker1.IsBusy = True Then
        ' The form closes later anyway, because RunWorkerCompleted calls Close once the worker is
        ' no longer busy.
        e.Cancel = True
      End If
    Catch ex As Exception
      '
      LogWriteException(ex, TraceEventType.Error, GetMethod(), "")
    Finally
      ' Logfile anzeigen?
      If Me._LogShow = True AndAlso
         clsGlobal.Log.Length > 0 Then
        '
        Dim objF As New dlgLog
        ' Shown modally over this form whenever showing is enabled and clsGlobal.Log holds text.
        objF.ShowDialog(Me)
      End If
    End Try
    '
  End Sub

  Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles Me.Load
    Try
      Me.Icon = My.Resources.CamLornetixExistFilesInDir
      Me.Text = My.Resources.frmMain_Text
      '
      Me.OK_Button.Image = My.Resources.Button_Accept.ToBitmap
      Me.Cancel_Button.Image = My.Resources.Button_Cancel.ToBitmap
      ' Cancel stays disabled until the timer tick starts the worker, so there is nothing to
      ' cancel before then.
      Me.OK_Button.Enabled = False
      Me.Cancel_Button.Enabled = False
      Me.OK_Button.Visible = False
      '
      My.Application.Log.DefaultFileLogWriter.BaseFileName = IO.Path.Combine(IO.Path.GetTempPath(),
                                                                             My.Application.Info.AssemblyName & "_" &
                                                                             Now.ToString("yyyyMMddHHmmss")
                                                                            )
      ' The log file name ends in a timestamp with second resolution, so each run writes its own
      ' file in the temp folder.
      My.Application.Log.DefaultFileLogWriter.AutoFlush = True
      '
      _objHtCfg = ReadXmlCfgToHashTable()

      ' Logfile anzeigen
      Me._LogShow = _objHtCfg.GetItem("LogShow", False)
      '
      ' Commandline auslesen
      _Command = Command()
      '
      Dim Args As Dictionary(Of String, String) = Me.GetCommandLineArgs
      If Args.ContainsKey("hwnd") = True Then
        _Hwnd = CLng(Args.Item("hwnd"))
      End If
      If Args.ContainsKey("f") = True Then
        ' Quotes are stripped, so /f "C:\a b.xml" becomes C:\a b.xml.
        _XmlFile = Args.Item("f").Replace("""", "")
      End If
      ' Logfile anzeigen, wenn XmlFile angegeben wurde
      If IO.File.Exists(_XmlFile) Then
        Me._LogShow = True
      End If
      '
      ' Wenn _Hwnd vorhanden, dann Anwendung als Child von _Hwnd starten
      If _Hwnd <> IntPtr.Zero Then
        ' Win32 SetParent embeds this window in the window whose handle was passed.
        SetParent(Me.Handle, _Hwnd)
      End If
      '
      ' Application zweimal aufgerufen?
      AppPrevInstance()

      With BackgroundWorker1
        .WorkerReportsProgress = True
        .WorkerSupportsCancellation = True
      End With

      ' Timer1 starten
      With Timer1
        .Stop()
        ' Deferring the start by 100 ms lets Load finish and the form appear before the work
        ' begins.
        .Interval = 100
        .Start()
      End With

    Catch ex As Exception
      '
      LogWriteException(ex, TraceEventType.Error, GetMethod(), "")
      '
      Me.Close()
    End Try
  End Sub

  Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
    Try
      ' Stopping first makes the tick fire once; RunWorkerAsync would throw if called while the
      ' worker is busy.
      Timer1.Stop()
      Me.Cancel_Button.Enabled = True

      BackgroundWorker1.RunWorkerAsync()
    Catch ex As Exception
      LogWriteException(ex, TraceEventType.Error, GetMethod(), "")
      '
      Me.Close()
    End Try
  End Sub

  Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
    Try
      ' Cam-DB
      Dim ProviderName As String = _objHtCfg.GetItem("CamProviderName", "System.Data.OleDb")
      Dim OleDbProvider As String = clsAccdb.FindOleDbProvider()
      ' The default connection string uses the OLE DB provider that clsAccdb finds at run time.
      Dim CamCnnStr As String = _objHtCfg.GetItem("CamCnnStr", "Provider=" & OleDbProvider & ";Data Source=C:\Projects\VS2022\Lornetix\CamLornetixIface\Data\Lornetix50.mdb")
      '
      Dim CamFilesInDir As String = _objHtCfg.GetItem("CamFilesInDir", "")
      Dim PathFind1 As String = _objHtCfg.GetItem("PathFind1", "")
      Dim PathReplacement1 As String = _objHtCfg.GetItem("PathReplacement1", "")

      ' CamFilesInDir auspacken und Queries aufbauen und 
      ' in CamFilesInDirDict aufnehmen       
      Dim aCamFilesInDir() As String = CamFilesInDir.Split(";")
      Dim CamFilesInDirDict As New Dictionary(Of String, String)
      Dim Value As String = ""
      ' Example: "IFC1=ifc1files;UFC=ufcfiles" gives IFC1→ifc1files and UFC→ufcfiles; entries
      ' without "=" are skipped, and a repeated key makes Add throw, which ends the whole run in
      ' the outer Catch.
      For Each Value In aCamFilesInDir
        ' format: "IFC1=ifc1files" oder "UFC=ufcfiles"
        If Value.Contains("=") = True Then
          Dim aValue() As String = Value.Split("=")
          CamFilesInDirDict.Add(aValue(0).Trim, aValue(1).Trim)
        End If
      Next

      ' Verbindung herstellen
      Dim CamCnn As DbConnection = Nothing
      System.Data.OleDb.Sqlite.AccessFactory.Register()
      ' ProviderName must be an invariant name known to DbProviderFactories; the Register call
      ' comes before this lookup.
      CamCnn = DbProviderFactories.GetFactory(ProviderName).CreateConnection
      CamCnn.ConnectionString = CamCnnStr
      If CamCnn.State = ConnectionState.Closed Then CamCnn.Open()

      ' Command
      Dim CamCmd As DbCommand = Nothing
      '
      ' MACHINE
      Dim dtM As New DataTable
      '
      CamCmd = CamCnn.CreateCommand
      CamCmd.CommandType = CommandType.Text
      CamCmd.CommandText = "SELECT * FROM MACHINE"
      CommandFix(CamCmd)
      dtM.Load(CamCmd.ExecuteReader)
      '
      dtM.PrimaryKey = New DataColumn() {dtM.Columns("MACHINE")}

      ' Daten laden
      If _XmlFile.Length > 0 Then
        ' The XML file must contain a table named ncdata.
        _dtD = LoadDataFromXml()
      Else
        _dtD = New DataTable

        CamCmd = CamCnn.CreateCommand
        CamCmd.CommandType = CommandType.Text
        CamCmd.CommandText = "SELECT FILENAME, MACHINE FROM NCDATA"
        CommandFix(CamCmd)
        _dtD.Load(CamCmd.ExecuteReader)
      End If
      '
      Me.BackgroundWorker1.ReportProgress(1, _dtD.Rows.Count + 1)

      Dim Filename As String = ""
      Dim Machine As String = ""
      Dim PepsDirectory As String = ""
      Dim FilePath As String = ""
      Dim CamFilesDir As String = ""
      Dim FilesInDir As Integer = 0
      '
      For Each dr As DataRow In _dtD.Rows
        '
        Me.BackgroundWorker1.ReportProgress(2, 1)

        ' Daten aus NCDATA lesen
        Filename = NZ(dr("FILENAME"), "")
        ' The machine's PEPSDIRECTORY becomes the base folder of the record's NC file.
        Machine = NZ(dr("MACHINE"), "")
        ' PepsDirectory ermitteln
        PepsDirectory = NZ(dtM.Rows.Find(Machine).Item("PEPSDIRECTORY"), "")
        '
        ' PathReplacement
        If PathFind1.Length > 0 And PathReplacement1.Length > 0 Then
          ' Both settings must be non-empty; every occurrence is replaced without regard to case,
          ' e.g. "X:\Peps" with find "x:\" and replacement "Y:\" gives "Y:\Peps".
          If PepsDirectory.IndexOf(PathFind1, StringComparison.CurrentCultureIgnoreCase) > -1 Then
            PepsDirectory = Replace(PepsDirectory, PathFind1, PathReplacement1, 1, -1, CompareMethod.Text)
          End If
        End If
        ' FilePath der NC-Datei aufbauen
        FilePath = IO.Path.Combine(PepsDirectory, Filename)

        ' UpdateCmd aufbauen
        '
        Dim SET_List As New List(Of String)
        ' Keyed "@" plus the column name, with value 0 or 1; the suffixes _1 and _2 are appended
        ' when the parameters are built.
        Dim camFilesInDir_List As New Dictionary(Of String, Integer)
        Dim WHERE_List As New List(Of String)
        For Each camFilesInDir_kvp As KeyValuePair(Of String, String) In CamFilesInDirDict
          CamFilesDir = IO.Path.Combine(FilePath, camFilesInDir_kvp.Value)
          ' IFC1 (IFC1files)
          ' IFC2 (IFC2files)
          ' IFC3 (IFC3files)
          ' ZNP1 (ZNP1files)
          ' ZNP2 (ZNP2files)
          ' ZNP3 (ZNP3files)
          ' UFC  (UFCfiles)
          FilesInDir = 0
          ' The flag is 0 when the folder is missing or empty, and 1 when a file exists at any
          ' depth below it. Example: PepsDirectory "Y:\Peps", FILENAME "A1" and value "ifc1files"
          ' check "Y:\Peps\A1\ifc1files".
          If IO.Directory.Exists(CamFilesDir) = True Then
            ' es gibt einen Unterordner der CamFilsInDir
            FilesInDir = IO.Directory.GetFiles(CamFilesDir, "*.*", IO.SearchOption.AllDirectories).Count

            If FilesInDir > 0 Then
              ' mindestens eine Datei im CamFilesDir
              FilesInDir = 1
            End If
          End If
          ' For key IFC1 this adds "IFC1=@IFC1_1" and the conditions "IFC1 IS NULL" and
          ' "IFC1<>@IFC1_2". A row is therefore written only when its flag is unset or differs,
          ' and the same value is bound under two names.
          SET_List.Add(String.Format("{0}=@{0}_1", camFilesInDir_kvp.Key))
          camFilesInDir_List.Add(String.Format("@{0}", camFilesInDir_kvp.Key), FilesInDir)
          WHERE_List.Add(String.Format("{0} IS NULL", camFilesInDir_kvp.Key))
          WHERE_List.Add(String.Format("{0}<>@{0}_2", camFilesInDir_kvp.Key))
        Next
        '
        CamCmd = CamCnn.CreateCommand

        CamCmd.CommandType = CommandType.Text
        CamCmd.CommandText = "UPDATE NCDATA SET " & String.Join(", ", SET_List.ToArray) &
                             " WHERE (" & String.Join(" OR ", WHERE_List.ToArray) & ") AND FILENAME = @FILENAME"
        For Each kvp As KeyValuePair(Of String, Integer) In camFilesInDir_List
          ' All _1 parameters, then all _2, then @FILENAME: this matches the order in which the
          ' placeholders appear in the SQL, which matters for providers that bind by position.
          CamCmd.Parameters.Add(CreatePara(CamCmd, kvp.Key & "_1", DbType.Int16, kvp.Value))
        Next
        For Each kvp As KeyValuePair(Of String, Integer) In camFilesInDir_List
          CamCmd.Parameters.Add(CreatePara(CamCmd, kvp.Key & "_2", DbType.Int16, kvp.Value))
        Next
        '
        CamCmd.Parameters.Add(CreatePara(CamCmd, "@FILENAME", DbType.String, 225, Filename))
        '
        CommandFix(CamCmd)
        '
        CamCmd.Transaction = CamCnn.BeginTransaction
        '
        Try
          ' Each record commits or rolls back alone; a failure is logged with its filename and the
          ' loop continues with the next record.
          CamCmd.ExecuteNonQuery()
          CamCmd.Transaction.Commit()
        Catch ex As Exception
          CamCmd.Transaction.Rollback()
          LogWriteException(ex, TraceEventType.Error, GetMethod(), "Filename=" & Filename)
        End Try
        '
        If Me.BackgroundWorker1.CancellationPending = True Then Exit For
        '
      Next
      '
      ' Arbeitsverbindung schliessen
      '
      If CamCnn.State = ConnectionState.Open Then CamCnn.Close()
    Catch ex As Exception
      ' Errors outside the per-record Try stop the run here; the worker then completes normally,
      ' and completion closes the form.
      LogWriteException(ex, TraceEventType.Error, GetMethod(), "")
    End Try
  End Sub

  Private Sub BackgroundWorker1_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
    Try
      ' Code 1 sets Maximum to the record count plus one, and code 2 advances one step per record.
      ' Example: with 10 records, Maximum is 11, ten steps give 10, and completion adds the last
      ' one.
      If e.ProgressPercentage = 1 Then
        '
        Me.ProgressBar1.Value = 0
        Me.ProgressBar1.Minimum = 0
        Dim maxProgress As Integer = Val(e.UserState)
        If maxProgress < 1 Then maxProgress = 1
        Me.ProgressBar1.Maximum = maxProgress
        '
      ElseIf e.ProgressPercentage = 2 Then
        If Me.ProgressBar1.Maximum > Me.ProgressBar1.Value Then
          Me.ProgressBar1.Value += 1
        End If
      End If
      '
    Catch ex As Exception
      LogWriteException(ex, TraceEventType.Error, GetMethod(), "")
    End Try
  End Sub

  Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
    Try
      ' Adds the final step reserved by the "+ 1" in the maximum, then closes the form, which is
      ' now allowed because the worker is no longer busy.
      If Me.ProgressBar1.Maximum > Me.ProgressBar1.Value Then
        Me.ProgressBar1.Value += 1
      End If
      '
      Me.Close()
    Catch ex As Exception
      LogWriteException(ex, TraceEventType.Error, GetMethod(), "")
    End Try
  End Sub

  Private Sub Cancel_Button_Click(sender As Object, e As EventArgs) Handles Cancel_Button.Click
    Try
      Me.Cancel_Button.Enabled = False
      ' This only sets CancellationPending; the loop checks it after the current record's update,
      ' so that record still finishes.
      Me.BackgroundWorker1.CancelAsync()
    Catch ex As Exception
      LogWriteException(ex, TraceEventType.Error, GetMethod(), "")
    End Try
  End Sub

  Private Function LoadDataFromXml() As DataTable
    '
    Dim ds As New DataSet
    ds.ReadXml(_XmlFile)
    ' Marks all loaded rows as unchanged.
    ds.AcceptChanges()
    '
    Return ds.Tables("ncdata")
    '
  End Function

  Private Function ReadXmlCfgToHashTable() As myHashtable
    '
    Try
      ' Konfiguration in Hashtable einlesen
      '
      Dim XmlFilename As String = ""
      ' The file is named like the assembly with "_config.xml"; it lies in the application folder
      ' when that folder is under ComDocsAppDir, and in ComDocsAppDir otherwise.
      If My.Application.Info.DirectoryPath.StartsWith(ComDocsAppDir, StringComparison.CurrentCultureIgnoreCase) Then
        ' appl. Anwendung
        XmlFilename = IO.Path.Combine(My.Application.Info.DirectoryPath, My.Application.Info.AssemblyName & "_config.xml")
      Else
        ' com. Anwendung
        XmlFilename = IO.Path.Combine(ComDocsAppDir, My.Application.Info.AssemblyName & "_config.xml")
      End If

      Dim objHashtable = New myHashtable(StringComparer.OrdinalIgnoreCase)

      Using objXmlTextreader As New XmlTextReader(XmlFilename)
        ' No external resources referenced by the XML are resolved.
        objXmlTextreader.XmlResolver = Nothing

        Dim ElementName As String = ""
        Dim ElementText As String = ""
        While objXmlTextreader.Read
          Select Case objXmlTextreader.NodeType
            Case XmlNodeType.Element
              ElementName = objXmlTextreader.Name
              ElementText = ""
            Case XmlNodeType.Text
              ElementText = objXmlTextreader.Value
            ' A key is added at each closing tag under the last opened element's name, and the
            ' first value found wins. In <cfg><LogShow>True</LogShow></cfg>, only LogShow→"True"
            ' is added, because </cfg> still sees LogShow. <A></A> gives A→"", and <A/> adds
            ' nothing.
            Case XmlNodeType.EndElement
              If Not objHashtable.ContainsKey(ElementName) Then
                objHashtable.Add(ElementName, ElementText)
              End If
          End Select
        End While
      End Using
      '
      Return objHashtable
      '
    Catch ex As Exception
      ' Rethrown to Load, whose Catch logs the error and closes the form.
      Throw ex
    End Try
    '
  End Function

  Private Function GetCommandLineArgs() As Dictionary(Of String, String)
    Dim Args As New Dictionary(Of String, String)
    ' Example: /hwnd 123 /f "C:\a b.xml" gives hwnd->123 and f->"C:\a b.xml". Keys are lower-cased
    ' and the first occurrence wins. A switch is a "/" after a space followed by a word, so a
    ' value may hold a path such as /tmp/a.xml.
    Dim CmdArray() As String = System.Text.RegularExpressions.Regex.Split(" " & _Command, "\s/(?=\w+(?:\s|$))")
    For Each Param As String In CmdArray
      If Param.Trim.Length > 0 Then
        '
        Dim cmd As String() = Param.Split({" "c}, 2)
        '
        If cmd.Length = 1 Then ' Param ohne Wert
          Dim key = cmd(0).Trim.ToLower
          If Args.ContainsKey(key) = False Then Args.Add(key, "")
          '
        ElseIf cmd.Length = 2 Then ' Param mit Wert
          Dim key = cmd(0).Trim.ToLower
          If Args.ContainsKey(key) = False Then Args.Add(key, cmd(1).Trim)
          '
        End If
        '
      End If
    Next
    Return Args
  End Function

  Private Sub AppPrevInstance()
    '
    '' - Programm beenden, wenn es schon gestartet ist       
    If Diagnostics.Process.GetProcessesByName(Diagnostics.Process.GetCurrentProcess.ProcessName).Length > 1 Then
      Throw New Exception(My.Resources.msg_AppPrevInstance)
    End If
    '
  End Sub

End Class
