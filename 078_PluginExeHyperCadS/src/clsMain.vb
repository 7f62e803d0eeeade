' Starts the plugin executable. Main loads settings, applies the configured culture and creates
' resource managers, then parses the command line and shows one modal dialog owned by the window
' handle passed as hwnd. The cmd argument picks the dialog (settings, convert, opticam, or dlgRun
' otherwise), and user settings are saved once it closes. Order matters here: StACam must exist
' before InitCulture reads it, and the culture is set before the resources and dialogs are
' created. JoblistRenameDr is a separate helper that rewrites the new path columns of a rename
' row.
Option Strict Off
Imports System.Threading
Imports System.Globalization
Imports MelneNor

''' <summary>
''' Main Class
''' </summary>
Public Class clsMain

  ''' <summary>
  ''' These are the values read from the ApplicationNumberDecimalSeparator setting, and ndsDefault
  ''' keeps the separators of the chosen language.
  ''' </summary>
  Private Enum enumNumberDecimalSeparator
    ndsDefault
    ndsDot
    ndsComma
  End Enum
  ''' <summary>
  ''' Main Entry
  ''' </summary>
  <STAThread()> _
  Public Shared Sub Main()
    Try
      clsGlobal.StACam = New MelneNorSettings.MelneNorSettings(EvteVik.AllUserSettingsFileCam)

      ' This runs before the other settings and resource managers are built, so everything after
      ' it uses the chosen culture.
      InitCulture()

      clsGlobal.LayoutSave = CBool(clsGlobal.StACam("LayoutSave", True))

      clsGlobal.StA = New MelneNorSettings.MelneNorSettings(EvteVik.AllUserSettingsFile)
      clsGlobal.StU = New MelneNorSettings.MelneNorSettings(EvteVik.UserSettingsFile)
      clsGlobal.Rm = New MelneNorResources.MelneNorResourceManager("CAMMAN.Resources", _
                                                                      EvteVik.ResDir, False)

      clsGlobal.RmI = _
        New MelneNorResources.MelneNorResourceManager(EvteVik.AsmName & ".Resources", _
                                                          EvteVik.ResDir, False)

      GalbeVex.LocalizedGlobal.RmE = clsGlobal.RmI

      '--- Set Default Values if necessary
      clsAllUserSettings.SettingsDefault(clsGlobal.StA)


      Dim args As Dictionary(Of String, String)
      ' Without hwnd the handle stays IntPtr.Zero. Without cmd, _Cmd stays empty and the Else
      ' branch shows dlgRun.
      _Command = Command()
      args = MelneNor.Common.GetCommandLineArgs(_Command)
      If args.ContainsKey("hwnd") Then
        _Hwnd = CLng(args("hwnd"))
      End If
      If args.ContainsKey("cmd") Then
        _Cmd = args("cmd")
      End If

      If _Cmd.ToLower = "settings" Then
        Dim dl As New dlgSettings
        dl.ShowDialog(New MelneNor.WindowWrapper(_Hwnd))
      ElseIf _Cmd.ToLower = "convert" Then
        Dim file As String = ""
        If args.ContainsKey("file") Then
          file = args("file")
        End If
        ' Quotes around the file path are stripped, and a missing file argument gives an empty
        ' source.
        file = file.Replace("""", "")
        Dim dl As New dlgConverter
        dl._src = file
        dl.ShowDialog(New MelneNor.WindowWrapper(_Hwnd))
      ElseIf _Cmd.ToLower = "opticam" Then
        Dim dl As New dlgOpticam
        dl._args = args
        dl.ShowDialog(New MelneNor.WindowWrapper(_Hwnd))
      Else
        Dim dl As New dlgRun
        dl._args = args
        dl.ShowDialog(New MelneNor.WindowWrapper(_Hwnd))
      End If

      ' This is reached only if the dialog path ran without throwing, so an exception skips
      ' saving.
      clsGlobal.StU.Save()

    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
    End Try
  End Sub
  Private Shared _Hwnd As IntPtr = IntPtr.Zero
  Private Shared _Command As String = ""
  Private Shared _Cmd As String = ""

  ''' <summary>
  ''' Initialize the culture, specially the decimal separator
  ''' </summary>
  Private Shared Sub InitCulture()
    Try

      Dim ci As CultureInfo = CultureInfo.GetCultureInfo(clsGlobal.StACam("ApplicationLanguage", System.Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName))

      ' Cultures from GetCultureInfo are read-only, so the clone is needed before NumberFormat can
      ' be changed, and without it the assignments below throw.
      ci = DirectCast(ci.Clone, CultureInfo)
      Select Case CType(clsGlobal.StACam("ApplicationNumberDecimalSeparator", enumNumberDecimalSeparator.ndsDefault), enumNumberDecimalSeparator)
        Case enumNumberDecimalSeparator.ndsDot
          ci.NumberFormat.NumberDecimalSeparator = "."
          ' The group separator is swapped as well so it differs from the decimal separator,
          ' giving for example 1,234.5 with ndsDot and 1.234,5 with ndsComma.
          ci.NumberFormat.NumberGroupSeparator = ","

        Case enumNumberDecimalSeparator.ndsComma
          ci.NumberFormat.NumberDecimalSeparator = ","
          ci.NumberFormat.NumberGroupSeparator = "."
      End Select

      System.Threading.Thread.CurrentThread.CurrentCulture = ci
      System.Threading.Thread.CurrentThread.CurrentUICulture = ci

      ' The default-thread properties make threads started later use the same culture, not only
      ' the current thread.
      System.Globalization.CultureInfo.DefaultThreadCurrentCulture = ci
      System.Globalization.CultureInfo.DefaultThreadCurrentUICulture = ci

      Application.CurrentCulture = ci
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
    End Try
  End Sub
  ''' <summary>
  ''' Replace the old project and jlpof/ncDir strings with new name and new project path and modify data in data row
  ''' </summary>
  ''' <returns>True if newNcDir and/or newJLPof has changed</returns>
  Public Shared Function JoblistRenameDr(ByRef drJL As DataRow)
    Dim oldName As String = CStr(drJL("oldName"))
    Dim oldJLPof As String = CStr(drJL("oldJLPof"))
    Dim oldNcDir As String = CStr(drJL("oldNcDir"))
    Dim oldProjectDir As String = CStr(drJL("oldProjectDir"))
    Dim newName As String = CStr(drJL("newName"))
    Dim newProjectDir As String = CStr(drJL("newProjectDir"))
    Dim newJLPof As String = Replace(oldJLPof, oldProjectDir, newProjectDir, , , CompareMethod.Text)
    ' Replace with a start position returns only the text from that position on, so the prefix is
    ' cut and rebuilt. For example, with oldProjectDir C:\P1, newProjectDir D:\P2, oldName A and
    ' newName B, C:\P1\A\A.pof first becomes D:\P2\A\A.pof. Start 7 then skips D:\P2\ and gives
    ' B\B.pof, so the result is D:\P2\B\B.pof. This relies on the path starting with the project
    ' dir.
    newJLPof = newProjectDir & "\" & Replace(newJLPof, oldName, newName, newProjectDir.Length + 2, , CompareMethod.Text)
    Dim newNcDir As String = Replace(oldNcDir, oldProjectDir, newProjectDir, , , CompareMethod.Text)
    newNcDir = newProjectDir & "\" & Replace(newNcDir, oldName, newName, newProjectDir.Length + 2, , CompareMethod.Text)
    ' A column is written only when the value differs ignoring case, so a case-only difference
    ' keeps the stored text and leaves the row unmodified.
    If newJLPof.ToLower <> drJL("newJLPof").ToString.ToLower Then
      drJL("newJLPof") = newJLPof
    End If
    If newNcDir.ToLower <> drJL("newNcDir").ToString.ToLower Then
      drJL("newNcDir") = newNcDir
    End If
    ' The result is True when any of the four old/new pairs differ ignoring case, including a
    ' change of name or project dir alone.
    If drJL("oldName").ToString.ToLower <> drJL("newName").ToString.ToLower Or _
       drJL("oldProjectDir").ToString.ToLower <> drJL("newProjectDir").ToString.ToLower Or _
       drJL("oldJLPof").ToString.ToLower <> drJL("newJLPof").ToString.ToLower Or _
       drJL("oldNcDir").ToString.ToLower <> drJL("newNcDir").ToString.ToLower _
    Then
      Return True
    Else
      Return False
    End If
  End Function
End Class
