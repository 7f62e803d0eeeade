' Entry point that prepares culture, settings stores and resources, then shows one of two modal
' dialogs owned by a window handle taken from the command line. StACam is opened first because
' InitCulture and the LayoutSave flag read from it. The resource manager is created after the
' culture is set. When the dialog closes, the user store and any missing string resources are
' saved. JoblistRenameDr separately derives renamed paths for a data row.
Imports System.Globalization
Imports System.Threading
Imports MelneNor
Imports EvteVik
Imports MelneNorResources
Imports MelneNorSettings
Imports GalbeVex

Public Class clsMain

  Private Shared _Hwnd As IntPtr = IntPtr.Zero
  Private Shared _Command As String = ""
  Private Shared _Cmd As String = ""

  <STAThread()> _
  Public Shared Sub Main()

    Try

      clsGlobal.StACam = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFileCam())

      Call InitCulture()

      clsGlobal.LayoutSave = CBool(clsGlobal.StACam("LayoutSave", True))

      clsGlobal.StA = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile())
      clsGlobal.StU = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.UserSettingsFile())

      clsGlobal.Rm = New MelneNorResourceManager(EvteVik.EvteVik.AsmName() & ".Resources", EvteVik.EvteVik.ResDir(), False)
      LocalizedGlobal.RmE = clsGlobal.Rm
      '-------------------------------------------------------
      Call clsAllUserSettings.SettingsDefault(clsGlobal.StA)
      '-------------------------------------------------------

      _Command = Command()
      Dim Args As Dictionary(Of String, String) = MelneNor.Common.GetCommandLineArgs(_Command)
      ' A non-numeric hwnd throws here and ends in the outer message box without showing any
      ' dialog. Without the argument, the owner handle stays zero.
      If Args.ContainsKey("hwnd") Then _Hwnd = CLng(Args("hwnd"))
      If Args.ContainsKey("cmd") Then _Cmd = Args("cmd")

      ' The match ignores case. Any other value, or no cmd argument at all, opens the run dialog
      ' with the parsed arguments.
      If _Cmd.ToLower = "settings" Then
        Dim frm As New dlgSettings
        frm.ShowDialog(New MelneNor.WindowWrapper(_Hwnd))
      Else
        Dim frm As New dlgRun With {._CmdArgs = Args}
        frm.ShowDialog(New MelneNor.WindowWrapper(_Hwnd))
      End If

      clsGlobal.StU.Save()
      clsGlobal.Rm.SaveMissingStrResources()

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
    End Try

  End Sub

  Private Shared Sub InitCulture()

    Try
      ' The language defaults to the current two-letter code. GetCultureInfo returns a read-only
      ' culture, so it is cloned to allow its separators to be changed.
      Dim Culture As CultureInfo = CType(CultureInfo.GetCultureInfo(clsGlobal.StACam("ApplicationLanguage", CultureInfo.CurrentCulture.TwoLetterISOLanguageName)), CultureInfo).Clone
      Dim NumberDecimalSeparator As enumNumberDecimalSeparator = CType(clsGlobal.StACam("ApplicationNumberDecimalSeparator", enumNumberDecimalSeparator.ndsDefault), enumNumberDecimalSeparator)
      ' ndsDefault keeps the culture's own separators, while the other two set the decimal and
      ' group separators to opposite characters.
      If NumberDecimalSeparator = enumNumberDecimalSeparator.ndsDot Then
        Culture.NumberFormat.NumberDecimalSeparator = "."
        Culture.NumberFormat.NumberGroupSeparator = ","
      ElseIf NumberDecimalSeparator = enumNumberDecimalSeparator.ndsComma Then
        Culture.NumberFormat.NumberDecimalSeparator = ","
        Culture.NumberFormat.NumberGroupSeparator = "."
      End If
      Thread.CurrentThread.CurrentCulture = Culture
      Thread.CurrentThread.CurrentUICulture = Culture
      CultureInfo.DefaultThreadCurrentCulture = Culture
      CultureInfo.DefaultThreadCurrentUICulture = Culture
      Windows.Forms.Application.CurrentCulture = Culture
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
    End Try

  End Sub

  Private Enum enumNumberDecimalSeparator
    ndsDefault
    ndsDot
    ndsComma
  End Enum
  ''' <summary>
  ''' Rebuilds newJLPof and newNcDir by swapping the project directory and then replacing the name
  ''' only after that directory, with every replacement ignoring case. Replace with a start position
  ''' returns just the tail from that position, which is why the new directory is prepended again.
  ''' Example: C:\P\Old\Old.pof with project C:\P to D:\Q and name Old to New becomes
  ''' D:\Q\Old\Old.pof. The tail from position 6 is Old\Old.pof, which becomes New\New.pof, giving
  ''' D:\Q\New\New.pof.
  ''' </summary>
  Public Shared Function JoblistRenameDr(ByRef drJL As DataRow)

    Dim strOldName As String = CStr(drJL("oldName"))
    Dim strOldJLPof As String = CStr(drJL("oldJLPof"))
    Dim strOldNcDir As String = CStr(drJL("oldNcDir"))
    Dim strOldProjectDir As String = CStr(drJL("oldProjectDir"))
    Dim strNewName As String = CStr(drJL("newName"))
    Dim strNewProjectDir As String = CStr(drJL("newProjectDir"))
    Dim strNewJLPof As String = ""
    Dim strNewNcDir As String = ""

    strNewJLPof = Replace(strOldJLPof, strOldProjectDir, strNewProjectDir, 1, , CompareMethod.Text)
    strNewJLPof = strNewProjectDir & "\" & Replace(strNewJLPof, strOldName, strNewName, strNewProjectDir.Length + 2, , CompareMethod.Text)
    strNewNcDir = Replace(strOldNcDir, strOldProjectDir, strNewProjectDir, 1, , CompareMethod.Text)
    strNewNcDir = strNewProjectDir & "\" & Replace(strNewNcDir, strOldName, strNewName, strNewProjectDir.Length + 2, , CompareMethod.Text)

    ' Written only when the result differs ignoring case, so a stored value that differs only in
    ' case is kept.
    If strNewJLPof.ToLower <> drJL("newJLPof").ToString.ToLower Then drJL("newJLPof") = strNewJLPof
    If strNewNcDir.ToLower <> drJL("newNcDir").ToString.ToLower Then drJL("newNcDir") = strNewNcDir

    ' True when any old/new pair among name, project directory, JLPof and NcDir differs ignoring
    ' case.
    Return If((drJL("oldName").ToString.ToLower <> drJL("newName").ToString.ToLower Or
                          drJL("oldProjectDir").ToString.ToLower <> drJL("newProjectDir").ToString.ToLower Or
                          drJL("oldJLPof").ToString.ToLower <> drJL("newJLPof").ToString.ToLower Or
                          drJL("oldNcDir").ToString.ToLower <> drJL("newNcDir").ToString.ToLower), True, False)

  End Function

End Class
