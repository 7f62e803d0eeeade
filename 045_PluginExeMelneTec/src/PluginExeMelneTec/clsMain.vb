' Runs the plugin: it loads the settings stores and resources, sets the culture, and stops if
' another process with the same name is running. It then fills any missing settings with defaults
' and saves them if they changed. Next it reads the command line and opens exactly one modal
' dialog, chosen by which arguments are present and owned by the host window handle. Finally it
' saves user settings and missing resource strings. Any exception ends the run with a message box.
Imports System.Threading

Namespace PluginExeMelneTec
Public Class clsMain
    ''' <summary>
    ''' The decimal separator choice that InitCulture reads from StACam; ndsDefault keeps the
    ''' separators of the chosen culture.
    ''' </summary>
    Private Enum enumNumberDecimalSeparator
        ndsDefault
        ndsDot
        ndsComma
    End Enum


    ''' <summary>
    ''' The host window handle from the "hwnd" argument; it stays IntPtr.Zero when that argument is
    ''' absent and is wrapped as the owner of every dialog.
    ''' </summary>
    Private Shared _Hwnd As IntPtr = IntPtr.Zero
    Private Shared _Command As String = ""
    ''' <summary>
    ''' This is the value of the "cmd" argument; it starts as an empty string, so _Cmd.ToLower never
    ''' runs on Nothing when the argument is absent.
    ''' </summary>
    Private Shared _Cmd As String = ""

    '** params: 
    '** hwnd
    '** cmd=Settings
    '** f = Xls-Datei
    '** t = table


    Shared Sub Main()
        ' If anything in this block throws, control jumps to the message box, and StU.Save and
        ' SaveMissingStrResources are skipped.
        Try
            '* Init Settings
            StACam = New MelneNorSettings.MelneNorSettings(EvteVik.AllUserSettingsFileCam)
            InitCulture()
            clsGlobal.LayoutSave = CBool(clsGlobal.StACam("LayoutSave", True))
            StA = New MelneNorSettings.MelneNorSettings(EvteVik.AllUserSettingsFile)
            StU = New MelneNorSettings.MelneNorSettings(EvteVik.UserSettingsFile)
            Rm = New MelneNorResources.MelneNorResourceManager(EvteVik.AsmName & ".Resources", EvteVik.ResDir, False)
            GalbeVex.LocalizedGlobal.RmE = Rm

            '* Test
            If AppPrevInstance() Then
                Application.Exit()
                Exit Sub
            End If
            '* InitSettings
            Settings = New clsAllUserSettings(clsGlobal.StA)
            If IsNothing(Settings.DirTpl) Then Settings.DirTpl = "$(ComDocsAppPath)\PluginExeMelneTec"
            If IsNothing(Settings.FileTpl) Then Settings.FileTpl = "$(ComDocsAppPath)\PluginExeMelneTec\CamEdTpl.xml"
            If IsNothing(Settings.FileUid) Then Settings.FileUid = "$(ComDocsAppPath)\PluginExeMelneTec\CamEdUid.xml"
            If IsNothing(Settings.FileStatus) Then Settings.FileStatus = "$(ComDocsAppPath)\PluginExeMelneTec\Status.xml"
            If IsNothing(Settings.DcCnn) Then Settings.DcCnn = EvteVik.PathReplacePlaceholder("Auftragsplanung.mdb |MicrosoftAccess|System.Data.OleDb|Provider=Microsoft.Jet.OLEDB.4.0;Data Source=$(ComDocsAppPath)\PluginExeMelneTec\Sample\Db\Auftragsplanung.mdb")
            If IsNothing(Settings.DcCnnExtern) Then Settings.DcCnnExtern = EvteVik.PathReplacePlaceholder("Auftragsplanung.mdb |MicrosoftAccess|System.Data.OleDb|Provider=Microsoft.Jet.OLEDB.4.0;Data Source=$(ComDocsAppPath)\PluginExeMelneTec\Sample\Db\Auftragsplanung.mdb")
            If IsNothing(Settings.FileEdt) Then Settings.FileEdt = "$(ComDocsAppPath)\PluginExeMelneTec\CamEdEdt.xml"
            If IsNothing(Settings.ColumnExternal) Then Settings.ColumnExternal = "CompanyName"
            If IsNothing(Settings.ColumnInternal) Then Settings.ColumnInternal = "NAME"
            If IsNothing(Settings.CamEmail01) Then Settings.CamEmail01 = "Adresstext"
            If IsNothing(Settings.CamEmail02) Then Settings.CamEmail02 = "Text09"
            If IsNothing(Settings.CamEmail03) Then Settings.CamEmail03 = "Text10"
            If IsNothing(Settings.CaqSubDir) Then Settings.CaqSubDir = "Schriftverkehr"
            If IsNothing(Settings.CaqFilter) Then Settings.CaqFilter = "Filename"
            If IsNothing(Settings.CaqFileNo) Then Settings.CaqFileNo = "00"
            If IsNothing(Settings.CaqFilename) Then Settings.CaqFilename = "[FileName]_[FileNo].xlsx"
            If IsNothing(Settings.CaqFilenameTotalWidth) Then Settings.CaqFilenameTotalWidth = 9
            ' A stored width of zero is treated like a missing one, so in both cases the width
            ' ends up as 9.
            If Settings.CaqFilenameTotalWidth = 0 Then Settings.CaqFilenameTotalWidth = 9
            If IsNothing(Settings.CaqDirSubJob) Then Settings.CaqDirSubJob = ""
            If IsNothing(Settings.CaqDirSubNc) Then Settings.CaqDirSubNc = ""
            If IsNothing(Settings.CaqHtmlTpl) Then Settings.CaqHtmlTpl = ""
            If IsNothing(Settings.SmtpDirTpl) Then Settings.SmtpDirTpl = "$(ComDocsAppPath)\PluginExeMelneTec"
            If IsNothing(Settings.SmtpEmailFrom) Then Settings.SmtpEmailFrom = "info@company.example"
            If IsNothing(Settings.SmtpOrderFromCamFld) Then Settings.SmtpOrderFromCamFld = "Projectname"
            If IsNothing(Settings.SmtpOrdernumberFromCamFld) Then Settings.SmtpOrdernumberFromCamFld = "Ordernumber"
            If IsNothing(Settings.SmtpEmailTo) Then Settings.SmtpEmailTo = "SmtpAddress"
            If IsNothing(Settings.SmtpEmailsFromCamFld) Then Settings.SmtpEmailsFromCamFld = "NestComment"
            If IsNothing(Settings.SmtpStatusToCamFld) Then Settings.SmtpStatusToCamFld = "NestStatus"
            If IsNothing(Settings.SmtpMemoToCamFld) Then Settings.SmtpMemoToCamFld = "DataComment"
            If IsNothing(Settings.SmtpSendMode) Then Settings.SmtpSendMode = 1
            If IsNothing(Settings.OrdSubDir) Then Settings.OrdSubDir = "Schriftverkehr"
            If IsNothing(Settings.TntDir) Then Settings.TntDir = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ProgramFilesX86), "Speedbooking")
            If IsNothing(Settings.TntFilePdf) Then Settings.TntFilePdf = "$(ComDocsAppPath)\PluginExeMelneTec\Sample\SCAN\TNT.pdf"
            If IsNothing(Settings.TntKdNr) Then Settings.TntKdNr = "TNT-KdNr"
            If IsNothing(Settings.ScanDir) Then Settings.ScanDir = "$(ComDocsAppPath)\PluginExeMelneTec\Sample\SCAN"
            If IsNothing(Settings.ScanSearchPattern) Then Settings.ScanSearchPattern = "*.pdf"
            If IsNothing(Settings.ScanDlgMode) Then Settings.ScanDlgMode = 0

            ' Settings are written back only when some assignment above marked them as changed.
            If Settings.SettingsChanged Then
                Settings.SaveSettings()
            End If

            IsOutlookX64 = CheckIsOutlookX64()

            ' Command() returns the arguments after the executable name; GetCommandLineArgs turns
            ' them into a key lookup used by ContainsKey below.
            _Command = Command()
            Dim argh = MelneNor.Common.GetCommandLineArgs(_Command)
            If argh.ContainsKey("hwnd") Then
                ' The handle text is converted to Long and stored in _Hwnd.
                _Hwnd = CType(argh("hwnd"), Long)
            End If

            If argh.ContainsKey("cmd") Then
                _Cmd = argh("cmd")
            End If

            '** Settings
            If _Cmd.ToLower = "settings" Then
                ' The settings dialog opens only when the entered text equals AdminPassword(); on
                ' any other input, or on cancel, nothing opens.
                If InputBox("Kennwort:", "", "") = clsGlobal.AdminPassword() Then
                    Dim frm As New dlgSettings
                    frm.ShowDialog(New MelneNor.WindowWrapper(_Hwnd))
                    frm.Dispose()
                End If
            Else
                ' A missing "f" argument or a nonexistent file leaves Main without a dialog, and
                ' the saves at the end are skipped.
                If Not argh.ContainsKey("f") Then Exit Sub
                ' Quotes are stripped so that a quoted path still passes the File.Exists check.
                Dim fName = argh("f").Replace("""", "")
                If Not IO.File.Exists(fName) Then Exit Sub
                ' Dialogs are chosen in this order: t, then tnt, then scan, then outlook, and
                ' otherwise the spreadsheet dialog. For example, if both "t" and "tnt" are given,
                ' only dlgSmtp opens.
                If argh.ContainsKey("t") Then
                    Dim tableName = argh("t")
                    Dim groupName As String = ""
                    ' The group argument is optional; dlgSmtp receives an empty string when it is
                    ' absent.
                    If argh.ContainsKey("g") Then
                        groupName = argh("g")
                    End If
                    Dim frm As New dlgSmtp(fName, tableName, groupName)
                    frm.ShowDialog(New MelneNor.WindowWrapper(_Hwnd))
                    frm.Dispose()
                Else 'TNT
                    If argh.ContainsKey("tnt") Then
                        Dim frm As New dlgTnt(fName)
                        frm.ShowDialog(New MelneNor.WindowWrapper(_Hwnd))
                        frm.Dispose()
                    Else
                        If argh.ContainsKey("scan") Then
                            Dim frm As New dlgScan(fName)
                            frm.ShowDialog(New MelneNor.WindowWrapper(_Hwnd))
                            frm.Dispose()
                        Else
                            If argh.ContainsKey("outlook") Then
                                Dim frm As New dlgOutlook(fName)
                                ' The presence of "add" alone sets the flag; its value is ignored.
                                If argh.ContainsKey("add") Then
                                    frm.Add = True
                                End If
                                frm.ShowDialog(New MelneNor.WindowWrapper(_Hwnd))
                                frm.Dispose()
                                frm = Nothing
                            Else
                                Dim frm As New dlgXls(fName)
                                frm.ShowDialog(New MelneNor.WindowWrapper(_Hwnd))
                                frm.Dispose()
                            End If
                        End If
                    End If

                End If
            End If

            ' This step is reached only after a dialog, or the password prompt, has finished
            ' without an exception.
            StU.Save()
            Rm.SaveMissingStrResources()

        Catch ex As Exception
            MsgBox(ex.ToString, vbCritical Or vbSystemModal)
        End Try

    End Sub

    Private Shared Sub InitCulture()
        Try

            ' The language comes from StACam and defaults to the current culture's two-letter
            ' name. GetCultureInfo returns a read-only culture, so it is cloned before
            ' NumberFormat is changed.
            Dim ci As Globalization.CultureInfo = Globalization.CultureInfo.GetCultureInfo(StACam("ApplicationLanguage", Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName))
            Dim cil = CType(ci.Clone, Globalization.CultureInfo)
            ' Each explicit choice also swaps the group separator, so the decimal and group
            ' separators never end up the same.
            Select Case CType(StACam("ApplicationNumberDecimalSeparator", enumNumberDecimalSeparator.ndsDefault), enumNumberDecimalSeparator)
                Case enumNumberDecimalSeparator.ndsDot
                    cil.NumberFormat.NumberDecimalSeparator = "."
                    cil.NumberFormat.NumberGroupSeparator = ","
                Case enumNumberDecimalSeparator.ndsComma
                    cil.NumberFormat.NumberDecimalSeparator = ","
                    cil.NumberFormat.NumberGroupSeparator = "."
            End Select
            ' The culture is applied to the current thread, to the defaults for threads created
            ' later, and to the WinForms Application.
            Thread.CurrentThread.CurrentCulture = cil
            Thread.CurrentThread.CurrentUICulture = cil
            Globalization.CultureInfo.DefaultThreadCurrentCulture = cil
            Globalization.CultureInfo.DefaultThreadCurrentUICulture = cil
            Application.CurrentCulture = cil

        Catch ex As Exception
            MsgBox(ex.ToString, vbCritical Or vbSystemModal)
        End Try
    End Sub

#Region "AppInstanz"
    Private Shared Function AppPrevInstance(Optional bShowMsg As Boolean = True, Optional bAppActivate As Boolean = True) As Boolean
        ' The process list includes the current process, so a count above 1 means another copy
        ' with the same name is running.
        If Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName).Length > 1 Then
            If bShowMsg Then MelneNor.MyMsgBox.Show("Anwendung wird bereits ausgeführt!", CType(vbInformation + vbSystemModal, MsgBoxStyle), Nothing)
            If bAppActivate Then
                Try
                    ' Only the first process whose Id differs is activated; any activation error
                    ' is swallowed, so the function still returns True.
                    For Each p In Process.GetProcessesByName(Process.GetCurrentProcess.ProcessName)
                        If p.Id <> Process.GetCurrentProcess.Id Then AppActivate(p.Id) : Exit For
                    Next
                Catch ex As Exception
                End Try
            End If
            AppPrevInstance = True
        Else
            AppPrevInstance = False
        End If
    End Function
#End Region

End Class
End Namespace
