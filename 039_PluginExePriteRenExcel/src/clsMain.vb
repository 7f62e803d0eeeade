' Starts the plugin executable by loading the settings stores and the culture, then refusing to
' run a second copy and filling unset all-user settings with defaults that it saves back. It then
' parses the command line and opens at most one modal dialog, chosen by which keys are present.
' The store read into StACam must exist before InitCulture, because the language and decimal
' separator come from it. Each dialog is owned by the window passed as hwnd and is disposed after
' it closes. StU is saved only when Main runs to its end, so early exits and caught exceptions
' skip that save.
Imports System.Globalization
Imports System.Threading
Imports GalbeVex.LocalizedGlobal

Public Class clsMain
    ''' <summary>
    ''' Stored as an integer under ApplicationNumberDecimalSeparator in StACam; ndsDefault leaves
    ''' the chosen culture's separators untouched.
    ''' </summary>
    Private Enum enumNumberDecimalSeparator
        ndsDefault = 0
        ndsDot = 1
        ndsComma = 2
    End Enum
    ''' <summary>
    ''' Owner window handle taken from the hwnd argument; it stays IntPtr.Zero when the argument is
    ''' absent.
    ''' </summary>
    Private Shared _Hwnd As IntPtr = IntPtr.Zero
    Private Shared _Command As String = ""
    ''' <summary>
    ''' Value of the cmd argument; it starts as an empty string so the ToLower call below never sees
    ''' Nothing.
    ''' </summary>
    Private Shared _Cmd As String = ""
    ''' <summary>
    ''' WinForms dialogs and the COM-based parts of the UI need a single-threaded apartment on the
    ''' entry thread.
    ''' </summary>
    <STAThread>
    Public Shared Sub Main()
        Try
            ' Must be created first, since InitCulture and the LayoutSave flag both read from it.
            StACam = New MelneNorSettings.MelneNorSettings(EvteVik.AllUserSettingsFileCam())

            Call InitCulture()
            clsGlobal.LayoutSave = CBool(StACam("LayoutSave", True))

            StA = New MelneNorSettings.MelneNorSettings(EvteVik.AllUserSettingsFile())
            StU = New MelneNorSettings.MelneNorSettings(EvteVik.UserSettingsFile())
            Rm = New MelneNorResources.MelneNorResourceManager($"{EvteVik.AsmName()}.Resources", EvteVik.ResDir(), False)
            RmE = Rm

            ' Runs after the stores and resources are loaded but before any default is written, so
            ' a second copy exits without touching the settings files.
            If AppPrevInstance(True, True) Then
                Call Application.Exit()
                Exit Sub
            End If

            Settings = New clsAllUserSettings(StA)
            ' Each default below is applied only when the property is Nothing, so values already
            ' stored are never overwritten.
            If IsNothing(Settings.DirTpl) Then Settings.DirTpl = EvteVik.AppDir()

            ' The $(ComDocsAppPath) token is kept literally in the stored path; Path.Combine only
            ' joins it and expands nothing.
            If IsNothing(Settings.FileTpl) Then Settings.FileTpl = IO.Path.Combine("$(ComDocsAppPath)\PluginExePriteRenExcel", $"CamExcelTpl.xml")
            If IsNothing(Settings.FileUid) Then Settings.FileUid = IO.Path.Combine("$(ComDocsAppPath)\PluginExePriteRenExcel", $"CamExcelUid.xml")
            If IsNothing(Settings.CnnDataSource) Then Settings.CnnDataSource = "dbserver1.example\SQLEXPRESS"
            If IsNothing(Settings.CnnInitialCatalog) Then Settings.CnnInitialCatalog = "EMB5"
            If IsNothing(Settings.CnnUserId) Then Settings.CnnUserId = "dbuser"
            ' Unlike the other strings, a password counts as unset when it is empty rather than
            ' when it is Nothing.
            If Settings.CnnPassword.Length = 0 Then Settings.CnnPassword = "<password>"
            If IsNothing(Settings.FileEdt) Then Settings.FileEdt = IO.Path.Combine("$(ComDocsAppPath)\PluginExePriteRenExcel", $"CamExcelEdt.xml")
            If IsNothing(Settings.ColumnExternal) Then Settings.ColumnExternal = "FIRMA1"
            If IsNothing(Settings.ColumnInternal) Then Settings.ColumnInternal = "NAME"
            If IsNothing(Settings.CamColumnSearch) Then Settings.CamColumnSearch = "ElecFamily"

            If IsNothing(Settings.CaqDataSource) Then Settings.CaqDataSource = "dbserver2.example"
            If IsNothing(Settings.CaqInitialCatalog) Then Settings.CaqInitialCatalog = "CAQ"
            If IsNothing(Settings.CaqUserId) Then Settings.CaqUserId = "dbreader"
            If Settings.CaqPassword.Length = 0 Then Settings.CaqPassword = "<password>"
            If IsNothing(Settings.CaqSubDir) Then Settings.CaqSubDir = "08_Versandpapiere"
            If IsNothing(Settings.CaqFilter) Then Settings.CaqFilter = "OrderNumber|DrawingNumber"
            If IsNothing(Settings.CaqFileNo) Then Settings.CaqFileNo = "00"
            If IsNothing(Settings.CaqFilename) Then Settings.CaqFilename = "[FileName]_[FileNo].xlsx"
            If IsNothing(Settings.CaqFilenameTotalWidth) Then Settings.CaqFilenameTotalWidth = 9
            ' Both an unset width and a stored width of 0 end up as 9.
            If Settings.CaqFilenameTotalWidth = 0 Then Settings.CaqFilenameTotalWidth = 9
            ' A single semicolon-separated list of subfolder paths, some of them nested with a
            ' backslash.
            If IsNothing(Settings.CaqDirSubJob) Then Settings.CaqDirSubJob = "01_Schriftverkehr;02_Zeichnung;03_Daten;04_Besonderheiten;05_Programme\Zeiss_Prismo;05_Programme\Zeiss_Navigator;05_Programme\Mahr_MFU8;05_Programme\Mahr_LD120;05_Programme\Mahr_5ACHS;05_Programme\Werth;05_Programme\Mycrona;05_Programme\Zwick;06_Messdaten\Zeiss_Prismo;06_Messdaten\Zeiss_Navigator;06_Messdaten\Mahr_MFU8;06_Messdaten\Mahr_LD120;06_Messdaten\Mahr_5ACHS;06_Messdaten\Werth;06_Messdaten\Mycrona;06_Messdaten\Zwick;07_Messprotokolle\Zeiss_Prismo;07_Messprotokolle\Zeiss_Navigator;07_Messprotokolle\Mahr_MFU8;07_Messprotokolle\Mahr_LD120;07_Messprotokolle\Mahr_5ACHS;07_Messprotokolle\Werth;07_Messprotokolle\Mycrona;07_Messprotokolle\Zwick;08_Versandpapiere"
            ' Set to an empty string rather than left as Nothing, so later code can treat it as a
            ' string.
            If IsNothing(Settings.CaqDirSubNc) Then Settings.CaqDirSubNc = ""
            If IsNothing(Settings.CaqHtmlTpl) Then Settings.CaqHtmlTpl = ""

            If IsNothing(Settings.DasFileGarage) Then Settings.DasFileGarage = IO.Path.Combine(EvteVik.AppDir(), $"CamExcelGarage.xml")

            If IsNothing(Settings.SmtpDirTpl) Then Settings.SmtpDirTpl = EvteVik.AppDir()
            If IsNothing(Settings.SmtpEmailFrom) Then Settings.SmtpEmailFrom = "mailer@company.example"
            If IsNothing(Settings.SmtpOrderFromCamFld) Then Settings.SmtpOrderFromCamFld = "Projectname"
            If IsNothing(Settings.SmtpOrdernumberFromCamFld) Then Settings.SmtpOrdernumberFromCamFld = "Ordernumber"
            If IsNothing(Settings.SmtpEmailToCamFld) Then Settings.SmtpEmailToCamFld = "ElecProgram"
            If IsNothing(Settings.SmtpEmailTo) Then Settings.SmtpEmailTo = "SmtpAddress"
            If IsNothing(Settings.SmtpSendMode) Then Settings.SmtpSendMode = clsSmtp.clsOutlookEmail.enumSendMode.smEmailAddress

            If IsNothing(Settings.OrdDataSource) Then Settings.OrdDataSource = "dbserver2.example"
            If IsNothing(Settings.OrdInitialCatalog) Then Settings.OrdInitialCatalog = "Auftrag"
            If IsNothing(Settings.OrdUserId) Then Settings.OrdUserId = "dbreader"
            If Settings.OrdPassword.Length = 0 Then Settings.OrdPassword = "<password>"
            If IsNothing(Settings.OrdSubDir) Then Settings.OrdSubDir = "Termine"

            If IsNothing(Settings.TntDir) Then Settings.TntDir = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86), "Speedbooking")
            If IsNothing(Settings.TntFilePdf) Then Settings.TntFilePdf = "C:\ESM\TNT-Etiketten.pdf"
            If IsNothing(Settings.TntKdNr) Then Settings.TntKdNr = "TNT-KdNr"

            If IsNothing(Settings.ScanDir) Then Settings.ScanDir = "C:\ESM\SCAN"
            If IsNothing(Settings.ScanSearchPattern) Then Settings.ScanSearchPattern = "ESM*.pdf"
            If IsNothing(Settings.ScanDlgMode) Then Settings.ScanDlgMode = enumScanDlgMode.scNoDialog

            If IsNothing(Settings.PdfModeSettingsCam) Then Settings.PdfModeSettingsCam = enumPdfModeSettings.mpsStandard

            If IsNothing(Settings.DataLakeDir) Then Settings.DataLakeDir = "https://datalake.example/landing?<sas-token>"
            ' A semicolon-separated list of directory patterns built on a $(DirJob) token, which
            ' is stored unexpanded.
            If IsNothing(Settings.DataLakeSearchPatternDirs) Then Settings.DataLakeSearchPatternDirs = "$(DirJob)\Dokumentation\Mess_Prüfprotokolle\*;$(DirJob)\06_Prüfprotokolle\*;$(DirJob)\07_Messprotokolle\*"
            If IsNothing(Settings.DataLakeSearchPatternExtensions) Then Settings.DataLakeSearchPatternExtensions = "*.pdf;*.xls"
            If IsNothing(Settings.DataLakeSearchPatternExclusions) Then Settings.DataLakeSearchPatternExclusions = "*_gesperrt*"
            ' Color.Empty marks an unset color, so only missing colors receive these defaults.
            If Settings.DataLakeUtNodeAppearanceBackColor_00 = Color.Empty Then Settings.DataLakeUtNodeAppearanceBackColor_00 = Color.FromArgb(227, 217, 132)
            If Settings.DataLakeUtNodeAppearanceBackColor_01 = Color.Empty Then Settings.DataLakeUtNodeAppearanceBackColor_01 = SystemColors.ControlLight
            If Settings.DataLakeUtNodeAppearanceBackColor_02 = Color.Empty Then Settings.DataLakeUtNodeAppearanceBackColor_02 = Color.FromArgb(159, 199, 212)
            If Settings.DataLakeUtNodeAppearanceBackColor_03 = Color.Empty Then Settings.DataLakeUtNodeAppearanceBackColor_03 = Color.FromArgb(135, 211, 124)
            If Settings.DataLakeUtNodeAppearanceBackColor2_01 = Color.Empty Then Settings.DataLakeUtNodeAppearanceBackColor2_01 = Color.Tomato
            If Settings.DataLakeUtNodeAppearanceBackColor2_02 = Color.Empty Then Settings.DataLakeUtNodeAppearanceBackColor2_02 = Color.Orange
            If IsNothing(Settings.DataLakeColChooserFile) Then Settings.DataLakeColChooserFile = IO.Path.Combine(EvteVik.ComDocsAppDir(), $"DataLakeColChooserFile.xml")
            If IsNothing(Settings.DataLakePdfExtractionFile) Then Settings.DataLakePdfExtractionFile = IO.Path.Combine(EvteVik.ComDocsAppDir(), $"DataLakePdfExtractionFile.xml")
            If IsNothing(Settings.DataLakeOutlookSubject) Then Settings.DataLakeOutlookSubject = "Messergebnisse"

            ' Writes the store only when SettingsChanged reports true, which avoids a write on
            ' runs where nothing was filled in.
            If Settings.SettingsChanged Then Call Settings.SaveSettings()
            IsOutlookX64 = CheckIsOutlookX64()

            _Command = Command()

            ' The parsed result is looked up by key below; every branch tests with ContainsKey
            ' before it reads Item.
            Dim c = MelneNor.Common.GetCommandLineArgs(_Command)
            ' The value is converted through Long before IntPtr, so a non-numeric hwnd throws and
            ' ends up in the Catch below.
            If c.ContainsKey("hwnd") Then _Hwnd = CType(CLng(c.Item("hwnd")), IntPtr)
            If c.ContainsKey("cmd") Then _Cmd = c.Item("cmd")

            ' Branches are checked in order: cmd=settings wins over datalake, and datalake wins
            ' over the f-based dialogs.
            If _Cmd.ToLower = "settings" Then
                ' The settings dialog opens only when the typed password equals AdminPassword();
                ' otherwise nothing is shown.
                If MyInputBoxPassword() = AdminPassword() Then
                    Dim dlg As New dlgSettings
                    dlg.ShowDialog(New MelneNor.WindowWrapper(_Hwnd))
                    dlg.Dispose()
                End If
            ElseIf c.ContainsKey("datalake") Then
                ' The datalake branch strips quotes from filename but does not check that the file
                ' exists.
                If c.ContainsKey("filename") = False Then Exit Sub
                Dim fileName = c.Item("filename").Replace("""", "")
                Dim dlg As New dlgDataLake(fileName)
                dlg.ShowDialog(New MelneNor.WindowWrapper(_Hwnd))
                dlg.Dispose()

            Else
                ' Without an existing f file, Main leaves here before StU.Save runs.
                If c.ContainsKey("f") = False Then Exit Sub
                Dim fileName = c.Item("f").Replace("""", "")
                If IO.File.Exists(fileName) = False Then Exit Sub

                ' Among the f-based dialogs, t takes precedence over tnt, tnt over scan, and scan
                ' over outlook; for example, f plus both t and scan opens dlgSmtp.
                If c.ContainsKey("t") Then
                    Dim tpl = c.Item("t")
                    Dim guid = ""
                    ' The guid is passed as an empty string when g is absent.
                    If c.ContainsKey("g") Then guid = c.Item("g")
                    Dim dlg As New dlgSmtp(fileName, tpl, guid)
                    dlg.ShowDialog(New MelneNor.WindowWrapper(_Hwnd))
                    dlg.Dispose()

                ElseIf c.ContainsKey("tnt") Then
                    Dim dlg As New dlgTnt(fileName)
                    dlg.ShowDialog(New MelneNor.WindowWrapper(_Hwnd))
                    dlg.Dispose()

                ElseIf c.ContainsKey("scan") Then
                    Dim dlg As New dlgScan(fileName)
                    dlg.ShowDialog(New MelneNor.WindowWrapper(_Hwnd))
                    dlg.Dispose()
                ElseIf c.ContainsKey("outlook") Then
                    Dim dlg As New dlgOutlook(fileName)
                    ' Add must be set before ShowDialog so that the dialog sees it while it runs.
                    If c.ContainsKey("add") Then dlg.Add = True
                    dlg.ShowDialog(New MelneNor.WindowWrapper(_Hwnd))
                    dlg.Dispose()
                    dlg = Nothing

                Else
                    ' When no mode key is given, the file opens in dlgXls.
                    Dim dlg As New dlgXls(fileName)
                    dlg.ShowDialog(New MelneNor.WindowWrapper(_Hwnd))
                    dlg.Dispose()
                End If

            End If

            ' Reached only on the normal path, after every branch above has finished or been
            ' skipped.
            StU.Save()
        Catch ex As Exception
            ' Any failure, including bad arguments or store errors, is shown as the full exception
            ' text in a system-modal box, and StU is left unsaved.
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Shared Sub InitCulture()
        Try
            ' Defaults to the current culture's two-letter code when no ApplicationLanguage is
            ' stored.
            Dim v = CultureInfo.GetCultureInfo(StACam("ApplicationLanguage", CultureInfo.CurrentCulture.TwoLetterISOLanguageName))
            ' GetCultureInfo returns a read-only culture, so it is cloned before NumberFormat can
            ' be changed.
            Dim ci = DirectCast(DirectCast(v, CultureInfo).Clone, CultureInfo)
            Dim d = CType(StACam("ApplicationNumberDecimalSeparator", enumNumberDecimalSeparator.ndsDefault), enumNumberDecimalSeparator)
            ' For example, with "de" and ndsDot, 1234.5 formatted with N1 becomes "1,234.5"
            ' instead of "1.234,5".
            If d = enumNumberDecimalSeparator.ndsDot Then
                ci.NumberFormat.NumberDecimalSeparator = "."
                ci.NumberFormat.NumberGroupSeparator = ","
            ElseIf d = enumNumberDecimalSeparator.ndsComma Then
                ci.NumberFormat.NumberDecimalSeparator = ","
                ci.NumberFormat.NumberGroupSeparator = "."
            End If

            ' The culture is set on the current thread, as the default for new threads, and on
            ' Application, so that dialogs and worker threads format alike.
            System.Threading.Thread.CurrentThread.CurrentCulture = ci
            System.Threading.Thread.CurrentThread.CurrentUICulture = ci

            CultureInfo.DefaultThreadCurrentCulture = ci
            CultureInfo.DefaultThreadCurrentUICulture = ci

            Application.CurrentCulture = ci

        Catch ex As Exception
            ' On error the message is shown and Main carries on with the process's unchanged
            ' culture.
            MsgBox(ex.ToString, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Shared Function AppPrevInstance(Optional bShowMsg As Boolean = True, Optional bAppActivate As Boolean = True) As Boolean
        ' Counts processes with the same name; the current process is one of them, so more than
        ' one means another copy is running.
        If Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName).Length > 1 Then
            If bShowMsg Then MelneNor.MyMsgBox.Show($"Anwendung wird bereits ausgeführt!", MsgBoxStyle.SystemModal Or MsgBoxStyle.Information, Nothing)
            If bAppActivate Then
                Try
                    ' Activates the first other process with that name by its id; failures such as
                    ' a windowless process are ignored.
                    AppActivate(Array.Find(Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName), Function(p) p.Id <> Process.GetCurrentProcess.Id).Id)
                Catch ex As Exception
                End Try
            End If
            ' True tells Main to exit, whether or not the activation worked.
            Return True
        Else
            Return False
        End If
    End Function
End Class
