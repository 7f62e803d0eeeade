' Opens or creates a CAD document for one NC file in an external CAD executable, then records who
' edited it in the NCDATA database table. On load a 100 ms timer defers Run until the form is
' shown. Run reads arguments from _args and settings, and checks the CamInfo and target files. If
' the document does not exist, it asks for an import model or a template, then loads the database
' rows and hands the chosen files to BackgroundWorker1. DoWork calls HyperCadSDocOpen, which
' writes a script, starts the executable, waits for the document window and then calls DataUpdate.
' Status text from both threads goes through BgwReportProgress.
Option Explicit On
Option Strict On

Imports System.Data.Common
Imports System.Text
Imports System.Threading
Imports MelneNor
Imports JalleLia
Imports BrariTro
Imports EvteVik
Imports MelneNorSettings

Public Class dlgOpticam


#Region "declarations"
    ''' <summary>
    ''' Arguments handed in by the caller. Run reads only the keys "hwnd", "cmd", "info", "file" and
    ''' "projectdir", and any missing key leaves the matching field at its default.
    ''' </summary>
    Public _args As Dictionary(Of String, String)
    Private _Hwnd As IntPtr = System.IntPtr.Zero
    Private _Command As String = ""
    Private _Cmd As String = ""
    Private _Config As String = ""
    Private _CamInfo As String = ""
    Private _HyperCadS As String = ""
    Private _TemplatePath As String = ""
    ''' <summary>
    ''' Polling pause in milliseconds used by Sleep between process and window checks. Run clamps it
    ''' so that a setting of 0 or 60000 becomes 100, while 250 stays 250.
    ''' </summary>
    Private _hmWt As Integer = 0
    Private _ProjectDir As String = ""
    ''' <summary>
    ''' Read from the hmDocUseProjects setting. Run turns an empty value back into "1".
    ''' </summary>
    Private _UseProjects As String = "1"
    Private _File As String = ""
    Private _Extension As String = ""
    Private _Filename As String = ""
    ''' <summary>
    ''' Main window handle of the process whose title matched the document. HmAppActivate sets it.
    ''' </summary>
    Private _hmAppHwnd As IntPtr = System.IntPtr.Zero
    Private _ShowProtocol As Integer = 0
    ''' <summary>
    ''' CamInfo XML loaded by GetDsCamInfo. Run reads only the first row of its NcData table.
    ''' </summary>
    Private _dsCamInfo As DataSet = Nothing
    Private _ImportExtension As String = ""
    ''' <summary>
    ''' Replaced with a new builder on every HyperCadSDocOpen call.
    ''' </summary>
    Private _sb As StringBuilder
    ''' <summary>
    ''' Filled by DataLoad with the MACHINE and NCDATA tables. Run later uses the first NCDATA row
    ''' as the source of $(Column) placeholder values.
    ''' </summary>
    Private _DsNcData As DsNcData
#End Region ' SEC:0#002 Programm Logik 

    ''' <summary>
    ''' Refuses to close while the worker is running. The form closes later through
    ''' RunWorkerCompleted, when IsBusy is already False.
    ''' </summary>
    Private Sub dlgOpticam_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            If BackgroundWorker1.IsBusy Then
                e.Cancel = True
                Status(clsGlobal.RmI.GetString("msg_hyperCAD_Cancel", "Aktion abgebrochen!"))
                BackgroundWorker1.Abort()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Formular laden und Timer starten
    ''' </summary>
    Private Sub dlgOpticam_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try
            ' Icon des Anwendungsformular
            Me.Icon = My.Resources.icPlugin
            ' Anzeige des Anwendungsformular
            Me.Text = clsGlobal.RmI.GetString(Me.Name & "_Text", "CAMMAN - hyperCADS - [{0}]", {""})
            ' BackgroundWorker
            With BackgroundWorker1
                ' ReportProgress throws unless this is True, and BgwReportProgress relies on it
                ' for status text from the worker thread.
                .WorkerReportsProgress = True
                .WorkerSupportsCancellation = True
            End With
            ' Timer
            With Timer1
                .Stop()
                ' The short delay lets Load finish and the form appear before Run shows dialogs or
                ' status text with this form as owner.
                .Interval = 100
                .Start()
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick

        Try
            ' Timer
            Timer1.Stop()

            ' False means Run stopped early or hit an error, so the form closes here. True means
            ' the worker was started, and closing is then left to RunWorkerCompleted.
            If Not Me.Run() Then
                Me.Status(clsGlobal.RmI.GetString("msg_hyperCAD_Ready", "fertig ..."))
                Me.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub

#Region "Functions"

    ''' <summary>
    ''' Anwendung starten
    ''' </summary>
    Public Function Run() As Boolean
        ' Every early exit returns False so that Timer1_Tick closes the form. Any exception is
        ' shown and also gives False.
        Try

            Status(clsGlobal.RmI.GetString("msg_hyperCAD_Start", "start ..."))
            With Me._args

                If .ContainsKey("hwnd") Then
                    ' The handle arrives as decimal text. Non-numeric text makes CLng throw, which
                    ' ends Run through its catch block.
                    Me._Hwnd = CType(CLng(.Item("hwnd")), IntPtr)
                End If

                If .ContainsKey("cmd") Then
                    Me._Cmd = .Item("cmd")
                End If

                If .ContainsKey("info") Then
                    Me._CamInfo = .Item("info")
                End If
                ' Projekt Information Datei als Parameter fehlt
                If Me._CamInfo.Length = 0 Then
                    ' Without an "info" argument, CamInfo.xml in the temp directory is used
                    ' instead.
                    Me._CamInfo = PathCombine(TmpDir, "CamInfo.xml")
                End If
                ' Projekt Information Datei
                Me._CamInfo = Me._CamInfo.Replace(ControlChars.Quote, "")
                ' Quotes are removed first, so a quoted path like "C:\a b\CamInfo.xml" is still
                ' found.
                If Me._CamInfo.Length = 0 OrElse Not IO.File.Exists(Me._CamInfo) Then
                    MyMsgBox.Show(clsGlobal.RmI.GetString("MSG_CamInfoIsMissing", "CamInfo: '{0}' existiert nicht!", {Me._CamInfo}), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
                    Return False
                End If
                Me.GetDsCamInfo(Me._Config)
                ' Hyper Cad 
                Me._HyperCadS = CStr(clsGlobal.StA("hmPath", ""))
                Me._TemplatePath = CStr(clsGlobal.StA("hmTemplatePath", ""))
                Me._ShowProtocol = CInt(clsGlobal.StA("hmShowProtocol", 0))
                Me._ImportExtension = CStr(clsGlobal.StA("hmImportExtension", ""))
                Me._hmWt = CInt(clsGlobal.StA("hmWt", 100))

                ' Clamps the poll pause to 1..59999 ms. Values outside that range fall back to
                ' 100.
                If _hmWt <= 0 Or 60000 <= _hmWt Then
                    _hmWt = 100
                End If
                
                Me._HyperCadS = PathReplacePlaceholder(Me._HyperCadS)
                ' PathReplacePlaceholder runs first so placeholders inside the setting are
                ' resolved. If the setting is empty or the file is missing, the executable path
                ' comes from the registry lookup instead.
                If Me._HyperCadS.Length = 0 OrElse Not IO.File.Exists(Me._HyperCadS) Then
                    Me._HyperCadS = clsReg.GetHyperCadS()
                End If
                Me._TemplatePath = PathReplacePlaceholder(Me._TemplatePath)
                ' Datei 
                If .ContainsKey("file") Then
                    Me._File = .Item("file")
                End If
                _File = _File.Replace(ControlChars.Quote, "")
                ' Without a target file nothing else can happen, so Run stops here.
                If _File.Length = 0 Then
                    MyMsgBox.Show(clsGlobal.RmI.GetString("MSG_FileIsMissing", "Datei: '{0}' fehlt!", {Me._File}), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
                    Return False
                End If

                ' Überschrift
                Me.Text = clsGlobal.RmI.GetString(Me.Name & "_Text", "CAMMAN - hyperCADS - [{0}]", {Me._File})

                '------------------------------------------------------------------------------------
                Me.Status(clsGlobal.RmI.GetString("msg_hyperCAD_open", "öffne {0} ...", {Me._File}))
                ' Dateierweiterung
                Me._Extension = IO.Path.GetExtension(Me._File)
                ' Projekt Verzeichnis
                Me._ProjectDir = CStr(clsGlobal.StA("hmDocProjectDir", ""))
                ' The default is the integer 1, which CStr turns into "1".
                Me._UseProjects = CStr(clsGlobal.StA("hmDocUseProjects", 1))

                ' The key is looked up in lower case only, so the caller must pass it as
                ' "projectdir", or the dictionary must compare keys case-insensitively.
                If .ContainsKey("ProjectDir".ToLower) Then
                    Me._ProjectDir = .Item("ProjectDir".ToLower).Trim.Replace(ControlChars.Quote, "")

                End If
                Me._ProjectDir = PathReplacePlaceholder(Me._ProjectDir)

                ' Without any project directory, the folder of the target file is used. The import
                ' dialog then searches there.
                If Me._ProjectDir.Length = 0 Then
                    Me._ProjectDir = IO.Path.GetDirectoryName(_File)
                End If

                If _UseProjects.Length = 0 Then
                    _UseProjects = "1"
                End If
                Dim strTplXml As String = ""
                Dim strTplFile As String = ""
                Dim strImportFile As String = ""

                ' A source is chosen only when the target document does not exist yet. An import
                ' model is offered first, and a template only if no import file was picked.
                If Not IO.File.Exists(_File) Then

                    Me.Status(clsGlobal.RmI.GetString("msg_hyperCAD_CAD", "CAD-Datei wählen ..."))
                    ' CAD-Datei wählen
                    If Me._ImportExtension.Length > 0 Then
                        ' The import dialog appears only if _ImportExtension is set and the
                        ' project directory holds at least one matching file.
                        If GetFileListSearchPatternLike(Me._ProjectDir, -1, enumFileSearchMode.Allways, "*.*", Me._ImportExtension).Count > 0 Then
                            Me.Status(clsGlobal.RmI.GetString("msg_hyperCAD_Import", "Modell laden ..."))
                            Dim dlg As New OpenFileDialog
                            dlg.Title = clsGlobal.RmI.GetString("msg_hyperCAD_Import", "Modell laden ...")
                            dlg.InitialDirectory = Me._ProjectDir
                            ' The extension setting serves as both label and pattern, so "*.stp"
                            ' gives "Import Datei (*.stp)|*.stp".
                            dlg.Filter = String.Format("Import Datei ({0})|{0}", Me._ImportExtension)
                            dlg.CheckFileExists = True

                            dlg.FileName = String.Empty

                            If dlg.ShowDialog(Me) = DialogResult.OK Then
                                strImportFile = dlg.FileName
                            End If
                            dlg = Nothing
                        End If
                    End If
                    If strImportFile.Length = 0 Then
                        Me.Status(clsGlobal.RmI.GetString("msg_hyperCAD_Template", "Vorlage wählen ..."))
                        ' GetTemplatelistXml returns a path to a template list file, or an empty
                        ' string. When it is empty, a plain file dialog picks the template instead
                        ' of dlgTemplatelist.
                        strTplXml = GetTemplatelistXml()
                        If strTplXml.Length = 0 Then
                            Dim dlg As New OpenFileDialog
                            dlg.Title = clsGlobal.RmI.GetString("msg_hyperCAD_Template", "Vorlage wählen ...")
                            dlg.InitialDirectory = Me._TemplatePath
                            ' _Extension includes its dot, so ".xyz" gives the pattern
                            ' "*.xyz;*.xyzt". This accepts documents and their template variant.
                            dlg.Filter = String.Format("Vorlagedatei (*{0};*{0}t)|*{0};*{0}t", Me._Extension)
                            dlg.CheckFileExists = True

                            dlg.FileName = String.Empty

                            If dlg.ShowDialog(Me) = DialogResult.OK Then
                                ' The template is copied to the target path at once. Because _File
                                ' then exists, HyperCadSDocOpen loads it directly. strTplFile
                                ' keeps only the bare name.
                                IO.File.Copy(dlg.FileName, Me._File)
                                strTplFile = IO.Path.GetFileNameWithoutExtension(dlg.FileName)
                            End If
                            dlg = Nothing
                        Else
                            Dim dlg As New dlgTemplatelist
                            dlg._xmlTemplatelist = strTplXml
                            If dlg.ShowDialog(Me) = DialogResult.OK Then
                                ' The list dialog does not copy anything, so _File stays missing
                                ' and HyperCadSDocOpen builds the document from this template.
                                strTplFile = dlg._tplFilename

                            End If
                            dlg = Nothing
                        End If
                    End If
                End If
                Dim diLists As New Dictionary(Of String, String)

                ' The CamInfo file was checked above, so the Nothing that GetDsCamInfo returns for
                ' a missing file cannot occur here.
                Me._dsCamInfo = GetDsCamInfo(Me._CamInfo)
                Dim dtInfo As DataTable = Me._dsCamInfo.Tables("NcData")

                With dtInfo
                    ' Only the first row counts. If the Filename column is missing, _Filename
                    ' stays empty and later database lookups match on an empty name.
                    For Each dr As DataRow In .Rows
                        ' Dateiname
                        If Not .Columns.Contains("Filename") Then
                            Exit For
                        End If
                        Me._Filename = CStr(NZ(dr("Filename"), ""))
                        Exit For
                    Next
                End With
                dtInfo = Nothing

                ' DataLoad queries by _Filename, so it must run after the CamInfo row has been
                ' read.
                Me.DataLoad()

                Dim DocumentName As String = IO.Path.GetFileNameWithoutExtension(_File)


                ' The keys are copied first because changing entries while enumerating the
                ' dictionary's own Keys collection would throw.
                Dim lst As New List(Of String)(diLists.Keys)

                For Each key As String In lst
                    If diLists(key).IndexOf("$(DocumentName)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                        ' CompareMethod.Text replaces without regard to case. For a target file
                        ' "C:\p\A12.xyz", "out_$(documentname)" becomes "out_A12".
                        diLists(key) = Replace(diLists(key), "$(DocumentName)", DocumentName, , , CompareMethod.Text)
                    End If
                Next


                ' Only the first NCDATA row is used. Each column name becomes a $(Name)
                ' placeholder, replaced case-insensitively with that column's value, and DBNull
                ' turns into an empty string.
                With _DsNcData.Tables("NcData")
                    For Each dr As DataRow In .Rows
                        ' Dateiname
                        For Each dc As DataColumn In .Columns
                            For Each key As String In lst
                                If diLists(key).IndexOf("$(" & dc.ColumnName & ")", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                                    diLists(key) = Replace(diLists(key), "$(" & dc.ColumnName & ")", CStr(NZ(dr(dc.ColumnName), "")), , , CompareMethod.Text)
                                End If
                            Next
                        Next
                        Exit For
                    Next
                End With


                For Each key As String In lst
                    diLists(key) = diLists(key).Trim
                Next

                ' DoWork unpacks this list by position: 0 is the placeholder dictionary, 1 the
                ' template and 2 the import file.
                Dim obj As New List(Of Object)
                obj.Add(diLists)
                obj.Add(strTplFile)
                obj.Add(strImportFile)
                ' Returns at once, and Run then reports True. All further work and the final close
                ' happen through the worker's events.
                Me.BackgroundWorker1.RunWorkerAsync(obj)
            End With

            Return True
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only DBNull is replaced. Nothing and other values pass through unchanged.
    ''' </summary>
    Private Function NZ(Value As Object, DefaultValue As Object) As Object
        If IsDBNull(Value) Then
            Return DefaultValue
        End If
        Return Value
    End Function

    ''' <summary>
    ''' The schema is inferred from the XML. AcceptChanges marks all loaded rows as unchanged.
    ''' </summary>
    Private Function GetDsCamInfo(xmlCamInfo As String) As DataSet
        If IO.File.Exists(xmlCamInfo) Then
            Dim dsCamInfo As New DataSet("CamInfo")
            dsCamInfo.ReadXml(xmlCamInfo)
            dsCamInfo.AcceptChanges()
            Return dsCamInfo
        Else
            Return Nothing
        End If
    End Function

    Private Sub Sleep()
        ' Blocks the calling thread. It is called from the worker's polling loops, not from the UI
        ' thread.
        Thread.Sleep(_hmWt)
    End Sub
    ''' <summary>
    ''' setzt hyperCADS zum Vorgrund
    ''' </summary>
    Private Sub ApplicationActivate()
        ' Activates every running process whose name matches the executable's file name without
        ' extension.
        For Each p As Process In System.Diagnostics.Process.GetProcessesByName(IO.Path.GetFileNameWithoutExtension(Me._HyperCadS))
            Microsoft.VisualBasic.AppActivate(p.Id)
        Next
    End Sub

    ''' <summary>
    ''' Runs on the worker thread. It builds a script that loads or creates the document, starts the
    ''' executable with that script, and updates the database once the document window appears.
    ''' </summary>
    Private Sub HyperCadSDocOpen(ByRef dic As Dictionary(Of String, String), tplFile As String, cadFile As String)
        Try
            ' Vorlagedatei 
            Dim strFileLog As String = String.Empty
            Dim strFileJs As String = String.Empty
            _sb = New StringBuilder
            Dim fiDoc As Boolean = False
            Dim fiLog As Boolean = False
            Dim fiJs As Boolean = False
            Dim fiTpl As Boolean = False
            Dim fiCad As Boolean = False

            If Me._File.Length > 0 Then
                ' objekt
                fiDoc = IO.File.Exists(Me._File)

                ' If a running instance already shows this document, that window is brought
                ' forward and the method ends. No script is written and DataUpdate does not run.
                If HmAppActivate() Then
                    Return
                End If
                ' log datei 
                strFileLog = IO.Path.ChangeExtension(_File, ".log")
                ' java scrpt datei 
                strFileJs = IO.Path.ChangeExtension(_File, ".js")
            Else
                ' With no target file, the executable is only started, without arguments.
                GetHmApp("")
                Return
            End If

            ' dateien ueberpruefen
            If tplFile.Length > 0 Then
                fiTpl = IO.File.Exists(tplFile)
            End If
            If cadFile.Length > 0 Then
                fiCad = IO.File.Exists(cadFile)
            End If
            If strFileLog.Length > 0 Then
                fiLog = IO.File.Exists(strFileLog)
            End If
            If strFileJs.Length > 0 Then
                fiJs = IO.File.Exists(strFileJs)
            End If

            Dim sbJs As New StringBuilder

            sbJs.AppendLine("Main();")
            sbJs.AppendLine("function Main()")
            sbJs.AppendLine("{")
            ' Vorlagedatei
            sbJs.AppendLine(vbTab & String.Format("var hmc = '{0}';", _File.Replace("\", "\\").Replace("'", "\'")))
            ' An existing document is simply loaded. Otherwise an import file wins over a
            ' template, and both win over a new empty document.
            If fiDoc Then
                ' open Document
                sbJs.AppendLine(vbTab & "RunCommand('LoadDocument','load',hmc,'','','');")
            Else
                FileDirectoryCreate(_File)
                ' Each create branch loads its source, saves it under the target path, fits the
                ' view, closes it and reloads the saved file, so the session ends on the target
                ' document.
                If fiCad Then
                    ' create Document from csd
                    sbJs.AppendLine(vbTab & String.Format("var cad = '{0}';", cadFile.Replace("\", "\\").Replace("'", "\'")))
                    sbJs.AppendLine(vbTab & "RunCommand('LoadDocument','load',cad,'','','');")
                    sbJs.AppendLine(vbTab & "RunCommand('SaveDocument','saveas',hmc);")
                    sbJs.AppendLine(vbTab & "MainWindow.LaunchCommand('ViewFit');")
                    sbJs.AppendLine(vbTab & "RunCommand('CloseDocument');")
                    sbJs.AppendLine(vbTab & "RunCommand('LoadDocument','load',hmc,'','','');")
                ElseIf fiTpl Then
                    ' create Document from Template
                    sbJs.AppendLine(vbTab & String.Format("var tpl = '{0}';", tplFile.Replace("\", "\\")))
                    sbJs.AppendLine(vbTab & "RunCommand('LoadDocument','load',tpl,'','','');")
                    sbJs.AppendLine(vbTab & "RunCommand('SaveDocument','saveas',hmc);")
                    sbJs.AppendLine(vbTab & "MainWindow.LaunchCommand('ViewFit');")
                    sbJs.AppendLine(vbTab & "RunCommand('CloseDocument');")
                    sbJs.AppendLine(vbTab & "RunCommand('LoadDocument','load',hmc,'','','');")
                Else
                    ' create Document
                    sbJs.AppendLine(vbTab & "RunCommand('NewDocument');")
                    sbJs.AppendLine(vbTab & "RunCommand('SaveDocument','saveas',hmc);")
                    sbJs.AppendLine(vbTab & "MainWindow.LaunchCommand('ViewFit');")
                    sbJs.AppendLine(vbTab & "RunCommand('CloseDocument');")
                    sbJs.AppendLine(vbTab & "RunCommand('LoadDocument','load',hmc,'','','');")
                End If

            End If
            ' Dokument 

            sbJs.AppendLine("}")

            ' An old script from an earlier run is removed before the new one is written.
            If fiJs Then
                Dim delSkipSend As Boolean = True
                FileDelete(strFileJs, delSkipSend)
                fiJs = False
            End If
            IO.File.WriteAllText(strFileJs, sbJs.ToString)

            ' For example: -j "C:\p\A12.js" -f "C:\p\A12.log".
            Dim strArgs As String = String.Format("-j ""{0}"" -f ""{1}""", strFileJs, strFileLog)

            ' hyperCADS starten 
            If Me.GetHmApp(strArgs) Then
                'Daten Bearbeitung
                ' Status
                BgwReportProgress(1, clsGlobal.RmI.GetString("msg_hyperCAD_DataUpdate", "CAMMAN Daten aktualisieren"))
                Me.DataUpdate()
            End If

            ' Inside DoWork, IsBusy is still True, so this close is skipped there.
            ' RunWorkerCompleted closes the form instead.
            If Not Me.BackgroundWorker1.IsBusy Then
                ' Status
                Me.Status(clsGlobal.RmI.GetString("msg_hyperCAD_Ready", "fertig ..."))
                Me.Close()
            End If
        Catch ex As Exception
            ' Passes the error up to DoWork, whose handler shows the message.
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' With arguments, it starts the executable, waits for input idle and then polls until the
    ''' document window appears. Each wait has its own 50000 ms limit. Without arguments, it only
    ''' starts the process and waits for idle.
    ''' </summary>
    Public Function GetHmApp(args As String) As Boolean

        Dim bRunFound As Boolean = False

        Dim p As Process = Nothing
        Dim sw As Stopwatch = New Stopwatch

        If args.Length > 0 Then

            Dim strFileName As String = Me._HyperCadS
            Dim strDirectory As String = IO.Path.GetDirectoryName(Me._HyperCadS)
            Dim strSubLine As String = Me._File
            ' The stopwatch restarts for each wait, so each phase gets the full limit.
            Dim lngTimeOut As Long = 50000

            sw.Restart()

            Dim psi As ProcessStartInfo = New ProcessStartInfo(strFileName)
            psi.Arguments = args
            psi.WorkingDirectory = strDirectory

            BgwReportProgress(1, clsGlobal.RmI.GetString("msg_hyperCAD_hmAc_01", "starte Prozess {0} {1}", {psi.FileName, psi.Arguments}))
            p = Process.Start(psi)
            ' With no timeout, WaitForInputIdle blocks until the process is idle and then returns
            ' True. The timeout check runs only if it returns False.
            While Not p.WaitForInputIdle()
                If sw.ElapsedMilliseconds >= lngTimeOut Then
                    p.Dispose() : p = Nothing
                    Throw New Exception("Timeout by start process : '" & strFileName & "'!")
                End If
                BgwReportProgress(1, clsGlobal.RmI.GetString("msg_hyperCAD_hmAc_02", "warte seit {0} ms auf Prozess Leerlauf", {sw.ElapsedMilliseconds}))
                Sleep()
            End While
            sw.Stop()
            ' hyperCADS geladen
            ' Objekt 
            BgwReportProgress(1, clsGlobal.RmI.GetString("msg_hyperCAD_hmAc_03", "hole Objekt {0}", {"HMC-Document"}))
            sw.Restart()
            ' Polls for the document window, sleeping _hmWt ms before each check, until
            ' HmAppActivate finds it or the same 50000 ms have passed. Its True return is what
            ' lets DataUpdate run.
            While Not bRunFound
                If sw.ElapsedMilliseconds >= lngTimeOut Then
                    p.Dispose() : p = Nothing
                    Throw New Exception("Timeout by load document : '" & strSubLine & "'!")
                End If
                Sleep()
                BgwReportProgress(1, clsGlobal.RmI.GetString("msg_hyperCAD_hmAc_04", "warte seit {1} ms bis Objekt {0} bereit ist", {"HMC-Document", sw.ElapsedMilliseconds}))
                ' Success depends on the window title, not on the started process. A matching
                ' window in another instance also ends the loop.
                bRunFound = HmAppActivate()
            End While
            sw.Stop()
            p.Dispose() : p = Nothing

            Return bRunFound
        Else

            ' Only the process start is awaited. The document window is not checked, and the
            ' result is always True.
            Dim strFileName As String = Me._HyperCadS
            Dim strDirectory As String = IO.Path.GetDirectoryName(Me._HyperCadS)
            Dim strSubLine As String = Me._File
            Dim lngTimeOut As Long = 50000

            sw.Restart()

            Dim psi As ProcessStartInfo = New ProcessStartInfo(strFileName)
            psi.WorkingDirectory = strDirectory

            BgwReportProgress(1, clsGlobal.RmI.GetString("msg_hyperCAD_hmAc_01", "starte Prozess {0} {1}", {psi.FileName, psi.Arguments}))
            p = Process.Start(psi)
            While Not p.WaitForInputIdle()
                If sw.ElapsedMilliseconds >= lngTimeOut Then
                    p.Dispose() : p = Nothing
                    Throw New Exception("Timeout by start process : '" & strFileName & "'!")
                End If
                BgwReportProgress(1, clsGlobal.RmI.GetString("msg_hyperCAD_hmAc_02", "warte seit {0} ms auf Prozess Leerlauf", {sw.ElapsedMilliseconds}))
                Sleep()
            End While
            sw.Stop()
            p.Dispose() : p = Nothing
            Return True
        End If

    End Function

    ''' <summary>
    ''' Searches processes named "hmc" for a main window title containing the document's file name
    ''' followed by "]". For "C:\p\A12.xyz", titles with "\A12.xyz]" or "[A12.xyz]" match. The first
    ''' match is restored if minimized, brought to the foreground and reported as True.
    ''' </summary>
    Private Function HmAppActivate() As Boolean

        Dim strName As String = IO.Path.GetFileName(Me._File)

        For Each p As System.Diagnostics.Process In System.Diagnostics.Process.GetProcessesByName("hmc")
            If p.MainWindowTitle.IndexOf("\" & strName & "]", StringComparison.CurrentCultureIgnoreCase) > -1 _
                Or p.MainWindowTitle.IndexOf("[" & strName & "]", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                Me._hmAppHwnd = p.MainWindowHandle

                If NativeMethods.IsWindowMinimized(p.MainWindowHandle) Then
                    NativeMethods.ShowWindowAsync(p.MainWindowHandle, NativeMethods.SW_SHOWNORMAL)
                End If

                NativeMethods.ForceForeground(CInt(p.MainWindowHandle))

                Try

                    ' A failing AppActivate is only reported as status text. The window still
                    ' counts as found.
                    Microsoft.VisualBasic.AppActivate(p.Id)
                Catch ex As Exception
                    BgwReportProgress(1, ex.Message)
                End Try
                Return True
            End If

        Next
        Return False
    End Function
    ''' <summary>
    ''' Daten aktualisieren
    ''' </summary>
    Private Sub DataUpdate()
        Try

            Dim strCnn As String = CStr(clsGlobal.StACam("DcCnn", ""))
            Dim DbLib As New BrariTro.BrariTroCls(strCnn)
            DbLib.Init()
            Dim db As DbConnection = DbLib.Pf.CreateConnection
            db.ConnectionString = DbLib.CnnStr

            Dim strStatement As String = ""
            Dim cmd As DbCommand = Nothing
            Dim trans As DbTransaction = Nothing

            If db.State = ConnectionState.Closed Then
                db.Open()
            End If

            strStatement = "UPDATE NCDATA SET programmer = @programmer, lasteditdate=@lasteditdate WHERE filename = @filename"
            cmd = db.CreateCommand
            cmd.CommandText = strStatement

            cmd.Parameters.Add(clsDbPf.CreateParameter(cmd, "@programmer", DbType.String, 50, Username))
            ' The time is taken when the parameter is built and passed through
            ' clsDbPf.GetDateTime.
            cmd.Parameters.Add(clsDbPf.CreateParameter(cmd, "@lasteditdate", DbType.DateTime, clsDbPf.GetDateTime(Now)))
            cmd.Parameters.Add(clsDbPf.CreateParameter(cmd, "@filename", DbType.String, 225, Me._Filename))

            clsDbPf.CommandFix(cmd)

            ' On failure the transaction is rolled back and the error goes to the outer handler.
            ' The Finally block disposes the command and the connection in both cases.
            trans = db.BeginTransaction
            cmd.Transaction = trans
            Try
                cmd.ExecuteNonQuery()
                trans.Commit()
            Catch ex As Exception
                trans.Rollback()
                Throw
            Finally
                cmd.Dispose()
                db.Dispose()
            End Try
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
        End Try

    End Sub

    ''' <summary>
    ''' Loads the MACHINE rows used by this NC file and the NCDATA rows for it. It then replaces the
    ''' non-empty directory columns of the first machine row with paths computed by CamData. Errors
    ''' are shown, and _DsNcData keeps whatever was loaded up to that point.
    ''' </summary>
    Public Sub DataLoad()
        Try
            _DsNcData = New DsNcData
            Dim strCnn As String = CStr(clsGlobal.StACam("DcCnn", ""))
            Dim DbLib As New BrariTro.BrariTroCls(strCnn)
            DbLib.Init()
            Dim db As DbConnection = DbLib.Pf.CreateConnection
            db.ConnectionString = DbLib.CnnStr

            Dim strStatement As String = ""
            Dim cmd As DbCommand = Nothing

            If db.State = ConnectionState.Closed Then
                db.Open()
            End If

            strStatement = "SELECT * FROM MACHINE WHERE MACHINE IN(SELECT MACHINE FROM NCDATA WHERE FILENAME = @FILENAME)"
            cmd = db.CreateCommand
            cmd.CommandText = strStatement
            cmd.Parameters.Add(clsDbPf.CreateParameter(cmd, "@FILENAME", DbType.String, 225, Me._Filename))
            clsDbPf.CommandFix(cmd)

            Try
                ' Table names must match DsNcData's tables. The first query selects machines
                ' through a subquery on the same filename.
                _DsNcData.Tables("MACHINE").Load(cmd.ExecuteReader())


                strStatement = "SELECT * FROM NCDATA WHERE FILENAME = @FILENAME"
                cmd = db.CreateCommand
                cmd.CommandText = strStatement
                cmd.Parameters.Add(clsDbPf.CreateParameter(cmd, "@FILENAME", DbType.String, 225, Me._Filename))
                clsDbPf.CommandFix(cmd)

                _DsNcData.Tables("NCDATA").Load(cmd.ExecuteReader())
            Finally
                ' The connection is disposed even if a query fails. The error then reaches the
                ' outer handler.
                db.Dispose()
            End Try

            ' The directories are rewritten only when both a machine row and an NC row exist.
            ' Otherwise the loaded rows stay as read.
            If _DsNcData.Tables("MACHINE").Rows.Count > 0 And _DsNcData.Tables("NCDATA").Rows.Count > 0 Then
                Dim drM As DataRow = _DsNcData.Tables("MACHINE").Rows(0)
                Dim drN As DataRow = _DsNcData.Tables("NCDATA").Rows(0)

                ' Built from the country setting and the first row of each table. Its Dir*
                ' properties supply the replacement paths below.
                Dim cc As New CamData(CStr(clsGlobal.StACam("PepsCountry", "044")), drN, drM)
                ' PepsDir
                If NZ(drM("PepsDirectory"), "").ToString.Length > 0 Then
                    drM("PepsDirectory") = cc.DirJob
                End If
                ' NcDir
                If NZ(drM("NcDirectory"), "").ToString.Length > 0 Then
                    drM("NcDirectory") = cc.DirNc
                End If
                ' NcExportDir
                If NZ(drM("OptNcDirectory"), "").ToString.Length > 0 Then
                    drM("OptNcDirectory") = cc.DirOpt
                End If
                ' DQMExportDir
                If NZ(drM("NcExportDirectory"), "").ToString.Length > 0 Then
                    drM("NcExportDirectory") = cc.DirNcExport
                End If
                ' ExportDir
                If NZ(drM("ExportDirectory"), "").ToString.Length > 0 Then
                    drM("ExportDirectory") = cc.DirExport
                End If
            End If
            ' The rewritten paths become the rows' original values, so nothing is marked as
            ' changed.
            _DsNcData.AcceptChanges()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
        End Try
    End Sub

#Region "BackgroundWorker1"
    ''' <summary>
    ''' While the worker runs, text goes through ReportProgress so that Status executes on the UI
    ''' thread in ProgressChanged. Otherwise Status is called directly. Every caller passes 1 as the
    ''' percentage.
    ''' </summary>
    Private Sub BgwReportProgress(percentProgress As Integer, userState As Object)
        ' userState to Status()
        If Me.BackgroundWorker1.IsBusy Then
            Me.BackgroundWorker1.ReportProgress(percentProgress, userState)
        Else
            Dim Txt As String = userState.ToString
            Me.Status(Txt)
        End If

    End Sub

    ''' <summary>
    ''' Unpacks the list built at the end of Run by position. Any error is shown in a message box,
    ''' after which RunWorkerCompleted still closes the form.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(sender As Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Try
            ' Aufruf mit langer Bearbeitungsdauer
            Dim obj As List(Of Object) = CType(e.Argument, List(Of Object))
            Dim DiLists As Dictionary(Of String, String) = CType(obj(0), Dictionary(Of String, String))
            Dim tplFile As String = CStr(obj(1))
            Dim cadFile As String = CStr(obj(2))
            HyperCadSDocOpen(DiLists, tplFile, cadFile)

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
        End Try
    End Sub


    ''' <summary>
    ''' Raised on the thread that started the worker, so the status label is updated safely.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(sender As Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        Try
            ' via  Me.BackgroundWorker1.ReportProgress() aufgerufene Routine
            Dim Txt As String = e.UserState.ToString
            Me.Status(Txt)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
        End Try
    End Sub

    ''' <summary>
    ''' IsBusy is False by now, so FormClosing lets this close through.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        Try
            Me.Status(clsGlobal.RmI.GetString("msg_hyperCAD_Ready", "fertig ..."))
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal)
        End Try
    End Sub

#End Region ' BackgroundWorker1

    ''' <summary>
    ''' Refresh repaints the strip at once, even while the UI thread stays busy. Errors while
    ''' updating the label are ignored.
    ''' </summary>
    Private Sub Status(strText As String)
        Try
            ToolStripStatusLabel1.Text = strText
            StatusStrip1.Refresh()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the path of a templatelist.xml, not its contents. The template folder is checked
    ''' first, then a fixed subfolder of the roaming application-data folder, searched recursively.
    ''' It returns an empty string when nothing is found or an error occurs.
    ''' </summary>
    Private Function GetTemplatelistXml() As String
        Try
            Dim strAppendataHmC As String = IO.Path.Combine(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "OPEN MIND\hyperCAD-S")

            Dim lstTpl As New List(Of String)
            If System.IO.Directory.Exists(_TemplatePath) Then
                lstTpl.AddRange(System.IO.Directory.GetFiles(_TemplatePath, "templatelist.xml", IO.SearchOption.TopDirectoryOnly))
            End If
            If lstTpl.Count > 0 Then
                ' A search without wildcards in one folder finds at most one file, so this is that
                ' file.
                Return lstTpl(lstTpl.Count - 1)
            End If

            If System.IO.Directory.Exists(strAppendataHmC) Then
                lstTpl.AddRange(System.IO.Directory.GetFiles(strAppendataHmC, "templatelist.xml", IO.SearchOption.AllDirectories))
            End If
            If lstTpl.Count = 0 Then
                Return String.Empty
            End If
            ' With several files found in the recursive search, the last one in enumeration order
            ' wins.
            Return lstTpl(lstTpl.Count - 1)

        Catch ex As Exception
            Return String.Empty
        End Try
       
    End Function

#End Region ' SEC:0#0 Functions

    ''' <summary>
    ''' Wrappers around user32 functions used to restore, activate and read windows of the external
    ''' process.
    ''' </summary>
    Friend NotInheritable Class NativeMethods

        ' SW_SHOWNORMAL -> "normal" aktivieren (nicht-maximieren, nicht-minimieren)
        ' SW_SHOWMINIMIZED -> Minimieren
        ' SW_SHOWMAXIMIZE -> Maximieren
        Friend Const SW_SHOWNORMAL As Integer = &H1
        Friend Const SW_SHOWMINIMIZED As Integer = &H2
        Friend Const SW_SHOWMAXIMIZED As Integer = &H3

        Private Const KEYEVENTF_KEYUP As Integer = &H2
        Private Const VK_MENU As Integer = &H12
        Private Const ASFW_ANY As Integer = &HFFFFFFFF
        Private Const LSFW_LOCK As Integer = 1
        Private Const LSFW_UNLOCK As Integer = 2

        <System.Runtime.InteropServices.DllImport("user32.dll")>
        Friend Shared Function IsIconic(ByVal hWnd As IntPtr) As IntPtr
        End Function

        <Runtime.InteropServices.DllImport("user32.dll")>
        Friend Shared Function GetParent(ByVal hWnd As IntPtr) As IntPtr
        End Function

        <Runtime.InteropServices.DllImport("user32.dll")>
        Friend Shared Function ShowWindowAsync(hWnd As IntPtr, nCmdShow As Integer) As Boolean
        End Function

        ' Wechsel zu einem Fenster
        <Runtime.InteropServices.DllImport("User32.dll")>
        Friend Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
        End Function

        Friend Shared Function IsWindowMinimized(ByVal hwnd As IntPtr) As Boolean
            ' IsIconic returns nonzero for a minimized window, so any non-zero handle value means
            ' minimized.
            Return IsIconic(hwnd) <> Nothing
        End Function

        <System.Runtime.InteropServices.DllImportAttribute("user32", EntryPoint:="keybd_event", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
        Public Shared Function apikeybd_event(vKey As Integer, ByVal bScan As Integer, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer) As Boolean
        End Function

        <System.Runtime.InteropServices.DllImportAttribute("user32", EntryPoint:="LockSetForegroundWindow", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
        Private Shared Function apiLockSetForegroundWindow(ByVal uLockCode As Integer) As Boolean
        End Function

        <System.Runtime.InteropServices.DllImportAttribute("user32", EntryPoint:="AllowSetForegroundWindow", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
        Private Shared Function apiAllowSetForegroundWindow(ByVal dwProcessId As Integer) As Boolean
        End Function

        <System.Runtime.InteropServices.DllImport("user32", EntryPoint:="SetForegroundWindow", ExactSpelling:=True, CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
        Private Shared Function apiSetForegroundWindow(ByVal hWnd As Integer) As Boolean
        End Function

        ''' <summary>
        ''' Lifts the foreground lock and lets any process take the foreground. It then sends an Alt
        ''' key event before SetForegroundWindow and locks the foreground again afterwards. The
        ''' result is that of SetForegroundWindow.
        ''' </summary>
        Friend Shared Function ForceForeground(ByVal hWnd As Integer) As Boolean
            apiLockSetForegroundWindow(LSFW_UNLOCK)
            apiAllowSetForegroundWindow(ASFW_ANY)
            apikeybd_event(VK_MENU, 0, -1, -12)

            ForceForeground = apiSetForegroundWindow(hWnd)

            apiLockSetForegroundWindow(LSFW_LOCK)
        End Function

        ''' <summary>
        ''' Returns Nothing for a non-positive handle or an empty window text. The buffer gets one
        ''' extra character for the terminating null that GetWindowText writes.
        ''' </summary>
        Friend Shared Function GetText(ByVal hWnd As IntPtr) As String
            ' Return text for a control, given its hWnd
            ' Works for menus, controls, window caption, etc
            If hWnd.ToInt32 <= 0 Then
                Return Nothing
            End If

            Dim getLength As Integer = NativeMethods.GetWindowTextLength(hWnd)

            If getLength = 0 Then
                Return Nothing
            End If

            Dim str As New System.Text.StringBuilder("", getLength + 1)
            NativeMethods.GetWindowText(hWnd, str, str.Capacity)
            Return str.ToString
        End Function

        <Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="GetWindowTextLength", CharSet:=Runtime.InteropServices.CharSet.Auto, SetLastError:=True)>
        Friend Shared Function GetWindowTextLength(hwnd As IntPtr) As Integer
        End Function

        ' Get window text
        <Runtime.InteropServices.DllImport("user32.dll", CharSet:=Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)>
        Friend Shared Function GetWindowText(hwnd As IntPtr, <Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)>
        lpString As System.Text.StringBuilder, cch As Integer) As Integer
        End Function

    End Class

End Class
