' Runs as a helper process that other code starts with command-line arguments. It loads the
' settings stores, sets the culture, reads key/value arguments and hands the "file" path to the
' Open method of the handler named by "cmd". The "xml" argument stays in a shared field, so
' handlers can later call GetDr or GetDs to read job data from that XML file. StU is saved once,
' after the handler returns; any exception instead shows a system-modal error box, and StU is then
' not saved.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Threading
Imports System.IO
Imports MelneNor.Common

Public Class clsMain

    Private Enum enumNumberDecimalSeparator
        ndsDefault = 0
        ndsDot = 1
        ndsComma = 2
    End Enum

    Private Shared _Hwnd As IntPtr = IntPtr.Zero
    Private Shared _Command As String = ""
    Private Shared _Cmd As String = ""
    Public Shared _xml As String = ""

    <STAThread>
    Public Shared Sub Main()
        Try
            clsGlobal.StACam = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFileCam())
            ' InitCulture reads its language and separator settings from StACam, so it must come
            ' after StACam is created and before the other stores and resources are loaded.
            InitCulture()

            clsGlobal.LayoutSave = CBool(clsGlobal.StACam("LayoutSave", True))

            clsGlobal.StA = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFile())
            clsGlobal.StU = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.UserSettingsFile())
            clsGlobal.Rm = New MelneNorResources.MelneNorResourceManager(EvteVik.EvteVik.AsmName() & ".Resources", EvteVik.EvteVik.ResDir(), False)
            GalbeVex.LocalizedGlobal.RmE = clsGlobal.Rm
            clsAllUserSettings.SettingsDefault(clsGlobal.StA)
            clsGlobal.Country = CStr(clsGlobal.StACam("Country", "049"))
            ' The raw argument text after the program name is turned into a dictionary, and the
            ' branches below look up keys such as "hwnd", "cmd", "xml" and "file" in it.
            _Command = Command()
            Dim cmdArgs As Dictionary(Of String, String) = MelneNor.Common.GetCommandLineArgs(_Command)
            Dim strFile As String = ""

            If cmdArgs.ContainsKey("hwnd") = True Then
                ' The handle arrives as decimal text; CLng throws on anything non-numeric, which
                ' ends the run in the Catch. It later owns the settings and PDF dialogs.
                _Hwnd = CType(CLng(cmdArgs("hwnd")), IntPtr)
            End If
            If cmdArgs.ContainsKey("cmd") = True Then
                _Cmd = cmdArgs("cmd")
            End If
            If cmdArgs.ContainsKey("xml") = True Then
                ' Quote characters are removed from each path-like value, so a quoted path with
                ' spaces reaches the handlers bare.
                _xml = cmdArgs("xml").Replace("""", "")
            End If
            If cmdArgs.ContainsKey("file") = True Then
                strFile = cmdArgs("file").Replace("""", "")
            End If

            ' The command is compared in lower case, so "Excel" and "EXCEL" both match; a missing
            ' or unknown cmd matches no branch, and only StU is saved.
            If _Cmd.ToLower = "settings" Then
                Dim frmSettings As New dlgSettings
                frmSettings.ShowDialog(New MelneNor.WindowWrapper(_Hwnd))
            ElseIf _Cmd.ToLower = "word" Then
                clsWord.Open(strFile)
            ElseIf _Cmd.ToLower = "excel" Then
                If cmdArgs.ContainsKey("xlaccessmode") = True Then
                    Dim strXlAccessMode As String = cmdArgs("xlaccessmode").Replace("""", "")
                    clsExcel.SetXlAccessMode(strXlAccessMode)
                End If
                If cmdArgs.ContainsKey("ZipFile") = True Then
                    clsExcel._ZipFile = cmdArgs("ZipFile").Replace("""", "")
                End If
                If cmdArgs.ContainsKey("TplFile") = True Then
                    clsExcel._TplFile = cmdArgs("TplFile").Replace("""", "")
                End If
                If cmdArgs.ContainsKey("Mode") = True Then
                    ' Val reads the leading number and ignores the rest, so "2x" gives 2 and
                    ' non-numeric text gives 0.
                    clsExcel._Mode = Val(cmdArgs("Mode").Replace("""", ""))
                End If
                If cmdArgs.ContainsKey("Printer") = True Then
                    clsExcel._Printer = cmdArgs("Printer").Replace("""", "")
                End If
                If cmdArgs.ContainsKey("Close") = True Then
                    ' Close is a flag: its presence alone sets _Close, whatever value follows it.
                    clsExcel._Close = True
                End If
                clsExcel.Open(strFile)
            ElseIf _Cmd.ToLower = "acad" Then
                clsAcad.Open(strFile)

            ElseIf _Cmd.ToLower = "inventor" Then
                clsInventor.Open(strFile)

            ElseIf _Cmd.ToLower = "sldworks" Then
                clsSldWorks.Open(strFile)

            ElseIf _Cmd.ToLower = "topsolid" Then
                clsTopSolid.Open(strFile)

            ElseIf _Cmd.ToLower = "solidedge" Then
                clsSolidEdge.Open(strFile)

            ElseIf _Cmd.ToLower = "outlook" Then
                clsOutlook.Open(strFile)

            ElseIf _Cmd.ToLower = "pdf" Then
                ' A .pdf path is filled from job data, using the optional "tpl" template, and the
                ' mere presence of "cfg" asks for the settings view; any other extension is
                ' converted to PDF instead.
                If strFile.EndsWith(".pdf", StringComparison.CurrentCultureIgnoreCase) = True Then
                    Dim strPdfTemplate As String = String.Empty
                    If cmdArgs.ContainsKey("tpl") = True Then
                        strPdfTemplate = cmdArgs("tpl").Replace("""", "")
                    End If
                    clsPdf.Open(strPdfTemplate, strFile, _Hwnd, cmdArgs.ContainsKey("cfg"))
                Else
                    clsPdf.Convert(strFile)
                End If
            End If
            clsGlobal.StU.Save()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
        End Try
   End Sub

    ''' <summary>
    ''' Returns Nothing when the file does not exist, which includes the case where no xml argument
    ''' was given and _xml is still empty. AcceptChanges marks the loaded rows as unchanged.
    ''' </summary>
    Private Shared Function GetDsCamInfo(ByVal xmlCamInfo As String) As DataSet
        If File.Exists(xmlCamInfo) = True Then
            Dim ds As New DataSet("CamInfo")
            ds.ReadXml(xmlCamInfo)
            ds.AcceptChanges()
            Return ds
        End If
        Return Nothing
    End Function


    ''' <summary>
    ''' Rereads the XML file on each call and returns the first NCDATA row, or Nothing when the
    ''' file, the table or any row is missing.
    ''' </summary>
    Public Shared Function GetDr() As DataRow
        Dim ds As DataSet = GetDsCamInfo(_xml)
        If IsNothing(ds) = True OrElse ds.Tables.Contains("NCDATA") = False OrElse ds.Tables("NCDATA").Rows.Count = 0 Then
            Return Nothing
        End If
        Return ds.Tables("NCDATA").Rows(0)
    End Function

    Public Shared Function GetDs() As DataSet
        Return GetDsCamInfo(_xml)
    End Function

    Private Shared Sub InitCulture()
        Try
            ' The language defaults to the current culture's two-letter name. GetCultureInfo
            ' returns a read-only culture, so Clone is needed before NumberFormat can be changed
            ' below.
            Dim thCulture As CultureInfo = CType(CultureInfo.GetCultureInfo(clsGlobal.StACam("ApplicationLanguage", CultureInfo.CurrentCulture.TwoLetterISOLanguageName)), CultureInfo).Clone
            ' 1 gives a dot decimal and comma grouping, 2 the reverse; 0 and any other value keep
            ' the culture's own separators.
            Dim nNumberDecimalSeparator As enumNumberDecimalSeparator = CInt(clsGlobal.StACam("ApplicationNumberDecimalSeparator", enumNumberDecimalSeparator.ndsDefault))
            If nNumberDecimalSeparator = enumNumberDecimalSeparator.ndsDot Then
                thCulture.NumberFormat.NumberDecimalSeparator = "."
                thCulture.NumberFormat.NumberGroupSeparator = ","
            ElseIf nNumberDecimalSeparator = enumNumberDecimalSeparator.ndsComma Then
                thCulture.NumberFormat.NumberDecimalSeparator = ","
                thCulture.NumberFormat.NumberGroupSeparator = "."
            End If

            ' The culture is set on this thread, as the default for new threads and for Windows
            ' Forms, so parsing and formatting follow it everywhere in the process.
            Threading.Thread.CurrentThread.CurrentCulture = thCulture
            Threading.Thread.CurrentThread.CurrentUICulture = thCulture
            CultureInfo.DefaultThreadCurrentCulture = thCulture
            CultureInfo.DefaultThreadCurrentUICulture = thCulture
            System.Windows.Forms.Application.CurrentCulture = thCulture
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
        End Try
    End Sub

End Class
