' Process-wide shared state: three settings objects, a lazily created resource manager, log state,
' and helpers that produce the log directory and help file paths. The settings fields and LogDs
' start as Nothing.
Imports MelneNorSettings.MelneNorSettings
Imports MelneNorResources
Imports EvteVik.EvteVik

Public Class clsGlobal
  Public Sub New()
  End Sub
  Public Shared StA As MelneNorSettings.MelneNorSettings
  Public Shared StU As MelneNorSettings.MelneNorSettings
  Public Shared StACam As MelneNorSettings.MelneNorSettings

#Region "Size16"
  Public Shared Size16 As New Size(16, 16)
#End Region
#Region "RmI"
  Public Shared ReadOnly Property RmI As MelneNorResourceManager
    Get
      ' Created on first access from the assembly name plus ".Resources" and ResDir(), then
      ' reused.
      If (_RmI Is Nothing) Then _RmI = New MelneNorResourceManager(AsmName() & ".Resources", ResDir(), False)
      Return _RmI
    End Get
  End Property
  Private Shared _RmI As MelneNorResourceManager = Nothing
#End Region
#Region "LogDirDefault"
  Public Shared bolLayoutRemove As Boolean = False
  Public Shared LayoutSave As Boolean = True

  Public Shared Function LogDirDefault() As String
    ' Builds <temp>\<assembly name>\Log and creates it when absent, so callers can write there
    ' straight away.
    Dim ret As String = PathCombine(IO.Path.GetTempPath, AsmName() & "\Log")
    If (Not IO.Directory.Exists(ret)) Then IO.Directory.CreateDirectory(ret)
    Return ret
  End Function
#End Region
#Region "Log"
  Public Shared LogId As Integer = 0
  Public Shared LogFile As String = ""
  Public Shared LogDs As clsDsLog = Nothing

#End Region
#Region "GetChmFile"
  Public Shared Function GetChmFile() As String
    Dim sChmDir As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "Help")
    ' With culture it-IT this gives Help\it\PluginDllDnc.chm; if that file is missing, Help\en is
    ' used without checking that it exists.
    Dim ret = IO.Path.Combine(sChmDir, Threading.Thread.CurrentThread.CurrentCulture.TwoLetterISOLanguageName & "\PluginDllDnc.chm")
    If (Not IO.File.Exists(ret)) Then ret = IO.Path.Combine(sChmDir, "en\PluginDllDnc.chm")
    Return ret
  End Function
#End Region

End Class
