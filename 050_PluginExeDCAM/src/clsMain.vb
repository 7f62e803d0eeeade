' Serves as the entry point of the executable. Main opens the CAM settings first, because
' InitCulture and the LayoutSave flag read from them. It then opens the all-user and user settings
' and the resource manager, and applies defaults to the all-user store. Next it parses the command
' line for a parent window handle and a command. The "settings" command shows the settings dialog,
' and any other command shows the run dialog with all parsed arguments. Once the dialog closes, it
' saves the user settings and writes out any missing resource strings.
Imports System.Globalization
Imports MelneNor
Public Class clsMain
#Region "Fields"
    ''' <summary>
    ''' Stays zero when no hwnd argument is given, so the dialogs are then owned by a wrapper around
    ''' a null handle.
    ''' </summary>
    Private Shared _Hwnd As IntPtr = IntPtr.Zero
    Private Shared _Command As String = ""
    ''' <summary>
    ''' Starts empty so the ToLower check below works when no cmd argument is passed.
    ''' </summary>
    Private Shared _Cmd As String = ""
#End Region
    ''' <summary>
    ''' Windows Forms dialogs need a single-threaded apartment.
    ''' </summary>
    <STAThread()>
    Public Shared Sub Main()
        Try
            clsGlobal.StACam = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFileCam())
            InitCulture()
            clsGlobal.LayoutSave = CBool(clsGlobal.StACam("LayoutSave", True))
            Dim SettingsFile = EvteVik.EvteVik.AllUserSettingsFile()
            clsGlobal.StA = New MelneNorSettings.MelneNorSettings(SettingsFile)
            clsGlobal.StU = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.UserSettingsFile())
            clsGlobal.Rm = New MelneNorResources.MelneNorResourceManager(EvteVik.EvteVik.AsmName() & ".Resources", EvteVik.EvteVik.ResDir(), False)
            GalbeVex.LocalizedGlobal.RmE = clsGlobal.Rm

            clsAllUserSettings.SettingsDefault(clsGlobal.StA)

            _Command = Command()
            Dim args = Common.GetCommandLineArgs(_Command)
            If args.ContainsKey("hwnd") Then
                ' The text "132456" becomes handle 132456. Non-numeric text throws
                ' InvalidCastException, which is caught below.
                _Hwnd = CType(CLng(args("hwnd")), IntPtr)
            End If
            If args.ContainsKey("cmd") Then
                _Cmd = args("cmd")
            End If
            ' The comparison ignores case, so "Settings" and "SETTINGS" also open the settings
            ' dialog.
            If _Cmd.ToLower = "settings" Then
                Dim Dlg As New dlgSettings
                Dlg.ShowDialog(New MelneNor.WindowWrapper(_Hwnd))
            Else
                Dim Dlg As New dlgRun
                Dlg._CmdArgs = args
                Dlg.ShowDialog(New MelneNor.WindowWrapper(_Hwnd))
            End If
            ' Runs after either dialog, so changes to the user settings are saved on both paths.
            clsGlobal.StU.Save()
            clsGlobal.Rm.SaveMissingStrResources()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
        End Try
    End Sub

    Private Shared Sub InitCulture()
        Try
            ' ApplicationLanguage defaults to the current culture's two-letter name, for example
            ' "de".
            Dim CurrentCultureInfo As CultureInfo = CultureInfo.GetCultureInfo(clsGlobal.StACam("ApplicationLanguage", CultureInfo.CurrentCulture.TwoLetterISOLanguageName))
            ' GetCultureInfo returns a read-only culture, and the clone is a writable copy whose
            ' NumberFormat can be changed.
            Dim cultureClone = DirectCast(CurrentCultureInfo.Clone(), CultureInfo)
            Dim numberDecimalSeparator = CType(clsGlobal.StACam("ApplicationNumberDecimalSeparator", enumNumberDecimalSeparator.ndsDefault), enumNumberDecimalSeparator)
            ' ndsDefault leaves the culture's own separators. With ndsDot, 1234.5 formatted as N1
            ' gives "1,234.5"; with ndsComma it gives "1.234,5".
            If numberDecimalSeparator = enumNumberDecimalSeparator.ndsDot Then
                cultureClone.NumberFormat.NumberDecimalSeparator = "."
                cultureClone.NumberFormat.NumberGroupSeparator = ","
            ElseIf numberDecimalSeparator = enumNumberDecimalSeparator.ndsComma Then
                cultureClone.NumberFormat.NumberDecimalSeparator = ","
                cultureClone.NumberFormat.NumberGroupSeparator = "."
            End If
            System.Threading.Thread.CurrentThread.CurrentCulture = cultureClone
            System.Threading.Thread.CurrentThread.CurrentUICulture = cultureClone
            ' The default thread cultures make threads created later use the same culture, not
            ' only the current thread.
            CultureInfo.DefaultThreadCurrentCulture = cultureClone
            CultureInfo.DefaultThreadCurrentUICulture = cultureClone
            System.Windows.Forms.Application.CurrentCulture = cultureClone

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
        End Try
    End Sub

#Region "Enums"
    ''' <summary>
    ''' Members take the values 0, 1 and 2 in declaration order, and the
    ''' ApplicationNumberDecimalSeparator setting is cast to them.
    ''' </summary>
    Private Enum enumNumberDecimalSeparator
        ndsDefault
        ndsDot
        ndsComma
    End Enum
#End Region
End Class
