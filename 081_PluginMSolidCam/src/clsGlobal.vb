' Holds shared state for the plug-in: a resource manager built on first use, three settings
' objects assigned elsewhere, layout flags and a fixed 16x16 size. It also finds the localized
' help file.
Imports System.ComponentModel
Imports System.Threading
Imports MelneNorResources
Imports MelneNorSettings
Imports EvteVik

Public Class clsGlobal

#Region "Resources"
   Private Shared _RmI As MelneNorResourceManager = Nothing
   '
   Public Shared ReadOnly Property ResourceManager() As MelneNorResourceManager
      Get
         ' Built on first read and reused afterwards, so AsmName and ResDir must already hold
         ' their values by then.
         If _RmI Is Nothing Then
            _RmI = New MelneNorResourceManager(AsmName & ".Resources", ResDir, False)
         End If

         Return _RmI
      End Get
   End Property
#End Region

#Region "Settings"
   Public Shared GeneralSettings As MelneNorSettings.MelneNorSettings
   Public Shared UserSettings As MelneNorSettings.MelneNorSettings
   Public Shared CamSettings As MelneNorSettings.MelneNorSettings
#End Region

#Region "General"
   Public Shared Function GetChmFile() As String
      Dim s1 As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "Help")
      Dim strFnBase As String = AsmName & ".chm"
      ' With a German current culture, this gives Help\de\<AsmName>.chm under the application
      ' directory.
      Dim strFn As String = IO.Path.Combine(s1, Thread.CurrentThread.CurrentCulture.TwoLetterISOLanguageName & "\" & strFnBase)
      '
      If Not (IO.File.Exists(strFn)) Then
         ' The lookup order is current language, then en, then de. If no file exists, the de path
         ' is still returned, so callers should check that it exists.
         strFn = IO.Path.Combine(s1, "en\" & strFnBase)
      End If
      If Not (IO.File.Exists(strFn)) Then
         strFn = IO.Path.Combine(s1, "de\" & strFnBase)
      End If
      '
      Return strFn
   End Function
   '
   Public Shared Size16 As New System.Drawing.Size(16, 16)
   '
   Public Shared bolLayoutRemove As Boolean = False
   '
   Public Shared LayoutSave As Boolean = True
#End Region

End Class
