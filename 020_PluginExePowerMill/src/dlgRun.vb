' Drives a PowerMill project from command-line arguments. After the form loads, a one-shot timer
' calls Run, which reads the arguments into fields and builds a map of project property names to
' values. Run then starts the background worker, whose Open call either reuses a running PowerMill
' instance whose active project folder matches the file path or attaches to PowerMill and loads or
' creates that project. Open then brings the main window forward and writes each mapped property
' as a project parameter. Progress text flows back through ReportProgress to the status bar, and
' the form closes itself when the worker completes or when Run fails.
Imports System.IO
Imports System.Text
Imports System.Runtime.InteropServices
Imports MelneNor.Settings
Imports Autodesk.ProductInterface.PowerMILL

Public Class dlgRun
    ''' <summary>
    ''' Must be assigned by the caller before the timer fires; Run reads keys "hwnd", "cmd", "info"
    ''' and "file", and a Nothing dictionary makes Run fail and the form close.
    ''' </summary>
    Public _CmdArgs As Generic.Dictionary(Of String, String)

    Private _Hwnd As IntPtr = IntPtr.Zero
    Private _Command As String = ""

    Private _Cmd As String = ""
    Private _CamInfo As String = ""
    Private _Classname As String = "PowerMill.Application"
    Private _CopyDirToClipboard As Boolean = False

    Private _File As String = ""
    Private _Dir As String = ""
    Private _dsCamInfo As DataSet = Nothing
    ''' <summary>
    ''' Property name to resolved value, filled by Run and handed to Open; it stays empty when no
    ''' CamInfo XML exists, so Open then sets no parameters.
    ''' </summary>
    Private _dicPropRef As Generic.Dictionary(Of String, String)

    ''' <summary>
    ''' Win32 user32 imports plus small wrappers for window state, window title and foreground
    ''' activation.
    ''' </summary>
    Friend NotInheritable Class NativeMethods
        Friend Const SW_SHOWNORMAL As Integer = 1
        Friend Const SW_SHOWMINIMIZED As Integer = 2
        Friend Const SW_SHOWMAXIMIZED As Integer = 3
        Private Const KEYEVENTF_KEYUP As Integer = 2
        Private Const VK_MENU As Integer = &H12
        Private Const ASFW_ANY As Integer = -1
        Private Const LSFW_LOCK As Integer = 1
        Private Const LSFW_UNLOCK As Integer = 2

        <DllImport("user32.dll", EntryPoint:="IsIconic")>
        Friend Shared Function IsIconic(ByVal hWnd As IntPtr) As IntPtr
        End Function
        <DllImport("user32.dll", EntryPoint:="GetParent")>
        Friend Shared Function GetParent(ByVal hWnd As IntPtr) As IntPtr
        End Function
        <DllImport("user32.dll", EntryPoint:="ShowWindowAsync")>
        Friend Shared Function ShowWindowAsync(ByVal hWnd As IntPtr, ByVal nCmdShow As Integer) As Boolean
        End Function
        <DllImport("User32.dll", EntryPoint:="SetForegroundWindow")>
        Friend Shared Function SetForegroundWindow(ByVal hWnd As IntPtr) As Boolean
        End Function

        Public Declare Function apikeybd_event Lib "user32" Alias "keybd_event" (ByVal vKey As Integer, ByVal bScan As Integer, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer) As Boolean
        Private Declare Function apiLockSetForegroundWindow Lib "user32" Alias "LockSetForegroundWindow" _
        (ByVal uLockCode As Integer) As Boolean
        Private Declare Function apiAllowSetForegroundWindow Lib "user32" Alias "AllowSetForegroundWindow" _
        (ByVal dwProcessId As Integer) As Boolean
        Private Declare Function apiSetForegroundWindow Lib "user32" Alias "SetForegroundWindow" _
        (ByVal hWnd As Integer) As Boolean

        <DllImport("user32.dll", EntryPoint:="GetWindowTextLength", CharSet:=CharSet.Auto, SetLastError:=True)>
        Friend Shared Function GetWindowTextLength(ByVal hwnd As IntPtr) As Integer
        End Function
        <DllImport("user32.dll", EntryPoint:="GetWindowText", CharSet:=CharSet.Ansi, SetLastError:=True)>
        Friend Shared Function GetWindowText(ByVal hwnd As IntPtr, <MarshalAs(UnmanagedType.LPStr)> ByVal lpString As System.Text.StringBuilder, ByVal cch As Integer) As Integer
        End Function

        Friend Shared Function IsWindowMinimized(ByVal hwnd As IntPtr) As Boolean
            ' IsIconic returns non-zero for a minimized window, so any non-zero handle-sized
            ' result means minimized.
            Return IsIconic(hwnd) <> 0
        End Function
        Friend Shared Function ForceForeground(hWnd As Integer) As Boolean
            Dim ret As Boolean
            ' The steps run in a fixed order: unlock foreground changes, allow any process to take
            ' the foreground, send a key event, set the window, then lock again. The result is
            ' that of the SetForegroundWindow call.
            apiLockSetForegroundWindow(LSFW_UNLOCK)
            'New foreground program can now set the foreground window
            apiAllowSetForegroundWindow(ASFW_ANY)
            apikeybd_event(VK_MENU, 0, -1, -12)
            ret = apiSetForegroundWindow(hWnd)
            apiLockSetForegroundWindow(LSFW_LOCK)
            Return ret
        End Function
        Friend Shared Function GetText(hWnd As IntPtr) As String
            ' Zero or negative handles give Nothing rather than calling into user32.
            If hWnd.ToInt32 <= 0 Then Return Nothing

            Dim len As Integer = GetWindowTextLength(hWnd)
            If 0 = len Then Return Nothing

            ' Capacity is one more than the text length to leave room for the terminating null; a
            ' 10-character title gets capacity 11, so all 10 characters are copied.
            Dim title As New StringBuilder("", len + 1)
            GetWindowText(hWnd, title, title.Capacity)
            Return title.ToString
        End Function
    End Class
    Private Sub dlgRun_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' The status and shutdown of the worker happen only while it is still running; an idle
            ' worker is left alone.
            If BackgroundWorker1.IsBusy Then
                Call Status(Rm.GetString("msg_PowerMill_Cancel", "Aktion abgebrochen!"))
                BackgroundWorker1.Abort()
                BackgroundWorker1.Dispose()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub dlgRun_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Try
            Me.Icon = My.Resources.icPlugin
            ' The title format is filled with an empty name here and refilled with the file path
            ' once Run has read it.
            Me.Text = Rm.GetString(Me.Name & "_Text", "CAMMAN - PowerMill - [{0}]", "")

            With BackgroundWorker1
                .WorkerReportsProgress = True
                .WorkerSupportsCancellation = True
            End With

            With Timer1
                .Stop()
                ' The timer lets the form appear before work starts; Timer1_Tick stops it first,
                ' so Run is invoked only once.
                .Interval = 100
                .Start()
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub Timer1_Tick(sender As Object, e As System.EventArgs) Handles Timer1.Tick
        Try
            Timer1.Stop()
            ' Run returns False only from its exception handler; on True the form stays open until
            ' the worker's completion handler closes it.
            If Run() = False Then
                Call Status(Rm.GetString("msg_PowerMill_Ready", "fertig ..."))
                Me.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Public Function Run() As Boolean
        Try
            Call Status(Rm.GetString("msg_PowerMill_Start", "start ..."))

            With _CmdArgs
                ' The "hwnd" value is converted to Long; a non-numeric value throws, which the
                ' handler below turns into a False result.
                If .ContainsKey("hwnd") Then _Hwnd = CType(.Item("hwnd"), Long)
                If .ContainsKey("cmd") Then _Cmd = .Item("cmd")

                'Alle Properties
                Dim ds As New clsDsPropsSet
                ds.DataLoad()

                _dicPropRef = New Generic.Dictionary(Of String, String)


                If .ContainsKey("info") Then _CamInfo = .Item("info")
                If _CamInfo.Length = 0 Then
                    ' With no "info" argument, or an empty one, the CamInfo XML is expected in the
                    ' temp directory.
                    _CamInfo = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.TmpDir, "CamInfo.xml")
                End If
                _CamInfo = _CamInfo.Replace(ControlChars.Quote, "")

                If .ContainsKey("file") Then _File = .Item("file")
                _File = _File.Replace(ControlChars.Quote, "")
                ' _Dir stays empty when no file was passed.
                If _File.Length > 0 Then
                    _Dir = Path.GetDirectoryName(_File)
                End If
                _Classname = StA("PmClassname", "PowerMILL.Application")
                _CopyDirToClipboard = StA("CopyDirToClipboard", False)

                Call Status(Rm.GetString("msg_PowerMill_Poperties", "ermittle Eigenschaften ..."))

                ' Property mapping happens only when the CamInfo file exists; otherwise
                ' _dicPropRef stays empty and _dsCamInfo stays Nothing.
                If _CamInfo.Length > 0 AndAlso File.Exists(_CamInfo) Then
                    _dsCamInfo = GetDsCamInfo(_CamInfo)

                    'Hashtable füllen
                    For Each dr As DataRow In ds.Tables("PropsSet").Rows
                        ' Dictionary.Add throws on a repeated PropName, which aborts Run through
                        ' its exception handler; DBNull names and values become empty strings.
                        _dicPropRef.Add(NZ(dr.Item("PropName"), ""), NZ(dr.Item("PropValue"), ""))
                    Next

                    Dim dtNc As DataTable = _dsCamInfo.Tables("NcData")
                    ' Only the first NcData row is used (see Exit For). If the table has no rows,
                    ' every property keeps its stored value. Example: PropName "Material" with
                    ' PropValue "MAT" and an NcData column MAT holding "Steel" ends as Material =
                    ' "Steel"; a PropValue that names no column is kept as a literal.
                    For Each dr As DataRow In dtNc.Rows
                        'Wenn Property NCData = Col Name, dann Property Wert tauschen
                        'Abhängigkeit invers suchen, da hier die Richtung flipped, Eigenschaft wird auf Spalte abgebildet!
                        'Liste erstellen, da während der Itereation der Wert ersetzt wird...
                        For Each k As String In _dicPropRef.Keys.ToList
                            Dim v1 As String = _dicPropRef(k)
                            If dtNc.Columns.Contains(v1) Then _dicPropRef(k) = NZ(dr.Item(v1), "")
                        Next
                        Exit For
                    Next
                    dtNc = Nothing
                End If

            End With

            Me.Text = Rm.GetString(Me.Name & "_Text", "CAMMAN - PowerMill - [{0}]", _File)

            Call Status(Rm.GetString("msg_PowerMill_TryOpen", "versuche Projekt: {0} zu offnen ...", _File))

            ' Uses the parent folder of the file path, matching the folder Open creates if
            ' missing.
            If _CopyDirToClipboard Then Clipboard.SetText(Path.GetDirectoryName(_File))

            ' RunWorkerAsync is called without an argument, so DoWork works only from the fields
            ' set above.
            BackgroundWorker1.RunWorkerAsync()

            Return True

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal)
            Return False
        End Try
    End Function

    Private Function NZ(Value As Object, DefaultValue As Object) As Object
        ' Only DBNull is replaced; Nothing and other values pass through unchanged.
        If IsDBNull(Value) Then
            Return DefaultValue
        Else
            Return Value
        End If
    End Function

    Private Function GetDsCamInfo(xmlCamInfo As String) As DataSet
        If File.Exists(xmlCamInfo) Then
            Dim ds As New DataSet("CamInfo")
            ' ReadXml infers the schema from the file, so tables and columns such as NcData exist
            ' only if the XML contains them; AcceptChanges marks the loaded rows as unchanged.
            ds.ReadXml(xmlCamInfo)
            ds.AcceptChanges()

            Return ds
        Else
            Return Nothing
        End If
    End Function

    Private Sub BackgroundWorker1_DoWork(sender As System.Object, e As System.ComponentModel.DoWorkEventArgs) Handles BackgroundWorker1.DoWork
        Try
            Dim argv As List(Of Object) = CType(e.Argument, List(Of Object))
            ' Runs on the worker thread. Exceptions are shown here, so the worker still completes
            ' normally and RunWorkerCompleted closes the form.
            Call Open(_File, _Classname, _dicPropRef)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal)
        End Try
    End Sub

    Private Sub BackgroundWorker1_ProgressChanged(sender As System.Object, e As System.ComponentModel.ProgressChangedEventArgs) Handles BackgroundWorker1.ProgressChanged
        Try
            ' The message arrives as UserState from ReportProgress in Open; the percentage value
            ' is ignored. This handler runs on the UI thread, so it may update the status label.
            Dim message As String = e.UserState.ToString
            Call Status(message)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal)
        End Try
    End Sub

    Private Sub BackgroundWorker1_RunWorkerCompleted(sender As System.Object, e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles BackgroundWorker1.RunWorkerCompleted
        Try
            Call Status(Rm.GetString("msg_PowerMill_Ready", "fertig ..."))
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal)
        End Try
    End Sub

    Private Sub Status(strText As String)
        Try
            ToolStripStatusLabel1.Text = strText
            ' Refresh repaints immediately, so the text shows even while the UI thread is still
            ' busy inside Run; any failure to update is silently ignored.
            StatusStrip1.Refresh()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' The file argument is treated as a project folder, and its parent is created if absent.
    ''' className is used only in a progress message. Exceptions are rethrown to DoWork.
    ''' </summary>
    Public Overloads Sub Open(ByVal file As String, className As String, ByRef dicPropVal As Generic.Dictionary(Of String, String))
        Try
            Dim f As String = file
            Dim dir As String = Path.GetDirectoryName(f)

            Dim PMApp As PMAutomation = Nothing
            Dim pmPm As PowerMILL.Application = Nothing
            Dim PMDir As Autodesk.FileSystem.Directory = Nothing
            Dim PMProject As PMProject = Nothing

            '*** Access running PowerMill instances ***
            BackgroundWorker1.ReportProgress(1, Rm.GetString("msg_PowerMill_GetRunningInstances", "Laufende Instanzen: '{0}' ermitteln ...", className))
            ' Each running instance is inspected in turn; the first whose active project folder
            ' matches f is kept.
            Dim runningInstances As List(Of Object) = PMDNConnect.GetRunningInstances()

            '*** Eine laufende Instanz für ein geladenenes Projekt suchen
            For Each pmPm In runningInstances
                PMApp = New PMAutomation(pmPm)
                PMProject = PMApp.ActiveProject

                ' The match ignores case and trailing separators on the project path, for example
                ' "C:\Jobs\A\" matches "c:\jobs\a". A project without a directory never matches,
                ' and trailing separators on f itself are not trimmed.
                If Not (PMProject.Directory Is Nothing OrElse PMProject.Directory.Path.ToLower.TrimEnd(Path.DirectorySeparatorChar) <> f.ToLower) Then
                    Exit For
                End If

                '*** Wenn keine laufender Powermill Prozess mit geladenem Projekt: pmPm, PMApp und PMProject auf Nothing setzen
                pmPm = Nothing
                PMApp = Nothing
                PMProject = Nothing
            Next

            If (PMApp Is Nothing) Then
                '*** No running instance found, create new one and open project ***
                '*** Open and activate a project, otherwise PowerMILL shows some error messages
                If Not Directory.Exists(dir) Then Directory.CreateDirectory(dir)

                PMApp = New PMAutomation(Autodesk.ProductInterface.InstanceReuse.UseExistingInstance, CType(1, Modes))
                PMDir = New Autodesk.FileSystem.Directory(f)
                ' An existing folder is loaded as a project; otherwise the instance's current
                ' active project is saved under f, which creates the new project.
                If PMDir.Exists Then
                    '*** Load PowerMILL project file from disk and activate it ***
                    BackgroundWorker1.ReportProgress(1, Rm.GetString("msg_PowerMill_Project_Load", "Projekt: '{0}' laden", f))
                    PMProject = PMApp.LoadProject(PMDir, False)
                Else
                    '*** Create new PowerMILL project file and activate it ***
                    BackgroundWorker1.ReportProgress(1, Rm.GetString("msg_PowerMill_Project_Create", "Projekt: '{0}' erstellen", f))
                    PMProject = PMApp.ActiveProject
                    BackgroundWorker1.ReportProgress(1, Rm.GetString("msg_PowerMill_Project_Save", "Projekt: '{0}' speichern", f))
                    PMProject.SaveAs(PMDir)
                End If

                ' Both branches end by activating the PowerMill main window by its id.
                MelneNor.WinApi.ActivateWindow(PMApp.MainWindowId)

            Else
                '*** Running instance found, activate project ***
                BackgroundWorker1.ReportProgress(1, Rm.GetString("msg_PowerMill_Project_Activate", "Projekt: '{0}' aktivieren", f))
                'Projekt ist bereits geladen, aktivieren
                MelneNor.WinApi.ActivateWindow(PMApp.MainWindowId)
            End If

            '*** Alle Elemente bei denen Index > 0, wenn bereits in einem Projekt geöffnet, geänderte Parameter in PowerMill setzen... ***
            If dicPropVal.Count > 0 Then
                ' A parameter is written only when it is missing or its current value differs.
                BackgroundWorker1.ReportProgress(1, Rm.GetString("msg_PowerMill_Project_Properties", "Projekt: '{0}' Eigenschaften setzen", f))

                Dim sb As New StringBuilder
                For Each a As KeyValuePair(Of String, String) In dicPropVal
                    Dim result As String = ""
                    'Überprüfen ob Usereigenschaft vorhanden ist
                    Dim v As String = PMApp.ExecuteEx(String.Format("PRINT PAR TERSE '{0}'", a.Key))
                    ' Output beginning with "#" is taken to mean the parameter does not exist yet,
                    ' so a string parameter is created before its value is set.
                    If v.StartsWith("#") Then
                        'Usereigenschaft muss vorher angelegt werden!
                        result = PMApp.ExecuteEx(String.Format("EDIT PAR CREATE STRING '{0}'", a.Key))
                        BackgroundWorker1.ReportProgress(1, Rm.GetString("msg_PowerMill_CreateProperty", "CREATE Eigenschaft: {0} ;{1}", a.Key, result))
                        sb.Append(String.Format("EDIT PAR CREATE STRING '{0}' = {1}", a.Key, result))

                        result = PMApp.ExecuteEx(String.Format("EDIT PAR 'project.{0}' '{1}'", a.Key, a.Value))
                        BackgroundWorker1.ReportProgress(1, Rm.GetString("msg_PowerMill_SetProperty", "SET Eigenschaft: {0} = {1} ;{2}", a.Key, a.Value, result))
                        sb.Append(String.Format("EDIT PAR 'project.{0}'{1}' = {2}", a.Key, a.Value, result))
                    ElseIf a.Value <> v Then
                        ' Existing parameter whose printed value differs from the mapped value:
                        ' only the value is set, with no create step.
                        result = PMApp.ExecuteEx(String.Format("EDIT PAR 'project.{0}' '{1}'", a.Key, a.Value))
                        BackgroundWorker1.ReportProgress(1, Rm.GetString("msg_PowerMill_SetProperty", "SET Eigenschaft: {0} = {1} ;{2}", a.Key, a.Value, result))
                        sb.Append(String.Format("EDIT PAR 'project.{0}'{1}' = {2}", a.Key, a.Value, result))
                    Else
                        ' Equal values are only reported, and nothing is written to PowerMill.
                        BackgroundWorker1.ReportProgress(1, Rm.GetString("msg_PowerMill_GetProperty", "GET Eigenschaft: {0} = {1}", a.Key, v))
                        sb.Append(String.Format("PRINT PAR TERSE '{0}' = {1}", a.Key, v))
                    End If
                Next
            End If
        Catch ex As System.Exception
            ' Rethrowing hands the error to DoWork, which shows its message.
            Throw ex
        End Try
    End Sub
End Class
