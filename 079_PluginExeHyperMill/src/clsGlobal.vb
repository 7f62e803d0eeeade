' Holds shared application state: the settings stores StA, StU and StACam, the resource manager Rm
' and the layout flags. It also resolves the folders and settings file paths the program uses.
' clsMain.Main fills the stores from AllUserSettingsFileCam, AllUserSettingsFile and
' UserSettingsFile and builds Rm from ResDir, and clsFrm reads StU and LayoutSave.
' ComDocsAppUserDir, and ComDocsAppDir in its fallback case, create the folder they return when it
' is missing.
Option Explicit On
Option Infer Off
Option Strict On

Imports GalbeVex
Imports MelneNorResources
Imports MelneNorSettings
Imports Microsoft.Win32.Registry
Imports EvteVik

Public Class clsGlobal
  Public Shared Size16 As Size
  Public shared bolLayoutRemove As Boolean  ' Layout values will be removed during key assign
  Public shared LayoutSave As Boolean  ' Layout values will NOT be saved during program termination when setting to False
  Public shared Rm As MelneNorResourceManager
  ''' <summary>
  ''' StA holds settings for all users, StU per-user settings such as form layouts, and StACam
  ''' settings from Camman.xml. All three are Nothing until clsMain.Main creates them.
  ''' </summary>
  Public shared StA, StU, StACam As MelneNorSettings.MelneNorSettings
  Public Shared UTbsUseLargeImagesOn As Boolean
  ''' <summary>
  ''' Both image flags are set as a side effect of reading ResSubDir.
  ''' </summary>
  Public Shared ResGrayImg As Boolean

#Region "Public Methods: AppDir(), ComDocsDir(), ComDocsAppDir(), ComDocsAppUserDir(), PfDir, PfX86Dir, Pf32Dir, Pf64Dir, ComAppDataDir, TmpDir, WinDir, AllUserSetting"

  Public  Shared  Function AppDir() As String
    Return My.Application.Info.DirectoryPath
  End Function

  Public  Shared  Function ComDocsDir() As String
    ' Common Documents Directory, normally C:\Users\Public\Documents
    Using key As Microsoft.Win32.RegistryKey = LocalMachine.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders")
      Return CStr(key.GetValue("Common Documents"))
    End Using
  End Function

  Public  Shared  Function ComDocsAppDir() As String
    Dim strSkipDirs As String() =
        {"debug",  ' For Version = 1.0.0.0
          "release",  ' For Version = 1.0.0.0
          "x86",  ' Version 32-bit (x86)
          "x64",  ' Version 64-bit (x64)
          "bin"  ' For foldername 1st level
      }
    ' Walks the application path from its last segment backwards and returns the first segment not
    ' in strSkipDirs, compared in lower case, under the common documents folder. Example:
    ' ...\Plugin\bin\x64\Release gives <Common Documents>\Plugin. This return does not create the
    ' folder.
    Dim strParts As String() = AppDir.Split("\"c)
    For i As Integer = strParts.Length - 1 To 0 Step -1
      If Array.IndexOf(strSkipDirs, strParts(i).ToLower) = -1 Then
        Return IO.Path.Combine(ComDocsDir, strParts(i))
      End If
    Next
    ' Reached only when every path segment is a skipped name. The assembly name is then used and
    ' the folder is created.
    ComDocsAppDir = IO.Path.Combine(ComDocsDir, My.Application.Info.AssemblyName)
    If Not IO.Directory.Exists(ComDocsAppDir) Then IO.Directory.CreateDirectory(ComDocsAppDir)
  End Function

  Public  Shared  Function ComDocsAppUserDir() As String
    ' Builds <EvteVik ComDocsAppDir>\User\<Windows user name> and creates it on first use, so the
    ' per-user settings file gets an existing folder.
    ComDocsAppUserDir = IO.Path.Combine(EvteVik.EvteVik.ComDocsAppDir, "User\" & Environment.UserName)
    If Not IO.Directory.Exists(ComDocsAppUserDir) Then IO.Directory.CreateDirectory(ComDocsAppUserDir)
  End Function

  Public  Shared  Function PfDir() As String
    Return Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles)
  End Function

  Public  Shared  Function PfX86Dir() As String
    Return Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86)
  End Function

  Public  Shared  Function Pf32Dir() As String
    ' Environ returns an empty string for an unset variable, and in that case the ProgramFiles
    ' fallback is used.
    Pf32Dir = Environ("ProgramFiles(x86)")
    If Pf32Dir.Length = 0 Then Pf32Dir = Environ("ProgramFiles") 'Vista or XP
  End Function

  Public  Shared  Function Pf64Dir() As String
    ' Returns Nothing when ProgramW6432 is not set.
    Return Environment.GetEnvironmentVariable("ProgramW6432")
  End Function

  Public  Shared  Function ComAppDataDir() As String
    Return Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData)
  End Function

  Public  Shared  Function TmpDir() As String
    Return IO.Path.GetTempPath
  End Function

  Public  Shared  Function WinDir() As String
    Return Environment.GetFolderPath(Environment.SpecialFolder.Windows)
  End Function

  Public  Shared  Function AllUserSettingsFile() As String
    Return PathCombine(EvteVik.EvteVik.ComDocsAppDir, My.Application.Info.AssemblyName & ".xml")
  End Function

  Public  Shared  Function UserSettingsFile() As String
    Return PathCombine(ComDocsAppUserDir, My.Application.Info.AssemblyName & ".xml")
  End Function

  Public  Shared  Function AllUserSettingsFileCam() As String
    Return PathCombine(EvteVik.EvteVik.ComDocsAppDir, "Camman.xml")
  End Function

  Public  Shared  Function LastBackSlashRemove(ByVal strDir As String) As String
    ' Trailing spaces and backslashes are removed in any mix, then outer spaces: " C:\Temp\ \ "
    ' becomes "C:\Temp".
    Return strDir.TrimEnd(" "c, "\"c).Trim
  End Function

#End Region ' Public Methods: AppDir...

#Region "Public Properties: ResDir, ResSubDir"

  Public  Shared  ReadOnly Property ResSubDir() As String
    Get
      ' Settings.xml is read anew on every access. A missing ResSubDir entry gives "Resources".
      Dim strAppSettingFile As String = IO.Path.Combine(EvteVik.EvteVik.ComDocsAppDir, "Settings.xml")
      Dim st As New MelneNorSettings.MelneNorSettings(strAppSettingFile)
      Dim ret As String = CStr(st.Item("ResSubDir", "Resources"))
      ' A folder name ending in "24" switches large toolbar images on. This flag is never reset
      ' here.
      If ret.EndsWith("24") Then UTbsUseLargeImagesOn = True
      ResGrayImg = CBool(st.Item("ResGrayImg", False))

      Return ret
    End Get
  End Property

  Public  Shared  Function ResDir() As String
    ' Evaluating ResSubDir here also sets ResGrayImg. clsMain.Main passes ResGrayImg to the
    ' resource manager after ResDir in the same argument list, so it is already set when read.
    Return IO.Path.Combine(My.Application.Info.DirectoryPath, ResSubDir)
  End Function

#End Region 'Public Properties: ResDir, ResSubDir

#Region "Public Methods: GetResourceBaseName"

  Public  Shared  Function GetResourceBaseName() As String
    Return My.Application.Info.AssemblyName & ".Resources"
  End Function

#End Region 'Public Methods: GetResourceBaseName
End Class
