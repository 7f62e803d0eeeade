' Holds shared state for the plugin: three settings stores, a 16x16 size, two layout flags and a
' lazily created resource manager. GetChmFile picks a help file for the current culture's
' language, falling back to English.
Imports System.Drawing
Imports System.IO
Imports System.Threading
Imports MelneNorResources
Imports MelneNorSettings

Public Class clsGlobal
  Public Shared StA As MelneNorSettings.MelneNorSettings
  Public Shared StU As MelneNorSettings.MelneNorSettings
  Public Shared StACam As MelneNorSettings.MelneNorSettings
  Public Shared Size16 As Size = New Size(16, 16)
  Public Shared bolLayoutRemove As Boolean = False
  Public Shared LayoutSave As Boolean = True

  Private Shared _RmI As MelneNorResourceManager = Nothing
  Public Shared ReadOnly Property RmI() As MelneNorResourceManager
    Get
      ' Created on first access and reused afterwards, so every caller shares one instance.
      If _RmI Is Nothing Then
        _RmI = New MelneNorResourceManager(EvteVik.EvteVik.AsmName & ".Resources", EvteVik.EvteVik.ResDir, False)
      End If
      Return _RmI
    End Get
  End Property

  Public Shared Function GetChmFile() As String
    Dim strHelpDir As String = Path.Combine(My.Application.Info.DirectoryPath, "Help")
    Dim strChmFile As String = Path.Combine(strHelpDir, Thread.CurrentThread.CurrentCulture.TwoLetterISOLanguageName & "\PluginDllDnc.chm")
    If Not File.Exists(strChmFile) Then
      ' For example, with a "de" culture and no Help\de file, Help\en\PluginDllDnc.chm is returned
      ' without checking that it exists.
      strChmFile = Path.Combine(strHelpDir, "en\PluginDllDnc.chm")
    End If
    Return strChmFile
  End Function


End Class
