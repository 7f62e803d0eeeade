''' <summary>
''' Values known to all classes of the plug-in.
''' </summary>
Public Class clsGlobal
  ''' <summary>Resource manager of the plug-in (tools, messages).</summary>
  Public Shared RmI As New MelneNorResources.MelneNorResourceManager(EvteVik.EvteVik.AsmName() & ".Resources", EvteVik.EvteVik.ResDir(), False)
  ''' <summary>Resource manager of the host program (row images).</summary>
  Public Shared Rm As New MelneNorResources.MelneNorResourceManager("Camman.Resources", EvteVik.EvteVik.ResDir(), False)
  ''' <summary>Settings of the plug-in for all users.</summary>
  Public Shared StA As MelneNorSettings.MelneNorSettings
  ''' <summary>Settings of the plug-in for the current user.</summary>
  Public Shared StU As MelneNorSettings.MelneNorSettings
  ''' <summary>Settings of the host program for all users.</summary>
  Public Shared StACam As MelneNorSettings.MelneNorSettings
  ''' <summary>Layout is saved (set by the host through Plugin.Initialize).</summary>
  Public Shared LayoutSave As Boolean = True
  ''' <summary>The memo stays read-only whatever the host sets (setting DataReadOnly, with a schema file).</summary>
  Public Shared DataReadOnly As Boolean = False
  ''' <summary>Size of the row selector images.</summary>
  Public Shared Size12 As New Size(12, 12)

  ''' <summary>
  ''' Opens the file with the program linked to its extension. Returns False after showing the error.
  ''' </summary>
  Public Shared Function ShellExecute(ByVal FileName As String) As Boolean
    Try
      Process.Start(New ProcessStartInfo(FileName) With {.UseShellExecute = True})
      Return True
    Catch ex As Exception
      MsgBox(ex.Message, MsgBoxStyle.Critical)
      Return False
    End Try
  End Function
End Class
