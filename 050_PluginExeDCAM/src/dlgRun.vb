' Runs as a short-lived dialog that takes a target CAD file from an argument map, fills a property
' map from a CAM info XML file, and makes SOLIDWORKS show that file with those custom properties
' written. Load arms a one-shot timer. The tick calls Run on the UI thread, which resolves
' settings, builds _dicPropRef, asks for a template when the file is missing and then starts
' BackgroundWorker1. The worker opens the document either through the application's COM object
' (Open) or through the shell (Open2), and reports status text back through ReportProgress into
' the status strip. The form closes itself when Run returns False or when the worker completes.
Imports System.Globalization
Imports System.ComponentModel
Imports System.Text
Imports System.Threading
'
Public Class dlgRun
#Region "Declarations"
    ''' <summary>
    ''' Argument map that Run reads under the keys hwnd, cmd, info and file. It has to be assigned
    ''' before the form loads, because Run starts from the first timer tick and a missing map makes
    ''' Run fail and close the dialog.
    ''' </summary>
    Public _CmdArgs As Collections.Generic.Dictionary(Of String, String)
    ''' <summary>
    ''' Window handle parsed from the hwnd argument in Run; it stays IntPtr.Zero when that argument
    ''' is absent.
    ''' </summary>
    Private _Hwnd As IntPtr = IntPtr.Zero
    Private _Command As String = ""
    Private _Cmd As String = ""
    Private _CamInfo As String = ""
    ''' <summary>
    ''' COM class name that GetApp and GetAppFromPrg use to reach the application. Run overwrites
    ''' this default from clsGlobal.StA under SldWorksClassname. Its prefix decides between
    ''' CreateObject and GetObject, and also sets the registry search order in GetTemplate2.
    ''' </summary>
    Private _Classname As String = "SldWorks.Application"
    ''' <summary>
    ''' Path of a program that GetAppFromPrg and Open2 start when no instance is reached. It is used
    ''' only when IO.File.Exists confirms it, after Run has replaced placeholders in it.
    ''' </summary>
    Private _Prg As String = ""
    Private _Args As String = ""
    ''' <summary>
    ''' Working directory for the started program, applied only when the directory exists.
    ''' </summary>
    Private _Wrd As String = ""
    ''' <summary>
    ''' Milliseconds to sleep after a started program becomes idle, and before Open sends its open
    ''' request. The default of 1000 holds until Run reads SldWorksWt.
    ''' </summary>
    Private _wt As Integer = 1000
    ''' <summary>
    ''' Template folder that, when it exists, takes precedence over the user preference lookup in
    ''' GetTemplate and the registry lookups in GetTemplate2.
    ''' </summary>
    Private _TplDir As String = ""
    ''' <summary>
    ''' Chooses the worker path. ShellExecute sends DoWork to Open2 and every other value to Open.
    ''' Inside Open, DcamcutAddin hands the file to the add-in and the value 0 calls OpenDoc6.
    ''' </summary>
    Private _SldOpenMode As clsAllUserSettings.enumSldOpenMode = clsAllUserSettings.enumSldOpenMode.GetActiveObject
    ''' <summary>
    ''' When True, Run puts the folder of the target file on the clipboard just before the worker
    ''' starts.
    ''' </summary>
    Private _CopyDirToClipboard As Boolean = False
    ''' <summary>
    ''' Full path of the document to show, with quotes stripped. Run makes sure the file exists
    ''' before the worker starts, copying a chosen template there if needed.
    ''' </summary>
    Private _File As String = ""
    Private _Extension As String = ""
    Private _TplFilename As String = ""
    ''' <summary>
    ''' Folder of _File. Run writes it into dcam_output_path when that key is configured; it stays
    ''' empty without a file argument.
    ''' </summary>
    Private _Dir As String = ""
    ''' <summary>
    ''' CAM info XML loaded as a DataSet; only the first row of its NcData table is consulted.
    ''' </summary>
    Private _dsCamInfo As System.Data.DataSet = Nothing
    ''' <summary>
    ''' Map from property name to the value the worker writes into the document. Keys come from the
    ''' PropsSet table, and values start as NcData column names that are replaced by that column's
    ''' content. It is built on the UI thread in Run before RunWorkerAsync and is only read by the
    ''' worker afterwards.
    ''' </summary>
    Private _dicPropRef As Dictionary(Of String, String)
    ''' <summary>
    ''' Preference ID passed to GetUserPreferenceStringValue in GetTemplate; the returned string
    ''' lists folders separated by semicolons.
    ''' </summary>
    Private Const swFileLocationsDocumentTemplates As Integer = 6
    ''' <summary>
    ''' Snapshot of one custom property read through the Document Manager in PropertySetSw.
    ''' PropertySetSw keeps it so the stored value can be compared with the requested one before
    ''' anything is written.
    ''' </summary>
    Friend Class ClassCustomProperty
        Private _PropName As String = ""
        Private _PropValue As String = ""
        Private _PropType As SolidWorks.Interop.swdocumentmgr.SwDmCustomInfoType = SolidWorks.Interop.swdocumentmgr.SwDmCustomInfoType.swDmCustomInfoText
        ''' <summary>
        ''' Stores the three values as given, without checks, so an empty name or value is kept.
        ''' </summary>
        Public Sub New(ByVal strPropName As String, ByVal strPropValue As String, ByVal intPropType As SolidWorks.Interop.swdocumentmgr.SwDmCustomInfoType)
            _PropName = strPropName
            _PropValue = strPropValue
            _PropType = intPropType
        End Sub
        Public Property PropName As String
            Get
                Return _PropName
            End Get
            Set(ByVal value As String)
                _PropName = value
            End Set
        End Property
        Public Property PropValue As String
            Get
                Return _PropValue
            End Get
            Set(ByVal value As String)
                _PropValue = value
            End Set
        End Property
        Public Property PropType As SolidWorks.Interop.swdocumentmgr.SwDmCustomInfoType
            Get
                Return _PropType
            End Get
            Set(ByVal value As SolidWorks.Interop.swdocumentmgr.SwDmCustomInfoType)
                _PropType = value
            End Set
        End Property
    End Class
#End Region

#Region "Form Events"
    ''' <summary>
    ''' Closing while the worker is busy updates the status and stops and disposes the worker first.
    ''' Errors are shown, but e.Cancel is never set, so the close goes ahead anyway.
    ''' </summary>
    Private Sub dlgRun_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' When the worker has already finished, there is nothing to stop and the form simply
            ' closes.
            If BackgroundWorker1.IsBusy Then
                Me.Status(clsGlobal.Rm.GetString("msg_DCAM_Cancel", "Aktion abgebrochen!"))
                BackgroundWorker1.Abort()
                BackgroundWorker1.Dispose()
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Load only prepares state; the real work starts on the first timer tick, after the form has
    ''' been shown.
    ''' </summary>
    Private Sub dlgRun_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Me.Icon = My.Resources.icPlugin
            ' The title is formatted here with an empty file name, and formatted again in Run once
            ' _File is known.
            Me.Text = clsGlobal.Rm.GetString(Me.Name & "_Text", "CAMMAN - DCAM - [{0}]", "")

            ' Progress reporting must be on, because every status message from the worker thread
            ' travels through ReportProgress.
            With BackgroundWorker1
                .WorkerReportsProgress = True
                .WorkerSupportsCancellation = True
            End With

            ' Stop, set interval, Start restarts the countdown, so the tick fires once about 100
            ' ms after loading.
            With Timer1
                .Stop()
                .Interval = 100
                .Start()
            End With

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try

    End Sub
    ''' <summary>
    ''' Stopping the timer first means Run is entered only once. False means nothing was handed to
    ''' the worker, so the form closes here; True leaves closing to RunWorkerCompleted.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        Try
            Timer1.Stop()
            If Not Me.Run Then
                Me.Status(clsGlobal.Rm.GetString("msg_DCAM_Ready", "fertig ..."))
                Me.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "Methods"
    ''' <summary>
    ''' Runs on the UI thread, so the template dialog and the clipboard are used there, while all
    ''' COM work waits for the worker. Returns True only after RunWorkerAsync was called. Returns
    ''' False when the template choice is cancelled or any step throws, after showing the message in
    ''' a system-modal box.
    ''' </summary>
    Public Function Run() As Boolean
        Try
            Me.Status(clsGlobal.Rm.GetString("msg_DCAM_Start", "start ..."))

            With _CmdArgs
                If .ContainsKey("hwnd") Then
                    ' CLng parses the text; a non-numeric value throws and ends Run with False.
                    _Hwnd = CLng(.Item("hwnd"))
                End If
                If .ContainsKey("cmd") Then _Cmd = .Item("cmd")

                ' dsPS supplies the PropsSet table, whose PropName and PropValue rows decide which
                ' properties are written and where their values come from.
                Dim dsPS As New clsDsPropsSet
                dsPS.DataLoad()

                _dicPropRef = New Dictionary(Of String, String)

                If .ContainsKey("info") Then _CamInfo = .Item("info")
                ' Without an info argument, the CAM info is expected as CamInfo.xml in the folder
                ' given by EvteVik.EvteVik.TmpDir. Quotes are stripped afterwards, so a quoted
                ' path from the command line also works.
                If _CamInfo.Length = 0 Then _CamInfo = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.TmpDir, "CamInfo.xml")
                _CamInfo = _CamInfo.Replace(ControlChars.Quote, "")

                If .ContainsKey("file") Then _File = .Item("file")
                _File = _File.Replace(ControlChars.Quote, "")
                ' GetDirectoryName of a bare file name returns an empty string, so _Dir can stay
                ' empty even when a file argument is given.
                If _File.Length > 0 Then _Dir = IO.Path.GetDirectoryName(_File)

                ' Each lookup passes a default and converts the result with CStr, CInt or CBool. A
                ' value that cannot be converted throws and ends Run with False.
                _Classname = CStr(clsGlobal.StA("SldWorksClassname", "SldWorks.Application"))
                _Prg = CStr(clsGlobal.StA("SldWorksPrg", ""))
                _Args = CStr(clsGlobal.StA("SldWorksArgs", ""))
                _Wrd = CStr(clsGlobal.StA("SldWorksWrd", ""))
                _wt = CInt(clsGlobal.StA("SldWorksWt", 1000))
                _TplDir = CStr(clsGlobal.StA("SldWorksTplDir", ""))
                _SldOpenMode = CInt(clsGlobal.StA("SldOpenMode", clsAllUserSettings.enumSldOpenMode.GetActiveObject))
                _CopyDirToClipboard = CBool(clsGlobal.StA("CopyDirToClipboard", False))

                ' Placeholders in these three paths are replaced before any existence check relies
                ' on them.
                _Prg = EvteVik.EvteVik.PathReplacePlaceholder(_Prg)
                _Wrd = EvteVik.EvteVik.PathReplacePlaceholder(_Wrd)
                _TplDir = EvteVik.EvteVik.PathReplacePlaceholder(_TplDir)

                Me.Status(clsGlobal.Rm.GetString("msg_DCAM_Poperties", "ermittle Eigenschaften ..."))
                ' Without an existing CAM info file, _dicPropRef stays empty. PropertySet and
                ' PropertySetSw then return at once without touching the document.
                If _CamInfo.Length > 0 AndAlso IO.File.Exists(_CamInfo) Then
                    _dsCamInfo = Me.GetDsCamInfo(_CamInfo)

                    ' Add throws on a duplicate PropName, which ends Run with False. A DBNull name
                    ' or value becomes an empty string through NZ.
                    For Each r As System.Data.DataRow In dsPS.Tables("PropsSet").Rows
                        _dicPropRef.Add(CStr(NZ(r("PropName"), "")), CStr(NZ(r("PropValue"), "")))
                    Next

                    ' Only the first NcData row is used, because Exit For follows the inner loop.
                    ' Example: a PropsSet row Material→MAT and a first row with MAT = S235 give
                    ' _dicPropRef("Material") = "S235". A PropValue that is not a column name is
                    ' kept as literal text, and with no rows every value stays the column name.
                    With _dsCamInfo.Tables.Item("NcData")
                        For Each row As DataRow In .Rows

                            ' The keys are copied to a list, so the loop does not enumerate the
                            ' dictionary it is writing to.
                            Dim lstKeys As List(Of String) = _dicPropRef.Keys.ToList

                            For Each key As String In lstKeys
                                Dim value As String = _dicPropRef.Item(key)
                                If .Columns.Contains(value) Then
                                    _dicPropRef.Item(key) = CStr(NZ(row(value), ""))
                                End If
                            Next
                            Exit For
                        Next
                    End With

                    ' When this key is configured, the output path is always the target file's
                    ' folder, replacing what the CAM info supplied.
                    If _dicPropRef.ContainsKey("dcam_output_path") Then
                        _dicPropRef("dcam_output_path") = _Dir
                    End If
                    ' The part name goes through PurgeStr, so it ends up holding only the
                    ' characters that method keeps or transliterates.
                    If _dicPropRef.ContainsKey("dcam_part_name") Then
                        _dicPropRef("dcam_part_name") = Me.PurgeStr(_dicPropRef("dcam_part_name"))
                    End If
                End If

                Me.Text = clsGlobal.Rm.GetString(Me.Name & "_Text", "CAMMAN - DCAM - [{0}]", _File)
                Me.Status(clsGlobal.Rm.GetString("msg_DCAM_TryOpen", "versuche Dokument: {0} zu offnen ...", _File))

                ' When the file is missing, the user picks a template, which is copied byte for
                ' byte to the target path. Cancelling, or finding no template folder, returns
                ' False and closes the dialog without starting the worker. IO.File.Copy throws
                ' when the target folder does not exist.
                If Not IO.File.Exists(_File) Then
                    Me.Status(clsGlobal.Rm.GetString("msg_DCAM_Template", "Vorlage wählen ..."))
                    If Not IO.File.Exists(_File) Then
                        Dim tmpl As String = GetTemplate2(_File)
                        If tmpl.Length > 0 Then
                            IO.File.Copy(tmpl, _File)
                        Else
                            Return False
                        End If
                    End If
                End If

                ' This gives the same folder as _Dir, derived again from _File.
                If _CopyDirToClipboard Then
                    Clipboard.SetText(IO.Path.GetDirectoryName(_File))
                End If

                ' The fields the worker reads (_File, _dicPropRef, _SldOpenMode, _Prg, _Wrd, _wt,
                ' _Classname) are final at this point; Run changes none of them afterwards.
                BackgroundWorker1.RunWorkerAsync()
                Return True
            End With

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical)
            Return False
        End Try
    End Function
#End Region

#Region "Background Worker"
    ''' <summary>
    ''' Maps DBNull to DefaultValue and passes every other value through unchanged, Nothing
    ''' included. For example, NZ(DBNull.Value, "") gives "" and NZ("S235", "") gives "S235".
    ''' </summary>
    Private Function NZ(ByVal Value, ByVal DefaultValue) As Object
        If IsDBNull(Value) Then
            NZ = DefaultValue
        Else
            NZ = Value
        End If
    End Function
    ''' <summary>
    ''' Reads the XML into a DataSet named CamInfo, with tables inferred from the file, and marks
    ''' every loaded row as unchanged. A missing file gives Nothing.
    ''' </summary>
    Private Function GetDsCamInfo(ByVal xmlCamInfo As String) As DataSet
        If IO.File.Exists(xmlCamInfo) Then
            Dim ds As New DataSet("CamInfo")
            ds.ReadXml(xmlCamInfo)
            ds.AcceptChanges()
            Return ds
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Runs on the worker thread. Errors are shown here instead of reaching RunWorkerCompleted, so
    ''' completion always reports ready and closes the form once the message box is dismissed.
    ''' </summary>
    Private Sub BackgroundWorker1_DoWork(ByVal sender As Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Try
            ' RunWorkerAsync is called without an argument, so this cast yields Nothing.
            Dim variables As List(Of Object) = CType(e.Argument, List(Of Object))

            If (_SldOpenMode = clsAllUserSettings.enumSldOpenMode.ShellExecute) Then
                Open2(_File, _dicPropRef)

            Else
                Open(_File, _dicPropRef)
            End If

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Raised on the UI thread for each ReportProgress call. The percentage is always 1, and
    ''' UserState carries the message text.
    ''' </summary>
    Private Sub BackgroundWorker1_ProgressChanged(ByVal sender As Object, ByVal e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        Try
            Dim msg As String = e.UserState.ToString
            Me.Status(msg)

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical)
        End Try
    End Sub
    ''' <summary>
    ''' Reached after DoWork returns, whether or not an error was shown; it ends the dialog.
    ''' </summary>
    Private Sub BackgroundWorker1_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        Try
            Me.Status(clsGlobal.Rm.GetString("msg_DCAM_Ready", "fertig ..."))
            Me.Close()

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.SystemModal Or MsgBoxStyle.Critical)
        End Try
    End Sub
#End Region

#Region "SolidWorks"
    ''' <summary>
    ''' Refresh repaints the strip at once, because Run executes synchronously on the UI thread
    ''' where a normal paint request would wait. Failures are ignored, so a status update never
    ''' breaks its caller.
    ''' </summary>
    Private Sub Status(ByVal strText As String)
        Try
            ToolStripStatusLabel1.Text = strText
            StatusStrip1.Refresh()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Expects the file to exist, which Run ensures. A document already open in the application is
    ''' only activated. Otherwise the properties are first written to the closed file by
    ''' PropertySetSw, and after _wt ms the file is opened through the add-in or through OpenDoc6,
    ''' depending on _SldOpenMode. Any other mode writes the properties and opens nothing.
    ''' Exceptions go up to DoWork.
    ''' </summary>
    Public Sub Open(ByVal [file] As String,
                    ByRef dicPropVal As Dictionary(Of String, String))
        Try
            Dim swApp As SldWorks.SldWorks = Me.GetApp
            Me.AppActivate2(swApp)

            Dim IsCmdRunning As Integer = 0
            Dim mainCmdGroup As String = [String].Empty
            Dim IsCmdInProgress As Boolean = False
            ' An active command in the application leads to an exception carrying the command
            ' group name, so nothing is opened or written.
            swApp.GetRunningCommandInfo(IsCmdRunning, mainCmdGroup, IsCmdInProgress)
            If IsCmdInProgress Then Throw New Exception(clsGlobal.Rm.GetString("msg_DCAM_RunningCommandInfo", "Der Befehl '{0}' ist aktiv. Aktion abbrechen!", mainCmdGroup))

            Dim Errors As Integer = 0
            Dim Warnings As Integer = 0
            Dim swDoc As Object = Nothing


            If IO.File.Exists([file]) Then
                ' GetDoc matches by path, but ActivateDoc2 needs the document title, which is read
                ' from the found document.
                swDoc = Me.GetDoc(swApp, [file])
                If swDoc IsNot Nothing Then
                    BackgroundWorker1.ReportProgress(1, clsGlobal.Rm.GetString("msg_DCAM_DocActivate", "aktiviere Dokument {0}", [file]))
                    Dim strTitle As String = swDoc.GetTitle
                    swApp.ActivateDoc2(strTitle, False, Errors)
                    Me.DocActivate2(swApp)
                    Exit Sub
                Else
                    ' Properties are written only while the file is not open in the application,
                    ' because the Document Manager edits the file on disk.
                    PropertySetSw([file], dicPropVal)
                End If
            Else
                BackgroundWorker1.ReportProgress(1, clsGlobal.Rm.GetString("msg_DCAM_DocTpl", "Vorlage für das Dokument {0} wählen", [file]))
                ' Reached only if the file disappeared after Run checked it.
                Throw New Exception(System.String.Format("File: '{0}' is missing!", [file]))
            End If


            BackgroundWorker1.ReportProgress(1, clsGlobal.Rm.GetString("msg_DCAM_DocOpen", "öffne Dokument {0}", [file]))
            ' Waits _wt ms between activating the application and sending the open request.
            Threading.Thread.Sleep(_wt)
            If _SldOpenMode = clsAllUserSettings.enumSldOpenMode.DcamcutAddin Then
                Dim addInName As String = "DCAMCUT"
                ' The add-in's class ID is looked up by title prefix in the registry, then its
                ' object is polled for up to 10 s. Without a class ID, GetAddInObject returns
                ' Nothing and nothing is opened.
                Dim ClsId As String = Me.GetAddInClsId(swApp, addInName)
                Dim objDcamCut As dcamcut.Cdcamcut_addin = CType(Me.GetAddInObject(swApp, ClsId, addInName), dcamcut.Cdcamcut_addin)
                If objDcamCut IsNot Nothing Then
                    objDcamCut.add_file_to_open([file])
                    GC.SuppressFinalize(objDcamCut)
                End If

            ElseIf _SldOpenMode = 0 Then
                ' The document type follows the extension, template extensions included. Any other
                ' extension leaves swDoc as Nothing and opens nothing.
                Select Case IO.Path.GetExtension([file]).ToLower
                    Case ".sldprt", ".prtdot"
                        swDoc = swApp.OpenDoc6([file], CType(SldWorks.swDocumentTypes_e.swDocPART, Integer), CType(SldWorks.swOpenDocOptions_e.swOpenDocOptions_Silent, Integer), "", Warnings, Errors)
                    Case ".sldasm", ".asmdot"
                        swDoc = swApp.OpenDoc6([file], CType(SldWorks.swDocumentTypes_e.swDocASSEMBLY, Integer), CType(SldWorks.swOpenDocOptions_e.swOpenDocOptions_Silent, Integer), "", Warnings, Errors)
                    Case ".slddrw", ".drwdot"
                        swDoc = swApp.OpenDoc6([file], CType(SldWorks.swDocumentTypes_e.swDocDRAWING, Integer), CType(SldWorks.swOpenDocOptions_e.swOpenDocOptions_Silent, Integer), "", Warnings, Errors)
                End Select
                Me.DocActivate2(swApp)
            End If
            If swDoc IsNot Nothing Then GC.SuppressFinalize(swDoc)
            If swApp IsNot Nothing Then GC.SuppressFinalize(swApp)

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Opens the file with the program the shell associates with its extension and does not wait
    ''' for the started process. Exceptions go to the caller; otherwise the result is True.
    ''' </summary>
    Private Function ShellExecute(ByVal FileName As String) As Boolean
        Try
            Dim p As System.Diagnostics.Process
            Dim psi As New System.Diagnostics.ProcessStartInfo
            psi.FileName = FileName
            psi.UseShellExecute = True
            p = System.Diagnostics.Process.Start(psi)
            Return True

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Reaches the application in one of three ways: attach to a running instance with GetObject,
    ''' create one with CreateObject, or start _Prg and attach once it is idle. For class names with
    ''' the prefix tested below, CreateObject is chosen only when a sldworks process already exists.
    ''' The result is made visible before it is returned.
    ''' </summary>
    Private Function GetApp() As SldWorks.SldWorks
        Try
            Dim swApp As SldWorks.SldWorks = Nothing
            Try
                BackgroundWorker1.ReportProgress(1, clsGlobal.Rm.GetString("msg_DCAM_SwApp_02", "hole Objekt {0}", _Classname))
                If _Classname.StartsWith("EDMCAD") Then
                    If Process.GetProcessesByName("sldworks").Count > 0 Then
                        swApp = CType(CreateObject(_Classname), SldWorks.SldWorks)
                    Else
                        swApp = CType(GetObject(Class:=_Classname), SldWorks.SldWorks)
                    End If
                Else
                    swApp = CType(GetObject(Class:=_Classname), SldWorks.SldWorks)
                End If
            Catch ex As Exception

                ' The first attempt failed. If a program path exists, it is started and waited
                ' for, and the object is fetched again; otherwise COM is asked to create an
                ' instance.
                If IO.File.Exists(_Prg) Then
                    Me.GetAppFromPrg()
                    BackgroundWorker1.ReportProgress(1, clsGlobal.Rm.GetString("msg_DCAM_SwApp_02", "hole Objekt {0}", _Classname))
                    If _Classname.StartsWith("EDMCAD") Then
                        swApp = CType(CreateObject(_Classname), SldWorks.SldWorks)
                    Else
                        swApp = CType(GetObject(Class:=_Classname), SldWorks.SldWorks)
                    End If
                Else
                    BackgroundWorker1.ReportProgress(1, clsGlobal.Rm.GetString("msg_DCAM_SwApp_01", "erstelle Objekt {0}", _Classname))
                    swApp = CType(CreateObject(_Classname), SldWorks.SldWorks)
                End If

            End Try

            swApp.Visible = True
            Return swApp

        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Starts _Prg and blocks until its window accepts input and the COM object can be fetched,
    ''' polling every 500 ms. One stopwatch times both phases and is only paused in between, so the
    ''' 50 s limit is shared: if reaching idle took 20 s, about 30 s remain for the object. The _wt
    ''' sleep is not counted. The fetched object stays local, and GetApp fetches it again.
    ''' </summary>
    Private Sub GetAppFromPrg()
        Try
            Dim swApp As SldWorks.SldWorks = Nothing

            Dim watch As New Stopwatch
            Dim timeout As Long = 50000
            watch.Start()

            Dim info As New System.Diagnostics.ProcessStartInfo(_Prg, CType(Nothing, String))
            If IO.Directory.Exists(_Wrd) Then info.WorkingDirectory = _Wrd

            BackgroundWorker1.ReportProgress(1, clsGlobal.Rm.GetString("msg_DCAM_SwApp_03", "starte Prozess {0} {1}", info.FileName, info.Arguments))
            Dim proc As Process = Process.Start(info)

            ' WaitForInputIdle without a timeout returns once the process is idle. It throws when
            ' the process has no message loop, which ends the wait with an exception.
            While Not proc.WaitForInputIdle()
                If watch.ElapsedMilliseconds >= timeout Then
                    Throw New Exception("Timeout start process : '" & _Prg & "'!")
                End If
                BackgroundWorker1.ReportProgress(1, clsGlobal.Rm.GetString("msg_DCAM_SwApp_04", "warte seit {0} ms auf Prozess Leerlauf", watch.ElapsedMilliseconds))
                Thread.Sleep(500)
            End While
            watch.[Stop]()
            proc.Dispose()
            proc = Nothing
            Thread.Sleep(_wt)

            watch.Start()
            BackgroundWorker1.ReportProgress(1, clsGlobal.Rm.GetString("msg_DCAM_SwApp_02", "hole Objekt {0}", _Classname))
            ' Each failed attempt is swallowed and retried, until the object is returned or the
            ' shared timeout throws.
            While IsNothing(swApp)
                Try
                    If _Classname.StartsWith("EDMCAD") Then
                        swApp = CType(CreateObject(_Classname), SldWorks.SldWorks)
                    Else
                        swApp = CType(GetObject(Class:=_Classname), SldWorks.SldWorks)
                    End If
                    swApp.Visible = True
                    Exit While
                Catch ex As Exception
                    swApp = Nothing
                End Try
                If watch.ElapsedMilliseconds >= timeout Then
                    Throw New Exception("Timeout GetActiveObject : '" & _Classname & "'!")
                End If
                BackgroundWorker1.ReportProgress(1, clsGlobal.Rm.GetString("msg_DCAM_SwApp_05", "warte {1} ms auf das Objekt {0}", _Classname, watch.ElapsedMilliseconds))
                Thread.Sleep(500)
            End While
            watch.[Stop]()

        Catch ex As Exception
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Shows the application and changes frame state 2 to 1. Then it brings the application's
    ''' process and main frame window to the foreground.
    ''' </summary>
    Private Sub AppActivate2(ByRef app As SldWorks.SldWorks)
        app.Visible = True
        If app.FrameState = 2 Then
            app.FrameState = 1
        End If
        AppActivate(app.GetProcessID)
        ' The frame handle is wrapped in SystemWindow and pushed to the foreground as a second
        ' step after AppActivate.
        Dim ptr As New IntPtr(app.Frame.GethWnd)
        Dim win As New SystemWindow(ptr)
        win.ForegroundWindow()
    End Sub
    ''' <summary>
    ''' When the active view's frame state is 2, moves that view to the top-left corner and sets
    ''' state 1. A missing document or view exits early, and any error is ignored, so this step
    ''' never aborts opening.
    ''' </summary>
    Private Sub DocActivate2(ByRef app As SldWorks.SldWorks)
        Try
            Dim Doc As Object = app.ActiveDoc
            If Doc Is Nothing Then Exit Sub
            Dim Viev As Object = Doc.ActiveView
            If Viev Is Nothing Then Exit Sub
            If Viev.FrameState = 2 Then
                Viev.FrameLeft = 0
                Viev.FrameTop = 0
                ' The active view is read again before its state is changed.
                Viev = Doc.ActiveView
                Viev.FrameState = 1
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Walks the application's open documents in order and returns the first whose full path equals
    ''' the file after both are lowercased; returns Nothing when none match. The calls are
    ''' late-bound on Object.
    ''' </summary>
    Private Function GetDoc(ByRef app As SldWorks.SldWorks, ByVal [file] As String) As Object
        Try
            Dim swDoc As Object = app.GetFirstDocument()
            While swDoc IsNot Nothing
                If swDoc.GetPathName.tolower = [file].ToLower Then
                    Return swDoc
                End If
                swDoc = swDoc.GetNext()
            End While
            Return Nothing

        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Maps the target extension to its template extension (sldprt→prtdot, sldasm→asmdot,
    ''' slddrw→drwdot, others unchanged). The user then picks a template from _TplDir if it exists,
    ''' otherwise from the first folder in the template location preference. The dialog appears only
    ''' when some file with that extension exists anywhere below the folder. Otherwise, or on
    ''' cancel, an empty string is returned.
    ''' </summary>
    Private Function GetTemplate(ByRef app As SldWorks.SldWorks,
                                 ByVal [file] As String) As String
        Try
            Dim tmpl As String = ""
            Dim strExt As String = IO.Path.GetExtension([file]).ToLower.Replace(".", "")
            strExt = strExt.Replace("sldasm", "asmdot")
            strExt = strExt.Replace("slddrw", "drwdot")
            strExt = strExt.Replace("sldprt", "prtdot")

            Dim sldDir As String = _TplDir
            If Not IO.Directory.Exists(_TplDir) Then
                Dim strDirectories As String = app.GetUserPreferenceStringValue(swFileLocationsDocumentTemplates)
                ' Only the first semicolon-separated entry is used; for example "A;B" yields A.
                For Each strDir As String In strDirectories.Split(";"c)
                    sldDir = strDir
                    Exit For
                Next
            End If

            If IO.Directory.Exists(sldDir) Then

                If IO.Directory.GetFiles(sldDir, "*." & strExt, IO.SearchOption.AllDirectories).Length > 0 Then

                    Dim ofd As New OpenFileDialog
                    With ofd
                        .CheckFileExists = True
                        .Multiselect = False
                        .InitialDirectory = sldDir
                        .Filter = String.Format("{0} files (*.{0})|*.{0}", strExt)
                        Dim hw As IntPtr = IntPtr.Zero
                        ' The application's main frame owns the dialog. The 64-bit handle getter
                        ' is tried first, and the older getter is used when it returns zero or
                        ' throws.
                        Try
                            hw = New IntPtr(app.Frame.GetHWndx64)
                            If hw = IntPtr.Zero Then
                                hw = New IntPtr(app.Frame.GetHWnd)
                            End If
                        Catch ex As Exception
                            hw = New IntPtr(app.Frame.GetHWnd)
                        End Try

                        If .ShowDialog(New MelneNor.WindowWrapper(hw)) = Windows.Forms.DialogResult.OK Then
                            tmpl = .FileName
                        End If
                    End With
                End If
            End If

            Return tmpl

        Catch ex As Exception
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Writes the requested values into an open document's custom properties through late-bound
    ''' calls. Missing names are first added as empty text properties. A value is written only when
    ''' it differs from the current one, and it is converted by the property's type. Example: a
    ''' Yes/No property given "true" becomes "True"; a number property given "12.5" becomes empty,
    ''' since only integers parse; a date is written in the current culture's short date pattern.
    ''' </summary>
    Private Sub PropertySet(ByRef doc As Object, ByRef dicPropVal As Dictionary(Of String, String))
        Try
            If dicPropVal.Count = 0 Then Exit Sub

            Dim dicActive As New Dictionary(Of String, String)
            ' Reads the properties of the empty configuration name, so each comparison below uses
            ' the currently stored value.
            For Each PropKey As String In doc.GetCustomInfoNames
                dicActive.Add(PropKey, doc.GetCustomInfoValue("", PropKey))
            Next

            For Each kv As KeyValuePair(Of String, String) In dicPropVal
                If Not dicActive.ContainsKey(kv.Key) Then
                    ' A newly added property is typed as text, so it takes the plain text branch
                    ' below.
                    doc.AddCustomInfo2(kv.Key, swEnumFieldType.swCustomInfoText, "")
                    dicActive.Add(kv.Key, "")
                End If

                Dim Value As String = kv.Value
                Dim FieldType As Integer = doc.GetCustomInfoType2(kv.Key)
                Dim strActive As String = dicActive.Item(kv.Key)
                ' Equal values are skipped, so unchanged properties cause no write.
                If Value <> strActive Then

                    If FieldType = swEnumFieldType.swCustomInfoYesOrNo Then
                        Dim Val As Boolean = False
                        ' Boolean.TryParse accepts only "True" or "False" in any letter case;
                        ' anything else clears the property.
                        If Boolean.TryParse(Value, Val) Then
                            doc.CustomInfo(kv.Key) = Val.ToString
                        Else
                            doc.CustomInfo(kv.Key) = ""
                        End If

                    ElseIf FieldType = swEnumFieldType.SwCustomInfoDate Then
                        Dim Val As Date = Nothing
                        If Date.TryParse(Value, Val) Then
                            ' The "d" format follows the current culture, so the same date text
                            ' differs between cultures.
                            doc.CustomInfo(kv.Key) = Val.ToString("d")
                        Else
                            doc.CustomInfo(kv.Key) = ""
                        End If

                    ElseIf FieldType = swEnumFieldType.swCustomInfoNumber Then
                        Dim Val As Integer = 0
                        ' Integer.TryParse accepts only whole numbers, e.g. "42" is written as
                        ' "42" and "4.2" clears the property.
                        If Integer.TryParse(Value, Val) Then
                            doc.CustomInfo(kv.Key) = Val.ToString.Replace(GetDecimalSeparator(), ".")
                        Else
                            doc.CustomInfo(kv.Key) = ""
                        End If

                    Else
                        doc.CustomInfo(kv.Key) = Value

                    End If
                End If
            Next

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Writes the properties to the file on disk through the Document Manager, without SOLIDWORKS.
    ''' The document type passed follows the extension. An empty dictionary leaves the file unopened.
    ''' </summary>
    Private Sub PropertySetSw(ByVal [file] As String, ByRef dicPropVal As Dictionary(Of String, String))
        Try
            If dicPropVal.Count = 0 Then Exit Sub

            Dim Log As New StringBuilder
            Log.AppendLine()
            Log.AppendLine("<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<<")

            Dim swApp As SolidWorks.Interop.swdocumentmgr.SwDMApplication = Nothing
            Dim swDoc As SolidWorks.Interop.swdocumentmgr.SwDMDocument10 = Nothing
            Dim sFilePath As String = [file]
            ' Any extension other than the assembly and drawing ones, parts included, is opened as
            ' a part.
            Dim docType As SolidWorks.Interop.swdocumentmgr.SwDmDocumentType = SolidWorks.Interop.swdocumentmgr.SwDmDocumentType.swDmDocumentUnknown
            Dim nOpenError As SolidWorks.Interop.swdocumentmgr.SwDmDocumentOpenError = SolidWorks.Interop.swdocumentmgr.SwDmDocumentOpenError.swDmDocumentOpenErrorNone

            Dim sDcamSwLicKey As String = Nothing

            Dim swDmClassFactory As SolidWorks.Interop.swdocumentmgr.SwDMClassFactory = Nothing
            'Create the ClassFactory object
            BackgroundWorker1.ReportProgress(1, clsGlobal.Rm.GetString("msg_DCAM_SwDMClassFactory", "hole Objekt: {0}", "SwDMClassFactory"))
            ' License key string that GetApplication receives; the Document Manager application
            ' comes from this call.
            sDcamSwLicKey = "YOUR_DOCUMENT_MANAGER_LICENSE_KEY"
            Select Case IO.Path.GetExtension([file]).ToLower
                Case ".sldasm", ".asmdot"
                    docType = CType(swDmEnumDocType.swDmDocumentAssembly, SolidWorks.Interop.swdocumentmgr.SwDmDocumentType)
                Case ".slddrw", ".drwdot"
                    docType = CType(swDmEnumDocType.swDmDocumentDrawing, SolidWorks.Interop.swdocumentmgr.SwDmDocumentType)
                Case Else
                    docType = SolidWorks.Interop.swdocumentmgr.SwDmDocumentType.swDmDocumentPart
            End Select
            ' The factory is created from its registered class ID through Activator rather than
            ' through a referenced class.
            swDmClassFactory = CType(Activator.CreateInstance(System.Runtime.InteropServices.Marshal.GetTypeFromCLSID(New Guid("00AB5D8D-2B8F-416B-9761-92FACC8872BE"))), SolidWorks.Interop.swdocumentmgr.SwDMClassFactory)
            swApp = swDmClassFactory.GetApplication(sDcamSwLicKey)

            BackgroundWorker1.ReportProgress(1, clsGlobal.Rm.GetString("msg_DCAM_swOpen", "öffne Dokument: {0}", [file]))
            ' The document is opened with the Boolean argument False. Any open error other than
            ' none throws with the path and the error name, so nothing is written.
            swDoc = swApp.GetDocument(sFilePath, docType, False, nOpenError)
            Log.AppendLine(clsGlobal.Rm.GetString("msg_DCAM_swOpen", "öffne Dokument: {0}", [file]))
            If nOpenError <> SolidWorks.Interop.swdocumentmgr.SwDmDocumentOpenError.swDmDocumentOpenErrorNone Then Throw New Exception(sFilePath & " " & nOpenError.ToString())

            Dim dicCustomProperty As New Dictionary(Of String, ClassCustomProperty)
            Dim propName As String = Nothing
            Dim propValue As String = Nothing
            Dim propType As SolidWorks.Interop.swdocumentmgr.SwDmCustomInfoType = SolidWorks.Interop.swdocumentmgr.SwDmCustomInfoType.swDmCustomInfoUnknown

            ' Existing properties are read only when there is at least one; each is kept with its
            ' value and type in dicCustomProperty.
            If swDoc.GetCustomPropertyCount < 1 Then
            Else
                For Each propName In swDoc.GetCustomPropertyNames
                    propValue = swDoc.GetCustomProperty(propName, propType)
                    dicCustomProperty.Add(propName, New ClassCustomProperty(propName, propValue, propType))
                    Log.AppendLine(clsGlobal.Rm.GetString("msg_DCAM_swGetProperties", "hole Eigenschaft: {0} = {1}; Type={2}", propName, propValue, propType))
                Next
            End If

            ' FlagDoSave records whether anything was added or changed, so an unchanged file is
            ' closed without saving. Example: a stored Material = S235 with a requested S355
            ' triggers SetCustomProperty and Save, while a requested S235 leaves the file
            ' untouched.
            Dim FlagDoSave As Boolean = False
            For Each kv As KeyValuePair(Of String, String) In dicPropVal
                If Not dicCustomProperty.ContainsKey(kv.Key) Then
                    BackgroundWorker1.ReportProgress(1, clsGlobal.Rm.GetString("msg_DCAM_swAddProperties", "erstelle Eigenschaft: {0} = {1}", kv.Key, kv.Value))
                    ' A new property is created as text, with the requested value, in one call.
                    Dim isSelected As Boolean = swDoc.AddCustomProperty(kv.Key, SolidWorks.Interop.swdocumentmgr.SwDmCustomInfoType.swDmCustomInfoText, kv.Value)
                    Log.AppendLine(clsGlobal.Rm.GetString("msg_DCAM_swAddProperties", "setze Eigenschaft: {0} = {1}", kv.Key, kv.Value) & "; Add=" & isSelected.ToString)
                    FlagDoSave = True
                Else
                    If kv.Value <> dicCustomProperty.Item(kv.Key).PropValue Then
                        BackgroundWorker1.ReportProgress(1, clsGlobal.Rm.GetString("msg_DCAM_swSetProperties", "setze Eigenschaft: {0} = {1}", kv.Key, kv.Value))
                        ' An existing property keeps its stored type; the string is written as is,
                        ' without the type conversion PropertySet applies.
                        swDoc.SetCustomProperty(kv.Key, kv.Value)
                        Log.AppendLine(clsGlobal.Rm.GetString("msg_DCAM_swSetProperties", "setze Eigenschaft: {0} = {1}", kv.Key, kv.Value))
                        FlagDoSave = True
                    End If
                End If
            Next
            If FlagDoSave Then
                BackgroundWorker1.ReportProgress(1, clsGlobal.Rm.GetString("msg_DCAM_swSave", "speichere Dokument: {0}", [file]))
                swDoc.Save()
                Log.AppendLine(clsGlobal.Rm.GetString("msg_DCAM_swSave", "speichere Dokument: {0}", [file]))
            End If

            BackgroundWorker1.ReportProgress(1, clsGlobal.Rm.GetString("msg_DCAM_swClose", "schließe Dokument: {0}", [file]))
            ' The document is closed on this path before the application opens the file.
            swDoc.CloseDoc()
            Log.AppendLine(clsGlobal.Rm.GetString("msg_DCAM_swClose", "schließe Dokument: {0}", [file]))
            Log.AppendLine(">>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>>")

            GC.SuppressFinalize(swDoc)
            GC.SuppressFinalize(swApp)
            GC.SuppressFinalize(swDmClassFactory)

        Catch ex As Exception
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Returns the current culture's decimal separator, for example "," under a German culture.
    ''' </summary>
    Private Shared Function GetDecimalSeparator() As String
        Return CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
    End Function
    ''' <summary>
    ''' Creates the parent folder of a path when it is missing; CreateDirectory also creates missing
    ''' intermediate folders. Blank input is ignored.
    ''' </summary>
    Private Shared Sub FileDirectoryCreate(ByVal [file] As String)
        If [file].Trim.Length = 0 Then Exit Sub
        Dim folder As String = IO.Path.GetDirectoryName([file])
        If Not IO.Directory.Exists(folder) Then IO.Directory.CreateDirectory(folder)
    End Sub

#End Region

    'REM ===========================================================
    Public Sub Open2(ByVal [file] As String,
                     ByRef dicPropVal As Dictionary(Of String, String))
        ' Opens the file through the shell instead of COM. With no sldworks process, the
        ' properties are written to the closed file first. Then either _Prg is started with the
        ' quoted file and waited for, or the file is shell-executed. With running processes, their
        ' windows are searched for a document window showing the file. If found, it is activated
        ' and the properties are left alone; otherwise the properties are written and the file is
        ' shell-executed.
        Try
            Dim processes As Process() = Process.GetProcessesByName("sldworks")
            Dim proc As Process = Nothing
            If processes.Count = 0 Then

                Me.PropertySetSw([file], dicPropVal)

                If IO.File.Exists(_Prg) Then
                    Dim watch As New Stopwatch
                    Dim timeout As Long = 50000
                    watch.Start()

                    Dim info As New System.Diagnostics.ProcessStartInfo(_Prg, CType(Nothing, String))
                    If IO.Directory.Exists(_Wrd) Then info.WorkingDirectory = _Wrd

                    If IO.File.Exists([file]) Then
                        ' The path is quoted, so spaces keep it a single argument. Without an
                        ' existing file, the program starts with no document.
                        info.Arguments = ControlChars.Quote & [file] & ControlChars.Quote
                    End If

                    BackgroundWorker1.ReportProgress(1, clsGlobal.Rm.GetString("msg_DCAM_SwApp_03", "starte Prozess {0} {1}", info.FileName, info.Arguments))
                    proc = Process.Start(info)

                    ' Same 50 s idle wait as in GetAppFromPrg, but nothing is fetched afterwards;
                    ' the _wt sleep only delays completion.
                    While Not proc.WaitForInputIdle()
                        If watch.ElapsedMilliseconds >= timeout Then
                            Throw New Exception("Timeout start process : '" & _Prg & "'!")
                        End If
                        BackgroundWorker1.ReportProgress(1, clsGlobal.Rm.GetString("msg_DCAM_SwApp_04", "warte seit {0} ms auf Prozess Leerlauf", watch.ElapsedMilliseconds))
                        Thread.Sleep(500)
                    End While
                    watch.[Stop]()
                    proc.Dispose()
                    proc = Nothing
                    Thread.Sleep(_wt)
                Else
                    BackgroundWorker1.ReportProgress(1, clsGlobal.Rm.GetString("msg_DCAM_SwApp_06", "starte Prozess per ShellExecute {0}", [file]))
                    Me.ShellExecute([file])
                End If

            Else

                Dim FileName As String = IO.Path.GetFileName([file])
                ' Each sldworks process's main window is restored and brought forward while
                ' searching, even if the document turns up in a later one.
                For Each proc In processes
                    Dim Win As New SystemWindow(proc.MainWindowHandle)
                    If Win.WindowState = Windows.Forms.FormWindowState.Minimized Then Win.Restore()
                    Win.ForegroundWindow()

                    For Each child As SystemWindow In Win.AllChildWindows
                        ' Document windows are searched below an MDI client child, under either
                        ' class name.
                        If child.ClassName = "MDIClient" Or child.ClassName = "swMdiClient" Then

                            For Each win1 As SystemWindow In child.AllChildWindows
                                ' A visible window whose title contains the file name matches,
                                ' ignoring case. This is a substring test, so a window for
                                ' AA.sldprt also matches a search for A.sldprt.
                                If win1.Visible AndAlso win1.Title.IndexOf(FileName, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                                    If win1.WindowState = Windows.Forms.FormWindowState.Minimized Then win1.[Restore]()
                                    win1.Activate()
                                    ' A document already open is only activated, and its
                                    ' properties are not written.
                                    Exit Sub
                                End If
                            Next

                        End If
                    Next
                Next

                ' No window showed the file, so the properties are written to the closed file
                ' before the running instance is asked to open it.
                Me.PropertySetSw([file], dicPropVal)
                BackgroundWorker1.ReportProgress(1, clsGlobal.Rm.GetString("msg_DCAM_SwApp_06", "starte Prozess per ShellExecute {0}", [file]))
                Me.ShellExecute([file])
            End If


        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Asks the user for a template when the target does not exist, with this dialog as owner.
    ''' strExt keeps the target's own extension and strREx its template counterpart, so for a.sldprt
    ''' the filter is "Files (*.sldprt;*.prtdot)|*.sldprt;*.prtdot". The start folder is _TplDir
    ''' when it exists, else the default template folder from the registry. An empty string means no
    ''' folder was found or the dialog was cancelled.
    ''' </summary>
    Private Function GetTemplate2(ByVal [file] As String) As String
        Try
            Dim tmpl As String = ""
            Dim strExt As String = IO.Path.GetExtension([file]).ToLower.Replace(".", "")
            Dim strREx As String = String.Empty

            strREx = strExt.Replace("sldasm", "asmdot")
            strREx = strREx.Replace("slddrw", "drwdot")
            strREx = strREx.Replace("sldprt", "prtdot")

            Dim sldDir As String = _TplDir
            If Not IO.Directory.Exists(_TplDir) Then
                ' A class name starting with SldWorks.Application looks in the application's own
                ' registry branch first; any other name starts with the branch that
                ' GetDCAMSolidWorksTemporaryFolder reads.
                If _Classname.StartsWith("SldWorks.Application", StringComparison.CurrentCultureIgnoreCase) Then
                    sldDir = GetSolidWorksTemporaryFolder("." & strREx)
                    If Not IO.Directory.Exists(sldDir) Then
                        sldDir = GetDCAMSolidWorksTemporaryFolder("." & strREx)
                    End If
                Else
                    sldDir = GetDCAMSolidWorksTemporaryFolder("." & strREx)
                    If Not IO.Directory.Exists(sldDir) Then
                        sldDir = GetSolidWorksTemporaryFolder("." & strREx)
                    End If
                End If
            End If

            If IO.Directory.Exists(sldDir) Then

                Dim ofd As New OpenFileDialog
                With ofd
                    .CheckFileExists = True
                    .Multiselect = False
                    .InitialDirectory = sldDir
                    .Filter = String.Format("Files (*.{0};*.{1})|*.{0};*.{1}", strExt, strREx)
                    If .ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
                        tmpl = .FileName
                    End If
                End With
            End If

            Return tmpl

        Catch ex As Exception
            Throw
        End Try
    End Function
    ''' <summary>
    ''' Searches the RegistryPath key under HKCU for subkeys named "SOLIDWORKS " plus four digits,
    ''' and keeps the one that sorts last after lowercasing; with four-digit suffixes that is the
    ''' highest number. From its Document Templates subkey, it reads the default template path for
    ''' the extension. Returns that template's folder, or an empty string when a key or value is
    ''' missing.
    ''' </summary>
    Private Function GetSolidWorksTemporaryFolder(ByRef strExt As String) As String
        Dim PackageName As String = "SOLIDWORKS"
        Dim RegistryPath As String = "Software\SolidWorks"
        Dim RegistryValue As String = ""

        Dim Register As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.CurrentUser, Microsoft.Win32.RegistryView.Default)
        If Register IsNot Nothing Then

            Dim SubRegister As Microsoft.Win32.RegistryKey = Register.OpenSubKey(RegistryPath, False)
            If SubRegister IsNot Nothing Then

                Dim SubKeyNames As String() = SubRegister.GetSubKeyNames()
                Dim SubVersion As String = ""
                For Each SubKeyName As String In SubKeyNames
                    ' Each # in Like matches exactly one digit, so names with other suffixes are
                    ' skipped.
                    If SubKeyName.ToUpper Like PackageName & " ####" Then
                        If SubVersion.ToLower < SubKeyName.ToLower Then
                            SubVersion = SubKeyName
                        End If
                    End If
                Next

                Dim SubSubRegister As Microsoft.Win32.RegistryKey = SubRegister.OpenSubKey(SubVersion & "\Document Templates", False)
                If SubSubRegister IsNot Nothing Then
                    ' Any extension other than .asmdot and .drwdot reads the part template entry.
                    If strExt = ".asmdot" Then
                        RegistryValue = CStr(SubSubRegister.GetValue("Default Assy template", ""))
                    ElseIf strExt = ".drwdot" Then
                        RegistryValue = CStr(SubSubRegister.GetValue("Default Draw Template", ""))
                    Else
                        RegistryValue = CStr(SubSubRegister.GetValue("Default Part template", ""))
                    End If
                    SubSubRegister.Close()
                End If

                SubRegister.Close()
            End If

            Register.Close()
        End If


        ' The registry holds a template file path, and only its folder is returned.
        If RegistryValue.Length > 0 Then
            RegistryValue = IO.Path.GetDirectoryName(RegistryValue)
        End If

        Return RegistryValue

    End Function
    ''' <summary>
    ''' Same lookup, but over two levels under the key in RegistryPath. First it picks the
    ''' last-sorting subkey starting with PackageName, then below it the last-sorting one starting
    ''' with PackageName2, then reads that subkey's Document Templates values. Returns the
    ''' template's folder or an empty string.
    ''' </summary>
    Private Function GetDCAMSolidWorksTemporaryFolder(ByRef strExt As String) As String
        Dim PackageName As String = "EDMCAD"
        Dim PackageName2 As String = "SOLIDWORKS"
        Dim RegistryPath As String = "Software\DCAM"
        Dim RegistryValue As String = ""

        Dim Register As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.CurrentUser, Microsoft.Win32.RegistryView.Default)
        If Register IsNot Nothing Then

            Dim SubRegister As Microsoft.Win32.RegistryKey = Register.OpenSubKey(RegistryPath, False)
            If SubRegister IsNot Nothing Then

                Dim SubKeyNames As String() = SubRegister.GetSubKeyNames()
                Dim SubVersion As String = ""
                For Each SubKeyName As String In SubKeyNames
                    If SubKeyName.StartsWith(PackageName, StringComparison.CurrentCultureIgnoreCase) Then
                        If SubVersion.ToLower < SubKeyName.ToLower Then
                            SubVersion = SubKeyName
                        End If
                    End If
                Next

                ' When no subkey matched, SubVersion is empty and the lookup continues from
                ' SubRegister itself.
                Dim Sub2Register As Microsoft.Win32.RegistryKey = SubRegister.OpenSubKey(SubVersion, False)
                If Sub2Register IsNot Nothing Then

                    Dim Sub2KeyNames As String() = Sub2Register.GetSubKeyNames()
                    Dim Sub2Version As String = ""
                    For Each SubKeyName As String In Sub2KeyNames
                        If SubKeyName.StartsWith(PackageName2, StringComparison.CurrentCultureIgnoreCase) Then
                            If Sub2Version.ToLower < SubKeyName.ToLower Then
                                Sub2Version = SubKeyName
                            End If
                        End If
                    Next

                    Dim SubSubRegister As Microsoft.Win32.RegistryKey = Sub2Register.OpenSubKey(Sub2Version & "\Document Templates", False)
                    If SubSubRegister IsNot Nothing Then
                        If strExt = ".asmdot" Then
                            RegistryValue = CStr(SubSubRegister.GetValue("Default Assy template", ""))
                        ElseIf strExt = ".drwdot" Then
                            RegistryValue = CStr(SubSubRegister.GetValue("Default Draw Template", ""))
                        Else
                            RegistryValue = CStr(SubSubRegister.GetValue("Default Part template", ""))
                        End If
                        SubSubRegister.Close()
                    End If

                    Sub2Register.Close()
                End If

                SubRegister.Close()
            End If

            Register.Close()
        End If


        If RegistryValue.Length > 0 Then
            RegistryValue = IO.Path.GetDirectoryName(RegistryValue)
        End If

        Return RegistryValue

    End Function
    ''' <summary>
    ''' Limits a name to a fixed character set. Space, hyphen, period, digits, ASCII letters and
    ''' underscore are kept; the six listed code points become two-letter spellings; every other
    ''' character becomes an underscore. Example: "Teil 1/2 (neu)" becomes "Teil 1_2 _neu_".
    ''' </summary>
    Private Function PurgeStr(ByVal s As String) As String
        Dim r As New Text.StringBuilder
        For Each c As Char In s.ToCharArray
            ' Each UTF-16 unit is tested on its own, so a character outside the basic plane
            ' arrives as two units and becomes two underscores.
            Dim i As Integer = Convert.ToInt32(c)
            If i = 32 Or
                    (45 <= i And i <= 46) Or
                    (48 <= i And i <= 57) Or
                    (65 <= i And i <= 90) Or
                    (i = 95) Or
                    (97 <= i And i <= 122) Then
                r.Append(c)

            ElseIf i = 196 Then
                r.Append("Ae")
            ElseIf i = 214 Then
                r.Append("Oe")
            ElseIf i = 220 Then
                r.Append("Ue")
            ElseIf i = 228 Then
                r.Append("ae")
            ElseIf i = 246 Then
                r.Append("oe")
            ElseIf i = 252 Then
                r.Append("ue")
            Else
                r.Append("_")
            End If
        Next
        Return r.ToString
    End Function

    'REM ===========================================================
    Public Sub Open3(ByVal [file] As String,
                     ByRef dicPropVal As Dictionary(Of String, String))
        ' Alternative COM path. After activating the application, it refuses to run while a
        ' command is active and offers to save modified documents. It then activates an open
        ' document, opens the existing file, or creates the file from a template chosen in
        ' GetTemplate. Around opening or creating, the add-in's document and idle events are
        ' suppressed and then re-enabled, followed by NEW_ON_MODEL_callback. Properties are
        ' written into the live document through PropertySet.
        Try
            Dim swApp As SldWorks.SldWorks = Me.GetApp
            Me.AppActivate2(swApp)

            Dim addInName As String = "DCAMCUT"
            Dim ClsId As String = Me.GetAddInClsId(swApp, addInName)

            Dim IsCmdRunning As Integer = 0
            Dim mainCmdGroup As String = [String].Empty
            Dim IsCmdInProgress As Boolean = False
            swApp.GetRunningCommandInfo(IsCmdRunning, mainCmdGroup, IsCmdInProgress)
            ' Unlike Open, an active command is reported inside the application, and the method
            ' returns without an exception.
            If IsCmdInProgress Then
                Dim strMsg As String = clsGlobal.Rm.GetString("msg_DCAM_RunningCommandInfo", "Der Befehl '{0}' ist aktiv. Aktion abbrechen!", mainCmdGroup)
                swApp.SendMsgToUser2(strMsg, swMessageBoxIcon_e.swMbInformation, swMessageBoxBtn_e.swMbOk)
                Exit Sub
            End If

            ' Cancelling the save prompt stops the whole action.
            If Not Me.SwDocSaveAll(swApp) Then Exit Sub

            Dim swDoc As SldWorks.ModelDoc2 = Nothing
            Dim Errors As Integer = 0
            Dim Warnings As Integer = 0
            Dim SaveOptions As Integer = 0

            If IO.File.Exists([file]) Then
                swDoc = Me.GetDoc(swApp, [file])
                If swDoc IsNot Nothing Then
                    BackgroundWorker1.ReportProgress(1, clsGlobal.Rm.GetString("msg_DCAM_DocActivate", "aktiviere Dokument {0}", [file]))
                    Dim strTitle As String = swDoc.GetTitle()
                    swApp.ActivateDoc2(strTitle, False, Errors)
                    Me.DocActivate2(swApp)
                    ' An already open document gets its properties through the live document, and
                    ' nothing else is opened.
                    Me.PropertySet(swDoc, dicPropVal)
                    Exit Sub
                End If
                BackgroundWorker1.ReportProgress(1, clsGlobal.Rm.GetString("msg_DCAM_DocOpen", "Dokument {0} öffnen", [file]))
                Dim objDcamCut As dcamcut.Cdcamcut_addin = CType(Me.GetAddInObject(swApp, ClsId, addInName), dcamcut.Cdcamcut_addin)
                If objDcamCut IsNot Nothing Then
                    ' Events stay suppressed while the document opens and its properties are set;
                    ' they are re-enabled before the callback below.
                    objDcamCut.ignore_document_events(True)
                    objDcamCut.ignore_idle_event(True)
                End If
                swDoc = swApp.OpenDoc6([file], SldWorks.swDocumentTypes_e.swDocPART, SldWorks.swOpenDocOptions_e.swOpenDocOptions_Silent, "", Warnings, Errors)
                DocActivate2(swApp)
                Me.PropertySet(swDoc, dicPropVal)
                If objDcamCut IsNot Nothing Then
                    objDcamCut.ignore_idle_event(False)
                    objDcamCut.ignore_document_events(False)
                    objDcamCut.NEW_ON_MODEL_callback()
                End If
                If objDcamCut IsNot Nothing Then GC.SuppressFinalize(objDcamCut)
                If swDoc IsNot Nothing Then GC.SuppressFinalize(swDoc)
                If swApp IsNot Nothing Then GC.SuppressFinalize(swApp)

            Else
                BackgroundWorker1.ReportProgress(1, clsGlobal.Rm.GetString("msg_DCAM_DocTpl", "Vorlage für das Dokument {0} wählen", [file]))
                Dim tmpl As String = Me.GetTemplate(swApp, [file])
                If tmpl.Length > 0 Then
                    Dim objDcamCut As dcamcut.Cdcamcut_addin = CType(Me.GetAddInObject(swApp, ClsId, addInName), dcamcut.Cdcamcut_addin)

                    objDcamCut.ignore_document_events(True)
                    objDcamCut.ignore_idle_event(True)
                    Dim SheetScaleX As Double = 0
                    Dim SheetScaleY As Double = 0
                    Select Case IO.Path.GetExtension([file]).ToLower
                        Case ".sldprt", ".prtdot"
                            swDoc = swApp.NewDocument(tmpl, 0, SheetScaleX, SheetScaleY)
                            Dim swmodel As SldWorks.ModelDoc2 = swApp.ActiveDoc
                            swApp.Visible = True
                            swmodel.ViewZoomtofit2()
                            ' The new part is saved under the target path at once, so the file
                            ' exists on disk before the properties are written.
                            swmodel.SaveAs4([file], 0, SldWorks.swSaveAsOptions_e.swSaveAsOptions_Silent, SaveOptions, Errors)

                        Case ".sldasm", ".asmdot"
                            swDoc = swApp.NewDocument(tmpl, 0, SheetScaleX, SheetScaleY)
                            Dim swmodel As SldWorks.ModelDoc2 = swApp.ActiveDoc
                            swApp.Visible = True
                            swmodel.ViewZoomtofit2()
                            swmodel.SaveAs4([file], 0, SldWorks.swSaveAsOptions_e.swSaveAsOptions_Silent, SaveOptions, Errors)

                        Case ".slddrw", ".drwdot"
                            ' Drawings pass paper size value 12 with a sheet width of 1.189 and a
                            ' height of 841/1000 = 0.841; parts and assemblies pass 0 and zero
                            ' sizes.
                            SheetScaleX = 1.189
                            SheetScaleY = 841.0 / 1000
                            swDoc = swApp.NewDocument(tmpl, 12, SheetScaleX, SheetScaleY)
                            Dim swmodel As SldWorks.ModelDoc2 = swApp.ActiveDoc
                            swApp.Visible = True
                            swmodel.ViewZoomtofit2()
                            swmodel.SaveAs4([file], 0, SldWorks.swSaveAsOptions_e.swSaveAsOptions_Silent, SaveOptions, Errors)

                    End Select
                    Me.DocActivate2(swApp)
                    Me.PropertySet(swDoc, dicPropVal)
                    objDcamCut.ignore_document_events(False)
                    objDcamCut.ignore_idle_event(False)
                    objDcamCut.NEW_ON_MODEL_callback()
                End If
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub
    ''' <summary>
    ''' Collects the titles of all documents with unsaved changes and, if there are any, asks in an
    ''' OK/Cancel box: the prompt, blank lines, then one "- title" line per document. OK saves each
    ''' modified document silently with its referenced files and returns True; Cancel returns False.
    ''' With no documents, or none modified, it returns True without asking.
    ''' </summary>
    Private Function SwDocSaveAll(ByRef app As SldWorks.SldWorks) As Boolean
        Dim swDoc As SldWorks.ModelDoc2 = Nothing
        Dim Errors As Long
        Dim Warnings As Long
        If app.GetDocumentCount > 0 Then
            Dim lstDocsToSave As New List(Of String)
            For Each swDoc In app.GetDocuments
                If swDoc.GetSaveFlag Then
                    lstDocsToSave.Add(swDoc.GetTitle)
                End If
            Next
            If lstDocsToSave.Count > 0 Then
                Dim strMsg As String = clsGlobal.Rm.GetString("msg_DCAM_DocSaveAll", "Geänderte Dokumente speichern?")
                strMsg &= vbCrLf & vbCrLf & vbCrLf & "- " & String.Join(vbCrLf & "- ", lstDocsToSave.ToArray)
                Dim msgsaveall As Integer = app.SendMsgToUser2(strMsg, swMessageBoxIcon_e.swMbQuestion, swMessageBoxBtn_e.swMbOkCancel)
                ' SendMsgToUser2 returns an integer that is compared with the local result enum,
                ' so those numbers must match the application's.
                If msgsaveall = swMessageBoxResult_e.swMbHitOk Then
                    For Each swDoc In app.GetDocuments
                        If swDoc.GetSaveFlag Then
                            swDoc.Save3(SldWorks.swSaveAsOptions_e.swSaveAsOptions_Silent Or SldWorks.swSaveAsOptions_e.swSaveAsOptions_SaveReferenced, Errors, Warnings)
                            swDoc.WindowRedraw()
                        End If
                    Next
                    Return True
                Else
                    Return False
                End If
            End If
        End If
        Return True
    End Function
    ''' <summary>
    ''' Searches the 64-bit HKLM add-in key of the running application version for a subkey whose
    ''' Title value starts with title, ignoring case. The subkey name is returned as the class ID,
    ''' and title is updated through ByRef to the full registered title. An empty string means no
    ''' match.
    ''' </summary>
    Private Function GetAddInClsId(ByRef app As SldWorks.SldWorks, ByRef title As String) As String
        Dim AddinId As String = String.Empty
        Dim RegistryPath As String = "SOFTWARE\" & app.GetCurrSolidWorksRegSubKey & "\Addins"

        Dim RegView As Microsoft.Win32.RegistryView = Microsoft.Win32.RegistryView.Registry64
        Dim Register As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, RegView)

        If Register IsNot Nothing Then
            Dim AddInRegister As Microsoft.Win32.RegistryKey = Register.OpenSubKey(RegistryPath, False)
            If AddInRegister IsNot Nothing Then
                For Each AddInName As String In AddInRegister.GetSubKeyNames
                    Dim SubSubRegister As Microsoft.Win32.RegistryKey = AddInRegister.OpenSubKey(AddInName, False)
                    If SubSubRegister IsNot Nothing Then
                        Dim AddInTitle As String = CStr(SubSubRegister.GetValue("Title", ""))
                        If AddInTitle.ToString.StartsWith(title, StringComparison.CurrentCultureIgnoreCase) Then
                            title = AddInTitle
                            AddinId = AddInName
                            SubSubRegister.Close()
                            Exit For
                        End If
                        SubSubRegister.Close()
                    End If
                Next
                AddInRegister.Close()
            End If
            Register.Close()
        End If
        Return AddinId
    End Function

    ''' <summary>
    ''' Polls the application every 500 ms, for at most 10 s, for the loaded add-in object with this
    ''' class ID, and reports the wait through the worker. Example: an add-in available after 1.2 s
    ''' is returned on the fourth poll, at about 1.5 s. An empty class ID returns Nothing at once,
    ''' and a timeout throws.
    ''' </summary>
    Private Function GetAddInObject(ByRef app As SldWorks.SldWorks, ClsId As String, title As String) As Object
        If String.IsNullOrEmpty(ClsId) Then Return Nothing
        Dim objDcamCut As dcamcut.Cdcamcut_addin = Nothing
        Dim watch As New Stopwatch
        Dim timeout As Long = 10000
        watch.Start()
        'GetAddInObject
        While objDcamCut Is Nothing
            objDcamCut = CType(app.GetAddInObject(ClsId), dcamcut.Cdcamcut_addin)
            If objDcamCut IsNot Nothing Then Exit While
            If watch.ElapsedMilliseconds >= timeout Then
                Throw New Exception("Timeout GetAddInObject('" & ClsId & "') " & title & "!")
            End If
            BackgroundWorker1.ReportProgress(1, clsGlobal.Rm.GetString("msg_DCAM_SwApp_05", "warte {1} ms auf das Objekt {0}", title, watch.ElapsedMilliseconds))
            Thread.Sleep(500)
        End While
        watch.[Stop]()
        Return objDcamCut
    End Function

#Region "Win32-API"
    ''' <summary>
    ''' Win32 declarations for window state, window text and foreground handling; every member is
    ''' shared, so no instance is needed.
    ''' </summary>
    Friend NotInheritable Class NativeMethods
        Public Sub New()

        End Sub

        <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="IsIconic")> _
        Friend Shared Function IsIconic(ByVal hWnd As IntPtr) As IntPtr
        End Function

        <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="GetParent")> _
        Friend Shared Function GetParent(ByVal hWnd As IntPtr) As IntPtr
        End Function

        ''' <summary>
        ''' Show commands accepted by ShowWindowAsync.
        ''' </summary>
        Friend Const SW_SHOWNORMAL As Integer = 1
        Friend Const SW_SHOWMINIMIZED As Integer = 2
        Friend Const SW_SHOWMAXIMIZED As Integer = 3
        <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="ShowWindowAsync")> _
        Friend Shared Function ShowWindowAsync(ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean
        End Function
        ''' <summary>
        ''' IsIconic returns nonzero for a minimized window, so any non-zero result gives True.
        ''' </summary>
        Friend Shared Function IsWindowMinimized(ByVal hwnd As IntPtr) As Boolean
            Return Not IsIconic(hwnd) = IntPtr.Zero
        End Function
        ' Workaround for Win NT / Win 2000 / Win 7
        Private Const KEYEVENTF_KEYUP As Integer = &H2
        Private Const VK_MENU As Integer = &H12
        Private Const ASFW_ANY As Integer = -1
        Private Const LSFW_LOCK As Integer = 1
        Private Const LSFW_UNLOCK As Integer = 2
        ' Use key event to change foreground process
        <System.Runtime.InteropServices.DllImport("user32", EntryPoint:="keybd_event", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
        Public Shared Function apikeybd_event(ByVal vKey As Integer, ByVal bScan As Integer, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer) As Boolean
        End Function
        ' Disables the ability for any process to move the foreground window.
        <System.Runtime.InteropServices.DllImport("user32", EntryPoint:="LockSetForegroundWindow", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
        Private Shared Function apiLockSetForegroundWindow(ByVal uLockCode As Integer) As Boolean
        End Function
        ' Enables a process to set the foreground window with SetForegroundWindow()
        <System.Runtime.InteropServices.DllImport("user32", EntryPoint:="AllowSetForegroundWindow", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
        Private Shared Function apiAllowSetForegroundWindow(ByVal dwProcessId As Integer) As Boolean
        End Function
        <System.Runtime.InteropServices.DllImport("user32", EntryPoint:="SetForegroundWindow", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True, ExactSpelling:=True)> _
        Private Shared Function apiSetForegroundWindow(ByVal hWnd As Integer) As Boolean
        End Function
        ''' <summary>
        ''' Lifts the foreground lock, lets any process set the foreground and sends a synthetic
        ''' VK_MENU key event. It then sets the window and locks again, returning the
        ''' SetForegroundWindow result.
        ''' </summary>
        Friend Shared Function ForceForeground(ByVal hWnd As Integer) As Boolean
            apiLockSetForegroundWindow(LSFW_UNLOCK)
            apiAllowSetForegroundWindow(ASFW_ANY)
            apikeybd_event(VK_MENU, 0, -1, -12)
            Dim success As Boolean = apiSetForegroundWindow(hWnd)
            apiLockSetForegroundWindow(LSFW_LOCK)
            Return success
        End Function


        <System.Runtime.InteropServices.DllImport("User32.dll", EntryPoint:="SetForegroundWindow")> _
        Friend Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
        End Function

        <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="GetWindowTextLength", CharSet:=System.Runtime.InteropServices.CharSet.Auto, SetLastError:=True)> _
        Friend Shared Function GetWindowTextLength(ByVal hwnd As IntPtr) As Integer
        End Function

        <System.Runtime.InteropServices.DllImport("user32.dll", EntryPoint:="GetWindowText", CharSet:=System.Runtime.InteropServices.CharSet.Ansi, SetLastError:=True)> _
        Friend Shared Function GetWindowText(ByVal hwnd As IntPtr, <System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpString As System.Text.StringBuilder, ByVal cch As Integer) As Integer
        End Function

        ''' <summary>
        ''' Returns Nothing for a non-positive handle or a window without text. The buffer holds the
        ''' text plus its terminating null character, e.g. 12 characters for a title of length 11.
        ''' </summary>
        Friend Shared Function GetText(ByVal hWnd As IntPtr) As String
            If hWnd.ToInt32() <= 0 Then
                Return Nothing
            End If
            Dim length As Integer = NativeMethods.GetWindowTextLength(hWnd)
            If length = 0 Then
                Return Nothing
            End If
            Dim sb As New System.Text.StringBuilder("", length + 1)
            NativeMethods.GetWindowText(hWnd, sb, sb.Capacity)
            Return sb.ToString()
        End Function
    End Class
#End Region

#Region "Error Codes"
    ''' <summary>
    ''' Local copies of the message box constants passed to SendMsgToUser2; their numbers must stay
    ''' equal to the application's values.
    ''' </summary>
    Private Enum swMessageBoxBtn_e
        swMbAbortRetryIgnore = 1
        swMbOk = 2
        swMbOkCancel = 3
        swMbRetryCancel = 4
        swMbYesNo = 5
        swMbYesNoCancel = 6
    End Enum
    Private Enum swMessageBoxIcon_e
        swMbInformation = 2
        swMbQuestion = 3
        swMbStop = 4
        swMbWarning = 1
    End Enum
    ''' <summary>
    ''' Only swMbHitOk is tested, in SwDocSaveAll, against the integer that SendMsgToUser2 returns.
    ''' </summary>
    Private Enum swMessageBoxResult_e
        swMbHitAbort = 1
        swMbHitCancel = 7
        swMbHitIgnore = 2
        swMbHitNo = 3
        swMbHitOk = 4
        swMbHitRetry = 5
        swMbHitYes = 6
    End Enum
    ''' <summary>
    ''' Cast to the Document Manager's document type in PropertySetSw, so each number must equal the
    ''' matching library value.
    ''' </summary>
    Private Enum swDmEnumDocType
        swDmDocumentUnknown = 0
        swDmDocumentPart = 1
        swDmDocumentAssembly = 2
        swDmDocumentDrawing = 3
    End Enum
    ''' <summary>
    ''' Compared with the result of GetCustomInfoType2 and passed to AddCustomInfo2 in PropertySet,
    ''' so the numbers must match what the application uses.
    ''' </summary>
    Private Enum swEnumFieldType
        swCustomInfoUnknow = 0
        swCustomInfoText = 30
        SwCustomInfoDate = 64
        swCustomInfoNumber = 3
        swCustomInfoYesOrNo = 11
    End Enum
#End Region

End Class
