' Runs a dialog that opens or creates a CAD document in an external CAD application through its
' COM API and brings that document in line with job data from an XML info file and a database.
' Load starts a one-shot timer whose tick calls Run on the UI thread. Run gathers arguments and
' settings, offers a template or import file when the document does not exist yet, builds a
' dictionary of joblist property values with placeholders filled in, and hands it to the
' background worker. The worker runs HyperCadSDocOpen, which finds or starts the application, sets
' tags, paths and joblist properties, renames joblists, updates the database and removes emptied
' folders. Progress reaches the status bar through BgwReportProgress, and the form closes when the
' worker completes.
Imports MelneNor
Imports EvteVik
Imports BrariTro
Imports JalleLia
Imports PluginIface
''' <summary>
''' Run fills the fields of this form on the UI thread, and the background work reads them
''' afterwards. Run starts the worker as its very last step, so every field is set before
''' HyperCadSDocOpen reads it.
''' </summary>
Public Class dlgRun
  ''' <summary>
  ''' The caller supplies these arguments before the form loads. Run reads keys such as hwnd, cmd,
  ''' info and file, and path overrides under their lower-case names such as projectdir.
  ''' </summary>
  Public _args As Dictionary(Of String, String)
  ''' <summary>
  ''' Parsed from the hwnd argument as a 64-bit number; it is only written to the protocol log.
  ''' </summary>
  Dim _Hwnd As IntPtr = IntPtr.Zero
  Dim _Command As String = ""
  ''' <summary>
  ''' Taken from the cmd argument when present.
  ''' </summary>
  Dim _Cmd As String = ""
  Dim _Config As String = ""
  ''' <summary>
  ''' Path of the CAM info XML. It defaults to CamInfo.xml in the temp directory, and Run stops with
  ''' a message if the file does not exist.
  ''' </summary>
  Dim _CamInfo As String = ""
  'hyperCAD Programm mit Pfad
  Dim _HyperCadS As String = ""
  ''' <summary>
  ''' Verzeichnis worin Vorlagen liegen
  ''' </summary>
  ''' <remarks></remarks>
  Dim _TemplatePath As String = ""
  ''' <summary>
  ''' Wartezeit
  ''' </summary>
  ''' <remarks></remarks>
  Dim _hmWt As Integer = 0
  ''' <summary>
  ''' Application path settings. Each one comes from stored settings, can be overridden by an
  ''' argument, has its placeholders expanded, and is applied to the application only when
  ''' non-empty.
  ''' </summary>
  Dim _GlobalWorkingSpace As String = ""
  Dim _ProjectsPath As String = ""
  Dim _POFPath As String = ""
  Dim _NCPath As String = ""
  ''' <summary>
  ''' Falls back to the folder of the document when both settings and arguments leave it empty.
  ''' </summary>
  Dim _ProjectDir As String = ""
  ''' <summary>
  ''' Kept as text because it is passed unchanged to the document's UseProjects property; an empty
  ''' setting becomes "1".
  ''' </summary>
  Dim _UseProjects As String = "1"
  'Modell (Datei) mit Pfad
  Dim _File As String = ""
  'Modell (Datei) ohne Pfad
  Dim _Extension As String = ""
  ''' <summary>
  ''' Filename column of the first NcData row in the CAM info. It is the key for the NCDATA rows
  ''' that DataLoad reads and DataUpdate changes.
  ''' </summary>
  Dim _Filename As String = ""

  ''' <summary>
  ''' Main window handle of the CAD process, captured by HmAppActivate and used as the owner of the
  ''' rename and protocol dialogs. It stays zero if no window title matched the document.
  ''' </summary>
  Dim _hmAppHwnd As IntPtr = IntPtr.Zero

  ''' <summary>
  ''' Hilfsvariable um die eigentliche MessageMode zu retten, damit der Wert nach diesem Programmlauf in diesem Zustand weiterläuft
  ''' </summary>
  ''' <remarks></remarks>
  Dim _MessageMode As Integer = 0
  ''' <summary>
  ''' Compared with enumShowProtocol.hmSpYes to decide whether the protocol window is shown at the
  ''' end of the run.
  ''' </summary>
  Dim _ShowProtocol As Integer = 0

  ''' <summary>
  ''' Set only when the hmJoblistNcDirGiven setting is non-empty. The value "1" enables the
  ''' per-joblist NC-directory and POF updates.
  ''' </summary>
  Dim _hmJoblistNcDirGiven As String = ""
  ''' <summary>
  ''' Loaded from the CAM info file in Run; only the first Filename value of its NcData table is
  ''' read.
  ''' </summary>
  Dim _dsCamInfo As DataSet = Nothing
  ''' <summary>
  ''' Import Dateiendung einer alternativen Import Datei
  ''' </summary>
  ''' <remarks></remarks>
  Dim _ImportExtension As String = ""

  ''' <summary>
  ''' überschreiben der Solid Eigenschaften wie Kategorie Eigenschaften
  ''' </summary>
  ''' <remarks></remarks>
  Dim _SolidSetProperties As Integer = 0

  ''' <summary>
  ''' -1 = keine aktion, Wert wird nicht vorgegeben, es bleibt in diesem Zustand wo es gerade hyperCADS ist
  ''' 0 = ausschalten
  ''' 1 = einschalten
  ''' </summary>
  ''' <remarks></remarks>
  Dim _hmMessageMode As Integer = -1
  ''' <summary>
  ''' Protocol of every changed property, tag, rename and merge. It is recreated at the start of
  ''' each HyperCadSDocOpen run and shown in the protocol window.
  ''' </summary>
  Dim _sb As System.Text.StringBuilder

  ''' <summary>
  ''' Filled by DataLoad with the NCDATA and MACHINE rows for _Filename. It supplies placeholder
  ''' values for the dictionary and the values written into document tags.
  ''' </summary>
  Dim _DsNcData As DsNcData

  ''' <summary>
  ''' A close request is refused while the worker is still busy, and the worker is aborted instead.
  ''' RunWorkerCompleted closes the form once the worker has stopped.
  ''' </summary>
  Private Sub dlgRun_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
    Try
      If BackgroundWorker1.IsBusy Then
        e.Cancel = True
        Status(RmI.GetString("msg_hyperCAD_Cancel", "Aktion abgebrochen!"))
        BackgroundWorker1.Abort()
      Else
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Sets the icon and title and enables progress and cancellation on the worker. It then starts a
  ''' 100 ms timer, so Run begins only after the form is shown and can display status.
  ''' </summary>
  Private Sub dlgRun_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    Try
      Me.Icon = My.Resources.icPlugin

      Me.Text = RmI.GetString(Me.Name & "_Text", "CAMMAN - hyperCADS - [{0}]", "")
      With BackgroundWorker1
        'set both these to true to support progress and cancellation
        .WorkerReportsProgress = True
        .WorkerSupportsCancellation = True
      End With

      Dim t As Timer = Timer1
      t.Stop()
      t.Interval = 100
      t.Start()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' The timer is stopped first so that Run executes only once. Run returns True after handing the
  ''' work to the background worker, which later closes the form itself. False means input was
  ''' missing or an error was shown, so the form closes here.
  ''' </summary>
  Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
    Try
      Timer1.Stop()
      If Run() Then
      Else
        Status(RmI.GetString("msg_hyperCAD_Ready", "fertig ..."))
        Me.Close()
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Runs on the UI thread and does everything that needs user interaction or stored settings
  ''' before the COM work starts. It resolves arguments and settings into fields, offers template
  ''' and import choices for a new document, loads job data and builds the joblist property
  ''' dictionary. It returns True only when the background worker has been started.
  ''' </summary>
  Function Run() As Boolean
    Try
      Status(RmI.GetString("msg_hyperCAD_Start", "start ..."))

      ' Keys are looked up exactly as written, so the caller's dictionary must use these names.
      With _args
        If .ContainsKey("hwnd") Then
          _Hwnd = New IntPtr(CLng(.Item("hwnd")))
        End If
        If .ContainsKey("cmd") Then
          _Cmd = .Item("cmd")
        End If
        If .ContainsKey("info") Then
          _CamInfo = .Item("info")
        End If

        '########## CamInfo
        If _CamInfo.Length = 0 Then
          ' Without an info argument the default temp path is used, and that file must exist as
          ' well.
          _CamInfo = PathCombine(TmpDir, "CamInfo.xml")
        End If
        ' Quote characters are removed so that a value passed with surrounding quotes becomes a
        ' plain path.
        _CamInfo = _CamInfo.Replace(Chr(34), "")
        If _CamInfo.Length = 0 OrElse Not IO.File.Exists(_CamInfo) Then
          MyMsgBox.Show(RmI.GetString("MSG_CamInfoIsMissing", "CamInfo: '{0}' existiert nicht!", _CamInfo), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
          Return False
        End If
        GetDsCamInfo(_Config)

        ' Stored settings supply the program path, template folder, protocol flag, import
        ' extension, property-override mode, message mode and wait time, each with the default
        ' shown here.
        _HyperCadS = StA.Item("hmPath", "")
        _TemplatePath = StA.Item("hmTemplatePath", "")
        _ShowProtocol = StA.Item("hmShowProtocol", 0)
        _ImportExtension = StA.Item("hmImportExtension", "")
        _SolidSetProperties = StA.Item("hmSolidSetProperties", 1)
        _hmMessageMode = StA.Item("hmMessageMode", -1)
        _hmWt = StA.Item("hmWt", 100)
        ' Wait times outside 1 to 59999 ms fall back to 100; for example, 0 or 60000 becomes 100,
        ' while 250 is kept. Sleep uses this value as the pause between COM polling steps.
        If _hmWt <= 0 Or 60000 <= _hmWt Then
          _hmWt = 100
        End If
        _HyperCadS = PathReplacePlaceholder(_HyperCadS)
        ' If the configured program path is empty or missing after placeholder expansion, the path
        ' is looked up through clsReg instead.
        If _HyperCadS.Length = 0 OrElse Not IO.File.Exists(_HyperCadS) Then
          _HyperCadS = clsReg.GetHyperCadS()
        End If
        _TemplatePath = PathReplacePlaceholder(_TemplatePath)

        _GlobalWorkingSpace = StA.Item("hmAppGlobalWorkingSpace", "")
        _ProjectsPath = StA.Item("hmAppProjectsPath", "")
        _POFPath = StA.Item("hmAppPOFPath", "")
        _NCPath = StA.Item("hmAppNCPath", "")
        ' Arguments override the stored application paths. Each value is trimmed and unquoted
        ' before placeholders are expanded.
        If .ContainsKey("GlobalWorkingSpace".ToLower) Then
          _GlobalWorkingSpace = .Item("GlobalWorkingSpace".ToLower).Trim.Replace(Chr(34), "")
        End If
        If .ContainsKey("ProjectsPath".ToLower) Then
          _ProjectsPath = .Item("ProjectsPath".ToLower).Trim.Replace(Chr(34), "")
        End If
        If .ContainsKey("POFPath".ToLower) Then
          _POFPath = .Item("POFPath".ToLower).Trim.Replace(Chr(34), "")
        End If
        If .ContainsKey("NCPath".ToLower) Then
          _NCPath = .Item("NCPath".ToLower).Trim.Replace(Chr(34), "")
        End If
        _GlobalWorkingSpace = PathReplacePlaceholder(_GlobalWorkingSpace)
        _ProjectsPath = PathReplacePlaceholder(_ProjectsPath)
        _POFPath = PathReplacePlaceholder(_POFPath)
        _NCPath = PathReplacePlaceholder(_NCPath)

        If .ContainsKey("file") Then
          _File = .Item("file")
        End If
        ' An empty file argument ends the run, because every later step depends on the document
        ' path.
        _File = _File.Replace(Chr(34), "")
        If _File.Length = 0 Then
          MyMsgBox.Show(RmI.GetString("MSG_FileIsMissing", "Datei: '{0}' fehlt!", _File), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
          Return False
        End If
        Me.Text = RmI.GetString(Me.Name & "_Text", "CAMMAN - hyperCADS - [{0}]", _File)
        Status(RmI.GetString("msg_hyperCAD_open", "öffne {0} ...", _File))
        ' The extension drives the template file filter further down.
        _Extension = IO.Path.GetExtension(_File)

        _ProjectDir = StA.Item("hmDocProjectDir", "")
        ' _UseProjects is a string, so the numeric default 1 is stored as "1".
        _UseProjects = StA.Item("hmDocUseProjects", 1)
        If .ContainsKey("ProjectDir".ToLower) Then
          _ProjectDir = .Item("ProjectDir".ToLower).Trim.Replace(Chr(34), "")
        End If
        _ProjectDir = PathReplacePlaceholder(_ProjectDir)
        ' An empty project directory defaults to the folder of the document; for example,
        ' C:\Jobs\A\Part42.x gives C:\Jobs\A.
        If _ProjectDir.Length = 0 Then
          _ProjectDir = IO.Path.GetDirectoryName(_File)
        End If
        If _UseProjects.Length = 0 Then
          _UseProjects = "1"
        End If


        Dim tplFilename As String = ""
        Dim cadFilename As String = ""
        'Wenn die Dokument Datei noch nicht existiert also es noch kein Dokument but, dann erzeugen wir ihm aus einer Vorlage
        If Not IO.File.Exists(_File) Then

          Status(RmI.GetString("msg_hyperCAD_Template", "Vorlage wählen ..."))
          ' If a templatelist.xml is found, it is offered in the list dialog; otherwise the user
          ' picks a template file directly.
          Dim xmlTemplatelist As String = GetTemplatelistXml()
          If xmlTemplatelist.Length = 0 Then
            Dim fd As New OpenFileDialog
            fd.Title = RmI.GetString("msg_hyperCAD_Template", "Vorlage wählen ...")
            fd.InitialDirectory = _TemplatePath
            ' The filter accepts the document extension and the same extension with a trailing t;
            ' for a document ending in .abc it lists *.abc;*.abct.
            fd.Filter = String.Format("Vorlagedatei (*{0};*{0}t)|*{0};*{0}t", _Extension)
            fd.CheckFileExists = True
            fd.FileName = String.Empty
            If fd.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
              ' The chosen template is copied to the document path at once, and only its name
              ' without extension is kept in tplFilename. Cancelling leaves the document missing
              ' and tplFilename empty.
              IO.File.Copy(fd.FileName, _File)
              tplFilename = IO.Path.GetFileNameWithoutExtension(fd.FileName)
            End If
            fd = Nothing
          Else
            Dim dlg = New dlgTemplatelist
            ' The list dialog returns the selected template in _tplFilename; on this path nothing
            ' is copied here.
            dlg._xmlTemplatelist = xmlTemplatelist
            If dlg.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
              tplFilename = dlg._tplFilename
            End If
            dlg = Nothing
          End If

          'Kann eine Import Datei gefunden werden?
          If tplFilename.Length > 0 Then
            ' An import file is offered only when a template was chosen, an import extension is
            ' configured, and at least one matching file is found under the project directory.
            If _ImportExtension.Length > 0 AndAlso EvteVik.GetFileListSearchPatternLike(_ProjectDir, -1, EvteVik.enumFileSearchMode.Files, "*.*", _ImportExtension).Count > 0 Then
              Status(RmI.GetString("msg_hyperCAD_Import", "Modell laden ..."))
              Dim fd As New OpenFileDialog
              fd.Title = RmI.GetString("msg_hyperCAD_Import", "Modell laden ...")
              fd.InitialDirectory = _ProjectDir
              fd.Filter = String.Format("Import Datei ({0})|{0}", _ImportExtension)
              fd.CheckFileExists = True
              fd.FileName = String.Empty
              If fd.ShowDialog(Me) = System.Windows.Forms.DialogResult.OK Then
                ' The chosen path goes to the worker, which merges it into the document after the
                ' document is open.
                cadFilename = fd.FileName
              End If
              fd = Nothing
            End If
          End If

        End If


        'Erzeugt Metadaten für hyperMILL, für die Lange Protokoll Phase
        Dim dic As New Dictionary(Of String, String)
        ' Each setting below is added only when non-empty and is keyed by its setting name.
        ' HyperCadSDocOpen finds these entries by putting hmJoblist in front of the joblist
        ' property name, so the key hmJoblistJLComment1 feeds the property JLComment1.
        Dim settingsKey As String = ""
        Dim settingsVal As String = ""

        settingsKey = "hmJoblistJLState"
        settingsVal = StA.Item(settingsKey, "")
        If settingsVal.Length > 0 Then dic.Add(settingsKey, settingsVal)
        settingsKey = "hmJoblistJLComment1"
        settingsVal = StA.Item(settingsKey, "")
        If settingsVal.Length > 0 Then dic.Add(settingsKey, settingsVal)
        settingsKey = "hmJoblistJLComment2"
        settingsVal = StA.Item(settingsKey, "")
        If settingsVal.Length > 0 Then dic.Add(settingsKey, settingsVal)
        settingsKey = "hmJoblistJLComment3"
        settingsVal = StA.Item(settingsKey, "")
        If settingsVal.Length > 0 Then dic.Add(settingsKey, settingsVal)
        settingsKey = "hmJoblistJLComment4"
        settingsVal = StA.Item(settingsKey, "")
        If settingsVal.Length > 0 Then dic.Add(settingsKey, settingsVal)
        settingsKey = "hmJoblistJLComment5"
        settingsVal = StA.Item(settingsKey, "")
        If settingsVal.Length > 0 Then dic.Add(settingsKey, settingsVal)
        settingsKey = "hmJoblistJLComment6"
        settingsVal = StA.Item(settingsKey, "")
        If settingsVal.Length > 0 Then dic.Add(settingsKey, settingsVal)
        settingsKey = "hmJoblistJLComment7"
        settingsVal = StA.Item(settingsKey, "")
        If settingsVal.Length > 0 Then dic.Add(settingsKey, settingsVal)
        settingsKey = "hmJoblistJLComment8"
        settingsVal = StA.Item(settingsKey, "")
        If settingsVal.Length > 0 Then dic.Add(settingsKey, settingsVal)
        settingsKey = "hmJoblistJLComment9"
        settingsVal = StA.Item(settingsKey, "")
        If settingsVal.Length > 0 Then dic.Add(settingsKey, settingsVal)
        settingsKey = "hmJoblistJLComment10"
        settingsVal = StA.Item(settingsKey, "")
        If settingsVal.Length > 0 Then dic.Add(settingsKey, settingsVal)
        settingsKey = "hmJoblistMountingPoint"
        settingsVal = StA.Item(settingsKey, "")
        If settingsVal.Length > 0 Then dic.Add(settingsKey, settingsVal)
        settingsKey = "hmJoblistTailStockOffset"
        settingsVal = StA.Item(settingsKey, "")
        If settingsVal.Length > 0 Then dic.Add(settingsKey, settingsVal)
        settingsKey = "hmJoblistManuellSetPartOffset"
        settingsVal = StA.Item(settingsKey, "")
        If settingsVal.Length > 0 Then dic.Add(settingsKey, settingsVal)
        settingsKey = "hmJoblistManuellSetPartOffset1"
        settingsVal = StA.Item(settingsKey, "")
        If settingsVal.Length > 0 Then dic.Add(settingsKey, settingsVal)
        settingsKey = "hmJoblistMountingRotation"
        settingsVal = StA.Item(settingsKey, "")
        If settingsVal.Length > 0 Then dic.Add(settingsKey, settingsVal)

        settingsKey = "hmJoblistNcDirGiven"
        settingsVal = StA.Item(settingsKey, "")
        If settingsVal.Length > 0 Then
          dic.Add(settingsKey, settingsVal)
          ' Also kept in a field, because it switches the NC-directory handling in the joblist
          ' loop.
          _hmJoblistNcDirGiven = settingsVal
        End If

        settingsKey = "hmJoblistUseDocuSettings"
        settingsVal = StA.Item(settingsKey, "")
        If settingsVal.Length > 0 Then dic.Add(settingsKey, settingsVal)

        'Load Joblist Info 
        _dsCamInfo = GetDsCamInfo(_CamInfo)
        ' Only the first NcData row is read. If the table has no Filename column, _Filename stays
        ' empty and the database queries find no rows.
        With _dsCamInfo.Tables("NcData")
          For Each dr As DataRow In .Rows
            If Not .Columns.Contains("Filename") Then Exit For
            _Filename = NZ(dr("Filename"), "")
            Exit For
          Next
        End With

        ' Must run after _Filename is known and before placeholder expansion, which reads the
        ' loaded NcData row.
        DataLoad()

        Dim cadFilename1 As String = IO.Path.GetFileNameWithoutExtension(_File)
        Dim keys As New List(Of String)(dic.Keys)
        For Each key In keys
          ' Document-name substitution ignores case; with document Part42, the value Job
          ' $(DocumentName) becomes Job Part42.
          If dic(key).IndexOf("$(DocumentName)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
            dic(key) = Replace(dic(key), "$(DocumentName)", cadFilename1, 1, -1, CompareMethod.Text)
          End If
        Next

        ' Each $(Column) placeholder is replaced with that column's value from the first NcData
        ' row only, and DBNull gives an empty string. For example, $(MACHINE) with MACHINE = M5
        ' becomes M5. Placeholders without a matching column stay as written, and so do all of
        ' them when no row was loaded.
        With _DsNcData.Tables("NcData")
          For Each dr As DataRow In .Rows
            For Each dc As DataColumn In .Columns
              For Each key In keys
                If dic(key).IndexOf("$(" & dc.ColumnName & ")", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                  dic(key) = Replace(dic(key), "$(" & dc.ColumnName & ")", NZ(dr(dc.ColumnName), ""), 1, -1, CompareMethod.Text)
                End If
              Next
            Next
            Exit For
          Next
        End With

        ' Trimming after substitution removes spaces left behind where a placeholder expanded to
        ' an empty value.
        For Each key In keys
          dic(key) = dic(key).Trim
        Next

        ' The worker reads this list by position: first the dictionary, then the template name,
        ' then the import file.
        Dim listOfObjects As New List(Of Object)
        listOfObjects.Add(dic)
        listOfObjects.Add(tplFilename)
        listOfObjects.Add(cadFilename)
        ' Control returns to the UI thread at once; from here on the worker owns the COM work.
        BackgroundWorker1.RunWorkerAsync(listOfObjects)
      End With

      Return True
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Returns the given default for DBNull and every other value unchanged, including Nothing.
  ''' </summary>
  Private Function NZ(ByVal Value As Object, ByVal DefaultValue As Object) As Object
    If IsDBNull(Value) Then
      Return DefaultValue
    Else
      Return Value
    End If
  End Function

  ''' <summary>
  ''' Reads the XML into a new data set and marks all rows unchanged. A path that does not exist
  ''' gives Nothing.
  ''' </summary>
  Private Function GetDsCamInfo(ByVal xmlCamInfo As String) As DataSet
    If IO.File.Exists(xmlCamInfo) Then
      Dim ds As New DataSet("CamInfo")
      ds.ReadXml(xmlCamInfo)
      ds.AcceptChanges()
      Return ds
    Else
      Return Nothing
    End If
  End Function

  ''' <summary>
  ''' Pauses the calling thread for the wait time from settings, which lies between 1 and 59999 ms.
  ''' </summary>
  Private Sub Sleep()
    System.Threading.Thread.Sleep(_hmWt)
  End Sub
  ''' <summary>
  ''' Activates every running process whose name equals the program file name without its extension.
  ''' </summary>
  Private Sub ApplicationActivate()
    Dim prs As Process() = Process.GetProcessesByName(IO.Path.GetFileNameWithoutExtension(_HyperCadS))
    For Each pr As Process In prs
      AppActivate(pr.Id)
    Next
  End Sub
  'Prozess öffnen, Dokument öffnen, Dokument einstellungen ändern, Prozess speichen mit UpdatePaths = False
  ''' <param name="dic"></param>
  ''' <param name="tplFilename">Vorlage Dateiname</param>
  ''' <remarks></remarks>
  Private Sub HyperCadSDocOpen(ByRef dic As Dictionary(Of String, String), ByVal tplFilename As String, ByVal cadFilename As String)
    ' Runs on the worker thread. It finds an application that already has the document open, or
    ' starts one. With message output switched off, it imports, sets tags, application paths,
    ' document and joblist properties and renames joblists. It then restores the message mode,
    ' shows the protocol, releases the COM objects, updates the database and deletes emptied
    ' joblist folders. Exceptions are rethrown to DoWork, which shows them.
    Try
      _sb = New System.Text.StringBuilder

      'kopieren der Vorlage
      If _File.Length > 0 AndAlso tplFilename.Length > 0 Then
        ' The template is copied only when the document is still missing and tplFilename names an
        ' existing file.
        If Not IO.File.Exists(_File) Then
          If IO.File.Exists(tplFilename) Then
            FileDirectoryCreate(_File)
            IO.File.Copy(tplFilename, _File)
          End If
        End If
      End If

      '*********************************************************************************
      BgwReportProgress(1, RmI.GetString("msg_hyperCAD_hmApi_01", "hole Objekt {0}", "hmApi.ApplicationCreator"))
      ' The creator object is the entry point for listing running applications and attaching to
      ' them, so it must exist before any application is looked up.
      Dim hmAc As Object = GetHmAc()
      Sleep()

      Dim bHmDocIsOpen As Boolean = False

      '*********************************************************************************
      'anlegen oder feststellen ob es hmApp schon gibt, bzw. ob es ein Dokument geöffnet ist
      BgwReportProgress(1, RmI.GetString("msg_hyperCAD_hmApp_01", "hole Objekt {0}", "hmAPI.IApplication"))
      Dim hmApp As JALBETRA.hyperMILL.API.IApplication = Nothing
      ' Running applications are searched only when the document file exists. Each one is
      ' registered before its active document is read.
      If _File.Length > 0 AndAlso IO.File.Exists(_File) Then
        Dim appColl As ICollection(Of JALBETRA.hyperMILL.API.IApplication) = hmAc.GetApplications()
        For Each app As JALBETRA.hyperMILL.API.IApplication In appColl
          hmApp = app
          hmAppRegister(hmApp)
          Try
            If hmApp.ActiveDocument IsNot Nothing Then
              ' A running application counts only if its active document has the same path,
              ' compared without regard to case.
              If hmApp.ActiveDocument.Name.ToLower = _File.ToLower Then
                BgwReportProgress(1, RmI.GetString("msg_hyperCAD_WaitDocumentInit", "warte bis das Dokument initialisiert ist"))
                HmAppActivate()
                bHmDocIsOpen = True
                Exit For
              End If
            End If
          Catch ex As System.Runtime.InteropServices.COMException
            ' A COM error here means that application cannot answer yet. It is reported, and the
            ' next application is tried.
            BgwReportProgress(1, ex.Message)
          End Try
        Next
      End If
      'wenn kein Dokument geöffnet ist oder es keine App (Prozess) gibt ...
      If Not bHmDocIsOpen Then
        ' Without a matching open document, a new process is started: with the document if the
        ' file exists, otherwise empty.
        hmApp = GetHmApp(hmAc)
      ElseIf _SolidSetProperties = clsAllUserSettings.enumSolidSetProperties.hmSspNo Then
        Exit Sub
      End If

      '*********************************************************************************
      'Datei anpassung
      If _File.Length = 0 OrElse Not IO.File.Exists(_File) Then Exit Sub
      ' A document that still does not exist ends the run just above, for example after the
      ' template choice was cancelled. In that case the application was started empty.
      Dim hmFilename As String = _File
      Dim hmShortFilename As String = IO.Path.GetFileNameWithoutExtension(hmFilename)

      ' Header lines that record the inputs. They are always appended, so the log is never empty
      ' when the protocol check is reached.
      _sb.AppendLine(String.Format("{0} = {1}", "_cmd", _Command))
      _sb.AppendLine(String.Format("{0} = {1}", "_Config", _Config))
      _sb.AppendLine(String.Format("{0} = {1}", "_CamInfo", _CamInfo))
      _sb.AppendLine(String.Format("{0} = {1}", "_HyperCadS", _HyperCadS))
      _sb.AppendLine(String.Format("{0} = {1}", "_TemplatePath ", _TemplatePath))

      _sb.AppendLine(String.Format("{0} = {1}", "_GlobalWorkingSpace", _GlobalWorkingSpace))
      _sb.AppendLine(String.Format("{0} = {1}", "_ProjectsPath", _ProjectsPath))
      _sb.AppendLine(String.Format("{0} = {1}", "_POFPath", _POFPath))
      _sb.AppendLine(String.Format("{0} = {1}", "_NCPath", _NCPath))
      _sb.AppendLine(String.Format("{0} = {1}", "_ProjectDir", _ProjectDir))
      _sb.AppendLine(String.Format("{0} = {1}", "_UseProjects", _UseProjects))
      _sb.AppendLine(String.Format("{0} = {1}", "_File", _File))
      _sb.AppendLine(String.Format("{0} = {1}", "_Extension", _Extension))
      _sb.AppendLine(String.Format("{0} = {1}", "_Hwnd", _Hwnd.ToString))
      _sb.AppendLine(String.Format("{0} = {1}", "_Filename", _Filename))
      _sb.AppendLine(String.Format("{0} = {1}", "_ShowProtocol ", _ShowProtocol.ToString))


      'Verzeichnisse sollten schon vorhanden sein, sonst passiert es das man ein Projekt in einem Verzeichnis anlegt, was ungewollt ist!

      If _GlobalWorkingSpace.Length > 0 AndAlso Not IO.Directory.Exists(_GlobalWorkingSpace) Then IO.Directory.CreateDirectory(_GlobalWorkingSpace)
      If _ProjectsPath.Length > 0 AndAlso Not IO.Directory.Exists(_ProjectsPath) Then IO.Directory.CreateDirectory(_ProjectsPath)
      If _POFPath.Length > 0 AndAlso Not IO.Directory.Exists(_POFPath) Then IO.Directory.CreateDirectory(_POFPath)
      If _NCPath.Length > 0 AndAlso Not IO.Directory.Exists(_NCPath) Then IO.Directory.CreateDirectory(_NCPath)
      If _ProjectDir.Length > 0 AndAlso Not IO.Directory.Exists(_ProjectDir) Then IO.Directory.CreateDirectory(_ProjectDir)

      'eigentliche MessageMode ist erst einmal aufbewahren
      If _hmMessageMode = clsAllUserSettings.enumHmMessageMode.hmMsgModeDefault Then
        ' With the default setting, the application's current mode is saved; otherwise the
        ' configured mode becomes the value restored later. The mode is then set to "0" for the
        ' import, tagging and property changes, and is set back only on the normal path near the
        ' end.
        _MessageMode = hmApp.GetProperty("*MESSAGEMODE")
      Else
        _MessageMode = _hmMessageMode
      End If

      'Ausgabe bitte jetzt nicht anzeigen
      hmAppSetProperty(hmApp, "*MESSAGEMODE", "0")
      If cadFilename.Length > 0 Then
        Import(hmApp, cadFilename)
      End If
      ' Tags are filled from the first NCDATA and MACHINE rows loaded by DataLoad.
      hmDocSetTags(hmApp)

      'Projekte die es nicht gibt und geändert wurden, gleich anlegen, das können auch unterverzeichnisse sein, deshalb jetzt.
      If _GlobalWorkingSpace.Length > 0 Then hmAppSetProperty(hmApp, "GlobalWorkingSpace", _GlobalWorkingSpace)
      If _ProjectsPath.Length > 0 Then hmAppSetProperty(hmApp, "ProjectsPath", _ProjectsPath)
      If _POFPath.Length > 0 Then hmAppSetProperty(hmApp, "POFPath", _POFPath)
      If _NCPath.Length > 0 Then hmAppSetProperty(hmApp, "NCPath", _NCPath)

      '*********************************************************************************
      'Dokumenteigenschaften
      Dim sb As New System.Text.StringBuilder

      ' The active document is taken as the one opened above, and all document and joblist changes
      ' go to it.
      Dim hmDoc As JALBETRA.hyperMILL.API.IDocument = hmApp.ActiveDocument
      Sleep()
      Dim hmDocProjectName As String = ""
      'Akhtualisert wenn JOBListe gefunden wird
      Dim hmDocProjectDir As String = PathPurge(hmDoc.GetProperty("ProjectDir"))

      ' The project name is the text replaced in joblist names. It is the template name when the
      ' document came from a template, otherwise the last segment of the current project
      ' directory; for example, C:\Jobs\Tpl01 gives Tpl01.
      If tplFilename.Length > 0 Then
        hmDocProjectName = IO.Path.GetFileNameWithoutExtension(tplFilename)
      Else
        hmDocProjectName = IO.Path.GetFileNameWithoutExtension(hmDocProjectDir)
      End If

      ' Becomes True when the project directory, a joblist path property or a joblist name
      ' actually changed. It triggers AdaptPaths afterwards.
      Dim bCRD As Boolean = False
      'Dokumenteigenschaften anwenden

      If hmDocSetProperty(hmDoc, "ProjectDir", _ProjectDir) Then bCRD = True
      ' UseProjects is written without affecting bCRD.
      hmDocSetProperty(hmDoc, "UseProjects", _UseProjects)

      '########################################################################################
      'ProjectName
      Dim lstDirSubDstFromSrc As New List(Of String)
      ' Stays Cancel unless renaming is confirmed, and Cancel skips the rename and NC-directory
      ' block in the second loop.
      Dim ret As DialogResult = DialogResult.Cancel

      'Solid(Joblst) anpassen
      If 0 < hmDoc.JoblistSet.Joblists.Count Then
        ' One row per joblist holds the old and new values. newName is the primary key, so two
        ' joblists that map to the same new name make Rows.Add throw, and the exception ends the
        ' run through the rethrow.
        Dim dtheaderJL As New DataTable("Joblist")
        With dtheaderJL
          Dim cols As DataColumnCollection = .Columns
          'Kopfdaten  
          'old und new:
          '  Name() Joblistname()
          'old Text
          cols.Add("oldName")
          cols.Add("newName")
          cols.Add("oldProjectDir")
          cols.Add("newProjectDir")
          cols.Add("oldJLPof")
          cols.Add("newJLPof")
          cols.Add("oldNcDir")
          cols.Add("newNcDir")
          'Wird in clsMain.JoblistRenameDr(dr) angewendet
          '.newName ist Join Primärschlüssel
          cols("newName").AllowDBNull = False

          Dim cols_PrimaryKey_JoblistName(0) As DataColumn
          cols_PrimaryKey_JoblistName(0) = cols("newName")
          .PrimaryKey = cols_PrimaryKey_JoblistName
        End With


        'wenn es eine Solid mit Jobliste(n) gibt, dann Existiert auch ein Dokument und die Betreffende Variable 
        For intIndex As Integer = 0 To hmDoc.JoblistSet.Joblists.Count - 1
          Dim hmJoblist As JALBETRA.hyperMILL.API.IJoblist
          hmJoblist = hmDoc.JoblistSet.Joblists.GetItem(intIndex)

          Dim dr As DataRow = dtheaderJL.NewRow
          dr.Item("oldName") = hmJoblist.Name
          dr.Item("oldProjectDir") = hmDocProjectDir
          ' The old POF and NC directory are stored beside the new values in the same row.
          dr.Item("oldJLPof") = hmJoblist.GetProperty("JLPof")
          dr.Item("oldNcDir") = hmJoblist.GetProperty("NcDir")

          ' The new name replaces the project name in the joblist name, ignoring case. For
          ' example, joblist Tpl01_OP10 with project Tpl01 and document Part42 becomes
          ' Part42_OP10; a name that does not contain the project name keeps its text.
          dr.Item("newName") = Replace(hmJoblist.Name, hmDocProjectName, hmShortFilename, 1, -1, CompareMethod.Text)
          dr.Item("newProjectDir") = _ProjectDir

          JoblistRenameDr(dr)
          ' The row is kept only when JoblistRenameDr returns True.
          If JoblistRenameDr(dr) Then
            dtheaderJL.Rows.Add(dr)
          End If
        Next
        ' Accepting changes leaves the rows unmodified before they are shown or looked up.
        dtheaderJL.AcceptChanges()

        If dtheaderJL.Rows.Count > 0 Then
          BgwReportProgress(1, RmI.GetString("msg_hyperCAD_hmDocJoblistRename01", "JOB-Liste umbenennen"))

          'Vorlage: Titel umbenennen um den Joblist Namen nicht umbenennen zu fragen ...
          If tplFilename.Length > 0 Then
            ret = DialogResult.OK
          Else
            ' Without a template, the user reviews the mapping in a dialog owned by the CAD
            ' window.
            Dim dlg As New dlgJoblistRename(dtheaderJL)
            dlg.Text = RmI.GetString(dlg.Name & "_Text", "Jobliste(n) umbenennen - [{0} => {1}]", hmDocProjectName, hmShortFilename)
            ' The dialog result decides whether the second loop applies names and directories.
            ret = dlg.ShowDialog(New MelneNor.WindowWrapper(_hmAppHwnd))
          End If
        End If

        ' The second pass over the same joblists applies the confirmed mapping and the settings
        ' dictionary.
        For intIndex As Integer = 0 To hmDoc.JoblistSet.Joblists.Count - 1
          Dim hmJoblist As JALBETRA.hyperMILL.API.IJoblist
          hmJoblist = hmDoc.JoblistSet.Joblists.GetItem(intIndex)

          If ret = DialogResult.OK Then
            Dim oldJobName As String = hmJoblist.Name
            ' Single quotes are doubled for the filter, so O'Neil becomes oldName='O''Neil'.
            ' Changes are applied only when exactly one row matches.
            Dim dra() As DataRow = dtheaderJL.Select("oldName='" & oldJobName.Replace("'", "''") & "'")
            If dra.Count = 1 Then
              ' The new name and directories are read from the matched row as JoblistRenameDr or
              ' the dialog left them.
              Dim newJobName As String = dra(0).Item("newName")
              Dim newJobJLPof As String = dra(0).Item("newJLPof")
              Dim newJobNcDir As String = dra(0).Item("newNcDir")

              ' NcDirGiven, UseDocuSettings, JLPof and NcDir are written only when the
              ' hmJoblistNcDirGiven setting is "1". Changes to these four count toward AdaptPaths.
              If _hmJoblistNcDirGiven = "1" Then
                If hmDocJoblistSetProperty("NcDirGiven", dic, hmJoblist) Then bCRD = True
                If hmDocJoblistSetProperty("UseDocuSettings", dic, hmJoblist) Then bCRD = True
                If hmDocJoblistSetProperty("JLPof", newJobJLPof, hmJoblist) Then bCRD = True
                If hmDocJoblistSetProperty("NcDir", newJobNcDir, hmJoblist) Then bCRD = True
              End If
              'solid(jobliste) umbenennen
              If oldJobName.ToLower <> newJobName.ToLower Then
                ' Names that differ only in case are not renamed. A real rename also queues the
                ' old name so that its folder can be removed if it is left empty.
                If hmDocJoblistRename(hmDoc, hmJoblist, newJobName) Then
                  bCRD = True
                End If
                'dieses leere Verzeichnis muss auch gelöscht werden, weil es durch das umbenennen entsteht
                lstDirSubDstFromSrc.Add(oldJobName)
              End If
            End If
          End If


          'SolidJobliste: Eigenschaften anpassen
          hmDocJoblistSetProperty("JLState", dic, hmJoblist)
          ' These settings are skipped when the dictionary has no entry for them. They do not set
          ' bCRD, so they never trigger AdaptPaths on their own.
          hmDocJoblistSetProperty("JLComment1", dic, hmJoblist)
          hmDocJoblistSetProperty("JLComment2", dic, hmJoblist)
          hmDocJoblistSetProperty("JLComment3", dic, hmJoblist)
          hmDocJoblistSetProperty("JLComment4", dic, hmJoblist)
          hmDocJoblistSetProperty("JLComment5", dic, hmJoblist)
          hmDocJoblistSetProperty("JLComment6", dic, hmJoblist)
          hmDocJoblistSetProperty("JLComment7", dic, hmJoblist)
          hmDocJoblistSetProperty("JLComment8", dic, hmJoblist)
          hmDocJoblistSetProperty("MountingPoint", dic, hmJoblist)
          hmDocJoblistSetProperty("TailStockOffset", dic, hmJoblist)
          hmDocJoblistSetProperty("ManuellSetPartOffset", dic, hmJoblist)
          hmDocJoblistSetProperty("ManuellSetPartOffset1", dic, hmJoblist)
          hmDocJoblistSetProperty("MountingRotation", dic, hmJoblist)
          hmDocJoblistSetProperty("JLComment9", dic, hmJoblist)
          hmDocJoblistSetProperty("JLComment10", dic, hmJoblist)


        Next

      End If

      'es werden Joblisten umbenannt und dieser Prozess sichert Dateien und fügr sie neu an ... da entstehen falsche pfade 
      'verwiesene Pfade anpassen
      If bCRD Then
        ' AdaptPaths is set to "1" only when bCRD is True, so the document adjusts its referenced
        ' paths after renames and directory changes. The pause gives the application time to
        ' finish.
        hmDocSetProperty(hmDoc, "AdaptPaths", "1")
        Sleep()
      End If

      ' Restores the saved or configured message mode, passing the integer as text.
      hmAppSetProperty(hmApp, "*MESSAGEMODE", _MessageMode)

      'show protocol
      If _ShowProtocol = clsAllUserSettings.enumShowProtocol.hmSpYes AndAlso _sb.Length > 0 Then
        ' Because the log always holds the header lines, only the setting decides whether this
        ' window appears.
        Dim dlg As New Form
        dlg.Icon = My.Resources.icPlugin
        dlg.Text = "Protokoll - [" & hmFilename & "]"
        dlg.StartPosition = FormStartPosition.CenterParent
        Dim tb As New System.Windows.Forms.TextBox
        tb.Text = _sb.ToString
        tb.Multiline = True
        tb.WordWrap = False
        tb.ScrollBars = ScrollBars.Both
        tb.Dock = DockStyle.Fill
        dlg.Controls.Add(tb)
        dlg.ShowDialog(New MelneNor.WindowWrapper(_hmAppHwnd))
      End If

      ' The document and application COM objects are released after their last use, and neither
      ' may be touched afterwards.
      If hmDoc IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(hmDoc) Then Runtime.InteropServices.Marshal.FinalReleaseComObject(hmDoc) : hmDoc = Nothing
      ReleaseHmAppCOMReference(hmApp)

      '########################################################################################
      BgwReportProgress(1, RmI.GetString("msg_hyperCAD_DataUpdate", "CAMMAN Daten aktualisieren"))
      'neuen gespeicherten Pfad eintragen ...
      DataUpdate()

      ' The database update before this line writes the current user and time for _Filename. The
      ' folder cleanup afterwards removes old joblist folders left empty by renames.
      BgwReportProgress(1, RmI.GetString("msg_hyperCAD_DeleteDirSubDstFromSrc", "Lösche leere Verzeichnis, die durchs umbenenne von Quelle zue Ziel entstehen"))
      DeleteDirSubDstFromSrc(lstDirSubDstFromSrc)
      '########################################################################################

      If Not BackgroundWorker1.IsBusy Then
        ' On the worker thread IsBusy is still True, so the form is normally closed by
        ' RunWorkerCompleted rather than here.
        Status(RmI.GetString("msg_hyperCAD_Ready", "fertig ..."))
        Me.Close()
      End If
    Catch ex As Exception
      Throw ex
    End Try
  End Sub
  ''' <summary>
  ''' Runs only when something was renamed and the document path starts with the project directory,
  ''' ignoring case. A folder named after an old joblist is deleted only if it holds no files at any
  ''' depth; empty subfolders do not prevent deletion. For example, project C:\Jobs\A with old name
  ''' Tpl01_OP10 checks C:\Jobs\A\Tpl01_OP10. Errors are shown, not rethrown.
  ''' </summary>
  Private Sub DeleteDirSubDstFromSrc(ByRef lstDirSubDstFromSrc As List(Of String))
    Try
      If 0 < lstDirSubDstFromSrc.Count AndAlso _File.StartsWith(_ProjectDir, StringComparison.CurrentCultureIgnoreCase) Then
        Dim lstDir As New List(Of String)
        For Each item As String In lstDirSubDstFromSrc
          Dim oldJoblistDir As String = PathCombine(_ProjectDir, item)
          If IO.Directory.Exists(oldJoblistDir) Then
            If IO.Directory.GetFiles(oldJoblistDir, "*", IO.SearchOption.AllDirectories).Length = 0 Then
              lstDir.Add(oldJoblistDir)
            End If
          End If
        Next
        If lstDir.Count > 0 Then
          DirectoriesDelete(lstDir)
        End If
      End If

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
    End Try
  End Sub
  ''' <summary>
  ''' Starts a new application process and waits until the API exposes it. Each wait phase throws
  ''' after 50 seconds. The number of applications counted before the start lets a new one be
  ''' recognised by a higher count.
  ''' </summary>
  Function GetHmApp(ByRef hmAc As Object) As JALBETRA.hyperMILL.API.IApplication
    Dim hmApp As JALBETRA.hyperMILL.API.IApplication = Nothing
    Dim hmAppNew As Boolean = False
    Dim prsHmAppNew As Process = Nothing
    Dim sw As Stopwatch = New Stopwatch
    Dim cntApp As Integer = 0

    ' Existing document: the program is started with -o and the quoted path, for example -o
    ' "C:\Jobs\Part42.x". The application is accepted only once its active document has that path
    ' and document initialization has been waited for.
    If IO.File.Exists(_File) Then
      cntApp = hmAc.GetApplications.Count
      If Not hmAppNew Then
        Dim pahHmAppNew As String = _HyperCadS
        Dim pahHmAppNewWrkSpace As String = IO.Path.GetDirectoryName(_HyperCadS)
        Dim Argument As String = _File
        Dim MaxMilliseconds As Long = 50000
        sw.Restart()
        Dim psInfo As New ProcessStartInfo(pahHmAppNew, Nothing)
        psInfo.Arguments = "-o " & Chr(34) & Argument & Chr(34)
        ' The working directory is the program's own folder.
        psInfo.WorkingDirectory = pahHmAppNewWrkSpace
        psInfo.UseShellExecute = False

        'Process starten
        BgwReportProgress(1, RmI.GetString("msg_hyperCAD_hmAc_01", "starte Prozess {0} {1}", psInfo.FileName, psInfo.Arguments))
        prsHmAppNew = Process.Start(psInfo)
        'Es wird gewartet bis die Anwendung Eingabebereit ist
        Do Until prsHmAppNew.WaitForInputIdle
          ' The 50-second limit is checked on each pass while waiting for the process to become
          ' idle.
          If sw.ElapsedMilliseconds >= MaxMilliseconds Then Throw New Exception("Timeout by start process : '" & pahHmAppNew & "'!")
          BgwReportProgress(1, RmI.GetString("msg_hyperCAD_hmAc_02", "warte seit {0} ms auf Prozess Leerlauf", sw.ElapsedMilliseconds))
          Sleep()
        Loop
        sw.Stop()

        BgwReportProgress(1, RmI.GetString("msg_hyperCAD_hmAc_03", "hole Objekt {0}", "JALBETRA.hyperMILL.API.IApplication"))
        sw.Restart()
        ' The outer loop ends only after the started application reports the document as active.
        ' COM errors during start-up are reported and the loop tries again.
        Do Until hmAppNew
          If sw.ElapsedMilliseconds >= MaxMilliseconds Then Throw New Exception("Timeout by get application : '" & pahHmAppNew & "'!")
          Sleep()
          BgwReportProgress(1, RmI.GetString("msg_hyperCAD_hmAc_04", "warte seit {1} ms bis Objekt {0} bereit ist", "JALBETRA.hyperMILL.API.IApplication", sw.ElapsedMilliseconds))
          If hmAc.GetApplications.Count > cntApp Then
            ' The inner loop looks up the application by the started process id until it is found
            ' or the time limit is reached.
            Do Until hmApp IsNot Nothing Or MaxMilliseconds <= sw.ElapsedMilliseconds
              hmApp = hmAc.GetApplicationWithProcessID(prsHmAppNew.Id)
              Sleep()
              BgwReportProgress(1, RmI.GetString("msg_hyperCAD_hmAc_04", "warte seit {1} ms bis Objekt {0} bereit ist", "hmAc.GetApplicationWithProcessID", sw.ElapsedMilliseconds))
            Loop

            BgwReportProgress(1, RmI.GetString("msg_hyperCAD_APIRegister", "APIRegister"))
            hmAppRegister(hmApp)

            Try
              If hmApp.ActiveDocument IsNot Nothing Then
                If hmApp.ActiveDocument.Name.ToLower = _File.ToLower Then
                  HmAppActivate()
                  BgwReportProgress(1, RmI.GetString("msg_hyperCAD_WaitDocumentInit", "warte bis das Dokument initialisiert ist"))
                  ' Waits through the creator until the document has finished initializing before
                  ' the loop ends.
                  hmAc.WaitDocumentInit(hmApp, -1)
                  hmAppNew = True
                End If
              End If
            Catch ex As System.Runtime.InteropServices.COMException
              'wenn diese Exception auftritt, ist es eindeutig, das der Prozess noch nicht mit hyperCAD kommunizieren kann
              BgwReportProgress(1, ex.Message)
            End Try
          End If
        Loop
        sw.Stop()

        prsHmAppNew.Dispose()
        prsHmAppNew = Nothing
      End If
    Else
      ' Missing document: the program is started without arguments, and the application is
      ' accepted as soon as one with the process id is found.
      cntApp = hmAc.GetApplications.Count

      Dim pahHmAppNew As String = _HyperCadS
      Dim pahHmAppNewWrkSpace As String = IO.Path.GetDirectoryName(_HyperCadS)
      Dim Argument As String = _File
      Dim MaxMilliseconds As Long = 50000
      sw.Restart()
      Dim psInfo As New ProcessStartInfo(pahHmAppNew, Nothing)
      psInfo.WorkingDirectory = pahHmAppNewWrkSpace

      'Process starten
      BgwReportProgress(1, RmI.GetString("msg_hyperCAD_hmAc_01", "starte Prozess {0} {1}", psInfo.FileName, psInfo.Arguments))
      prsHmAppNew = Process.Start(psInfo)
      'Es wird gewartet bis die Anwendung Eingabebereit ist
      Do Until prsHmAppNew.WaitForInputIdle
        If sw.ElapsedMilliseconds >= MaxMilliseconds Then Throw New Exception("Timeout by start process : '" & pahHmAppNew & "'!")
        BgwReportProgress(1, RmI.GetString("msg_hyperCAD_hmAc_02", "warte seit {0} ms auf Prozess Leerlauf", sw.ElapsedMilliseconds))
        Sleep()
      Loop
      sw.Stop()

      BgwReportProgress(1, RmI.GetString("msg_hyperCAD_hmAc_03", "hole Objekt {0}", "JALBETRA.hyperMILL.API.IApplication"))
      sw.Restart()
      Do Until hmAppNew
        If sw.ElapsedMilliseconds >= MaxMilliseconds Then Throw New Exception("Timeout by get application : '" & pahHmAppNew & "'!")
        Sleep()
        BgwReportProgress(1, RmI.GetString("msg_hyperCAD_hmAc_04", "warte seit {1} ms bis Objekt {0} bereit ist", "JALBETRA.hyperMILL.API.IApplication", sw.ElapsedMilliseconds))
        If hmAc.GetApplications.Count > cntApp Then
          hmApp = hmAc.GetApplicationWithProcessID(prsHmAppNew.Id)
        End If
        If hmApp IsNot Nothing Then
          BgwReportProgress(1, RmI.GetString("msg_hyperCAD_APIRegister", "APIRegister"))
          hmAppRegister(hmApp)

          HmAppActivate()
          prsHmAppNew.Dispose()
          prsHmAppNew = Nothing
          hmAppNew = True
        End If
      Loop
      sw.Stop()
    End If

    ' Returns the registered application; the caller releases it with ReleaseHmAppCOMReference.
    Return hmApp
  End Function
  ''' <summary>
  ''' Sets the CheckLicense property. Every application object found or started in this form passes
  ''' through here before its document is used.
  ''' </summary>
  Private Sub hmAppRegister(ByRef hmApp As JALBETRA.hyperMILL.API.IApplication)
    hmApp.SetProperty("CheckLicense", "YOUR_API_LICENSE_ID")
  End Sub
  ''' <summary>
  ''' Reads the current value first and writes only when it differs, logging the type, name, new
  ''' value and old value. Returns True only when a write happened, which callers use to detect
  ''' changes.
  ''' </summary>
  Private Function hmAppSetProperty(ByRef hmApp As JALBETRA.hyperMILL.API.IApplication, ByVal propName As String, ByVal propVal As String) As Boolean
    Try
      Dim prop As String = hmApp.GetProperty(propName)

      If prop <> propVal Then
        BgwReportProgress(1, RmI.GetString("msg_hyperCAD_hmAppSetProperty", "setze hmApp Eigenschaft: {0} = {1}", propName, propVal))
        hmApp.SetProperty(propName, propVal)
        _sb.AppendLine(String.Format("{0} ; {1}; {2}; {3}", "IApplication", propName, propVal, prop))
        Return True
      Else
        Return False
      End If
    Catch ex As Exception
      Throw ex
    End Try
  End Function
  ''' <summary>
  ''' Applies the same read-compare-write rule to document properties; True means the property
  ''' changed.
  ''' </summary>
  Private Function hmDocSetProperty(ByRef hmDoc As JALBETRA.hyperMILL.API.IDocument, ByVal propName As String, ByVal propVal As String) As Boolean
    Try
      Dim prop As String = hmDoc.GetProperty(propName)
      If prop <> propVal Then
        BgwReportProgress(1, RmI.GetString("msg_hyperCAD_hmDocSetProperty", "setze hmDoc Eigenschaft: {0} = {1}", propName, propVal))
        hmDoc.SetProperty(propName, propVal)
        _sb.AppendLine(String.Format("{0} ; {1}; {2}; {3}", "IDocument", propName, propVal, prop))
        Return True
      Else
        Return False
      End If
    Catch ex As Exception
      Throw ex
    End Try
  End Function
  ''' <summary>
  ''' Renames through the joblist set by UUID. Equal names return False without any call. The log
  ''' line reads like IJoblist:Tpl01_OP10 ; Rename; Part42_OP10; Tpl01_OP10.
  ''' </summary>
  Private Function hmDocJoblistRename(ByRef hmDoc As JALBETRA.hyperMILL.API.IDocument, ByRef hmJoblist As JALBETRA.hyperMILL.API.IJoblist, ByVal newName As String) As Boolean
    Try
      Dim oldName As String = hmJoblist.Name
      If oldName <> newName Then
        BgwReportProgress(1, RmI.GetString("msg_hyperCAD_hmDocJoblistRename02", "JOB-Liste umbenennen: {0} => {1}", oldName, newName))
        hmDoc.JoblistSet.Rename(hmJoblist.UUID, newName)
        _sb.AppendLine(String.Format("{0}:{4} ; {1}; {2}; {3}", "IJoblist", "Rename", newName, oldName, oldName))
        Return True
      Else
        Return False
      End If
    Catch ex As Exception
      Throw ex
    End Try
  End Function
  ''' <summary>
  ''' Dictionary overload. It looks up hmJoblist plus the property name, so JLComment3 reads
  ''' hmJoblistJLComment3, and a missing key returns False without touching the joblist. Otherwise
  ''' it writes only on a difference and logs with the joblist name.
  ''' </summary>
  Private Function hmDocJoblistSetProperty(ByVal propName As String, ByRef dic As Dictionary(Of String, String), ByRef hmJoblist As JALBETRA.hyperMILL.API.IJoblist) As Boolean
    Try
      Dim msg As New System.Text.StringBuilder
      Dim key As String = "hmJoblist"
      Dim prefix As String = "Joblist "


      If dic.ContainsKey(key & propName) Then
        Dim propVal As String = dic.Item(key & propName)
        Dim prop As String = hmJoblist.GetProperty(propName)
        If prop <> propVal Then
          BgwReportProgress(1, RmI.GetString("msg_hyperCAD_hmDocJoblistSetProperty", "JOB-Liste {0} Eigenschaft: {1} = {2}", hmJoblist.Name, propName, propVal))
          hmJoblist.SetProperty(propName, propVal)
          _sb.AppendLine(String.Format("{0}:{4} ; {1}; {2}; {3}", "IJoblist", propName, propVal, prop, hmJoblist.Name))
          Return True
        End If
      End If
      Return False
    Catch ex As Exception
      Throw ex
    End Try
  End Function
  ''' <summary>
  ''' Value overload, used for JLPof and NcDir from the rename table. It writes only when the value
  ''' differs.
  ''' </summary>
  Private Function hmDocJoblistSetProperty(ByVal propName As String, ByVal propVal As String, ByRef hmJoblist As JALBETRA.hyperMILL.API.IJoblist) As Boolean
    Try
      Dim msg As New System.Text.StringBuilder
      Dim prop As String = hmJoblist.GetProperty(propName)
      Dim prefix As String = "Joblist "
      If prop <> propVal Then
        BgwReportProgress(1, RmI.GetString("msg_hyperCAD_hmDocJoblistSetProperty", "JOB-Liste {0} Eigenschaft: {1} = {2}", hmJoblist.Name, propName, propVal))
        hmJoblist.SetProperty(propName, propVal)
        _sb.AppendLine(String.Format("{0}:{4} ; {1}; {2}; {3}", "IJoblist", propName, propVal, prop, hmJoblist.Name))
        Return True
      End If
      Return False
    Catch ex As Exception
      Throw ex
    End Try
  End Function
  ''' <summary>
  ''' Forces the runtime wrapper's reference count to zero so the application's COM object can be
  ''' freed.
  ''' </summary>
  Private Sub ReleaseHmAppCOMReference(ByVal hmApp As JALBETRA.hyperMILL.API.IApplication)
    If hmApp IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(hmApp) Then
      Runtime.InteropServices.Marshal.FinalReleaseComObject(hmApp)
      hmApp = Nothing
    End If
  End Sub
  ''' <summary>
  ''' Forces the runtime wrapper's reference count for the creator to zero.
  ''' </summary>
  Private Sub ReleaseHmAcCOMReference(ByVal hmAc As Object)
    If hmAc IsNot Nothing AndAlso Runtime.InteropServices.Marshal.IsComObject(hmAc) Then
      Runtime.InteropServices.Marshal.FinalReleaseComObject(hmAc)
      hmAc = Nothing
    End If
  End Sub
  ''' <summary>
  ''' Each call creates a new creator object.
  ''' </summary>
  Private Function GetHmAc() As Object
    Return New JALBETRA.hyperMILL.API.ApplicationCreator
  End Function

  ''' <summary>
  ''' Merges the file with a 4x4 identity matrix, so it is placed without moving, rotating or
  ''' scaling, and then fits the view. Errors are shown and give False instead of propagating.
  ''' </summary>
  Private Function Import(ByRef hmApp As JALBETRA.hyperMILL.API.IApplication, ByVal cadFilename As String) As Boolean
    Try
      If cadFilename.Length > 0 Then
        BgwReportProgress(1, Rm.GetString("msg_hyperCAD_Import_2", "importiere Datei: '{0}' ...", cadFilename))
        Dim Preset() As Double = New Double() {1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1, 0, 0, 0, 0, 1}
        hmApp.BaseApplication.BaseDocumentManager.GetFileMerger().Merge(cadFilename, Preset)
        _sb.AppendLine(String.Format("{0}({1})", "hmDocFileMerger.Merge", cadFilename))
        hmApp.BaseApplication.ActiveBaseDocument.GetBaseDocumentServices().FitToView()
        Return True
      End If
      Return False
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
      Return False
    End Try
  End Function
  ''' <summary>
  ''' Searches processes named hmc whose main window title contains the document's file name,
  ''' ignoring case. Each match becomes the owner window, is restored if minimized and is brought to
  ''' the front; activation errors are only reported. With several matches, the handle of the last
  ''' one is kept.
  ''' </summary>
  Private Sub HmAppActivate()
    'Diese Zeile darf nicht 'Filename.Length=0' enthalten  
    Dim intRetApp As Integer
    Dim hmAppFilename As String = IO.Path.GetFileName(_File)

    Dim processAry As Process() = Process.GetProcessesByName("hmc")
    For Each hmProcess As Process In processAry
      If hmProcess.MainWindowTitle.IndexOf(hmAppFilename, StringComparison.CurrentCultureIgnoreCase) > -1 Then
        _hmAppHwnd = hmProcess.MainWindowHandle
        If NativeMethods.IsWindowMinimized(hmProcess.MainWindowHandle) Then
          NativeMethods.ShowWindowAsync(hmProcess.MainWindowHandle, NativeMethods.SW_SHOWNORMAL)
        End If
        NativeMethods.ForceForeground(hmProcess.MainWindowHandle)

        Try
          AppActivate(hmProcess.Id)
        Catch ex As Exception
          BgwReportProgress(1, ex.Message)
        End Try
      End If
    Next
  End Sub
  ''' <summary>
  ''' Sets the programmer and last edit date on NCDATA rows whose filename equals _Filename, inside
  ''' a transaction. A failed update is rolled back and rethrown to the outer handler, which shows
  ''' the message. Once opened, the connection is closed in every case.
  ''' </summary>
  Private Sub DataUpdate()
    Try
      Dim Cnn As String = StACam.Item("DcCnn", "")
      Dim dc As New BrariTroCls(Cnn)
      dc.Init()
      Dim oCnn As System.Data.Common.DbConnection = dc.Pf.CreateConnection
      oCnn.ConnectionString = dc.CnnStr
      Dim Sql As String = ""
      Dim oCmd As System.Data.Common.DbCommand = Nothing
      Dim oTran As System.Data.Common.DbTransaction = Nothing
      If oCnn.State = ConnectionState.Closed Then oCnn.Open()
      ' All values go in as parameters; the text parameters are limited to sizes 50 and 225.
      Sql = "UPDATE NCDATA SET programmer = @programmer, lasteditdate=@lasteditdate WHERE filename = @filename"
      oCmd = oCnn.CreateCommand
      oCmd.CommandText = Sql

      oCmd.Parameters.Add(clsDbPf.CreateParameter(oCmd, "@programmer", DbType.String, 50, Username))
      oCmd.Parameters.Add(clsDbPf.CreateParameter(oCmd, "@lasteditdate", DbType.DateTime, clsDbPf.GetDateTime(Now)))
      oCmd.Parameters.Add(clsDbPf.CreateParameter(oCmd, "@filename", DbType.String, 225, _Filename))
      clsDbPf.CommandFix(oCmd)
      oTran = oCnn.BeginTransaction
      oCmd.Transaction = oTran
      Try
        oCmd.ExecuteNonQuery()
        oTran.Commit()
      Catch ex As Exception
        oTran.Rollback()
        Throw
      Finally
        If oCnn.State = ConnectionState.Open Then oCnn.Close()
      End Try
    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
    End Try
  End Sub
  ''' <summary>
  ''' Replaces _DsNcData with the NCDATA rows for _Filename and the MACHINE rows they reference.
  ''' Errors are shown and not passed on, so callers may continue with empty or partly filled
  ''' tables.
  ''' </summary>
  Sub DataLoad()
    Try
      _DsNcData = New DsNcData

      Dim Cnn As String = StACam.Item("DcCnn", "")
      Dim dc As New BrariTroCls(Cnn)
      dc.Init()
      Dim oCnn As System.Data.Common.DbConnection = dc.Pf.CreateConnection
      oCnn.ConnectionString = dc.CnnStr

      Dim Sql As String = ""
      Dim oCmd As System.Data.Common.DbCommand = Nothing
      If oCnn.State = ConnectionState.Closed Then oCnn.Open()
      Try

        'lade alle Maschinen des Familientyps
        Sql = "SELECT * FROM MACHINE WHERE MACHINE IN(SELECT MACHINE FROM NCDATA WHERE FILENAME = @FILENAME)"
        ' The first query loads the machine records named by any NCDATA row with this filename.
        oCmd = oCnn.CreateCommand
        oCmd.CommandText = Sql
        oCmd.Parameters.Add(clsDbPf.CreateParameter(oCmd, "@FILENAME", DbType.String, 225, _Filename))
        clsDbPf.CommandFix(oCmd)
        Using rdr As System.Data.Common.DbDataReader = oCmd.ExecuteReader
          _DsNcData.Tables("MACHINE").Load(rdr)
        End Using

        'lade alle Ncdata Datensätze des Filesname
        Sql = "SELECT * FROM NCDATA WHERE FILENAME = @FILENAME"
        oCmd = oCnn.CreateCommand
        oCmd.CommandText = Sql
        oCmd.Parameters.Add(clsDbPf.CreateParameter(oCmd, "@FILENAME", DbType.String, 225, _Filename))
        clsDbPf.CommandFix(oCmd)
        Using rdr As System.Data.Common.DbDataReader = oCmd.ExecuteReader
          _DsNcData.Tables("NCDATA").Load(rdr)
        End Using

      Finally
        If oCnn.State = ConnectionState.Open Then oCnn.Close()
      End Try

      With (_DsNcData)
        ' Directory normalization needs both a machine row and a job row, and uses only the first
        ' of each.
        If .Tables("MACHINE").Rows.Count > 0 And .Tables("NCDATA").Rows.Count > 0 Then
          Dim drMachine As DataRow = .Tables("MACHINE").Rows(0)
          Dim drNcData As DataRow = .Tables("NCDATA").Rows(0)
          Dim cd As New JalleLia.CamData(StACam.Item("PepsCountry", "044"), drNcData, drMachine)
          'hier werden Eingaben (Pfade) normiert, doppelte entfernt und mit Backslash getrennt !!!
          If NZ(drMachine.Item("PepsDirectory"), "").ToString.Length > 0 Then drMachine.Item("PepsDirectory") = cd.DirJob
          ' Only directory columns that are not empty are replaced with the CamData values; empty
          ' ones stay empty.
          If NZ(drMachine.Item("NcDirectory"), "").ToString.Length > 0 Then drMachine.Item("NcDirectory") = cd.DirNc
          If NZ(drMachine.Item("OptNcDirectory"), "").ToString.Length > 0 Then drMachine.Item("OptNcDirectory") = cd.DirOpt
          If NZ(drMachine.Item("NcExportDirectory"), "").ToString.Length > 0 Then drMachine.Item("NcExportDirectory") = cd.DirNcExport
          If NZ(drMachine.Item("ExportDirectory"), "").ToString.Length > 0 Then drMachine.Item("ExportDirectory") = cd.DirExport
        End If
      End With

      ' Accepting changes makes the normalized directories the rows' baseline values.
      _DsNcData.AcceptChanges()
    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
    End Try
  End Sub
#Region "Background Worker"  'here's our message Sub -- all this Sub does is handle Background messages

  ''' <summary>
  ''' Every call in this form passes 1 as the percentage. While the worker runs, the text goes
  ''' through ProgressChanged so the label is set on the UI thread. Otherwise the caller is already
  ''' on the UI thread and the label is set directly.
  ''' </summary>
  Private Sub BgwReportProgress(ByVal percentProgress As Integer, ByVal userState As Object)
    If BackgroundWorker1.IsBusy Then
      BackgroundWorker1.ReportProgress(percentProgress, userState)
    Else
      Dim strSt As String = userState.ToString
      Status(strSt)
    End If
  End Sub
  'Here's all the ACTUAL work --- but we can't work with threadsafe controls directly, 
  'so you'll see little pass private subs used here...  
  Private Sub BackgroundWorker1_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
    Try

      'do your background task here ....
      Dim listOfObjects As List(Of Object) = CType(e.Argument, List(Of Object))

      ' Unpacks the list built in Run. Item 1 holds the template name and item 2 the import file,
      ' and they are passed in that order as HyperCadSDocOpen's template and import parameters.
      Dim dic As Dictionary(Of String, String) = CType(listOfObjects.Item(0), Dictionary(Of String, String))
      Dim CadFile As String = CStr(listOfObjects.Item(1))
      Dim TplFilename As String = CStr(listOfObjects.Item(2))

      HyperCadSDocOpen(dic, CadFile, TplFilename)

    Catch ex As Exception
      ' Errors are shown here; RunWorkerCompleted still closes the form afterwards.
      MsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
    End Try
  End Sub

  Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
    Try
      Dim strSt As String = e.UserState.ToString
      Status(strSt)
    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
    End Try
  End Sub

  ''' <summary>
  ''' Closes the form once the work has ended, whether it succeeded or not.
  ''' </summary>
  Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
    Try
      Status(RmI.GetString("msg_hyperCAD_Ready", "fertig ..."))
      Me.Close()
    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
    End Try
  End Sub

  ''' <summary>
  ''' Failures to update the label are ignored, so status reporting never interrupts the work.
  ''' </summary>
  Private Sub Status(ByVal strText As String)
    Try
      ToolStripStatusLabel1.Text = strText
      StatusStrip1.Refresh()
    Catch ex As Exception
    End Try
  End Sub

#End Region

  ''' <summary>
  ''' Needs at least one NCDATA row and one MACHINE row, and returns False when either table is
  ''' empty. It tags the first NCDATA row, then the first MACHINE row, using the optional
  ''' property-set file for extra mappings.
  ''' </summary>
  Private Function hmDocSetTags(ByRef hmApp As JALBETRA.hyperMILL.API.IApplication) As Boolean
    Try
      With _DsNcData
        If .Tables("MACHINE").Rows.Count > 0 And .Tables("NCDATA").Rows.Count > 0 Then
          Dim PropsSetFile As String = clsGlobal.CamCadPropsSetFile()
          Dim ds_psc As New clsDsPropsSet
          ' Without the file the property set stays empty, and only the prefixed column tags are
          ' written.
          If IO.File.Exists(PropsSetFile) Then ds_psc.ReadXml(PropsSetFile)

          Dim dr As DataRow = .Tables("NCDATA").Rows(0)
          hmDocSetTagByDataRow(hmApp, dr, ds_psc)
          dr = .Tables("MACHINE").Rows(0)
          hmDocSetTagByDataRow(hmApp, dr, ds_psc)
          Return True
        End If
      End With
      Return False
    Catch ex As Exception
      Throw ex
    End Try
  End Function
  ''' <summary>
  ''' The first pass writes every column to the tag named by the fixed prefix, an underscore and the
  ''' upper-case column name, so column Programmer feeds the tag ending in _PROGRAMMER. The second
  ''' pass applies property-set rows whose Table equals the upper-case table name, whose hmTag is
  ''' set and whose Name is a column of this row. For example, Table NCDATA, Name Material and hmTag
  ''' MAT write Material to tag MAT.
  ''' </summary>
  Private Function hmDocSetTagByDataRow(ByRef hmApp As JALBETRA.hyperMILL.API.IApplication, ByRef dr As DataRow, ByRef dsPropsSet As clsDsPropsSet) As Boolean
    Try
      Dim Prefix As String = "CAMMAN"
      Dim hmTagManager As JALBETRA.hyperMILL.API.ITagManager = hmApp.BaseApplication.ActiveBaseDocument.GetTagManager()
      'Zuerst alle identischen TAG füllen
      For Each dc As DataColumn In dr.Table.Columns
        Dim KeyWord As String = String.Format("{0}_{1}", Prefix, dc.ColumnName.ToUpper)
        hmDocSetTag(hmTagManager, dr, dc, KeyWord)
      Next
      'Als Letzes die Umbenennungen
      For Each dr_ps As DataRow In dsPropsSet.Tables("PropsSet").Rows
        Dim name As String = MelneNor.Common.NZ(dr_ps.Item("Name"), "")
        Dim table As String = MelneNor.Common.NZ(dr_ps.Item("Table"), "")
        Dim hmTag As String = MelneNor.Common.NZ(dr_ps.Item("hmTag"), "")
        If table = dr.Table.TableName.ToUpper AndAlso hmTag.Length > 0 AndAlso dr.Table.Columns.Contains(name) Then
          hmDocSetTag(hmTagManager, dr, dr.Table.Columns(name), hmTag)
        End If
      Next

      Return True
    Catch ex As Exception
      Throw ex
    End Try
  End Function
  ''' <summary>
  ''' Finds all objects that carry the keyword tag. For each of their tags whose key equals the
  ''' keyword, it writes the row value converted to the tag's type. DBNull gives 0 for integer and
  ''' real tags and an empty text for text tags. A value is written only when it differs from the
  ''' tag's current value, and tags of other types are left alone.
  ''' </summary>
  Private Sub hmDocSetTag(ByRef hmTagMng As JALBETRA.hyperMILL.API.ITagManager, ByRef dr As DataRow, ByRef dc As DataColumn, ByRef sKeyWord As String)
    Dim Obj() As JALBETRA.hyperMILL.API.ITaggedObject = Nothing
    Dim hmUudList As String = ""
    Dim hmUudList_tp As String = ""
    Dim tagValS As String = ""
    Dim bTaggedObject As Boolean = False

    'Suche nach allen Objekten mit dem Tag sKeyWord
    hmTagMng.GetAllTaggedObjects(Obj, sKeyWord)
    If Obj IsNot Nothing Then
      Dim res As Boolean
      For Each to1 In Obj
        Dim Tag() As JALBETRA.hyperMILL.API.ITag = Nothing
        to1.GetAllTags(Tag)
        If Tag IsNot Nothing Then
          For Each Tag1 In Tag
            If sKeyWord = Tag1.key Then
              If Tag1.IsATypeOf = JALBETRA.hyperMILL.API.TagClassEnum.INT Then
                Dim tagInt As JALBETRA.hyperMILL.API.IIntegerTag = Tag1
                Dim hm_Int As Integer = tagInt.Int
                Dim mam_Int As Integer = 0
                ' Non-null values are converted implicitly, so text that is not numeric throws,
                ' and the exception reaches the caller.
                If Not IsDBNull(dr.Item(dc.ColumnName)) Then mam_Int = dr.Item(dc.ColumnName)

                BgwReportProgress(1, RmI.GetString("msg_hyperCAD_hmDocSetTag", "setze hmDoc TAG: {0} = {1}", sKeyWord, mam_Int))
                If mam_Int <> hm_Int Then
                  tagInt.SetInt(mam_Int)
                  _sb.AppendLine(String.Format("{0} ; {1}; {2}; {3}; {4}", "TAG", sKeyWord, mam_Int, hm_Int, dc.ColumnName))
                End If
              ElseIf Tag1.IsATypeOf = JALBETRA.hyperMILL.API.TagClassEnum.REAL Then
                Dim tagReal As JALBETRA.hyperMILL.API.IRealTag = Tag1
                Dim hm_Double As Double = tagReal.Real
                Dim mam_Double As Double = 0
                If Not IsDBNull(dr.Item(dc.ColumnName)) Then mam_Double = dr.Item(dc.ColumnName)
                BgwReportProgress(1, RmI.GetString("msg_hyperCAD_hmDocSetTag", "setze hmDoc TAG: {0} = {1}", sKeyWord, mam_Double))
                If mam_Double <> hm_Double Then
                  tagReal.SetReal(mam_Double)
                  _sb.AppendLine(String.Format("{0} ; {1}; {2}; {3}; {4}", "TAG", sKeyWord, mam_Double, hm_Double, dc.ColumnName))
                End If
              ElseIf Tag1.IsATypeOf = JALBETRA.hyperMILL.API.TagClassEnum.TEXT Then
                Dim tagText As JALBETRA.hyperMILL.API.ITextTag = Tag1
                Dim hm_Txt As String = tagText.text
                Dim mam_Txt As String = MelneNor.Common.NZ(dr.Item(dc.ColumnName), "")
                If Not IsDBNull(dr.Item(dc.ColumnName)) Then mam_Txt = dr.Item(dc.ColumnName)
                BgwReportProgress(1, RmI.GetString("msg_hyperCAD_hmDocSetTag", "setze hmDoc TAG: {0} = {1}", sKeyWord, mam_Txt))
                If mam_Txt <> hm_Txt Then
                  tagText.SetText(mam_Txt)
                  _sb.AppendLine(String.Format("{0} ; {1}; {2}; {3}; {4}", "TAG", sKeyWord, mam_Txt, hm_Txt, dc.ColumnName))
                End If
              End If
            End If
          Next
        End If

      Next
    End If
  End Sub
  ''' <summary>
  ''' Prefers a templatelist.xml placed directly in the template folder. Otherwise it searches a
  ''' fixed subfolder of the roaming application-data folder at any depth; when several files are
  ''' found, the last one in the file listing wins. Any error, or no file at all, yields an empty
  ''' string, which makes Run fall back to the file dialog.
  ''' </summary>
  Private Function GetTemplatelistXml() As String
    Try
      Dim AppDataJalbeTraHyperCadS As String = IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "OPEN MIND\hyperCAD-S")
      Dim listTemplatelist As New List(Of String)
      If IO.Directory.Exists(_TemplatePath) Then
        listTemplatelist.AddRange(IO.Directory.GetFiles(_TemplatePath, "templatelist.xml", IO.SearchOption.TopDirectoryOnly))
      End If

      'Wenn keine XML Datei unter Vorlagen gefunden wird, dann im ApplicationDataPath suchen
      If listTemplatelist.Count > 0 Then
        Return listTemplatelist(listTemplatelist.Count - 1)
      ElseIf IO.Directory.Exists(AppDataJalbeTraHyperCadS) Then
        listTemplatelist.AddRange(IO.Directory.GetFiles(AppDataJalbeTraHyperCadS, "templatelist.xml", IO.SearchOption.AllDirectories))
      End If

      If listTemplatelist.Count = 0 Then
        Return String.Empty
      Else
        Return listTemplatelist(listTemplatelist.Count - 1)
      End If
    Catch
      Return String.Empty
    End Try
  End Function

#Region "windows methodes"
  ''' <summary>
  ''' Win32 helpers for bringing the CAD window to the front and reading window text.
  ''' </summary>
  Friend NotInheritable Class NativeMethods
    Friend Const SW_SHOWNORMAL As Int32 = 1
    Friend Const SW_SHOWMINIMIZED As Int32 = 2
    Friend Const SW_SHOWMAXIMIZED As Int32 = 3

#Region "SWITCH programm windows inclusive minimized State"

    <System.Runtime.InteropServices.DllImport("user32.dll")>
    Friend Shared Function IsIconic(ByVal hWnd As System.IntPtr) As System.IntPtr
    End Function
    <System.Runtime.InteropServices.DllImport("user32.dll")>
    Friend Shared Function GetParent(ByVal hWnd As System.IntPtr) As System.IntPtr
    End Function
    <System.Runtime.InteropServices.DllImport("user32.dll")>
    Friend Shared Function ShowWindowAsync(ByVal hWnd As System.IntPtr, ByVal nCmdShow As Int32) As Boolean
    End Function
    <System.Runtime.InteropServices.DllImport("User32.dll")>
    Friend Shared Function SetForegroundWindow(ByVal hWnd As System.IntPtr) As Boolean
    End Function

    ''' <summary>
    ''' IsIconic returns a non-zero value for a minimized window.
    ''' </summary>
    Friend Shared Function IsWindowMinimized(ByVal hwnd As System.IntPtr) As Boolean
      Return (IsIconic(hwnd) <> System.IntPtr.Zero)
    End Function

    Const KEYEVENTF_KEYUP As Integer = 2
    Const VK_MENU As Integer = 18
    Const ASFW_ANY As Integer = -1
    Const LSFW_LOCK As Integer = 1
    Const LSFW_UNLOCK As Integer = 2

    Private Declare Function apiLockSetForegroundWindow Lib "user32" Alias "LockSetForegroundWindow" (ByVal uLockCode As Integer) As Boolean
    Private Declare Function apiAllowSetForegroundWindow Lib "user32" Alias "AllowSetForegroundWindow" (ByVal dwProcessId As Integer) As Boolean
    Private Declare Function apiSetForegroundWindow Lib "user32" Alias "SetForegroundWindow" (ByVal hWnd As Integer) As Boolean
    Public Declare Function apikeybd_event Lib "user32" Alias "keybd_event" (ByVal vKey As Integer, ByVal bScan As Integer, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer) As Boolean

    ''' <summary>
    ''' Lifts the foreground lock, allows any process to set the foreground window, sends an Alt key
    ''' event, brings the window to the front and locks the foreground again. Returns the result of
    ''' SetForegroundWindow.
    ''' </summary>
    Friend Shared Function ForceForeground(ByVal hWnd As Integer) As Boolean
      apiLockSetForegroundWindow(LSFW_UNLOCK)
      apiAllowSetForegroundWindow(ASFW_ANY)
      apikeybd_event(VK_MENU, 0, -1, -12)
      Dim ret As Boolean = apiSetForegroundWindow(hWnd)
      apiLockSetForegroundWindow(LSFW_LOCK)
      Return ret
    End Function

#End Region

#Region "GETTEXT 2IN1"

    <System.Runtime.InteropServices.DllImport("user32.dll", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)>
    Friend Shared Function GetWindowTextLength(ByVal hwnd As System.IntPtr) As Int32
    End Function


    ''' <summary>
    ''' Gets the text of the specified window's title bar (if it has one).
    ''' If the specified window is a control, the text of the control is copied.
    ''' </summary>
    ''' <param name="hwnd">Window handle</param>
    ''' <param name="lpString">StringBuilder that receives the text.
    ''' The size of the StringBuilder determines the maximum number of characters to copy.</param>
    ''' <returns>If the function succeeds and the current process has sufficient access to the specified window, the return value is the length, in characters, of the copied string, not including the terminating null character.
    ''' If the window has no title bar or text, if the title bar is empty, if the window or control handle is invalid, or if the current process does not have access to the text in the window or control, the return value is zero.
    ''' To get extended error information, call GetLastError.
    ''' If the target window is owned by the current process, GetWindowText causes a WM_GETTEXT message to be sent to the specified window or control.
    ''' If the target window is owned by another process and has a caption, GetWindowText retrieves the window caption text.
    ''' If the window does not have a caption, the return value is a null string. This behavior is by design.
    ''' It allows applications to call GetWindowText without becoming unresponsive if the process that owns the target window is not responding.
    ''' However, if the target window is not responding and it belongs to the calling application, GetWindowText will cause the calling application to become unresponsive.
    ''' To retrieve the text of a control in another process, send a WM_GETTEXT message directly instead of calling GetWindowText.</returns>
    ''' <remarks>Windows Minimum Supported Client : Windows XP
    '''Windows Minimum Supported Server : Windows 2000 Server
    '''Header : winuser.h
    '''Library : user32.dll</remarks>
    <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="GetWindowText", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
    Friend Shared Function GetWindowText(ByVal hwnd As System.IntPtr, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)>
      ByVal lpString As System.Text.StringBuilder, ByVal cch As Int32) As Int32
    End Function

    ' <summary>
    ' Get the text for the window pointed to by hWnd
    ' </summary>
    ' <param name="hWnd" />
    ' <returns>The text for the window.</returns>
    Friend Shared Function GetText(ByVal hWnd As IntPtr) As String
      ' Handles that are not positive, and windows without text, give Nothing. The buffer holds
      ' the text length plus one for the terminating null, so 12 characters need a capacity of 13.
      If hWnd.ToInt32 <= 0 Then Return Nothing

      ' Allocate correct string length first
      Dim length As Int32 = NativeMethods.GetWindowTextLength(hWnd)
      If length = 0 Then Return Nothing

      Dim sb As New System.Text.StringBuilder("", length + 1)
      NativeMethods.GetWindowText(hWnd, sb, sb.Capacity)

      Return sb.ToString()
    End Function

#End Region

  End Class

#End Region


End Class
