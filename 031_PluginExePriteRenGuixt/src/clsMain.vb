Imports System.IO

''' <summary>
''' Entry point: /cmd settings shows the settings; otherwise dlgCmd runs the chosen command for /filename
''' (a CAM file or CamInfo.xml).
''' </summary>
Public Class clsMain

  Private Shared _Hwnd As IntPtr = IntPtr.Zero

  <STAThread()> _
  Public Shared Sub Main()
    Try
      clsGlobal.StACam = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFileCam())
      clsGlobal.LayoutSave = CBool(clsGlobal.StACam("LayoutSave", True))
      clsGlobal.StA = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile())
      clsGlobal.StU = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.UserSettingsFile())
      clsGlobal.Rm = New MelneNorResources.MelneNorResourceManager(EvteVik.EvteVik.AsmName() & ".Resources", EvteVik.EvteVik.ResDir(), False)
      GalbeVex.LocalizedGlobal.RmE = clsGlobal.Rm
      clsAllUserSettings.SettingsDefault(clsGlobal.StA)
      System.Data.OleDb.Sqlite.AccessFactory.Register()

      Dim Args As Dictionary(Of String, String) = MelneNor.Common.GetCommandLineArgs(Command())
      If Args.ContainsKey("hwnd") Then _Hwnd = CLng(Args("hwnd"))
      If Args.ContainsKey("cmd") AndAlso Args("cmd").ToLower = "settings" Then
        Dim frm As New dlgSettings
        frm.ShowDialog(New MelneNor.WindowWrapper(_Hwnd))
      Else
        Dim frm As New dlgCmd With {.CmdDic = Args}
        frm.ShowDialog(New MelneNor.WindowWrapper(_Hwnd))
      End If

      clsGlobal.StU.Save()
      clsGlobal.Rm.SaveMissingStrResources()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
    End Try
  End Sub

  ''' <summary>
  ''' The CamInfo.xml that Camman writes (table NCDATA = the selected records); Nothing when the file is missing.
  ''' </summary>
  Public Shared Function GetDsCamInfo(ByVal xmlCamInfo As String) As DataSet
    If File.Exists(xmlCamInfo) Then
      Dim ds As New DataSet("CamInfo")
      ds.ReadXml(xmlCamInfo)
      ds.AcceptChanges()
      Return ds
    End If
    Return Nothing
  End Function

End Class
