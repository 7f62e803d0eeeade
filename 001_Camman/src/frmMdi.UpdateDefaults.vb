' Partial class of the MDI main form holding its maintenance actions: importing demo and data-set
' data into the connected database, timer-driven saving and lock clearing, unlocking all records,
' offering a newer build from an update folder, copying default layout files, taking over settings
' of older installations, and writing default settings, add-in and plug-in lists. Most database
' actions first pass _dbDcCheckCnnTables and, where they write, clsGlobal.IsDbReadOnly, and every
' action catches its own exceptions into a message box. After an import, clsGlobal.DsNcDataMachine
' is set to Nothing, then DsNcDataMachineRefresh and ToolDbDataLoad run in that order. _objTask is
' shared: an import fills it, and the save timer only saves while it is Nothing. ApplyOldSettings
' calls SetDefaults, which writes settings, database, demo, add-in and plug-in defaults in a fixed
' order.
Imports System.Reflection
Imports System.Text
Imports System.IO
Imports System.Data.Common
Imports System.Security.Principal

Partial Public Class frmMdi
  Inherits System.Windows.Forms.Form

  ''' <summary>
  ''' Lets the user pick *_Demo10.zip files and imports each selected one into _dbDc through
  ''' ImportDsZip on _objTask. With bolCheckDemo True it runs only when the connected data source is
  ''' the demo database and its MACHINE table is still empty. With False those two checks are
  ''' skipped, so the dialog can be opened for any writable database.
  ''' </summary>
  Public Sub DsFromZipDemo(ByVal bolCheckDemo As Boolean)
    Try
      'Check DbCnn
      If Not _dbDcCheckCnnTables Then Return

      ' An import writes to the database, so a read-only database ends the method before any file
      ' is searched.
      If clsGlobal.IsDbReadOnly Then Return

      'Demo?
      If bolCheckDemo = True Then
        ' Both paths are lower-cased, so the match ignores case but must otherwise be the whole
        ' string.
        If Not _dbDc.DataSourceFile.ToLower = EvteVik.EvteVik.DbDemo.ToLower Then
          Exit Sub
        End If
      End If

      'bolCheckDemo Nur Importieren wenn DbTable MACHINE leer ist
      If bolCheckDemo Then
        ' A separate connection is built from _dbDc.CnnStr only for the row count. It is opened
        ' only when closed and closed again before any dialog is shown.
        Dim cnn As DbConnection = _dbDc.Pf.CreateConnection
        cnn.ConnectionString = _dbDc.CnnStr
        'Open...
        If cnn.State = ConnectionState.Closed Then cnn.Open()
        Dim cmd As DbCommand = cnn.CreateCommand
        cmd.CommandText = "SELECT COUNT(*) FROM MACHINE"
        Dim intRowCount As Integer = CInt(cmd.ExecuteScalar)
        'Close...
        If cnn.State = ConnectionState.Open Then cnn.Close()

        'SELECT COUNT(*) FROM ... 
        'liefert 0 wenn Db Datei leer ist, liefert NIE DBNULL
        '--> Kein Exception
        If intRowCount > 0 Then Exit Sub
      End If

      Dim strPath As String = String.Empty
      Dim lstFiles As New List(Of String)

      ' Each row's ApplicationDataPath becomes an empty string when null, and the CAMMAN subfolder
      ' under it is searched. Folders that do not exist are skipped, and subfolders are never
      ' searched.
      For Each drPeps As DataRow In EvteVik.MelneNorPeps.DtPeps.Rows
        strPath = EvteVik.EvteVik.PathCombine(CStr(clsGlobal.NZ(drPeps("ApplicationDataPath"), "")), "CAMMAN")
        If Directory.Exists(strPath) Then
          lstFiles.AddRange(Directory.GetFiles(strPath, "*_Demo10.zip", SearchOption.TopDirectoryOnly))
        End If
      Next
      ' Second source: ComDocsAppDir\DEMO, the folder that SettingsDefaultDemo fills from
      ' AppDir\DEMO.
      strPath = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppDir, "DEMO")
      If Directory.Exists(strPath) Then
        lstFiles.AddRange(Directory.GetFiles(strPath, "*_Demo10.zip", SearchOption.TopDirectoryOnly))
      End If

      ' If no file is found, no dialog is shown.
      If lstFiles.Count = 0 Then Return

      Dim intImported As Integer = 0

      Dim dlg As New dlgDemo
      dlg.Font = New System.Drawing.Font("Consolas", 10)
      dlg.ListBox1.HorizontalScrollbar = True
      ' MultiExtended lets several zips be selected; further down each selected file becomes its
      ' own task.
      dlg.ListBox1.SelectionMode = SelectionMode.MultiExtended
      dlg.ListBox1.Items.Clear()

      '-------------------------------------------
      'Max. Filename in Liste:  Padding (ZB: 2014.04.18_Demo10.zip --> 2014.04.18_Demo10)
      Dim intPadding As Integer = 0
      ' The width is the longest base name over all found paths, duplicates included. With the
      ' names "A_Demo10" (8 characters) and "2014.04.18_Demo10" (17 characters), the width is 17,
      ' so "A_Demo10" gets 9 trailing spaces. In the monospaced font set on the dialog, the " - ["
      ' parts then line up.
      For Each strFilename As String In lstFiles
        strFilename = Path.GetFileNameWithoutExtension(strFilename)
        If intPadding < strFilename.Length Then
          intPadding = strFilename.Length
        End If
      Next
      '-------------------------------------------
      For Each strFile As String In lstFiles.Distinct.ToList
        dlg.ListBox1.Items.Add(Path.GetFileNameWithoutExtension(strFile).PadRight(intPadding, " "c) & " - [" & strFile & "]")
      Next

      If dlg.ListBox1.Items.Count > 0 Then
        ' The last added entry is preselected, so pressing OK at once imports one file.
        dlg.ListBox1.SelectedIndex = dlg.ListBox1.Items.Count - 1
      End If
      '---------------------------------------
      If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
        '---------------------------------------

        clsGlobal.DsNcDataMachine = Nothing

        ' The import only runs when no other task is active. Otherwise OK only clears
        ' DsNcDataMachine, and since intImported stays 0, no refresh follows.
        If _objTask Is Nothing Then
          _objTask = New SolmeFen.MyTask(Me, SolmeFen.MyTask.enumMyTask.mtForm, clsGlobal.Rm.GetString("msg_DsFromZipDemo", "DsFromZipDemo"))
          For Each strItem As String In dlg.ListBox1.SelectedItems

            ' The full path is the part after the first '['. For example, "X_Demo10 -
            ' [C:\d\X_Demo10.zip]" splits into "X_Demo10 - " and "C:\d\X_Demo10.zip]", and
            ' removing ']' leaves "C:\d\X_Demo10.zip".
            Dim strFile As String = strItem.Split("["c)(1).Replace("]", "")

            ' strFile is declared inside the loop, so each lambda captures its own path rather
            ' than the last one.
            _objTask.TaskAdd(New Task(
                              Sub()
                                ImportDsZip(strFile, _dbDc)
                              End Sub))
            ' This counts files handed to the task, not successful imports. A failed import still
            ' leads to the refresh below.
            intImported += 1  'Für DsNcDataMachineRefresh()
            ' RetVal is reset before each Run, and each selected file is run on its own with the
            ' TaskTimeoutTask limit.
            _objTask.RetVal = False
            _objTask.Run(Me, clsGlobal.TaskTimeoutTask)
          Next

          ' One summary message follows all selected files: "ready" when ErrMsg stayed empty,
          ' otherwise the collected error text.
          If _objTask.ErrMsg.Length = 0 Then
            MelneNor.MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_Ready", "Fertig"), MsgBoxStyle.Information)
          Else
            MelneNor.MyMsgBox.Show(_objTask.ErrMsg, MsgBoxStyle.Critical)
          End If

          ' Clearing _objTask lets _timerSave_Tick save again, because it skips saving while a
          ' task exists.
          _objTask = Nothing
        End If

        ' The refresh and grid reload run only if at least one file was queued.
        If intImported > 0 Then
          clsGlobal.DsNcDataMachineRefresh()
          'Senden einer Message  --> damit die DataGridRows Colorierung funkt.
          ToolDbDataLoad()
        End If
      End If
      dlg = Nothing

    Catch ex As Exception
      ' The full exception text, including its stack trace, is shown; the caller never sees the
      ' exception.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Runs the data-set import dialog owned by this form. Only on OK does it reset and reload the
  ''' machine data, using the same order as DsFromZipDemo.
  ''' </summary>
  Private Sub ImportFromDs()
    Try
      'Check DbCnn
      If Not _dbDcCheckCnnTables Then Return

      If clsGlobal.IsDbReadOnly Then Return

      Dim dlg As New dlgDataExchangeImpDs
      dlg.Owner = Me
      If dlg.ShowDialog() = DialogResult.OK Then
        'zurücksetzen
        clsGlobal.DsNcDataMachine = Nothing
        ' DsNcDataMachine was just set to Nothing, so the refresh runs without the previous
        ' instance, and only then is the grid reloaded.
        clsGlobal.DsNcDataMachineRefresh()
        ToolDbDataLoad()
        MelneNor.MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_Ready", "Fertig"), MsgBoxStyle.Information)
      End If
      ' The owner is released after the modal dialog returns, whatever its result.
      dlg.Owner = Nothing
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Periodic save. It is skipped while TimerLock reports True, when the connection check fails,
  ''' and while an import task exists, so a save never starts during a running _objTask.
  ''' SaveBgw_DoWork is called directly from the tick with this form's window handle.
  ''' </summary>
  Private Sub _timerSave_Tick(sender As Object, e As EventArgs) Handles _timerSave.Tick
    Try

      'Anwender benutzt Settings ?
      If TimerLock() Then Exit Sub

      'Check DbCnn
      'STOP-Status?    
      If _dbDcCheckCnnTables Then
        If _objTask Is Nothing Then
          SaveBgw_DoWork(MyBase.Handle)
        End If

      End If

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Puts strText into the status strip item keyed "Status". Any exception, such as a missing item,
  ''' is swallowed, so a status update never interrupts its caller.
  ''' </summary>
  Private Sub StatusStripText(ByVal strText As String)
    Try
      'TabPage.Text als DescriptorText
      StatusStrip1.Items("Status").Text = strText
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Clears this user's file locks first and then this user's process-id locks, both through
  ''' clsDataEdit. It runs only when the connection check passes.
  ''' </summary>
  Private Sub LockClearUser()
    Try
      'Check DbCnn
      'STOP-Status?
      If _dbDcCheckCnnTables Then
        Dim obj As New clsDataEdit
        obj.FileLockClearUser()
        obj.FileLockProcessIdClearUser()
      End If

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Unlocks every record in the database after the user confirms, then clears the nest
  ''' configuration data. The confirmation text gets _dbDc.DataCnnKey as {0}, and answering No
  ''' leaves everything unchanged.
  ''' </summary>
  Private Sub LockClearAll()
    Try
      If clsGlobal.IsDbReadOnly Then Return

      ' This calls CheckCnnTables(True) on _dbDc directly, unlike the other actions, which use
      ' _dbDcCheckCnnTables.
      If Not _dbDc.CheckCnnTables(True) Then Return

      '--------------------------------------------------------
      ' werden werden alle Recs auf unlock stellen
      '--------------------------------------------------------
      If MelneNor.MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_DbLockClearAll",
                                             "Wollen Sie in der Datenbank: '{0}' alle Datensätze entsperren? Falls Sie mit dem CAMMAN Nesten, schließen Sie bitte auf allen anderne Arbeitsplätze den CAMMAN!",
                                             _dbDc.DataCnnKey),
                       MsgBoxStyle.Question Or MsgBoxStyle.YesNo,
                       clsGlobal.Rm.GetString("Msg_Question", "Question")) = MsgBoxResult.No Then Exit Sub

      Dim dEdit As New clsDataEdit

      ' File locks are cleared before process-id locks, the same order as in LockClearUser.
      dEdit.FileLockClearAll()
      dEdit.FileLockProcessIdClearAll()

      'NestCfg ChildForm Close
      Dim lst As New List(Of String) From {"frmNstCfg"}

      ' MdiChildren is read again on each pass, and a closed child drops out of it. Counting down
      ' keeps the remaining lower indexes valid after a close.
      For i As Integer = MdiChildren.Length - 1 To 0 Step -1
        Dim strName As String = MdiChildren(i).Name
        If lst.Contains(strName) Then MdiChildren(i).Close()
      Next

      ' This runs only after every open frmNstCfg child has been closed, so no such window stays
      ' open while the nest configuration data is cleared.
      dEdit.NestCfgClearAll()

      MelneNor.MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_Ready", "Fertig"), MsgBoxStyle.Information)

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
  ''' <summary>
  ''' Shows the file search check dialog modally, owned by this form, once the connection check
  ''' passes.
  ''' </summary>
  Private Sub ToolFileSearchCheck()
    Try

      'Check DbCnn
      If Not _dbDcCheckCnnTables Then Return

      Dim dlg As New dlgFileSearchCheck
      dlg.ShowDialog(Me)


    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
  ''' <summary>
  ''' Periodic cleanup. Unlike LockClearUser, it clears only this user's process-id locks, and it is
  ''' skipped while TimerLock returns True.
  ''' </summary>
  Private Sub TimerLockClearUserInterval_Tick(sender As Object, e As EventArgs) Handles TimerLockClearUserInterval.Tick
    Try
      If TimerLock() = True Then Exit Sub

      'Check DbCnn
      If _dbDcCheckCnnTables Then
        Dim obj As New clsDataEdit
        obj.FileLockProcessIdClearUser()
      End If


    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub


  ''' <summary>
  ''' Compares the running program file with the file of the same name in UpdateDir\x64\ProgramFiles
  ''' or UpdateDir\x86\ProgramFiles, chosen by the process bitness. It offers an update only within
  ''' the same major.minor version. When the user confirms, it copies CammanUpdate.exe from there
  ''' over the local one, sets _bolCammanUpdate and closes the form.
  ''' </summary>
  Private Sub CammanUpdate()
    Try

      Dim strUpdateDir As String = CStr(clsGlobal.StA("UpdateDir", ""))
      ' An empty or missing update folder ends the method silently; no message is shown.
      If strUpdateDir.Length = 0 Then Exit Sub
      If Not Directory.Exists(strUpdateDir) Then Exit Sub

      Dim strUpdateDirFiles As String = ""
      If MelneNor.Common.Is64BitApp Then
        strUpdateDirFiles = Path.Combine(strUpdateDir, "x64\ProgramFiles")
      Else
        strUpdateDirFiles = Path.Combine(strUpdateDir, "x86\ProgramFiles")
      End If

      Dim strAppFile As String = Assembly.GetExecutingAssembly.Location
      '-------------------------------------------------------
      'ad1-UpdateDir
      Dim strAppFile_Update As String = Path.Combine(strUpdateDirFiles, Path.GetFileName(strAppFile))
      '-------------------------------------------------------
      'lokale CammanUpdate.exe 
      Dim strExeUpdate As String = Path.Combine(Path.GetDirectoryName(strAppFile), "CammanUpdate.exe")
      '-------------------------------------------------------
      'ad2-UpdateDir
      Dim strExeUpdate_Update As String = Path.Combine(strUpdateDirFiles, Path.GetFileName(strExeUpdate))
      '-------------------------------------------------------
      'lokale Camman.txt 
      Dim strTxtUpdate As String = Path.Combine(Path.GetDirectoryName(strAppFile), "Camman.txt")
      '-------------------------------------------------------
      'ad3-UpdateDir
      Dim strTxtUpdate_Update As String = Path.Combine(strUpdateDirFiles, Path.GetFileName(strTxtUpdate))


      ' The server copy of the program and of CammanUpdate.exe must both exist. Camman.txt is
      ' optional on both sides.
      If Not File.Exists(strAppFile_Update) Then Exit Sub
      If Not File.Exists(strExeUpdate_Update) Then Exit Sub

      'Versionen Camman
      Dim fviAppFile As FileVersionInfo = FileVersionInfo.GetVersionInfo(strAppFile)
      Dim fiAppFile As New FileInfo(strAppFile)
      Dim fviAppFile_Update As FileVersionInfo = FileVersionInfo.GetVersionInfo(strAppFile_Update)
      Dim fiAppFile_Update As New FileInfo(strAppFile_Update)

      Dim fiTxtFile As New FileInfo(strTxtUpdate)
      Dim fiTxtFile_Update As New FileInfo(strTxtUpdate_Update)

      'Versionnummer TeilversionMajor.Teilversion Minor
      Dim dblVersCam As Double = Double.Parse(
        String.Format("{0}.{1}", fviAppFile.FileMajorPart, fviAppFile.FileMinorPart),
        System.Globalization.CultureInfo.InvariantCulture)
      ' Major and minor are joined with a dot and parsed with the invariant culture, so the
      ' decimal point does not depend on regional settings. For example, local 10.2 against server
      ' 10.3 gives 10.2 ≠ 10.3, the method exits, and only builds of the same major.minor are ever
      ' offered.
      Dim dblVersCam_Update As Double = Double.Parse(
        String.Format("{0}.{1}",
        fviAppFile_Update.FileMajorPart,
        fviAppFile_Update.FileMinorPart),
        System.Globalization.CultureInfo.InvariantCulture)

      '2017_1008 Doppeltes Update vermeiden!

      If dblVersCam <> dblVersCam_Update Then Exit Sub

      '-----------------------------------
      '2018_0509
      'Anzeigen: LastWriteTime
      Dim strLastWriteTimeTxtUpdate As String = String.Empty
      ' The text-file times are only displayed; each stays empty when its file is missing.
      Dim strLastWriteTimeTxtUpdate_Update As String = String.Empty
      If fiTxtFile.Exists Then strLastWriteTimeTxtUpdate = fiTxtFile.LastWriteTime.ToString
      If fiTxtFile_Update.Exists Then strLastWriteTimeTxtUpdate_Update = fiTxtFile_Update.LastWriteTime.ToString

      ' With equal FileVersion and equal program write times, the text files decide. If the server
      ' Camman.txt is missing, the method exits. If both exist with equal times, it exits. If both
      ' exist with different times, the update is offered. If only the server Camman.txt exists,
      ' the inner test is never reached and the update is offered.
      If Not (fviAppFile.FileVersion <> fviAppFile_Update.FileVersion _
              Or
              fiAppFile.LastWriteTime <> fiAppFile_Update.LastWriteTime) Then
        If Not fiTxtFile_Update.Exists OrElse fiTxtFile.Exists Then
          If Not fiTxtFile_Update.Exists OrElse Not fiTxtFile.Exists OrElse fiTxtFile_Update.LastWriteTime = fiTxtFile.LastWriteTime Then
            Exit Sub
          End If
        End If
      End If
      '-----------------------------------

      '---------------------------------------------------------------------
      'Start Update?
      Dim sb As New StringBuilder
      '-----------------------------------
      sb.AppendLine(clsGlobal.Rm.GetString("Msg_Update01",
                                           "UPDATE              : {0}",
                                           fviAppFile.ProductName))
      '-----------------------------------
      sb.AppendLine(clsGlobal.Rm.GetString("Msg_Update02",
                                           "LOKALE Version      : {0} ({1})",
                                           fviAppFile.FileVersion.ToString,
                                           fiAppFile.LastWriteTime.ToString & " | " & strLastWriteTimeTxtUpdate))
      '-----------------------------------
      sb.AppendLine(clsGlobal.Rm.GetString("Msg_Update03",
                                           "SERVER Version      : {0} ({1})",
                                           fviAppFile_Update.FileVersion.ToString,
                                           fiAppFile_Update.LastWriteTime.ToString & " | " & strLastWriteTimeTxtUpdate_Update))

      '---------------------------------------------------------------------
      'if in Program Files (ReadOnly) 
      '-----------------------------------
      Dim strPfDir As String = ""
      ' The Program Files folder matching the process bitness is used for the administrator hint.
      ' The path test ignores case.
      If MelneNor.Common.Is64BitApp Then
        strPfDir = EvteVik.EvteVik.Pf64Dir
      Else
        strPfDir = EvteVik.EvteVik.Pf32Dir
      End If
      ' The hint is added only when the program runs from under that folder and the current
      ' Windows identity is not in the Administrator role. It is only a message; the update is
      ' still offered.
      If strAppFile.StartsWith(strPfDir, StringComparison.CurrentCultureIgnoreCase) AndAlso
        Me.WindowsBuiltInRoleAdministrator = False Then
        sb.AppendLine()
        sb.AppendLine(clsGlobal.Rm.GetString("Msg_Update04", "Administratorrechte erforderlich!"))
      End If

      '---------------------------------------------------------------------
      If System.IO.File.Exists(strTxtUpdate_Update) Then
        sb.AppendLine()
        sb.AppendLine(System.IO.File.ReadAllText(strTxtUpdate_Update))
      End If

      '---------------------------------------------------------------------
      Dim dlg As New dlgInfo
      ' Setting the name "dlgUpdate" makes the title come from the resource key "dlgUpdate_Text"
      ' and the icon from "dlgUpdate".
      dlg.Name = "dlgUpdate"
      dlg.Text = clsGlobal.Rm.GetString(dlg.Name & "_Text", "CAMMAN aktualisieren ..")
      dlg.Icon = clsGlobal.Rm.GetIcon("dlgUpdate")

      ' The text box fills Panel1 in a monospaced font without word wrap, so the padded "Version
      ' :" labels line up.
      Dim tb As New System.Windows.Forms.TextBox
      dlg.Panel1.Controls.Add(tb)
      tb.Font = New System.Drawing.Font("Consolas", 10)
      tb.Dock = DockStyle.Fill
      tb.WordWrap = False
      tb.Multiline = True
      tb.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
      tb.Text = sb.ToString
      If dlg.ShowDialog(Me) = DialogResult.OK Then
        '---------------------------------------------------------------------
        File.Copy(strExeUpdate_Update, strExeUpdate, True)
        _bolCammanUpdate = True
        Me.Close()
        Exit Sub
      End If
      dlg.Dispose()

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
  ''' <summary>
  ''' Checks whether the current Windows identity is in the built-in Administrator role. Under User
  ''' Account Control, a process that is not elevated reports False even for an administrator
  ''' account.
  ''' </summary>
  Private Function WindowsBuiltInRoleAdministrator() As Boolean
    Dim ci As WindowsIdentity = WindowsIdentity.GetCurrent()
    Dim wp As New WindowsPrincipal(ci)
    Return wp.IsInRole(WindowsBuiltInRole.Administrator)
  End Function


  '---------------------------------------------------------------------
  Private Sub SetLayoutUserDefault()
    ' Copying runs only when the USERDEFAULT folder exists and the user folder has no files at its
    ' top level. Once the user folder holds any file, later starts copy nothing.
    Try
      '-------------------------------------------------------------------
      'arbeitet mit Dialog dlgDtLog
      'Falls: AllUser\USERDEFAULT
      '       vorhanden ist, mit File NICHT leer!, dann werden alle Files
      '       von \USERDEFAULT in AppData CAMMAN UserDir kopiert.
      'Überschreiben falls vorhanden, AllUser\USERDEFAULT wird hier NIE gelöscht!!
      '-------------------------------------------------------------------
      '==> siehe ClsGlobal - DefaultLayout
      If Not (Directory.Exists(EvteVik.EvteVik.ComDocsAppUserDefaultDir)) OrElse
        Directory.GetFiles(EvteVik.EvteVik.ComDocsAppUserDir, "*.*", SearchOption.TopDirectoryOnly).Count > 0 Then
        Exit Sub
      End If

      Dim lstMsg As New List(Of String)
      '-------------------------------------------------------------------
      Dim lstLstCopy As New List(Of List(Of String))
      ' Each pair is a two-element list of source path and target path, one per top-level file of
      ' the USERDEFAULT folder; subfolders are not copied.
      For Each strSource As String In Directory.GetFiles(EvteVik.EvteVik.ComDocsAppUserDefaultDir, "*.*", SearchOption.TopDirectoryOnly)
        Dim strTarget As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir, Path.GetFileName(strSource))
        Dim lstCopy As New List(Of String)(New String() {strSource, strTarget})
        lstLstCopy.Add(lstCopy)
      Next

      '-------------------------------------------------------------------
      Dim blnOverwriteAll As Boolean = True
      Dim blnCreatePath As Boolean = True
      Dim blnIncludeDotFiles As Boolean = True
      Dim blnCreateDateDirs As Boolean = True
      ' The flags passed here are all True, and lstMsg collects the copy messages.
      EvteVik.EvteVik.FilesCopy(lstLstCopy, blnOverwriteAll, blnCreatePath, blnIncludeDotFiles, blnCreateDateDirs, lstMsg, Nothing)

      'LOG kopieren ausgeben
      Dim blnShowDialog As Boolean = lstMsg.Count <> 0
      '-------------------------------------------------------------------
      Dim dt As clsDtLog = New clsDtLog
      ' One log row holds the USERDEFAULT folder and all messages joined by new lines; with no
      ' messages nothing is added.
      If blnShowDialog Then
        dt.Add(EvteVik.EvteVik.ComDocsAppUserDefaultDir, String.Join(vbNewLine, lstMsg.ToArray))
      End If

      ' The log dialog is shown only when a row exists.
      If dt.HasRows Then dt.ShowDialog()

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  '---------------------------------------------------------------------
  Private Function ApplyOldSettings() As Boolean
    ' The method returns True only when Defaults.ini exists, its ApplyOldSettings/Value is 1,
    ' older installations with a settings file are found, and the user confirms. Any other value
    ' falls out of the Select and returns the default False.
    Try
      Dim sIniFile As String = Path.Combine(
        EvteVik.EvteVik.ComDocsAppDir, "Defaults.ini")

      'falls kein File vorhanden
      If Not File.Exists(sIniFile) Then Return False

      Select Case MelneNorIniFile.MelneNorIniFile.GetINIInt(sIniFile, "ApplyOldSettings", "Value")
        Case 1  'ApplyOldSettings Dialog starten
          'kein Item gefunden, keine Settings ab dieser
          'DtOldSettings: AppName|DisplayName|InstallLocation|ComDocsAppDir|AllUserSettingsFile|Version
          Dim dt2 As DataTable = GetDtOldSettings()
          ' A Nothing table from GetDtOldSettings, after an error, counts the same as an empty
          ' one.
          If dt2 Is Nothing OrElse dt2.Rows.Count = 0 Then Return False
          '--------------------------------------------------------------------------------------------
          SetDefaults(False)
          ' Defaults are applied without demo data and saved before the dialog opens, so they stay
          ' in place even when the user cancels.
          clsGlobal.StA.Save()

          '--------------------------------------------------------------------------------------------
          Dim dlg As New dlgApplyOldSettings
          dlg.Dt2 = dt2
          If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            'StA,StL,Rm
            clsGlobal.StA = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile)
            clsGlobal.StL = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllSettingsFileLayoutCam)
            clsGlobal.Rm = New MelneNorResources.MelneNorResourceManager(My.Application.Info.AssemblyName & ".Resources", EvteVik.EvteVik.ResDir, False)
            GalbeVex.LocalizedGlobal.RmE = clsGlobal.Rm
            Return True
          Else
            'Cancel
            Return False
          End If
      End Select

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
      Return False
    End Try
  End Function
  ''' <summary>
  ''' Builds the list of older installations whose settings can be taken over. Program paths come
  ''' from uninstall registry keys and from folder scans, and each row's Version is zero-padded so
  ''' that sorting it as text orders it by number. Only installations older than the running program
  ''' and having a settings xml file become rows.
  ''' </summary>
  Private Function GetDtOldSettings() As DataTable
    Try
      '-----------------------------------------------------------------------------      
      Dim dt As DataTable = New DataTable("Item")
      With dt
        .Columns.Add("Id", GetType(System.Guid))
        .Columns.Add("AppName", GetType(System.String))
        .Columns.Add("DisplayName", GetType(System.String))
        .Columns.Add("InstallLocation", GetType(System.String))
        .Columns.Add("ComDocsAppDir", GetType(System.String))
        .Columns.Add("AllUserSettingsFile", GetType(System.String))
        .Columns.Add("Version", GetType(System.String))
        ' Id gets a new Guid per row and is the only key, so rows with the same content do not
        ' collide.
        .PrimaryKey = New DataColumn() {.Columns("Id")}
      End With
      '-----------------------------------------------------------------------------
      'DtOldSettings: AppName|DisplayName|InstallLocation|ComDocsAppDir|AllUserSettingsFile|Version
      '-----------------------------------------------------------------------------
      Dim hs As HashSet(Of String) = New HashSet(Of String)(StringComparer.CurrentCultureIgnoreCase)
      '-----------------------------------------------------------------------------
      'REGISTRY: ProductName CAMMAN5_is1 - CAMMAN9_is1
      Dim strAppName As String = String.Empty '  CAMMAN06 CAMMAN07 CAMMAN08 CAMMAN09
      Dim strDisplayName As String = String.Empty '  CAMMAN06 07.11_B (32-bit) CAMMAN07 08.09 (64-bit) ..
      Dim strInstallLocation As String = String.Empty
      Dim strComDocsAppDir As String = String.Empty
      '----------------------------------------------
      Dim strAllUserSettingsFile As String = String.Empty '  in ComDocsAppDir
      Dim lstVers As String() = Nothing
      Dim strVersion As String = String.Empty '  1.1.0.0
      '----------------------------------------------
      '00.00.00.00
      Dim strAssemblyName As String = My.Application.Info.AssemblyName
      Dim strAppFile As String = strAssemblyName & ".exe"

      Dim strTemp As String = String.Empty '  in InstallLocation 
      '----------------------------------------------------------------------------------------------------------------------      
      'Registry Entries x86
      '----------------------------------------------------------------------------------------------------------------------      
      Dim regView As Microsoft.Win32.RegistryView = Microsoft.Win32.RegistryView.Registry32
      ' The 32-bit view of LocalMachine is opened, so the uninstall keys are read from that view
      ' even in a 64-bit process.
      Dim regKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, regView)
      If Not regKey Is Nothing Then
        ' Keys are tried from the running major version minus 1 down to 5. For example, with major
        ' 10 the loop tries CAMMAN90_is1 down to CAMMAN50_is1.
        For i As Integer = My.Application.Info.Version.Major - 1 To 5 Step -1  'Start with: CAMMAN_is1 (glch Version!)
          Dim uPath As String = String.Format("Software\Microsoft\Windows\CurrentVersion\Uninstall\CAMMAN{0}0_is1", i)
          Dim regSubKey As Microsoft.Win32.RegistryKey = regKey.OpenSubKey(uPath, False)
          If Not regSubKey Is Nothing Then
            strInstallLocation = CStr(regSubKey.GetValue("InstallLocation", ""))

            strTemp = IO.Path.Combine(strInstallLocation, strAppFile)
            ' Only an install location whose folder holds a file named like the running assembly's
            ' exe is kept. The set ignores case, so repeated finds collapse.
            If File.Exists(strTemp) Then hs.Add(strTemp)

            regSubKey.Close()
          End If
        Next
        '------------------------------------------------------------------------------------------------------
        For i As Integer = My.Application.Info.Version.Major - 1 To 5 Step -1
          ' Same search for the _clampingparts_is1 uninstall keys.
          Dim uPath As String = String.Format("Software\Microsoft\Windows\CurrentVersion\Uninstall\CAMMAN{0}0_clampingparts_is1", i)
          Dim regSubKey As Microsoft.Win32.RegistryKey = regKey.OpenSubKey(uPath, False)
          If Not regSubKey Is Nothing Then
            strInstallLocation = CStr(regSubKey.GetValue("InstallLocation", ""))
            '-------
            strTemp = IO.Path.Combine(strInstallLocation, strAppFile)
            If File.Exists(strTemp) Then hs.Add(strTemp)
            regSubKey.Close()
          End If
        Next
        regKey.Close()
      End If
      '----------------------------------------------------------------------------------------------------------------------      
      'Directories (not Registry)
      '----------------------------------------------------------------------------------------------------------------------
      Dim lstDirs As New List(Of String)(1)
      Dim strPf64Dir As String = EvteVik.EvteVik.Pf64Dir
      lstDirs.AddRange(Directory.GetDirectories(strPf64Dir, strAssemblyName & "*",
                                                SearchOption.TopDirectoryOnly))
      Dim strPf32Dir As String = EvteVik.EvteVik.Pf32Dir
      ' The 32-bit Program Files folder is skipped when its path starts with the 64-bit one, for
      ' example when both are the same folder, so it is not scanned twice.
      If Not strPf32Dir.StartsWith(strPf64Dir, StringComparison.CurrentCultureIgnoreCase) Then
        lstDirs.AddRange(Directory.GetDirectories(strPf32Dir, strAssemblyName & "*",
                                                  SearchOption.TopDirectoryOnly))
      End If
      ' This is the parent of AppDir. For example, "C:\X\Camman10" gives "C:\X", and that folder
      ' is scanned only when it is not under the 64-bit Program Files folder.
      Dim strPfDir As String = System.IO.Path.GetDirectoryName(EvteVik.EvteVik.AppDir)
      If Not strPfDir.StartsWith(strPf64Dir, StringComparison.CurrentCultureIgnoreCase) Then
        lstDirs.AddRange(Directory.GetDirectories(strPfDir, strAssemblyName & "*",
                                                  SearchOption.TopDirectoryOnly))
      End If


      Dim strDir As String = EvteVik.EvteVik.PathCombine(
        System.IO.Path.GetPathRoot(strPfDir), "ESM")
      If Directory.Exists(strDir) AndAlso Not strDir.StartsWith(strPfDir, StringComparison.CurrentCultureIgnoreCase) Then
        lstDirs.AddRange(Directory.GetDirectories(strDir, strAssemblyName & "*",
                                                  SearchOption.TopDirectoryOnly))
      End If
      strDir = EvteVik.EvteVik.PathCombine(
        System.IO.Path.GetPathRoot(strPfDir), "GiC")
      If Directory.Exists(strDir) AndAlso Not strDir.StartsWith(strPfDir, StringComparison.CurrentCultureIgnoreCase) Then
        lstDirs.AddRange(Directory.GetDirectories(strDir, strAssemblyName & "*",
                                                  SearchOption.TopDirectoryOnly))
      End If

      '----------------------------------------------------------------------------------------------------------------------      
      For Each strInstallLocation In lstDirs
        strTemp = IO.Path.Combine(strInstallLocation, strAppFile)
        If File.Exists(strTemp) Then hs.Add(strTemp)
      Next


      '----------------------------------------------------------------------------------------------------------------------      
      'Current Camman.exe  IN Hashset entfernen
      Dim strCurrent As String = EvteVik.EvteVik.AsmFile
      ' The running program's own file is removed so it never offers itself.
      If hs.Contains(strCurrent) Then hs.Remove(strCurrent)

      '----------------------------------------------------------------------------------------------------------------------      
      'Current AsmFileVersion MajorMinor
      Dim fviCurrent As FileVersionInfo = FileVersionInfo.GetVersionInfo(strCurrent)
      Dim dblAsmVersMajorMinor As Double = Double.Parse(
              String.Format("{0}.{1}", fviCurrent.FileMajorPart, fviCurrent.FileMinorPart),
              System.Globalization.CultureInfo.InvariantCulture)
      '----------------------------------------------------------------------------------------------------------------------      
      Dim fviOld As FileVersionInfo = Nothing
      Dim dblAsmVersMajorMinor_Old As Double = 0
      '----------------------------------------------------------------------------------------------------------------------      
      For Each strTemp In hs

        fviOld = FileVersionInfo.GetVersionInfo(strTemp)
        ' Old and current major.minor are compared as numbers. For example, current 10.2 against
        ' an old 9.5 gives 10.2 > 9.5, so a row is built; an equal or newer installation is
        ' skipped.
        dblAsmVersMajorMinor_Old = Double.Parse(
              String.Format("{0}.{1}", fviOld.FileMajorPart, fviOld.FileMinorPart),
              System.Globalization.CultureInfo.InvariantCulture)
        'Camman, Version <10
        If dblAsmVersMajorMinor > dblAsmVersMajorMinor_Old Then
          ' With major 9 and minor 5, AppName is the upper-cased assembly name followed by "95".
          ' DisplayName is that name followed by the full FileVersion.
          strAppName = String.Format("{0}{1}{2}", strAssemblyName.ToUpper, fviOld.FileMajorPart, fviOld.FileMinorPart)
          strDisplayName = String.Format("{0} {1}", strAssemblyName.ToUpper, fviOld.FileVersion)
          strInstallLocation = System.IO.Path.GetDirectoryName(strTemp)
          strComDocsAppDir = EvteVik.EvteVik.ComDocsAppDirFromExeFile(strTemp)
          strAllUserSettingsFile = Path.Combine(strComDocsAppDir, strAssemblyName & ".xml")
          'Cam10: 'xx.xx.xxx.xxx     oder     xx.xx.xxx.0000 
          strVersion = fviOld.FileVersion

          'Version in Tabelle Item einfügen
          lstVers = strVersion.Split(CType(".", Char))
          For i As Integer = 0 To lstVers.Count - 1
            lstVers(i) = lstVers(i).PadLeft(3, "0"c)
          Next
          strVersion = String.Join(".", lstVers)
          '---------------------------------------------------------------------------------------------
          'No XmlFile 
          If File.Exists(strAllUserSettingsFile) Then
            dt.Rows.Add(New Object() {Guid.NewGuid(), strAppName,
                                      strDisplayName, strInstallLocation,
                                      strComDocsAppDir, strAllUserSettingsFile,
                                      strVersion})
          End If
        End If
      Next

      dt.AcceptChanges()
      dt.DefaultView.Sort = "Version DESC"
      ' The returned table is a new copy sorted by Version descending, so the newest older
      ' installation comes first.
      dt = dt.DefaultView.ToTable

      Return dt
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
      ' On error the message is shown and Nothing is returned; ApplyOldSettings then returns
      ' False.
      Return Nothing
    End Try
  End Function

  '---------------------------------------------------------------------
  Private Sub SetDefaults(ByVal bSettingsDefaultDemo As Boolean)

    ' Order of defaults: the all-users settings first, then the standard database through
    ' IniDefaults(0), the demo parts only when requested, then the add-in files and folders, then
    ' the plug-in files and folders. ApplyOldSettings passes False.
    Dim blnHasXmlFile As Boolean = System.IO.File.Exists(clsGlobal.StA.Path)

    '-------------------------------------------
    'StA, Camman New/Update/Test
    'NEU ############ änderung 10  Nur NewVers default ! #############
    '-------------------------------------------
    '"MelneNorResources.xml"
    clsPGAllUsersSettings.SettingsDefault(clsGlobal.StA)

    '------------------------------------------------------------
    '#10  NEW VERSION - TEMPLATES-DIR DEFAULT
    '------------------------------------------------------------
    IniDefaults(0)
    '------------------------------------------------------------
    '#10  NEW VERSION - TEMPLATES-DIR-DEMO DEFAULT
    '------------------------------------------------------------
    If bSettingsDefaultDemo Then
      'SettingsDefault aber mit unterschiedlicher Importdir! (Wird überschrieben)
      IniDefaults(2)
      ' The demo database defaults come before the zips are copied into the import folder that
      ' DsFromZipDemo searches.
      SettingsDefaultDemo()
    End If

    '------------------------------------------------------------
    'AddIns NEW/UPDATE/TEST
    'MATERIAL-DIR DEFAULT
    '------------------------------------------------------------
    AddInsDefault()
    '------------------------------------------------------------
    AddInsDefaultSP()

    '------------------------------------------------------------
    '#10  NEW VERSION - MATERIAL-DIR DEFAULT
    '------------------------------------------------------------
    PluginsDefault()
    '------------------------------------------------------------
    PlugInsDefaultSP()
  End Sub

  ''' <summary>
  ''' intMode 0: the standard database, 2: the demo database; a missing file is made from
  ''' AppDir\Template. An empty DcCnn points at the standard database.
  ''' </summary>
  Private Sub IniDefaults(ByVal intMode As Integer)
    Try
      ' The second argument is True only for mode 2. Only mode 0 writes DcCnn, and only when it is
      ' empty, so a connection the user already chose is never overwritten. For mode 2 the
      ' returned object is not used here.
      Dim dc As BrariTro.BrariTroCls = clsGlobal.GetDcDefault(False, intMode = 2)
      If intMode = 0 AndAlso dc IsNot Nothing AndAlso CStr(clsGlobal.StA("DcCnn", "")).Length = 0 Then
        clsGlobal.StA("DcCnn") = dc.DataCnn
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' The import folder of the demo data: DsFromZipDemo offers the *_Demo10.zip files in it; the
  ''' ones shipped in AppDir\DEMO are copied there once.
  ''' </summary>
  Private Sub SettingsDefaultDemo()
    ' The target folder is created even when AppDir\DEMO does not exist, so DsFromZipDemo always
    ' finds it.
    Dim strDir As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppDir, "DEMO")
    Directory.CreateDirectory(strDir)
    Dim strAppDemo As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.AppDir, "DEMO")
    If Not Directory.Exists(strAppDemo) Then Return
    ' Only top-level files are taken. A file whose name already exists in the target is skipped,
    ' so a changed copy there is never overwritten.
    For Each strFile As String In Directory.GetFiles(strAppDemo, "*_Demo10.zip")
      If Not File.Exists(Path.Combine(strDir, Path.GetFileName(strFile))) Then File.Copy(strFile, Path.Combine(strDir, Path.GetFileName(strFile)))
    Next
  End Sub

  ''' <summary>
  ''' A new Addins.xml lists the PluginExe programs of the program folder (a row the user deleted stays deleted).
  ''' </summary>
  Private Sub AddInsDefault()
    Try
      ' An existing Addins.xml ends the method at once, so the program folder is scanned only
      ' while the file is missing.
      If File.Exists(clsGlobal.GetFileAddins) Then Return
      Dim ds As New clsDsAddins
      ds.DataLoad()
      For Each strFile As String In Directory.GetFiles(EvteVik.EvteVik.AppDir, "PluginExe*.exe")
        ' The key is the file name without extension. For example, "PluginExeA.exe" gives the key
        ' "PluginExeA", and a key that DataLoad already returned is not added again.
        Dim strKey As String = Path.GetFileNameWithoutExtension(strFile)
        If ds.Tables("AddIn").Rows.Find(strKey) Is Nothing Then
          ' A new row holds the key, the full path, the key again, 1, five DBNull values, 0 and 0,
          ' in the table's column order.
          ds.Tables("AddIn").Rows.Add(strKey, strFile, strKey, 1, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, 0, 0)
        End If
      Next
      ' The file is written only when a row was added.
      If ds.HasChanges Then ds.WriteXml(clsGlobal.GetFileAddins)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' The folder of the add-ins' own files.
  ''' </summary>
  Private Sub AddInsDefaultSP()
    ' CreateDirectory also succeeds when the folder already exists.
    Directory.CreateDirectory(clsGlobal.GetDirAddins)
  End Sub

  ''' <summary>
  ''' Writes Plugins.xml with a row for each plug-in of the program folder. A plug-in it did not list
  ''' yet is shown in the data windows (Show = PluginType.NcData); saved rows keep their values.
  ''' </summary>
  Private Sub PluginsDefault()
    Try
      Dim dsSaved As New clsDsPlugins
      ' A missing Plugins.xml leaves dsSaved empty, so every loaded plug-in counts as new.
      If File.Exists(clsGlobal.GetFilePlugins) Then dsSaved.ReadXml(clsGlobal.GetFilePlugins)
      Dim ds As New clsDsPlugins
      ds.DataLoad()
      ' Different row counts alone mark a change. For example, saved A and C against loaded A, B
      ' and C differ in count, and B is also new.
      Dim bolChanged As Boolean = ds.Tables("Plugin").Rows.Count <> dsSaved.Tables("Plugin").Rows.Count
      For Each dr As DataRow In ds.Tables("Plugin").Rows
        ' A loaded key missing from the saved file marks a change even at equal counts. For
        ' example, saved A and C against loaded A and B marks B as new.
        If dsSaved.Tables("Plugin").Rows.Find(dr("Key")) Is Nothing Then
          dr("Show") = PluginType.NcData
          bolChanged = True
        End If
      Next
      ' The freshly loaded set is what gets written, so a key present only in the saved file is
      ' not carried over.
      If bolChanged Then ds.WriteXml(clsGlobal.GetFilePlugins)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' The folder of the plug-ins' own files.
  ''' </summary>
  Private Sub PlugInsDefaultSP()
    ' CreateDirectory also succeeds when the folder already exists.
    Directory.CreateDirectory(clsGlobal.GetDirPlugins)
  End Sub

End Class
