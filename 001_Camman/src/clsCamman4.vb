' Finds installed copies of two Camman 4 releases through their uninstaller entries in the
' registry and returns, for each whose settings file and current database both exist, a dictionary
' with the keys Cfg, DisplayName, DataSourceFile and FileSearchDepth. The list holds zero to two
' entries, in the order of the two registry keys checked.
Imports MelneNor
Imports EvteVik.EvteVik

Public Class clsCamman4

  Public Shared Function GetCamman4LstCfg() As List(Of Dictionary(Of String, String))

    Dim lstCamman4 As New List(Of Dictionary(Of String, String))
    Try
      Dim cfg As String = ""
      Dim strLocation As String = ""
      Dim strFolder As String = ""
      Dim strDisplayName As String = ""
      Dim regKeySw32 As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry32)
      If Not regKeySw32 Is Nothing Then
        Dim regKey As Microsoft.Win32.RegistryKey = Nothing
        regKey = regKeySw32.OpenSubKey("SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall\CAMMAN43_is1", False)
        If Not regKey Is Nothing Then
          strDisplayName = CStr(regKey.GetValue("DisplayName", ""))
          ' The install folder comes from the value an Inno Setup uninstaller entry stores as its
          ' App Path.
          strLocation = CStr(regKey.GetValue("Inno Setup: App Path", ""))
          regKey.Close()
        End If
        If Not (strLocation.Length = 0) AndAlso System.IO.Directory.Exists(strLocation) Then
          ' Only the last folder name is used; e.g. an app path of D:\Apps\Tool leads to
          ' Tool\camman.cfg below ComDocsDir.
          strFolder = System.IO.Path.GetFileName(strLocation)
          cfg = PathCombine(ComDocsDir, strFolder & "\camman.cfg")
        End If
        If IO.File.Exists(cfg) Then
          Dim lstCamman4Cfg As New Dictionary(Of String, String)
          lstCamman4Cfg.Add("Cfg", cfg)
          lstCamman4Cfg.Add("DisplayName", strDisplayName)
          ' DbNameCurrent and SubFolderCount are read from the CAMMAN section of that cfg file.
          lstCamman4Cfg.Add("DataSourceFile", MelneNorIniFile.MelneNorIniFile.GetINIValue(cfg, "CAMMAN", "DbNameCurrent"))
          lstCamman4Cfg.Add("FileSearchDepth", MelneNorIniFile.MelneNorIniFile.GetINIValue(cfg, "CAMMAN", "SubFolderCount"))
          ' An entry is returned only when the database file it names exists.
          If IO.File.Exists(lstCamman4Cfg("DataSourceFile")) Then
            lstCamman4.Add(lstCamman4Cfg)
          End If
        End If
        ' The shared variables are cleared so values from the first key cannot carry over when the
        ' second key or its location is missing.
        strDisplayName = ""
        strLocation = ""
        cfg = ""
        regKey = regKeySw32.OpenSubKey("SOFTWARE\Wow6432Node\Microsoft\Windows\CurrentVersion\Uninstall\CAMMAN44_is1", False)
        If Not regKey Is Nothing Then
          strDisplayName = CStr(regKey.GetValue("DisplayName", ""))
          strLocation = CStr(regKey.GetValue("Inno Setup: App Path", ""))
          regKey.Close()
        End If
        If Not (strLocation.Length = 0) AndAlso System.IO.Directory.Exists(strLocation) Then
          strFolder = System.IO.Path.GetFileName(strLocation)
          cfg = PathCombine(ComDocsDir, strFolder & "\camman.cfg")
        End If
        If IO.File.Exists(cfg) Then
          Dim lstCamman4Cfg As New Dictionary(Of String, String)
          lstCamman4Cfg.Add("Cfg", cfg)
          lstCamman4Cfg.Add("DisplayName", strDisplayName)
          lstCamman4Cfg.Add("DataSourceFile", MelneNorIniFile.MelneNorIniFile.GetINIValue(cfg, "CAMMAN", "DbNameCurrent"))
          lstCamman4Cfg.Add("FileSearchDepth", MelneNorIniFile.MelneNorIniFile.GetINIValue(cfg, "CAMMAN", "SubFolderCount"))
          If IO.File.Exists(lstCamman4Cfg("DataSourceFile")) Then
            lstCamman4.Add(lstCamman4Cfg)
          End If
        End If
      End If
      Return lstCamman4
    Catch ex As Exception
      ' On error the entries gathered so far are still returned after the message.
      MsgBox(ex.ToString, MsgBoxStyle.Critical)
      Return lstCamman4
    End Try

  End Function

End Class
