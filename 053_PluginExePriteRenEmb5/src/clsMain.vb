''' <summary>
''' Entry point: dlgCmd writes the record /filename into the EMB5 CSV template (settings CsvTpl, CsvEn) for the
''' chosen command of the program's _DsCmd.xml.
''' </summary>
Public Class clsMain

  <STAThread()> _
  Public Shared Sub Main()
    Try
      clsGlobal.StACam = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFileCam())
      clsGlobal.LayoutSave = CBool(clsGlobal.StACam("LayoutSave", True))
      clsGlobal.StA = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile())
      clsGlobal.StU = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.UserSettingsFile())
      clsGlobal.Rm = New MelneNorResources.MelneNorResourceManager(EvteVik.EvteVik.AsmName() & ".Resources", EvteVik.EvteVik.ResDir(), False)
      System.Data.OleDb.Sqlite.AccessFactory.Register()

      Dim Args As Dictionary(Of String, String) = MelneNor.Common.GetCommandLineArgs(Command())
      Dim Hwnd As IntPtr = IntPtr.Zero
      If Args.ContainsKey("hwnd") Then Hwnd = CLng(Args("hwnd"))
      Dim frm As New dlgCmd With {.CmdDic = Args}
      frm.ShowDialog(New MelneNor.WindowWrapper(Hwnd))

      clsGlobal.StU.Save()
      clsGlobal.Rm.SaveMissingStrResources()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
    End Try
  End Sub

End Class
