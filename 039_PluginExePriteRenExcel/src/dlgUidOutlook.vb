' Collects the members of one Outlook address-book group into a grid, then saves them as a
' simplified Uid table to an XML file. The members are read through Redemption in one of two ways.
' When the bitness of this process and of Outlook differ, a helper executable does the work and
' the two sides exchange XML files in the temp directory. Otherwise a MyTask runs the recursive
' walk in-process. The address rows live in _dt, which is created in the Shown handler and bound
' to UltraGrid1. _dt is refilled by Button1 and read by the OK handler, which writes the result to
' _xmlFile.
Imports Redemption
Imports Infragistics.Win.UltraWinGrid
Imports SolmeFen
Imports MelneNor
Imports EvteVik

Public Class dlgUidOutlook
    ''' <summary>
    ''' Target path of the Uid XML that OK writes; placeholders are resolved once in the
    ''' constructor.
    ''' </summary>
    Private _xmlFile As String

    ''' <summary>
    ''' Address rows bound to UltraGrid1; it stays Nothing until the Shown handler builds it, so the
    ''' load, save and fill methods depend on Shown having run first.
    ''' </summary>
    Private _dt As DataTable = Nothing
    ''' <summary>
    ''' Holds the in-process load job only while GetDataTableAddressMembers runs it, and is reset to
    ''' Nothing afterwards.
    ''' </summary>
    Private _objTask As MyTask = Nothing
    Private cts As System.Threading.CancellationTokenSource = Nothing

    Public Sub New(ByVal xmlFile As String)
        InitializeComponent()
        _xmlFile = EvteVik.PathReplacePlaceholder(xmlFile)
    End Sub

    ''' <summary>
    ''' On close, the per-user grid layout is written to the same file name that the Shown handler
    ''' reads, so column order and widths persist between sessions.
    ''' </summary>
    Private Sub dlgUidOutlook_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            Dim strPath As String
            MyForm.LayoutLoadSize(Me, clsGlobal.StU)

            strPath = String.Empty
            ' The file name combines assembly, form and grid names, e.g.
            ' "<asm>_dlgUidOutlook_UltraGrid1.xml", in the per-user documents directory.
            strPath = PathCombine(ComDocsAppUserDir(), String.Format("{0}_{1}_{2}.xml", AsmName(), Me.Name, UltraGrid1.Name))
            clsGlobal.UltraGridLayoutSave(UltraGrid1, strPath)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Sets up an icon-only UI: button captions are cleared and replaced by images, and German
    ''' tooltips carry the meaning.
    ''' </summary>
    Private Sub dlgUidOutlook_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try

            Me.Text = "Email: 0"

            Me.Icon = clsGlobal.Rm.GetIcon("Button_Outlook")
            OK_Button.Text = ""
            Cancel_Button.Text = ""
            OK_Button.Image = clsGlobal.Rm.GetImage("Button_Accept", clsGlobal.Size16)
            Cancel_Button.Image = clsGlobal.Rm.GetImage("Button_Cancel", clsGlobal.Size16)

            Button1.Text = ""
            Button2.Text = ""
            Button3.Text = ""

            Button1.Image = clsGlobal.Rm.GetImage("Button_Outlook", clsGlobal.Size16)
            Button2.Image = clsGlobal.Rm.GetImage("ToolImport", clsGlobal.Size16)
            Button3.Image = clsGlobal.Rm.GetImage("ToolExport", clsGlobal.Size16)

            ' Default group whose members are loaded; TextBox2 is disabled below, so users cannot
            ' change it in this dialog.
            TextBox2.Text = "PS/ESM Internal Employees All"

            UltraToolTipManager1.SetUltraToolTip(OK_Button, New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Outlook Benutzer als NT-Benutzer speichern.", Infragistics.Win.ToolTipImage.Info, "Befehl", Infragistics.Win.DefaultableBoolean.True))
            UltraToolTipManager1.SetUltraToolTip(Cancel_Button, New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("Abbrechen", Infragistics.Win.ToolTipImage.Info, "Befehl", Infragistics.Win.DefaultableBoolean.True))
            UltraToolTipManager1.SetUltraToolTip(Button1, New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo($"Outlook Mitglieder der Gruppe: '{TextBox2.Text}' ermitteln", Infragistics.Win.ToolTipImage.Info, "Befehl", Infragistics.Win.DefaultableBoolean.True))
            UltraToolTipManager1.SetUltraToolTip(Button2, New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("XML-Datei speichern", Infragistics.Win.ToolTipImage.Info, "Befehl", Infragistics.Win.DefaultableBoolean.True))
            UltraToolTipManager1.SetUltraToolTip(Button3, New Infragistics.Win.UltraWinToolTip.UltraToolTipInfo("XML-Datei laden", Infragistics.Win.ToolTipImage.Info, "Befehl", Infragistics.Win.DefaultableBoolean.True))

            Button1.Enabled = True
            TextBox2.Enabled = False
            ' The XML save and load buttons are hidden, so DataSaveXml and DataLoadXml are not
            ' reachable from the visible UI.
            Button2.Visible = False
            Button3.Visible = False

            MyForm.LayoutLoadSize(Me, clsGlobal.StU)
            MyForm.CursorPosition(Me)

        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub dlgUidOutlook_Shown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Shown
        Try
            ' The table schema must exist before the layout load, which receives _dt along with
            ' the saved layout file.
            _dt = clsGlobal.GetDataTableSchemaAddressList()

            Dim strPath As String = String.Empty
            strPath = PathCombine(ComDocsAppUserDir(), String.Format("{0}_{1}_{2}.xml", AsmName(), Me.Name, UltraGrid1.Name))
            clsGlobal.UltraGridLayoutLoad(UltraGrid1, _dt, strPath)
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical)
        End Try
    End Sub


    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Try
            GetDataTableAddressMembers()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub
    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Try
            DataSaveXml()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Try
            DataLoadXml()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub


    ''' <summary>
    ''' Replaces the grid contents with the address list cached in the application directory. Grid
    ''' events, painting and row sync are suspended during the read and restored in Finally.
    ''' </summary>
    Private Sub DataLoadXml()
        Try
            Using New WaitCursor
                ' Clearing first means a missing cache file leaves an empty grid rather than the
                ' previous rows; the title still shows the path that was tried.
                _dt.Clear()
                UltraGrid1.EventManager.AllEventsEnabled = False
                UltraGrid1.BeginUpdate()
                UltraGrid1.SuspendRowSynchronization()


                Dim psFileXml As String = System.IO.Path.Combine(ComDocsAppDir(), "PluginExePriteRenExcel_OutlookAddressList.xml")
                Me.Text = "Email - [" & psFileXml & "]"

                If System.IO.File.Exists(psFileXml) Then
                    _dt.ReadXml(psFileXml)
                    ' AcceptChanges marks the loaded rows as unchanged, so the table starts
                    ' without pending edits.
                    _dt.AcceptChanges()
                End If
            End Using
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            UltraGrid1.ResumeRowSynchronization()
            UltraGrid1.EndUpdate()
            UltraGrid1.EventManager.AllEventsEnabled = True
            Me.UseWaitCursor = False
        End Try
    End Sub
    ''' <summary>
    ''' Writes the current _dt to the same cache file that DataLoadXml reads, overwriting any
    ''' earlier copy.
    ''' </summary>
    Private Sub DataSaveXml()
        Try
            Using New WaitCursor
                Dim psFileXml As String = System.IO.Path.Combine(ComDocsAppDir(), "PluginExePriteRenExcel_OutlookAddressList.xml")
                _dt.WriteXml(psFileXml)
            End Using
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            UltraGrid1.ResumeRowSynchronization()
            UltraGrid1.EndUpdate()
            UltraGrid1.EventManager.AllEventsEnabled = True
            Me.UseWaitCursor = False
        End Try
    End Sub


    ''' <summary>
    ''' Reloads _dt with the members of the group named in TextBox2 and shows the count and elapsed
    ''' time in the title. Button1 is disabled for the duration and re-enabled in Finally, even when
    ''' the load fails.
    ''' </summary>
    Private Sub GetDataTableAddressMembers()
        Dim strIndex1 As String

        Try
            Using New WaitCursor


                ' An existing job only triggers a warning box; execution continues and the job
                ' reference is overwritten below.
                If _objTask IsNot Nothing Then
                    MsgBox("DataLoad", MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, "TASK")
                End If

                Me.Text = "Email: 0"
                Dim sw As Stopwatch = Stopwatch.StartNew()
                Button1.Enabled = False
                UltraGrid1.EventManager.AllEventsEnabled = False
                UltraGrid1.BeginUpdate()
                UltraGrid1.SuspendRowSynchronization()

                ' The group name is captured before the work starts, because the in-process task
                ' reads it from this local rather than from the control.
                strIndex1 = TextBox2.Text
                _dt.Clear()

                ' Redemption must run with the same bitness as Outlook. A 64-bit process talking
                ' to 32-bit Outlook hands the work to RedemptionX86.exe. The opposite case uses
                ' RedemptionX64.exe, and matching bitness loads in-process.
                If Common.Is64BitApp And Not clsGlobal.IsOutlookX64 Then

                    ' Command and result files from an earlier run are deleted first, so stale
                    ' data cannot be read back if the helper fails to write new files.
                    Dim fileCommand As String = System.IO.Path.Combine(EvteVik.TmpDir(), "RedemptionCmd.xml")

                    If System.IO.File.Exists(fileCommand) Then
                        System.IO.File.Delete(fileCommand)
                    End If

                    Dim fileResult As String = System.IO.Path.Combine(EvteVik.TmpDir(), "RedemptionRes.xml")

                    If System.IO.File.Exists(fileResult) Then
                        System.IO.File.Delete(fileResult)
                    End If

                    Dim dt As DataTable = clsGlobal.GetDataTableSchemaRedemption()

                    ' One command row names the operation, the group and the OAL type; the
                    ' remaining columns start empty and the tenth is 0. The helper reads this row
                    ' from fileCommand.
                    dt.Rows.Add("GetDataTableAddressMembers", strIndex1, clsGlobal.Settings.OALType, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, 0, DBNull.Value)
                    dt.AcceptChanges()

                    dt.WriteXml(fileCommand)

                    ' The dialog thread blocks until the helper process exits, so the UI does not
                    ' respond during an out-of-process load.
                    Dim anwendProc = System.Diagnostics.Process.Start(System.IO.Path.Combine(EvteVik.AppDir(), "RedemptionX86.exe"))
                    anwendProc.WaitForExit()

                    System.Threading.Thread.Sleep(100)

                    dt.Rows.Clear()
                    ' The command file is read back after the helper exits; its Return and Error
                    ' columns decide the outcome.
                    dt.ReadXml(fileCommand)
                    dt.AcceptChanges()
                    ' Any row count other than exactly one loads nothing and raises no error,
                    ' leaving _dt empty.
                    If dt.Rows.Count = 1 Then
                        ' On failure, any partial result is still loaded, with read errors
                        ' ignored. The exception then carries the helper's Error text to the outer
                        ' Catch, which shows it.
                        If CBool(dt.Rows(0).Item("Return")) = False Then
                            Try
                                _dt.ReadXml(fileResult)
                                _dt.AcceptChanges()
                            Catch ex As Exception
                                ' Nur Fehler behandeln
                            End Try
                            Throw New Exception(CStr(dt.Rows(0).Item("Error")))
                        Else
                            _dt.ReadXml(fileResult)
                            _dt.AcceptChanges()
                        End If
                    End If

                ElseIf Not Common.Is64BitApp And clsGlobal.IsOutlookX64 Then

                    ' Mirror of the branch above for a 32-bit process with 64-bit Outlook; only
                    ' the helper executable differs.
                    Dim fileCommand As String = System.IO.Path.Combine(EvteVik.TmpDir(), "RedemptionCmd.xml")

                    If System.IO.File.Exists(fileCommand) Then
                        System.IO.File.Delete(fileCommand)
                    End If

                    Dim fileResult As String = System.IO.Path.Combine(EvteVik.TmpDir(), "RedemptionRes.xml")

                    If System.IO.File.Exists(fileResult) Then
                        System.IO.File.Delete(fileResult)
                    End If

                    Dim dt As DataTable = clsGlobal.GetDataTableSchemaRedemption()

                    dt.Rows.Add("GetDataTableAddressMembers", strIndex1, clsGlobal.Settings.OALType, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, DBNull.Value, 0, DBNull.Value)
                    dt.AcceptChanges()

                    dt.WriteXml(fileCommand)

                    Dim anwendProc = System.Diagnostics.Process.Start(System.IO.Path.Combine(EvteVik.AppDir(), "RedemptionX64.exe"))
                    anwendProc.WaitForExit()

                    System.Threading.Thread.Sleep(100)

                    dt.Rows.Clear()
                    dt.ReadXml(fileCommand)
                    dt.AcceptChanges()
                    If dt.Rows.Count = 1 Then
                        If CBool(dt.Rows(0).Item("Return")) = False Then
                            Try
                                _dt.ReadXml(fileResult)
                                _dt.AcceptChanges()
                            Catch ex As Exception
                                ' Nur Fehler behandeln
                            End Try
                            Throw New Exception(CStr(dt.Rows(0).Item("Error")))
                        Else
                            _dt.ReadXml(fileResult)
                            _dt.AcceptChanges()
                        End If
                    End If

                Else
                    ' Matching bitness: DtAddressFill2 runs as a MyTask bound to this form with
                    ' the configured data-load timeout. It fills _dt directly.
                    _objTask = New SolmeFen.MyTask(Me, SolmeFen.MyTask.enumMyTask.mtForm, clsGlobal.Rm.GetString("msg_DataLoad", "Daten laden"))
                    _objTask.TaskAdd(New System.Threading.Tasks.Task(Sub() DtAddressFill2(_objTask, _dt, strIndex1)))
                    _objTask.Run(Me, clsGlobal.TaskTimeoutDataLoad)
                    ' Errors from the task are collected in ErrMsg rather than thrown here, so
                    ' they are shown as a plain message box.
                    If _objTask.ErrMsg.Length > 0 Then
                        MsgBox(_objTask.ErrMsg)
                    End If
                    _objTask = Nothing
                End If

                ' Elapsed time uses TimeSpan formatting, e.g. "Email: 250 Zeit: 00:00:03.5120000".
                Me.Text = "Email: " & _dt.Rows.Count & " Zeit: " & sw.Elapsed.Duration().ToString
            End Using

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        Finally
            ' This restore sequence runs on every path, including exceptions from the helper
            ' branches, so the grid never stays frozen.
            UltraGrid1.ResumeRowSynchronization()
            UltraGrid1.EndUpdate()
            UltraGrid1.EventManager.AllEventsEnabled = True
            Me.UseWaitCursor = False
            Button1.Enabled = True
        End Try
    End Sub

    ''' <summary>
    ''' Task body for the in-process load. It logs on to a Redemption session and picks the group
    ''' from the GAL, falling back to the personal address book. It then fills dt recursively while
    ''' a timer reports the growing row count. It returns True only when the walk completes;
    ''' otherwise the exception propagates to MyTask.
    ''' </summary>
    Private Function DtAddressFill2(ByVal objMyTask As SolmeFen.MyTask, ByVal dt As DataTable, ByVal strIndex1 As String) As Boolean
        Dim intTaskID As Integer
        Dim objMyTaskActionArgs As LorvotroProgressChangedEventArgs = Nothing

        ' The progress args are looked up by the current task id, so this must run inside the task
        ' that MyTask created.
        intTaskID = Threading.Tasks.Task.CurrentId
        If Not objMyTask Is Nothing Then
            objMyTaskActionArgs = objMyTask(intTaskID)
            objMyTaskActionArgs.ProgressState = enumLorvotroProgressState.Marquee
            objMyTaskActionArgs.ProgressText = "DataLoadAction_" & Me.Name
            objMyTaskActionArgs.ProgressValue = 0
        End If

        Dim blnReturn As Boolean = False

        dt.Clear()

        ' Both DLL paths are set before creating the session, so the loader can pick the one
        ' matching the process bitness from the application directory.
        Redemption.RedemptionLoader.DllLocation64Bit = System.IO.Path.Combine(EvteVik.AppDir(), "redemption64.dll")
        Redemption.RedemptionLoader.DllLocation32Bit = System.IO.Path.Combine(EvteVik.AppDir(), "redemption.dll")
        Dim oRDOSession = Redemption.RedemptionLoader.new_RDOSession()
        oRDOSession.Logon()
        Dim intUseEx As Integer = 0
        Dim ab As Global.Redemption.RDOAddressBook = oRDOSession.AddressBook
        Dim oRDOAddressList As Global.Redemption.RDOAddressList = ab.GAL
        ' Without a GAL, the PAB is used, and the group is found by ResolveNameEx instead of by
        ' indexing AddressEntries with the name.
        If oRDOAddressList Is Nothing Then
            oRDOAddressList = ab.PAB()
            intUseEx = 1
        End If
        Dim oRDOAddressEntry1 As Global.Redemption.RDOAddressEntry = Nothing
        If intUseEx = 0 Then
            oRDOAddressEntry1 = oRDOAddressList.AddressEntries.Item(strIndex1)
        Else
            oRDOAddressEntry1 = oRDOAddressList.ResolveNameEx(strIndex1)
        End If
        Dim myTimer As System.Threading.Timer = Nothing
        Dim rcct As Threading.CancellationTokenRegistration = Nothing
        If Not objMyTask Is Nothing Then
            ' The timer fires after DueTime and then every Periode, and each tick reports dt's row
            ' count as progress while the walk is running.
            myTimer = New Threading.Timer(Sub() objMyTask.ActionCountDt(objMyTaskActionArgs, dt), Nothing, objMyTask.DueTime, objMyTask.Periode)
        End If
        ' BeginLoadData suspends notifications and constraint checks during the bulk insert;
        ' EndLoadData in Finally restores them on every path.
        dt.BeginLoadData()
        Try
            ' EntryIDs already added are tracked case-insensitively. A person in several nested
            ' groups therefore gets only one row.
            Dim hs As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            DtAddressFillEntry(oRDOAddressEntry1, dt, objMyTask.Cts.Token, hs)
            If Not objMyTask Is Nothing Then
                myTimer.Dispose() 'Zähler beenden
                ' After the timer stops, one final report carries the exact row count.
                objMyTaskActionArgs.ProgressValue = dt.Rows.Count
                objMyTask.Prog.Report(objMyTaskActionArgs)
            End If
            blnReturn = True
        Catch ex As Exception
            If Not objMyTask Is Nothing Then
                ' A requested cancellation is rethrown as OperationCanceledException, so MyTask
                ' can tell cancel from failure. Other errors are rethrown unchanged.
                If objMyTask.Po.CancellationToken.IsCancellationRequested Then
                    objMyTask.Po.CancellationToken.ThrowIfCancellationRequested()
                Else
                    Throw ex
                End If
            Else
                Throw ex
            End If
        Finally
            dt.EndLoadData()
            If Not objMyTask Is Nothing Then
                myTimer.Dispose() 'Zähler beenden
                rcct.Dispose()
            End If
            ' Logoff runs on every path, so a failed walk does not leave the session logged on.
            oRDOSession.Logoff()
        End Try

        Return blnReturn
    End Function

    ''' <summary>
    ''' Same group lookup and recursive fill as DtAddressFill2, but without progress reporting. The
    ''' session logon happens before the Try, so Logoff runs only once logon has succeeded.
    ''' </summary>
    Private Sub DtAddressFill(ByRef dt As DataTable, ByVal strIndex1 As String, ByRef ct As System.Threading.CancellationToken)

        Redemption.RedemptionLoader.DllLocation64Bit = System.IO.Path.Combine(EvteVik.AppDir(), "redemption64.dll")
        Redemption.RedemptionLoader.DllLocation32Bit = System.IO.Path.Combine(EvteVik.AppDir(), "redemption.dll")
        Dim oRDOSession = Redemption.RedemptionLoader.new_RDOSession()
        oRDOSession.Logon()
        Try
            Dim intUseEx As Integer = 0
            Dim ab As Global.Redemption.RDOAddressBook = oRDOSession.AddressBook
            Dim oRDOAddressList As Global.Redemption.RDOAddressList = ab.GAL
            If oRDOAddressList Is Nothing Then
                oRDOAddressList = ab.PAB()
                intUseEx = 1
            End If
            Dim oRDOAddressEntry1 As Global.Redemption.RDOAddressEntry = Nothing
            If intUseEx = 0 Then
                oRDOAddressEntry1 = oRDOAddressList.AddressEntries.Item(strIndex1)
            Else
                oRDOAddressEntry1 = oRDOAddressList.ResolveNameEx(strIndex1)
            End If
            Dim hs As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            DtAddressFillEntry(oRDOAddressEntry1, dt, ct, hs)

        Finally
            oRDOSession.Logoff()
        End Try

    End Sub

    ''' <summary>
    ''' Adds one row for the entry unless its EntryID is already in hs, then recurses into its
    ''' Members. Groups nested inside groups are flattened into dt that way. Members are walked even
    ''' when the entry itself was already recorded.
    ''' </summary>
    Private Sub DtAddressFillEntry(ByRef oRDOAddressEntry1 As Global.Redemption.RDOAddressEntry, ByRef dt As DataTable, ByRef ct As System.Threading.CancellationToken, ByRef hs As HashSet(Of String))

        ' Checked at each entry, so a cancel takes effect between entries, not in the middle of
        ' one.
        If ct.IsCancellationRequested Then
            ct.ThrowIfCancellationRequested()
        End If

        If Not hs.Contains(oRDOAddressEntry1.EntryID) Then
            Dim nr As DataRow = dt.NewRow
            nr.Item("Address") = oRDOAddressEntry1.Address
            nr.Item("Alias") = oRDOAddressEntry1.Alias
            nr.Item("AssistantName") = oRDOAddressEntry1.AssistantName
            nr.Item("BusinessTelephoneNumber") = oRDOAddressEntry1.BusinessTelephoneNumber
            nr.Item("City") = oRDOAddressEntry1.City
            nr.Item("Comments") = oRDOAddressEntry1.Comments
            nr.Item("CompanyName") = oRDOAddressEntry1.CompanyName
            nr.Item("Department") = oRDOAddressEntry1.Department
            nr.Item("DisplayType") = oRDOAddressEntry1.DisplayType
            nr.Item("EntryID") = oRDOAddressEntry1.EntryID
            nr.Item("FirstName") = oRDOAddressEntry1.FirstName
            nr.Item("JobTitle") = oRDOAddressEntry1.JobTitle
            nr.Item("LastName") = oRDOAddressEntry1.LastName
            nr.Item("MobileTelephoneNumber") = oRDOAddressEntry1.MobileTelephoneNumber
            nr.Item("Name") = oRDOAddressEntry1.Name
            nr.Item("NTAccountName") = oRDOAddressEntry1.NTAccountName
            nr.Item("NTAccountSid") = oRDOAddressEntry1.NTAccountSid
            nr.Item("OfficeLocation") = oRDOAddressEntry1.OfficeLocation
            nr.Item("PostalCode") = oRDOAddressEntry1.PostalCode
            nr.Item("SMTPAddress") = oRDOAddressEntry1.SMTPAddress
            nr.Item("StateOrProvince") = oRDOAddressEntry1.StateOrProvince
            nr.Item("StreetAddress") = oRDOAddressEntry1.StreetAddress
            nr.Item("Type") = oRDOAddressEntry1.Type

            ' Three extra MAPI properties are read by tag through
            ' clsGlobal.RdoAddressEntityFieldValue into their own columns.
            nr.Item("PR_OFFICE_LOCATION_A") = clsGlobal.RdoAddressEntityFieldValue(oRDOAddressEntry1.Fields(CType(&H3A19001E, Global.Redemption.MAPITags)))
            nr.Item("PR_EMS_AB_DESCRIPTION") = clsGlobal.RdoAddressEntityFieldValue(oRDOAddressEntry1.Fields(CType(&H806F101E, Global.Redemption.MAPITags)))
            nr.Item("PR_PRIMARY_FAX_NUMBER") = clsGlobal.RdoAddressEntityFieldValue(oRDOAddressEntry1.Fields(CType(&H3A23001F, Global.Redemption.MAPITags)))

            hs.Add(oRDOAddressEntry1.EntryID)
            dt.Rows.Add(nr)
        End If

        ' Plain users have no Members, so the recursion stops there; a group contributes its own
        ' row and then one row per new member.
        If Not oRDOAddressEntry1.Members Is Nothing Then
            For Each oRDOAddressEntry2 As Global.Redemption.RDOAddressEntry In oRDOAddressEntry1.Members
                DtAddressFillEntry(oRDOAddressEntry2, dt, ct, hs)
            Next
        End If

    End Sub


    ''' <summary>
    ''' Schema of the exported Uid table. Uid is the primary key, so two rows with the same Uid
    ''' cannot both be added.
    ''' </summary>
    Private Function GetDataTableSchemaUid() As DataTable
        Dim dt As New DataTable("Item")
        With dt
            .Columns.Add("Uid", GetType(String))
            .Columns.Add("Name", GetType(String))
            .Columns.Add("Garage", GetType(String))
            .Columns.Add("Contact", GetType(String))
            .Columns.Add("Fax", GetType(String))
            .Columns.Add("Email", GetType(String))
            .PrimaryKey = {.Columns(0)}
        End With
        Return dt
    End Function

    ''' <summary>
    ''' Builds the Uid table from _dt and writes it to _xmlFile. Rows without an SMTP address, or
    ''' with an address in the excluded domain, are skipped. Every other row yields one Uid entry,
    ''' with empty strings stored as DBNull.
    ''' </summary>
    Private Sub CamExcelUidCreate()
        Dim dtUid As DataTable = GetDataTableSchemaUid()

        Dim strSMTPAddress As String = String.Empty
        Dim strNTAccountName As String = String.Empty
        Dim intIndex As Integer = 0
        Dim strLastName As String = String.Empty
        Dim strFirstname As String = String.Empty
        Dim strDepartment As String = String.Empty
        Dim strBusinessTelephoneNumber As String = String.Empty
        Dim strMobileTelephoneNumber As String = String.Empty
        Dim strPR_PRIMARY_FAX_NUMBER As String = String.Empty
        Dim strUid As String = String.Empty
        Dim strName As String = String.Empty
        Dim strGarage As String = String.Empty
        Dim strContact As String = String.Empty
        Dim strFax As String = String.Empty
        Dim strEmail As String = String.Empty
        Dim intGarage As Integer = 0
        Dim strGarageMax As String = String.Empty
        Dim intWithoutUid As Integer = 0
        For Each dataRow As DataRow In _dt.Rows
            strSMTPAddress = dataRow.Item("SMTPAddress").ToString
            If strSMTPAddress.Length = 0 Then Continue For
            If strSMTPAddress.EndsWith("@branch.example", StringComparison.CurrentCultureIgnoreCase) Then Continue For ' Schlupfloch raus
            strNTAccountName = dataRow.Item("NTAccountName").ToString
            strLastName = dataRow.Item("LastName").ToString
            strFirstname = dataRow.Item("Firstname").ToString
            strDepartment = dataRow.Item("Department").ToString
            strBusinessTelephoneNumber = dataRow.Item("BusinessTelephoneNumber").ToString
            strMobileTelephoneNumber = dataRow.Item("MobileTelephoneNumber").ToString
            strPR_PRIMARY_FAX_NUMBER = dataRow.Item("PR_PRIMARY_FAX_NUMBER").ToString

            ' Uid is the part after the first backslash of the NT account, e.g. "DOM\jdoe" gives
            ' IndexOf 3 and Substring(4) = "jdoe". A name without a backslash is used whole.
            intIndex = strNTAccountName.IndexOf("\")
            If intIndex = -1 Then
                strUid = strNTAccountName
            Else
                strUid = strNTAccountName.Substring(intIndex + 1)
            End If
            ' Trim removes the separator when one part is missing, e.g. LastName "Muster" with an
            ' empty first name gives "Muster".
            strName = (strLastName & " " & strFirstname).Trim
            strGarage = strDepartment
            ' Contact prefers the business number, falls back to the mobile number, and is
            ' otherwise empty.
            If strBusinessTelephoneNumber.Length > 0 Then
                strContact = strBusinessTelephoneNumber
            ElseIf strMobileTelephoneNumber.Length > 0 Then
                strContact = strMobileTelephoneNumber
            Else
                strContact = String.Empty
            End If
            strFax = strPR_PRIMARY_FAX_NUMBER
            strEmail = strSMTPAddress

            ' Rows without an NT account get numbered placeholders in processing order, "?_0001",
            ' "?_0002", so they still satisfy the primary key.
            If strUid.Length = 0 Then
                intWithoutUid += 1
                strUid = "?_" & intWithoutUid.ToString("0000")
            End If

            Dim nr As DataRow = dtUid.NewRow
            ' After the placeholder step Uid is never empty here, so this If always keeps strUid.
            nr.Item("Uid") = If(strUid.Length = 0, DBNull.Value, strUid)
            nr.Item("Name") = If(strName.Length = 0, DBNull.Value, strName)
            nr.Item("Garage") = If(strGarage.Length = 0, DBNull.Value, strGarage)
            nr.Item("Contact") = If(strContact.Length = 0, DBNull.Value, strContact)
            nr.Item("Fax") = If(strFax.Length = 0, DBNull.Value, strFax)
            nr.Item("Email") = If(strEmail.Length = 0, DBNull.Value, strEmail)
            ' A second row with the same Uid raises a constraint exception. OK_Button_Click shows
            ' it, and the dialog stays open with nothing written.
            dtUid.Rows.Add(nr)
            ' Tracks the row with the longest Department plus Email text, e.g. 12 + 20 gives "32
            ' jdoe <dept> <mail>".
            If strGarage.Length + strEmail.Length > intGarage Then
                intGarage = strGarage.Length + strEmail.Length
                strGarageMax = String.Format("{0} {1} {2} {3}", intGarage.ToString, strUid, strGarage, strEmail)
            End If
        Next
        dtUid.AcceptChanges()
        ' The target directory is created first; CreateDirectory does nothing if it already
        ' exists.
        IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(_xmlFile))
        dtUid.WriteXml(_xmlFile)
    End Sub


    ''' <summary>
    ''' The dialog closes with OK only after the Uid XML has been written; any exception keeps it
    ''' open and shows the message.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        Try
            CamExcelUidCreate()
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, "ERROR")
        End Try
    End Sub

    ''' <summary>
    ''' Closes the dialog with a Cancel result without writing the Uid file.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Try
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub
End Class
