Imports System.IO
Imports System.IO.Compression

''' <summary>
''' Settings, resources and the save and restore jobs of the maintenance program.
''' </summary>
Public Class clsGlobal
  ''' <summary>The program's settings for all users.</summary>
  Public Shared StA As New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile())
  ''' <summary>The program's settings for the current user (Action, ZipMode, ZipFile, timestamp).</summary>
  Public Shared StU As New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.UserSettingsFile())
  ''' <summary>CAMMAN's settings (ApplicationLanguage, RecycleBinDir, LayoutSave).</summary>
  Public Shared StACam As New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFileCam())
  Public Shared Rm As New MelneNorResources.MelneNorResourceManager("CammanMaintenance.Resources", EvteVik.EvteVik.ResDir(), False)
  Public Shared Size16 As New Size(16, 16)
  Public Shared LayoutSave As Boolean = CBool(StACam("LayoutSave", True))

  ''' <summary>
  ''' True while the CAMMAN program strCammanFile runs. CAMMAN starts this program while it closes
  ''' (/cmd), so a running CAMMAN is given some seconds to end.
  ''' </summary>
  Public Shared Function CammanIsRunning(ByVal strCammanFile As String) As Boolean
    For Each p As Process In MelneNor.Common.ProcessesByName(Path.GetFileNameWithoutExtension(strCammanFile))
      If String.Equals(MelneNor.Common.ProgramFile(p), strCammanFile, StringComparison.OrdinalIgnoreCase) AndAlso Not MelneNor.Common.WaitForExit(p, 10000) Then Return True
    Next
    Return False
  End Function

  ''' <summary>
  ''' dlgStLaySave zips the settings and layouts; True when the zip was written.
  ''' </summary>
  Public Shared Function SaveSettingsAndLayout(ByVal strText As String, ByVal owner As IWin32Window) As Boolean
    Using dlg As New dlgStLaySave
      Return dlg.ShowDialog(owner) = DialogResult.OK
    End Using
  End Function

  ''' <summary>
  ''' Asks for a zip of dlgStLaySave (the last one is proposed) and unpacks it; False when none is chosen.
  ''' </summary>
  Public Shared Function RestoreSettingsAndLayout(ByVal strText As String, ByVal owner As IWin32Window) As Boolean
    Using ofd As New OpenFileDialog
      Dim strZipFile As String = CStr(StU("ZipFile", String.Empty))
      ofd.Title = strText
      ofd.Filter = Rm.GetString("OFD_Filter_Zip", "Zip (*.zip)|*.zip")
      ofd.InitialDirectory = If(File.Exists(strZipFile), Path.GetDirectoryName(strZipFile), EvteVik.EvteVik.ComDocsAppBackUp())
      ofd.FileName = If(File.Exists(strZipFile), Path.GetFileName(strZipFile), "")
      If ofd.ShowDialog(owner) <> DialogResult.OK Then Return False
      RestoreZip(ofd.FileName)
      StU("ZipFile") = ofd.FileName
    End Using
    Return True
  End Function

  ''' <summary>
  ''' Unpacks a zip of dlgStLaySave over the settings folder: its entries are named below ComDocsAppDir.
  ''' </summary>
  Public Shared Sub RestoreZip(ByVal strZipFile As String)
    Using za As ZipArchive = ZipFile.OpenRead(strZipFile)
      For Each ze As ZipArchiveEntry In za.Entries
        Dim strFile As String = Path.Combine(EvteVik.EvteVik.ComDocsAppDir(), ze.FullName.Replace("\"c, Path.DirectorySeparatorChar))
        Directory.CreateDirectory(Path.GetDirectoryName(strFile))
        ze.ExtractToFile(strFile, True)
      Next
    End Using
  End Sub
End Class
