' Collects settings and layout files into a single zip archive chosen by the user. Load fills the
' mode list and restores the dialog size and timestamp option, Shown proposes the source folder,
' target folder and file name, and the OK handler builds and filters the file list for the chosen
' mode before calling ZipCompress3. The chosen mode, archive path and timestamp flag are stored in
' StU so the next opening starts from them, and FormClosing saves the timestamp flag and the
' layout on every close.
Option Strict On

Imports System.IO
Imports MelneNor
Imports MelneNorResources.clsMelneNorResources
Imports MelneNorSettings.MelneNorSettings
Imports EvteVik.EvteVik
Imports MelneNor.MyForm

Public Class dlgStLaySave
  ''' <summary>
  ''' Pairs a mode number with its localized caption; ToString returns the caption so the combo box
  ''' displays it, while OK_Button_Click reads Value to pick the collection mode.
  ''' </summary>
  Private Class ComboBoxItem
    Public Value As Integer
    Public Text As String
    Public Sub New(intValue As Integer, strText As String)
      Value = intValue : Text = strText
    End Sub
    Public Overrides Function ToString() As String
      Return Text
    End Function
  End Class

  ''' <summary>
  ''' Nothing is written unless Camman.exe exists next to the application and is not running;
  ''' missing fields or no mode selection return silently with the dialog still open.
  ''' </summary>
  Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Button.Click
    Try
      Dim strCammanFile As String = PathCombine(AppDir(), "Camman.exe")
      If (Not File.Exists(strCammanFile)) Then
        MyMsgBox.Show(Rm.GetString("Msg_CammanIsMissing", "Die CAMMAN Datei: '{0}' fehlt!", strCammanFile), MsgBoxStyle.Information, Rm.GetString("Msg_Info", "Info"))
        Return
      End If
      If (clsGlobal.CammanIsRunning(strCammanFile)) Then
        MyMsgBox.Show(Rm.GetString("Msg_CammanIsRunning", "Die CAMMAN-Applikation : '{0}' ist geöffnet!", strCammanFile), MsgBoxStyle.Information, Rm.GetString("Msg_Info", "Info"))
        Return
      End If
      Dim strSourceDir As String = TextBox1.Text
      Dim strComDocsAppUsers As String = ComDocsAppUsersDir()
      Dim strDestinationDir As String = TextBox2.Text.Trim()
      Dim strFileName As String = TextBox3.Text.Trim()
      If (ComboBox1.SelectedIndex = -1) Then Return
      Dim intMode As Integer = DirectCast(ComboBox1.SelectedItem, ComboBoxItem).Value
      Dim blnShowFileOverwrite As Boolean = True
      If (strDestinationDir.Length = 0) Then Return
      If (strFileName.Length = 0) Then Return
      ' The typed name gets ".zip" appended here, which is why Label4 shows the extension beside
      ' the name box and the name is expected without it.
      Dim strDestinationFilenName As String = PathCombine(strDestinationDir, strFileName & ".zip")
      ' The wait cursor is set only after the silent returns above; the Finally block restores it
      ' for every later return and for exceptions.
      Me.Cursor = Cursors.WaitCursor
      If (Not Directory.Exists(strDestinationDir)) Then
        Directory.CreateDirectory(strDestinationDir)
      End If

      Dim lstFiles As New List(Of String)
      ' Mode 1 searches the source tree recursively for seven extensions and adds every file under
      ' the users folder; Except keeps each path only once across the lists, with exact,
      ' case-sensitive string comparison.
      If (intMode = 1) Then
        Dim l1 As New List(Of String) : l1.AddRange(Directory.GetFiles(strSourceDir, "*.lic", SearchOption.AllDirectories))
        Dim l2 As New List(Of String) : l2.AddRange(Directory.GetFiles(strSourceDir, "*.cfg", SearchOption.AllDirectories))
        Dim l3 As New List(Of String) : l3.AddRange(Directory.GetFiles(strSourceDir, "*.csv", SearchOption.AllDirectories))
        Dim l4 As New List(Of String) : l4.AddRange(Directory.GetFiles(strSourceDir, "*.dat", SearchOption.AllDirectories))
        Dim l5 As New List(Of String) : l5.AddRange(Directory.GetFiles(strSourceDir, "*.env", SearchOption.AllDirectories))
        Dim l6 As New List(Of String) : l6.AddRange(Directory.GetFiles(strSourceDir, "*.ini", SearchOption.AllDirectories))
        Dim l7 As New List(Of String) : l7.AddRange(Directory.GetFiles(strSourceDir, "*.xml", SearchOption.AllDirectories))
        Dim l8 As New List(Of String) : l8.AddRange(Directory.GetFiles(strComDocsAppUsers, "*.*", SearchOption.AllDirectories))
        lstFiles.AddRange(l1.Except(lstFiles))
        lstFiles.AddRange(l2.Except(lstFiles))
        lstFiles.AddRange(l3.Except(lstFiles))
        lstFiles.AddRange(l4.Except(lstFiles))
        lstFiles.AddRange(l5.Except(lstFiles))
        lstFiles.AddRange(l6.Except(lstFiles))
        lstFiles.AddRange(l7.Except(lstFiles))
        lstFiles.AddRange(l8.Except(lstFiles))
        ListRemoveRecycleBinDir(lstFiles)   'appFiles
        ListRemoveDbBackup(lstFiles)        'appFiles
        ListRemoveDb(lstFiles)              'appFiles
      ElseIf (intMode = 2) Then
        lstFiles.AddRange(Directory.GetFiles(strSourceDir, "*.*", SearchOption.AllDirectories))
        ListRemoveRecycleBinDir(lstFiles)   'appFiles
        ListRemoveDbBackup(lstFiles)        'appFiles
        ListRemoveDb(lstFiles)              'appFiles
      ElseIf (intMode = 3) Then
        lstFiles.AddRange(Directory.GetFiles(strSourceDir, "*.*", SearchOption.AllDirectories))
        ListRemoveRecycleBinDir(lstFiles)   'appFiles
        ListRemoveDbBackup(lstFiles)        'appFiles
      Else
        lstFiles.AddRange(Directory.GetFiles(strSourceDir, "*.lic", SearchOption.TopDirectoryOnly))
        lstFiles.AddRange(Directory.GetFiles(strSourceDir, "*.cfg", SearchOption.TopDirectoryOnly))
        lstFiles.AddRange(Directory.GetFiles(strSourceDir, "*.csv", SearchOption.TopDirectoryOnly))
        lstFiles.AddRange(Directory.GetFiles(strSourceDir, "*.env", SearchOption.TopDirectoryOnly))
        lstFiles.AddRange(Directory.GetFiles(strSourceDir, "*.dat", SearchOption.TopDirectoryOnly))
        lstFiles.AddRange(Directory.GetFiles(strSourceDir, "*.ini", SearchOption.TopDirectoryOnly))
        lstFiles.AddRange(Directory.GetFiles(strSourceDir, "*.xml", SearchOption.TopDirectoryOnly))
        lstFiles.AddRange(Directory.GetFiles(strComDocsAppUsers, "*.*", SearchOption.AllDirectories))
        ListRemoveRecycleBinDir(lstFiles)   'appFiles
        ListRemoveDbBackup(lstFiles)        'appFiles
        ListRemoveDb(lstFiles)              'appFiles
      End If
      ' Thumbs.db entries are removed in every mode; an empty list after filtering ends the
      ' handler without an archive or a message.
      ListRemoveThumbsDb(lstFiles)        'appFiles
      lstFiles.Sort()
      If (lstFiles.Count = 0) Then Return
      If (File.Exists(strDestinationFilenName) = True) Then
        ' -1 matches neither Yes nor No, so if the prompt were skipped the existing file would be
        ' kept undeleted and the zip call would still run.
        Dim r As MsgBoxResult = CType(-1, MsgBoxResult)
        If (blnShowFileOverwrite = True) Then r = MyMsgBox.Show(Rm.GetString("DragDropFileOverwrite", "Datei: '{0}' überschreiben?", strDestinationFilenName), MsgBoxStyle.Question Or MsgBoxStyle.YesNo)
        If (r = MsgBoxResult.Yes) Then
          Dim blnTraceOff As Boolean = False
          ' The old archive is deleted before compressing so ZipCompress3 starts from no existing
          ' target; answering No leaves the dialog open.
          Call FileDelete(strDestinationFilenName, blnTraceOff)
        ElseIf (r = MsgBoxResult.No) Then
          Return
        End If
      End If

      ' Receives the sorted list, the full archive path and the source folder.
      Call ZipCompress3(lstFiles, strDestinationFilenName, strSourceDir)

      ' Merken ZipMode und Zipfile
      StU("ZipMode") = ComboBox1.SelectedIndex
      StU("ZipFile") = strDestinationFilenName
      StU("timestamp") = CheckBox3.Checked

      ' Save changes and close
      DialogResult = DialogResult.OK
      Me.Close()
    Catch ex As Exception
      ' Any failure shows the full exception text and leaves the dialog open with DialogResult
      ' unset.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    Finally
      Me.Cursor = Cursors.Default
    End Try
  End Sub

  Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Cancel_Button.Click
    Me.DialogResult = DialogResult.Cancel
    Me.Close()
  End Sub


  ''' <summary>
  ''' Runs after OK, Cancel and the window close box alike, so the timestamp choice is kept even
  ''' when no archive was made.
  ''' </summary>
  Private Sub dlgStLaySave_FormClosing(ByVal sender As Object, ByVal e As FormClosingEventArgs) Handles Me.FormClosing
    Try
      StU("timestamp") = CheckBox3.Checked
      LayoutSaveSize(Me, StU, clsGlobal.LayoutSave)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Captions come from the resource manager with German fallback texts when no localized string
  ''' exists.
  ''' </summary>
  Private Sub dlgStLaySave_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
    Try
      Me.Icon = Rm.GetIcon("icofrmMain")
      Me.Text = Rm.GetString(Me.Name & "_Text", "Einstellungen und Layout sichern ...")
      OK_Button.Image = Rm.GetImage("Button_Accept", Size16)
      Cancel_Button.Image = Rm.GetImage("Button_Cancel", Size16)
      Label1.Text = Rm.GetString(Me.Name & "_Label1_Text", "Quell-Verzeichnis:")
      Label2.Text = Rm.GetString(Me.Name & "_Label2_Text", "Ziel-Verzeichnis:")
      Label3.Text = Rm.GetString(Me.Name & "_Label3_Text", "Ziel-Name:")
      CheckBox3.Text = Rm.GetString(Me.Name & "_CheckBox3_Text", "Zeitstempel")
      CheckBox3.Checked = CBool(StU("timestamp", True))
      Label4.Text = ".zip"
      Label5.Text = Rm.GetString(Me.Name & "_Label5_Text", "Modus:")
      With ComboBox1
        .Items.Clear()
        .Items.Add(New ComboBoxItem(0, Rm.GetString("ZipMode_0", "Einstellungen")))
        .Items.Add(New ComboBoxItem(1, Rm.GetString("ZipMode_1", "Erweiterte Einstellung")))
        .Items.Add(New ComboBoxItem(2, Rm.GetString("ZipMode_2", "Erweiterte Einstellung mit Dateien")))
        ' The administrator mode is offered only if F2 is held down at the moment the form loads.
        If (WinApi.IsKeyDown(Keys.F2)) Then
          .Items.Add(New ComboBoxItem(3, Rm.GetString("ZipMode_3", "Administrator")))
        End If
        Dim intSelectedIndex As Integer = CInt(StU("ZipMode", 0))
        ' A stored index beyond the current list falls back to 0; for example a saved 3 from an
        ' administrator session becomes 0 when F2 is not held, because only three items exist.
        If intSelectedIndex > .Items.Count - 1 Then intSelectedIndex = 0
        .SelectedIndex = intSelectedIndex
      End With
      LayoutLoadSize(Me, StU)
      CursorPosition(Me)
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Fields are filled in Shown rather than Load so that Me.Text already holds the localized title
  ''' before machine and user are appended.
  ''' </summary>
  Private Sub dlgStLaySave_Shown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Shown
    Try
      Dim strSourceDir As String = ComDocsAppDir()
      Dim strProposeDestinationDir As String = ComDocsAppBackUp()
      ' C:\Data\Output.zip ==> C:\Data
      Dim strProposeFileName As String = CStr(StU("ZipFile", String.Empty))
      ' A previously saved archive path replaces the default backup folder with that archive's
      ' folder, so the next backup lands beside the last one.
      If (strProposeFileName.Length > 0) Then strProposeDestinationDir = IO.Path.GetDirectoryName(strProposeFileName)
      Dim strComputerName As String = Environment.MachineName
      Dim strUser As String = EvteVik.EvteVik.Username
      Me.Text = Me.Text & String.Format(" ({0};{1})", strComputerName, strUser)
      TextBox1.Text = strSourceDir
      TextBox2.Text = strProposeDestinationDir
      ' With the timestamp option the name is machine_user_ followed by 14 digits in
      ' yyyyMMddHHmmss form, making each run unique; without it the previous name is reused, or
      ' machine_user when none was saved.
      If (CheckBox3.Checked = True) Then
        TextBox3.Text = String.Format("{0}_{1}_{2}", strComputerName, strUser, Now.ToString("yyyyMMddHHmmss"))
      ElseIf (strProposeFileName.Length = 0) Then
        TextBox3.Text = String.Format("{0}_{1}", strComputerName, strUser)
      Else
        TextBox3.Text = IO.Path.GetFileNameWithoutExtension(strProposeFileName)
      End If
      TextBox3.Focus()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Only the destination box is changed; the browser opens at the path currently typed there.
  ''' </summary>
  Private Sub Button1_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
    Try
      Dim fbd As New FolderBrowserDialog
      fbd.SelectedPath = TextBox2.Text
      If (fbd.ShowDialog(Me) = DialogResult.OK) Then
        TextBox2.Text = fbd.SelectedPath
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' Removes paths starting with the configured recycle-bin folder, compared case-insensitively; an
  ''' empty folder setting removes nothing. Iterating backwards keeps RemoveAt from skipping the
  ''' element that slides into the freed slot.
  ''' </summary>
  Private Sub ListRemoveRecycleBinDir(ByRef l As List(Of String))
    Dim strRecycleBinDir As String = RecycleBinDirInitialize(CStr(clsGlobal.StACam("RecycleBinDir", String.Empty)))
    If (strRecycleBinDir.Length <> 0) Then
      For i As Integer = l.Count - 1 To 0 Step -1
        If (l(i).StartsWith(strRecycleBinDir, StringComparison.CurrentCultureIgnoreCase) = True) Then l.RemoveAt(i)
      Next
    End If
  End Sub

  ''' <summary>
  ''' Matches case-insensitively by lowering the path before the suffix test.
  ''' </summary>
  Private Sub ListRemoveThumbsDb(ByRef l As List(Of String))
    For i As Integer = l.Count - 1 To 0 Step -1
      If (l(i).ToLower.EndsWith("thumbs.db") = True) Then l.RemoveAt(i)
    Next
  End Sub

  ''' <summary>
  ''' In the Like patterns each # stands for one digit, so "data_mdb_12345678_123456789.xml" matches
  ''' (8 then 9 digits) while "data_mdb_1234_5678.xml" does not; every .log file is removed as well.
  ''' </summary>
  Private Sub ListRemoveDbBackup(ByRef l As List(Of String))
    For i As Integer = l.Count - 1 To 0 Step -1
      If (l(i).ToLower Like "*_mdb_########_#########.xml" Or
        l(i).ToLower Like "*_accdb_########_#########.xml" Or
        l(i).ToLower Like "*_mdb_########_#########.org" Or
        l(i).ToLower Like "*_accdb_########_#########.org" Or
        l(i).ToLower.EndsWith(".log") = True) Then
        l.RemoveAt(i)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Drops Access database files by extension, ignoring case; mode 3 skips this call to keep them
  ''' in the archive.
  ''' </summary>
  Private Sub ListRemoveDb(ByRef l As List(Of String))
    For i As Integer = l.Count - 1 To 0 Step -1
      If (l(i).EndsWith(".mdb", StringComparison.CurrentCultureIgnoreCase) Or
          l(i).EndsWith(".accdb", StringComparison.CurrentCultureIgnoreCase) = True) Then
        l.RemoveAt(i)
      End If
    Next
  End Sub

End Class
