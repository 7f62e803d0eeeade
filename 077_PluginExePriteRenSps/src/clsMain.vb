' Entry point of the process, run on an STA thread. It loads the camera settings first because
' culture setup and LayoutSave read them. Next it loads the all-user and user settings and the
' resources, then wraps the defaulted all-user store in clsAllUserSettings. The hwnd and cmd
' arguments choose the owner window and which dialog or action runs. User settings and missing
' resource strings are saved at the end.
Imports MelneNor
Imports EvteVik
Imports MelneNorSettings
Imports System.Globalization
Imports System.Threading

Public Class clsMain

  ''' <summary>
  ''' Stays IntPtr.Zero when no hwnd argument is given. Dialogs and clsMachine use it as their
  ''' owner.
  ''' </summary>
  Public Shared _Hwnd As IntPtr = IntPtr.Zero
  Private Shared _Command As String = ""
  Private Shared _Cmd As String = ""

  <STAThread()>
  Public Shared Sub Main()
    Try

      clsGlobal.StACam = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFileCam)
      InitCulture()

      clsGlobal.LayoutSave = CBool(clsGlobal.StACam("LayoutSave", True))

      clsGlobal.StA = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile)
      clsGlobal.StU = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.UserSettingsFile)

      clsGlobal.Rm = New MelneNorResources.MelneNorResourceManager(EvteVik.EvteVik.AsmName() & ".Resources", EvteVik.EvteVik.ResDir(), False)
      GalbeVex.LocalizedGlobal.RmE = clsGlobal.Rm

      clsAllUserSettings.SettingsDefault(clsGlobal.StA)
      clsGlobal.Settings = New clsAllUserSettings(clsGlobal.StA)

      _Command = Command()
      Dim DicArgs As Dictionary(Of String, String) = MelneNor.Common.GetCommandLineArgs(_Command)
      ' The value is converted through Long, so a non-numeric hwnd throws; the outer handler
      ' catches it, so nothing is saved.
      If DicArgs.ContainsKey("hwnd") Then _Hwnd = CType(CType(DicArgs("hwnd"), Long), IntPtr)
      If DicArgs.ContainsKey("cmd") Then _Cmd = DicArgs("cmd")

      ' The settings dialog runs before placeholder expansion, so it works on the stored values
      ' with their placeholders intact.
      If _Cmd.ToLower = "settings" Then
        Dim frm As New dlgSettings
        frm.ShowDialog(New MelneNor.WindowWrapper(_Hwnd))
      Else

        ' Placeholders in the paths and machine defaults are expanded on the in-memory Settings
        ' object, which every other command reads from.
        clsGlobal.Settings.WordSpsFile = EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.WordSpsFile)
        clsGlobal.Settings.WordTemplate = EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.WordTemplate)
        clsGlobal.Settings.WordTempFolder = EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.WordTempFolder)
        clsGlobal.Settings.ExcelFolder = EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.ExcelFolder)
        clsGlobal.Settings.ExcelTemplate = EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.ExcelTemplate)
        clsGlobal.Settings.Print1File = EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.Print1File)
        clsGlobal.Settings.Print1Template = EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.Print1Template)
        clsGlobal.Settings.Print2File = EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.Print2File)
        clsGlobal.Settings.Print2Template = EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.Print2Template)
        clsGlobal.Settings.MachineInitDir = EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.MachineInitDir)
        clsGlobal.Settings.MachineDefaultMachineExtra03 = EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.MachineDefaultMachineExtra03)

        clsGlobal.Settings.MachineDefaultNcDirectory = EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.MachineDefaultNcDirectory)
        clsGlobal.Settings.MachineDefaultNcExportDirectory = EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.MachineDefaultNcExportDirectory)
        clsGlobal.Settings.MachineDefaultPepsCall = EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.MachineDefaultPepsCall)
        clsGlobal.Settings.MachineDefaultPepsDirectory = EvteVik.EvteVik.PathReplacePlaceholder(clsGlobal.Settings.MachineDefaultPepsDirectory)

        ' Without a cmd the main dialog opens, but only if WordSpsFile exists. Otherwise the
        ' message is shown and Return skips the saves at the end.
        If _Cmd.Length = 0 Then
          If Not IO.File.Exists(clsGlobal.Settings.WordSpsFile) Then
            MelneNor.MyMsgBox.Show(clsGlobal.Rm.GetString("msg_110", "Datei '{0}' fehlt!", clsGlobal.Settings.WordSpsFile), MsgBoxStyle.Information Or MsgBoxStyle.SystemModal, clsGlobal.Rm.GetString("msg_100", "Information"))
            Return
          End If
          Dim frm As New dlgSps
          frm.ShowDialog(New MelneNor.WindowWrapper(_Hwnd))

        ElseIf _Cmd.ToLower = "m" Then    'Maschine einlesen
          clsMachine.CreateSpsMachine()

        ElseIf _Cmd.ToLower = "e" Then    'Export
          Dim frm As New dlgExcel()
          ' Control.FromHandle returns Nothing when the handle is not a Windows Forms control of
          ' this process, leaving the dialog without an owner.
          frm.Owner = Control.FromHandle(_Hwnd)
          frm.ShowDialog()

        ElseIf _Cmd.ToLower = "p1" Then    'Print
          Dim frm As New dlgPrint()
          ' p1 and p2 differ only in _PrintMode, 0 or 1; a filename argument optionally preselects
          ' the file to print.
          frm._PrintMode = 0
          If DicArgs.ContainsKey("filename") Then
            frm._PrintFile = DicArgs("filename")
          End If
          frm.Owner = Control.FromHandle(_Hwnd)
          frm.ShowDialog()
        ElseIf _Cmd.ToLower = "p2" Then    'Print
          Dim frm As New dlgPrint()
          frm._PrintMode = 1
          If DicArgs.ContainsKey("filename") Then
            frm._PrintFile = DicArgs("filename")
          End If
          frm.Owner = Control.FromHandle(_Hwnd)
          frm.ShowDialog()

        ElseIf _Cmd.ToLower = "v" Then    'Zusammenfügen
          Dim frm As New dlgMergeDocs()
          frm.Owner = Control.FromHandle(_Hwnd)
          frm.ShowDialog()
        End If
      End If

      ' An unrecognised cmd opens nothing and reaches these saves directly.
      clsGlobal.StU.Save()
      clsGlobal.Rm.SaveMissingStrResources()
    Catch ex As Exception
      MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical)
    End Try
  End Sub

  Private Enum enumNumberDecimalSeparator
    ndsDefault
    ndsDot
    ndsComma
  End Enum

  ''' <summary>
  ''' Reads the language from ApplicationLanguage, defaulting to the current culture's two-letter
  ''' name. It clones the culture because GetCultureInfo returns a read-only instance. The result
  ''' goes to the current thread, to new threads by default, and to the Windows Forms application.
  ''' </summary>
  Private Shared Sub InitCulture()

    Try
      ' Set the culture
      Dim ci As CultureInfo = CultureInfo.GetCultureInfo(clsGlobal.StACam("ApplicationLanguage", System.Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName))

      Dim cc As CultureInfo = CType(ci.Clone, CultureInfo)   'Punkt und Komma in Zahlen vertauschen
      ' Stored as 0, 1 or 2, where 1 forces dot decimals and 2 forces comma decimals. Any other
      ' value keeps the culture's own separators. For example, German with 1 formats 1234.5 as
      ' "1,234.5".
      Dim nds As enumNumberDecimalSeparator = CInt(clsGlobal.StACam("ApplicationNumberDecimalSeparator", enumNumberDecimalSeparator.ndsDefault))
      If nds = enumNumberDecimalSeparator.ndsDot Then
        cc.NumberFormat.NumberDecimalSeparator = "."
        cc.NumberFormat.NumberGroupSeparator = ","
      ElseIf nds = enumNumberDecimalSeparator.ndsComma Then
        cc.NumberFormat.NumberDecimalSeparator = ","
        cc.NumberFormat.NumberGroupSeparator = "."
      End If
      System.Threading.Thread.CurrentThread.CurrentCulture = cc
      System.Threading.Thread.CurrentThread.CurrentUICulture = cc
      CultureInfo.DefaultThreadCurrentCulture = cc
      CultureInfo.DefaultThreadCurrentUICulture = cc
      Application.CurrentCulture = cc

    Catch ex As Exception
      ' An invalid language name throws here, and the culture stays unchanged.
      MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical)
    End Try

  End Sub
End Class
