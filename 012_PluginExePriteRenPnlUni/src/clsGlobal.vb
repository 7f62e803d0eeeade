Imports System.Drawing
Imports MelneNorSettings
Imports MelneNorResources

Public Class clsGlobal

  Public Shared Rm As MelneNorResourceManager
  ''' <summary>
  ''' StA holds all-user settings, StU per-user settings, StACam all-user camera settings; all three
  ''' are assigned in clsMain.Main.
  ''' </summary>
  Public Shared StA, StU, StACam As MelneNorSettings.MelneNorSettings
  Public Shared Size16 As New Size(16, 16)
  Public Shared LayoutSave As Boolean = True ' Layout im Ini Datei (StA) speichern.

  ''' <summary>
  ''' Gibt den Filenamen für die Settings mit der Liste der aktiven Kameras des Camera Server zurück (append Arg).
  ''' </summary>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function DsCmdFile() As String
    ' The file name is prefixed with the assembly name.
    Return EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppDir(), EvteVik.EvteVik.AsmName() & "_DsCmd.xml")
  End Function ' DsCmdFile


End Class
