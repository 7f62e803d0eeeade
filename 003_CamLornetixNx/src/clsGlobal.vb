' Shared state for the whole program: two settings stores that stay Nothing until assigned, a
' default country code, and file-search depth and mode. Helper functions build settings and
' resource file paths by combining a base directory with the assembly name.
Option Explicit On
Option Strict On

Imports EvteVik
Imports EvteVik.EvteVik

Public Class clsGlobal

  ' Settings
  Public Shared StA As MelneNorSettings.MelneNorSettings ' global Settings
  ''' <summary>
  ''' User settings; the layout helpers in clsFrm read and write this store, so it must be assigned
  ''' before any of them run.
  ''' </summary>
  Public Shared StU As MelneNorSettings.MelneNorSettings ' user Settings
  Public Shared Country As String = "049"

  ' File Properties
  Public Shared Depth As Integer = -1
  Public Shared FileSearchMode As enumFileSearchMode = enumFileSearchMode.Default

  Public Shared Function AllUserSettingsFile() As String
    Return PathCombine(ComDocsAppDir, My.Application.Info.AssemblyName & ".xml")
  End Function

  Public Shared Function UserSettingsFile() As String
    Return PathCombine(ComDocsAppUserDir, My.Application.Info.AssemblyName & ".xml")
  End Function

  Public Shared Function AllSettingsFileLayout() As String
    Return PathCombine(ComDocsAppDir, My.Application.Info.AssemblyName & "_Layout" & ".xml")
  End Function

  Public Shared Function ResDir() As String
    Return PathCombine(AppDir, "Resources")
  End Function

  Public Shared Function GetFileCtlFileDir() As String
    Return PathCombine(ComDocsAppDir, "CtlFileDir.xml")
  End Function

  Public Shared Function LastBackSlashRemove(ByVal strDir As String) As String
    ' Strips any trailing mix of spaces and backslashes, then surrounding whitespace, e.g.
    ' "C:\Data\ \" becomes "C:\Data".
    Return strDir.TrimEnd(" "c, "\"c).Trim
  End Function

End Class
