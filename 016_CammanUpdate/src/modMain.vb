Imports System.IO

''' <summary>
''' The updater: CAMMAN (frmMdi.CammanUpdate) copies it from the update folder into its own folder and
''' starts it with /r when it closes. It copies the program files of the update folder (CAMMAN's
''' setting UpdateDir, x64|x86\ProgramFiles) into its folder, then /r restarts CAMMAN.
''' </summary>
Module modMain

  <STAThread>
  Sub Main()
    Try
      Dim strAppDir As String = EvteVik.EvteVik.AppDir()
      Dim strCammanFile As String = Path.Combine(strAppDir, "Camman.exe")
      Dim StACam As New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFileCam())
      Dim strUpdateDirFiles As String = Path.Combine(CStr(StACam("UpdateDir", "")), If(MelneNor.Common.Is64BitApp, "x64", "x86"), "ProgramFiles")
      If Not Directory.Exists(strUpdateDirFiles) Then
        MsgBox(My.Resources.msg_fSvr_Missing & vbCrLf & strUpdateDirFiles, MsgBoxStyle.Exclamation, My.Resources.Form1_Text_Upd)
        Return
      End If

      ' CAMMAN is closing: its files can be replaced once it has ended.
      For Each p As Process In MelneNor.Common.ProcessesByName("Camman")
        If String.Equals(MelneNor.Common.ProgramFile(p), strCammanFile, StringComparison.OrdinalIgnoreCase) AndAlso Not MelneNor.Common.WaitForExit(p, 30000) Then
          MsgBox(My.Resources.msg_Instance_Close & vbCrLf & My.Resources.msg_Update03, MsgBoxStyle.Exclamation, My.Resources.Form1_Text_Upd)
          Return
        End If
      Next

      ' The updater itself was copied by CAMMAN and is running.
      Dim strOwnFile As String = Reflection.Assembly.GetExecutingAssembly().Location
      For Each strFile As String In Directory.GetFiles(strUpdateDirFiles, "*", SearchOption.AllDirectories)
        Dim strDest As String = Path.Combine(strAppDir, strFile.Substring(strUpdateDirFiles.Length).TrimStart(Path.DirectorySeparatorChar))
        If String.Equals(strDest, strOwnFile, StringComparison.OrdinalIgnoreCase) Then Continue For
        Directory.CreateDirectory(Path.GetDirectoryName(strDest))
        File.Copy(strFile, strDest, True)
      Next
      MsgBox(My.Resources.msg_UpdateFiles_Finished, MsgBoxStyle.Information, My.Resources.Form1_Text_Upd)

      If Environment.GetCommandLineArgs().Contains("/r") Then Process.Start(strCammanFile)
    Catch ex As Exception
      MsgBox(My.Resources.msg_Error & vbCrLf & ex.Message & vbCrLf & My.Resources.msg_Update03, MsgBoxStyle.Critical, My.Resources.Form1_Text_Upd)
    End Try
  End Sub

End Module
