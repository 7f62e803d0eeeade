''' <summary>
''' Entry point: frmBom edits the bill of materials of the record /filename (CamInfo.xml /caminfo, job folder /dirjob,
''' CSV folder /dircsv).
''' </summary>
Public Class clsMain

  <STAThread()> _
  Public Shared Sub Main()
    Try
      Rm = New MelneNorResources.MelneNorResourceManager(EvteVik.EvteVik.AsmName() & ".Resources", EvteVik.EvteVik.ResDir(), False)

      Dim Args As Dictionary(Of String, String) = MelneNor.Common.GetCommandLineArgs(Command())
      Dim Hwnd As IntPtr = IntPtr.Zero
      If Args.ContainsKey("hwnd") Then Hwnd = CLng(Args("hwnd"))
      Dim frm As New frmBom With {.CmdDic = Args}
      frm.ShowDialog(New MelneNor.WindowWrapper(Hwnd))

      Rm.SaveMissingStrResources()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
    End Try
  End Sub

End Class
