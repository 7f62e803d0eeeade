' Holds shared resource-manager state. Outside code assigns RmE, while RmI is created on first
' read from the running assembly's file name and the application's Resources folder.
Option Explicit On

Imports MelneNorResources

Public Class LocalizedGlobal

  Private Shared _RmE As MelneNorResourceManager = Nothing
  Private Shared _RmI As MelneNorResourceManager = Nothing
  Public Shared UTbsUseLargeImagesOn As Boolean = False
  ''' <summary>
  ''' Read only when RmI is first created, so changing it afterwards does not affect the existing
  ''' manager.
  ''' </summary>
  Public Shared ResGrayImg As Boolean = False

  Public Shared Property RmE As MelneNorResourceManager
    Get
      Return _RmE
    End Get
    Set(value As MelneNorResourceManager)
      _RmE = value
    End Set
  End Property

  Public Shared ReadOnly Property RmI As MelneNorResourceManager
    Get
      If _RmI Is Nothing Then
        _RmI = New MelneNorResourceManager(GetFileNameWithoutExtension & ".Resources", ResDir, ResGrayImg)
      End If
      Return _RmI
    End Get
  End Property

  Private Shared Function AppDir() As String
    Return My.Application.Info.DirectoryPath
  End Function

  Public Shared Function ResDir() As String
    Return IO.Path.Combine(AppDir, "Resources")
  End Function

  Private Shared Function GetDllFile() As String

    ' CodeBase is a URI, so LocalPath turns it into a file system path.
    Dim Code_Base As Uri = New Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase)
    Return Code_Base.LocalPath

  End Function

  Private Shared Function GetFileNameWithoutExtension()
    Return System.IO.Path.GetFileNameWithoutExtension(GetDllFile)
  End Function

End Class
