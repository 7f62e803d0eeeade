' A maintenance dialog that offers five actions in a list and runs the selected one on
' double-click, on Enter, or straight from the command line. Shown fills the list, and each item's
' Name is the key that Run dispatches on. Shown then restores the last chosen index from the user
' settings, and Run stores a new one. Before any action, Run requires Camman.exe in the
' application directory and refuses while it is running. The ngen actions locate ngen.exe through
' the .NET 4 registry install path and process a collected set of assemblies one at a time while
' advancing the progress bar. Closing saves both settings stores and the missing-resource log.
Option Explicit On
Option Infer Off

Public Class frmMain

#Region "Form"
  ''' <summary>
  ''' Both settings stores are saved, and resource strings requested without an entry are written
  ''' out. An exception is only shown; it does not cancel the close.
  ''' </summary>
  Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
    Try
      Dim sett1 As MelneNorSettings.MelneNorSettings = clsGlobal.StU
      clsGlobal.StA.Save()
      clsGlobal.StU.Save()
      clsGlobal.Rm.SaveMissingStrResources()

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' FormLocalize runs first so the thread culture is already set when the icon, title and button
  ''' image are looked up below.
  ''' </summary>
  Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    Try

      ' Darstellung lokalisieren
      FormLocalize()

      Me.Icon = clsGlobal.Rm.GetIcon("icofrmMain")
      Me.Text = clsGlobal.Rm.GetString(Me.Name & "_Text", "CAMMAN Wartung")

      Me.Cancel_Button.Image = clsGlobal.Rm.GetImage("Button_Cancel", clsGlobal.Size16)

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub

  ''' <summary>
  ''' The list is built here rather than in Load. The key strings passed to CreateListViewItem must
  ''' match the Case labels in Run, or the item does nothing but show the ready message.
  ''' </summary>
  Private Sub frmMain_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
    Try

      ' Setting in Dialog übertragen
      SettingsDefault()

      ' Vorbereitung
      With Me.ListView1
        .MultiSelect = False
        .Items.Clear()
        .View = View.List
        ' Only the size changes to 12; the existing font family is kept.
        .Font = New Font(.Font.FontFamily, 12)
        .ShowItemToolTips = True
        .FullRowSelect = True
        .HideSelection = False

        .Items.Add(Me.CreateListViewItem("DeleteUserLayout", clsGlobal.Rm.GetString("DeleteUserLayout", "Benutzerlayout löschen"),
                   clsGlobal.Rm.GetString("DeleteUserLayout_Tooltip", "Lösche die Benutzerlayoutdateien aus dem Verzeichnis '{0}'!",
                                          EvteVik.EvteVik.ComDocsAppUsersDir())))

        .Items.Add(Me.CreateListViewItem("RestoreSettingsAndLayout", clsGlobal.Rm.GetString("RestoreSettingsAndLayout", "Einstellungen und Layout wiederherstellen"),
                   clsGlobal.Rm.GetString("RestoreSettingsAndLayout_Tooltip", "Einstellungen und Layout der Benutzer der Arbeitsstation wiederherstellen.", EvteVik.EvteVik.ComDocsAppUsersDir())))
        .Items.Add(Me.CreateListViewItem("SaveSettingsAndLayout", clsGlobal.Rm.GetString("SaveSettingsAndLayout", "Einstellungen und Layout sichern"),
                   clsGlobal.Rm.GetString("SaveSettingsAndLayout_Tooltip", "Einstellungen und Layout der Benutzer der Arbeitsstation sichern.", EvteVik.EvteVik.ComDocsAppUsersDir())))

        .Items.Add(Me.CreateListViewItem("NgenInstall", clsGlobal.Rm.GetString("NgenInstall", "Leistungsoptimierung installieren"),
                   clsGlobal.Rm.GetString("NgenInstall_Tooltip", "Erstelle Native Images und Abhängigkeiten")))
        .Items.Add(Me.CreateListViewItem("NgenUninstall", clsGlobal.Rm.GetString("NgenUninstall", "Leistungsoptimierung deinstallieren"),
                   clsGlobal.Rm.GetString("NgenUninstall_Tooltip", "Entfernen Native Images und Abhängigkeiten")))

        ' first Item focus
        .Focus()

        ' This restores the index that Run saved under "Action". Any value outside 0 to Count-1
        ' falls back to the first item, for example -1, or 7 with five items.
        Dim index As Integer = CInt(clsGlobal.StU.Item("Action", 0))
        If index < 0 Then index = 0
        If index >= .Items.Count Then index = 0

        .Items(index).Selected = True
      End With
      ' Form neu zeichnen
      Me.Refresh()

      ' CAMMAN starts this program with "/cmd <action>" when it closes (frmMdi_Disposed).
      Dim args() As String = Environment.GetCommandLineArgs()
      ' IndexOf gives -1 when "/cmd" is absent, and i > 0 also ignores args(0), the program path.
      ' For example, "x.exe /cmd NgenInstall" gives i = 1, so args(2) is looked up as a key,
      ' selected and run at once. An unknown key leaves only the restored selection.
      Dim i As Integer = Array.IndexOf(args, "/cmd")
      If i > 0 AndAlso i + 1 < args.Length AndAlso Me.ListView1.Items.ContainsKey(args(i + 1)) Then
        Me.ListView1.Items(args(i + 1)).Selected = True
        Me.Run()
      End If

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    Finally
      ' This resets the wait cursor that Run may have set, even when an exception escapes.
      Me.Cursor = Cursors.Default
    End Try
  End Sub
#End Region

#Region "ListViewItem"
  ''' <summary>
  ''' The key becomes the item's Name, which is what Items.ContainsKey and Items(key) in Shown look
  ''' up.
  ''' </summary>
  Private Function CreateListViewItem(ByVal key As String, ByVal text As String, ByVal tootip As String)
    Return New ListViewItem() With {.Name = key, .Text = text, .ToolTipText = tootip}
  End Function
#End Region

#Region "Cancel_Button_Click"
  Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Cancel_Button.Click
    Try
      Me.Close()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region

#Region "ListView1_DoubleClick"
  ''' <summary>
  ''' Double-click and the Enter key both route to Run, so both follow the same checks.
  ''' </summary>
  Private Sub ListView1_DoubleClick(sender As Object, e As EventArgs) Handles ListView1.DoubleClick
    Me.Run()
  End Sub

  ''' <summary>
  ''' Run acts only when exactly one item is selected. Each early Return leaves the method before
  ''' the ready message, and the Finally block restores the cursor.
  ''' </summary>
  Private Sub Run()
    Try
      If Me.ListView1.SelectedItems.Count <> 1 Then Return

      ' The index is persisted before the checks below, so even an attempt that is refused is
      ' remembered for the next start.
      clsGlobal.StU.Item("Action") = Me.ListView1.SelectedItems(0).Index
      Me.Cursor = Cursors.WaitCursor

      Dim cammanexe As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.AppDir, "Camman.exe")
      ' Every action depends on Camman.exe existing next to this program, not only the actions
      ' that touch it.
      If Not IO.File.Exists(cammanexe) Then
        MelneNor.MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_CammanIsMissing", "Die CAMMAN Datei: '{0}' fehlt!", cammanexe),
                                                    MsgBoxStyle.Information, clsGlobal.Rm.GetString("Msg_Info", "Info"))
        Return
      End If

      ' Every action is refused while clsGlobal.CammanIsRunning reports that executable as
      ' running.
      If clsGlobal.CammanIsRunning(cammanexe) Then
        MelneNor.MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_CammanIsRunning", "Die CAMMAN-Applikation : '{0}' ist geöffnet!", cammanexe),
                                                    MsgBoxStyle.Information, clsGlobal.Rm.GetString("Msg_Info", "Info"))
        Return
      End If


      ' With MultiSelect off and the count check above, this loop runs exactly once.
      For Each item As ListViewItem In Me.ListView1.SelectedItems
        Select Case item.Name
          ' Save and restore proceed here without the confirmation prompt.
          Case "RestoreSettingsAndLayout", "SaveSettingsAndLayout"
          Case "NgenInstall", "NgenUninstall"
            ' Administrator membership is checked before the confirmation prompt, so the user is
            ' not asked to confirm an action that would then be refused.
            If Not WindowsBuiltInRoleAdministrator() Then
              MelneNor.MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_RunAsAdmin", "Sie benötigen Administratorrechte!"),
                                                          MsgBoxStyle.Information, clsGlobal.Rm.GetString("Msg_Info", "Info"))
              Return
            End If
            If MelneNor.MyMsgBox.Show(item.ToolTipText, MsgBoxStyle.OkCancel,
              clsGlobal.Rm.GetString("Msg_Action", "Aktion - [{0}]", item.Text)) <> MsgBoxResult.Ok Then
              Return
            End If
          ' This branch covers DeleteUserLayout. Its tooltip, which names the users directory, is
          ' reused as the confirmation text.
          Case Else
            ' Benutzer nach ok fragen.
            If MelneNor.MyMsgBox.Show(item.ToolTipText, MsgBoxStyle.OkCancel,
              clsGlobal.Rm.GetString("Msg_Action", "Aktion - [{0}]", item.Text)) <> MsgBoxResult.Ok Then
              Return
            End If
        End Select

        ' Both flags start True, so actions that report no result, such as DeleteUserLayout,
        ' always reach the ready message.
        Dim isREady As Boolean = True
        Dim vmresult As Boolean = True

        Select Case item.Name
          Case "DeleteUserLayout"
            Me.DeleteUserLayout()

          Case "RestoreSettingsAndLayout"
            isREady = clsGlobal.RestoreSettingsAndLayout(item.Text, Me)

          Case "SaveSettingsAndLayout"
            isREady = clsGlobal.SaveSettingsAndLayout(item.Text, Me)

          Case "NgenInstall"
            vmresult = Me.NgenInstall()

          Case "NgenUninstall"
            vmresult = Me.NgenUninstall()

        End Select

        ' The ready message appears only when save, restore or ngen report success; the other actions
        ' always reach it.
        If isREady And vmresult Then
          MelneNor.MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_Ready", "Fertig"),
                               MsgBoxStyle.Information, clsGlobal.Rm.GetString("Msg_Action", "Aktion - [{0}]", item.Text))
        End If
      Next
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    Finally
      Me.Cursor = Cursors.Default
    End Try
  End Sub
#End Region

#Region "SettingsDefault"
  Private Sub SettingsDefault()
    Try

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region

#Region "DeleteUserLayout"
  ''' <summary>
  ''' DeleteUserLayout collects files from each immediate subdirectory of the users directory,
  ''' skipping the default user directory, and hands them to FilesDelete. The outcome flags
  ''' FilesDelete fills in are not read afterwards.
  ''' </summary>
  Private Sub DeleteUserLayout()
    Dim subdirs As List(Of String) = System.IO.Directory.GetDirectories(EvteVik.EvteVik.ComDocsAppUsersDir, "*", System.IO.SearchOption.TopDirectoryOnly).ToList
    Dim filesToDelete As New List(Of String)
    For Each dir As String In subdirs
      ' Lower-casing both sides makes the comparison case-insensitive, but the two path strings
      ' must otherwise match exactly.
      If dir.ToLower <> EvteVik.EvteVik.ComDocsAppUserDefaultDir.ToLower Then
        filesToDelete.AddRange(EvteVik.EvteVik.GetFileListSearchPatternLike(dir, 1, EvteVik.enumFileSearchMode.NoCheck, "*.*", "*.xml;*.dat"))
      End If
    Next


    Dim isStopped As Boolean = False
    Dim userStopped As Boolean = False
    Dim success As Boolean = False
    Dim excludes As List(Of String) = Nothing
    EvteVik.EvteVik.FilesDelete(filesToDelete, isStopped, userStopped, success, excludes)
  End Sub
#End Region

#Region "GetV4NetDir"
  ''' <summary>
  ''' GetV4NetDir reads InstallPath under the .NET 4 Full setup key in HKLM. It uses the 64-bit
  ''' registry view only when both the OS and this process are 64-bit, and the 32-bit view
  ''' otherwise. If the key is absent it returns an empty string, and the callers' File.Exists check
  ''' on ngen.exe then decides.
  ''' </summary>
  Private Function GetV4NetDir() As String
    Dim netDir As String = ""

    If MelneNor.Common.Is64BitOS And MelneNor.Common.Is64BitApp Then
      Dim RegKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
      Dim Sub1 As Microsoft.Win32.RegistryKey = RegKey.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full")
      If Sub1 IsNot Nothing Then
        netDir = CStr(Sub1.GetValue("InstallPath", ""))
        Sub1.Close()
      End If
      RegKey.Close()

    Else
      Dim RegKey As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
      Dim Sub1 As Microsoft.Win32.RegistryKey = RegKey.OpenSubKey("SOFTWARE\Microsoft\NET Framework Setup\NDP\v4\Full")
      If Sub1 IsNot Nothing Then
        netDir = CStr(Sub1.GetValue("InstallPath", ""))
        Sub1.Close()
      End If
      RegKey.Close()
    End If

    Return netDir
  End Function
#End Region

#Region "WindowsBuiltInRoleAdministrator"
  ''' <summary>
  ''' Membership is tested on the current Windows identity's token. Under UAC, a non-elevated
  ''' process of an administrator account fails this test.
  ''' </summary>
  Private Function WindowsBuiltInRoleAdministrator() As Boolean
    ' VistaMode die Programme nur als Admin ausführen.
    Dim id As System.Security.Principal.WindowsIdentity = System.Security.Principal.WindowsIdentity.GetCurrent()
    Dim p As New System.Security.Principal.WindowsPrincipal(id)
    Return p.IsInRole(System.Security.Principal.WindowsBuiltInRole.Administrator)
  End Function
#End Region

#Region "NgenInstall"
  ''' <summary>
  ''' NgenInstall collects Camman.exe, SyroNia.exe, PluginExe*.exe and Plugin*.dll from the
  ''' application directory, minus three interface DLLs, and runs "ngen install" on each in turn. It
  ''' returns False only when ngen.exe is missing; ngen exit codes are not inspected.
  ''' </summary>
  Private Function NgenInstall() As Boolean
    Dim netDir As String = GetV4NetDir()
    Dim ngenexe As String = EvteVik.EvteVik.PathCombine(netDir, "ngen.exe")
    If Not IO.File.Exists(ngenexe) Then
      MelneNor.MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_NgenIsMissing", "Die Datei: '{0}' fehlt!", ngenexe),
                             MsgBoxStyle.Information, clsGlobal.Rm.GetString("Msg_Info", "Info"))
      Return False
    End If

    Dim PluginList As New List(Of String)
    Dim files As List(Of String) = EvteVik.EvteVik.GetFileListSearchPatternLike(EvteVik.EvteVik.AppDir(),
                                                                                  0, EvteVik.enumFileSearchMode.NoCheck,
                                                                                  "Camman.exe", "Camman.exe")
    PluginList.AddRange(files)
    files = EvteVik.EvteVik.GetFileListSearchPatternLike(EvteVik.EvteVik.AppDir(),
                                                           0, EvteVik.enumFileSearchMode.NoCheck,
                                                          "SyroNia.exe", "SyroNia.exe")
    PluginList.AddRange(files)
    files = EvteVik.EvteVik.GetFileListSearchPatternLike(EvteVik.EvteVik.AppDir(),
                                                           0, EvteVik.enumFileSearchMode.NoCheck,
                                                          "PluginExe*.exe", "PluginExe*.exe")
    PluginList.AddRange(files)

    files = EvteVik.EvteVik.GetFileListSearchPatternLike(EvteVik.EvteVik.AppDir(),
                                                          0, EvteVik.enumFileSearchMode.NoCheck,
                                                         "Plugin*.dll", "Plugin*.dll")
    For Each pluginFullName As String In files
      ' The three interface assemblies are kept out of the list. With And, all three EndsWith
      ' tests are evaluated for every file.
      If Not pluginFullName.EndsWith("PluginMIface.dll", StringComparison.CurrentCultureIgnoreCase) And
         Not pluginFullName.EndsWith("PluginCtlIface.dll", StringComparison.CurrentCultureIgnoreCase) And
         Not pluginFullName.EndsWith("PluginDllIface.dll", StringComparison.CurrentCultureIgnoreCase) Then
        PluginList.Add(pluginFullName)
      End If
    Next

    Me.ProgressBar1.Value = 0
    ' The maximum is count + 1, and the value is raised before each run. With 4 assemblies the
    ' maximum is 5 and the value ends at 4, never overflowing; it is reset to 0 afterwards.
    Me.ProgressBar1.Maximum = PluginList.Count + 1


    For Each plugin As String In PluginList
      Me.ProgressBar1.Value += 1
      ' UseShellExecute is False, so ngen.exe is started directly with its arguments. WaitForExit
      ' keeps only one ngen process running at a time and blocks the form until each one finishes.
      Using pi As New System.Diagnostics.Process
        pi.StartInfo.UseShellExecute = False
        pi.StartInfo.FileName = ngenexe
        ' The path is quoted so an application directory containing spaces stays a single
        ' argument.
        pi.StartInfo.Arguments = String.Format("install ""{0}""", plugin)

        pi.Start()
        pi.WaitForExit()
      End Using
    Next

    Me.ProgressBar1.Value = 0
    Return True
  End Function
#End Region

#Region "NgenUninstall"
  ''' <summary>
  ''' NgenUninstall mirrors NgenInstall with "ngen uninstall", but also skips PluginExe matches
  ''' ending in .vshost.exe. Its assembly list can therefore differ from the install list.
  ''' </summary>
  Private Function NgenUninstall() As Boolean
    Dim netDir As String = GetV4NetDir()
    Dim ngenexe As String = EvteVik.EvteVik.PathCombine(netDir, "ngen.exe")
    If Not IO.File.Exists(ngenexe) Then
      MelneNor.MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_NgenIsMissing", "Die Datei: '{0}' fehlt!", ngenexe),
                             MsgBoxStyle.Information, clsGlobal.Rm.GetString("Msg_Info", "Info"))
      Return False
    End If

    Dim PluginList As New List(Of String)
    Dim files As List(Of String) = EvteVik.EvteVik.GetFileListSearchPatternLike(EvteVik.EvteVik.AppDir(),
                                                                                  0, EvteVik.enumFileSearchMode.NoCheck,
                                                                                  "Camman.exe", "Camman.exe")
    PluginList.AddRange(files)
    files = EvteVik.EvteVik.GetFileListSearchPatternLike(EvteVik.EvteVik.AppDir(),
                                                           0, EvteVik.enumFileSearchMode.NoCheck,
                                                          "SyroNia.exe", "SyroNia.exe")
    PluginList.AddRange(files)
    Dim filesExe As List(Of String) = EvteVik.EvteVik.GetFileListSearchPatternLike(EvteVik.EvteVik.AppDir(),
                                                           0, EvteVik.enumFileSearchMode.NoCheck,
                                                          "PluginExe*.exe", "PluginExe*.exe")
    For Each pluginFullName As String In filesExe
      If Not pluginFullName.EndsWith(".vshost.exe", StringComparison.CurrentCultureIgnoreCase) Then
        PluginList.Add(pluginFullName)
      End If
    Next

    Dim filesDll As List(Of String) = EvteVik.EvteVik.GetFileListSearchPatternLike(EvteVik.EvteVik.AppDir(),
                                                          0, EvteVik.enumFileSearchMode.NoCheck,
                                                         "Plugin*.dll", "Plugin*.dll")
    For Each pluginFullName As String In filesDll
      If Not pluginFullName.EndsWith("PluginMIface.dll", StringComparison.CurrentCultureIgnoreCase) And
         Not pluginFullName.EndsWith("PluginCtlIface.dll", StringComparison.CurrentCultureIgnoreCase) And
         Not pluginFullName.EndsWith("PluginDllIface.dll", StringComparison.CurrentCultureIgnoreCase) Then
        PluginList.Add(pluginFullName)
      End If
    Next

    Me.ProgressBar1.Value = 0
    Me.ProgressBar1.Maximum = PluginList.Count + 1


    For Each plugin As String In PluginList
      Me.ProgressBar1.Value += 1
      Using pi As New System.Diagnostics.Process()
        pi.StartInfo.UseShellExecute = False
        pi.StartInfo.FileName = ngenexe
        ' As in NgenInstall, quoting keeps a path with spaces as one argument.
        pi.StartInfo.Arguments = String.Format("uninstall ""{0}""", plugin)
        pi.Start()
        pi.WaitForExit()
      End Using
    Next

    Me.ProgressBar1.Value = 0
    Return True
  End Function
#End Region

#Region "FormLocalize"
  ''' <summary>
  ''' FormLocalize reads ApplicationLanguage from clsGlobal.StACam, defaulting to the current
  ''' culture's two-letter code, for example "de". GetCultureInfo returns a cached read-only
  ''' instance, so it is cloned into a writable copy. The copy is applied to this thread, to the
  ''' defaults for new threads and to Application. An unknown name throws, the error is shown, and
  ''' the culture stays unchanged.
  ''' </summary>
  Private Sub FormLocalize()
    Try
      Dim StACam As MelneNorSettings.MelneNorSettings = clsGlobal.StACam
      ' Init loc
      Dim cinf As Globalization.CultureInfo = CType(CType(Globalization.CultureInfo.GetCultureInfo(StACam.Item("ApplicationLanguage", Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName)), Globalization.CultureInfo).Clone, Globalization.CultureInfo)
      Threading.Thread.CurrentThread.CurrentCulture = cinf
      Threading.Thread.CurrentThread.CurrentUICulture = cinf
      Globalization.CultureInfo.DefaultThreadCurrentCulture = cinf
      Globalization.CultureInfo.DefaultThreadCurrentUICulture = cinf
      Application.CurrentCulture = cinf

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
    End Try
  End Sub
#End Region

#Region "ListView1_KeyDown"
  ''' <summary>
  ''' Enter runs the selected action exactly as a double-click does.
  ''' </summary>
  Private Sub ListView1_KeyDown(sender As Object, e As KeyEventArgs) Handles ListView1.KeyDown
    If e.KeyCode = Keys.Enter Then
      Me.Run()
    End If
  End Sub
#End Region

End Class
