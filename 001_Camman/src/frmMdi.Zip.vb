' Loads runtime settings into timers and shared fields, and moves the NC database dataset to and
' from a zip archive together with each record's attached files. For export, DsToZipWithDlg asks
' for a target and runs DsToZip inside a MyTask. DsToZip writes the database dataset as
' NcDataOrg.xml and a copy with placeholder machine directories as NcData.xml, then compresses
' them with the collected attachments. For import, DsFromZipWithDlg picks an archive and runs
' DsFromZip, which merges NcData.xml into the database and replaces those placeholders with
' directories under $(Temp) or from demo machine rows. It then saves and extracts the attachments.
' The _objTask field is shared by both dialogs as a one-run-at-a-time guard and is reset in
' Finally.
Imports Camman.clsGlobal
Imports MelneNor
Imports SolmeFen
Imports JalleLia
Imports EvteVik
Imports MelneNorIniFile

Partial Public Class frmMdi
    Inherits System.Windows.Forms.Form

#Region "Form Custom Modul(e)"

    ''' <summary>
    ''' Reads each setting through StA with a default and applies it in order. An exception shows a
    ''' message box and leaves every setting after the failing one unapplied.
    ''' </summary>
    Public Sub Init()
        Try

            ' The timer is stopped first so a repeated Init restarts it with the new value. A
            ' value of 0 or less leaves it stopped.
            With TimerLockClearUserInterval
                .Stop()
                Dim intInterval As Integer = CInt(StA("MdiTimerLockClearUserInterval", 0))
                If intInterval > 0 Then
                    .Interval = intInterval
                    .Start()
                End If
            End With

            ' DbSaveInterval is in hours: 2 gives 2*1000*3600 = 7,200,000 ms. Values above about
            ' 596 hours overflow Int32 in CInt and end in the Catch. The timer starts only when
            ' DbSaveCount is non-zero as well.
            With _timerSave
                .Stop()
                If StA("DbSaveCount", 0) <> 0 AndAlso
                   StA("DbSaveInterval", 0) > 0 Then
                    .Interval = CInt(StA("DbSaveInterval", 0) * 1000 * 3600)
                    If .Interval > 0 Then .Start()
                End If
            End With

            ' The list is set here, before any export or import creates CamFiles objects.
            CamFiles.lstZipFileEntryExtsSet(CStr(StA("ZipFileEntryExts", "")))
            EvteVik.EvteVik.MachineXmlWithDcKey = CBool(StA("MachineXmlWithDcKey", False))
            ' 20240828 service
            Country = CStr(StA("PepsCountry", "049"))
            ' Depth and FileSearchMode are later passed to every CamFiles built in DsToZip.
            Depth = CInt(StA("FileSearchDepth", -1))
            FileSearchMode = CType(CInt(StA("FileSearchMode", EvteVik.enumFileSearchMode.Standard)), EvteVik.enumFileSearchMode)
            WinApiPostMessageSleep = CInt(StA("WinApiPostMessageSleep", 100))
            WinApiPostMessageDoEvents = CBool(StA("WinApiPostMessageDoEvents", True))
            ' 20241008
            LayoutSave = CBool(StA("LayoutSave", True))
            ' 20240914
            TaskTimeoutDataLoad = CInt(StA("TaskTimeoutDataLoad", 0))
            TaskTimeoutDropDown = CInt(StA("TaskTimeoutDropDown", 0))
            TaskTimeoutCamFiles = CInt(StA("TaskTimeoutCamFiles", 0))
            TaskTimeoutDvrr = CInt(StA("TaskTimeoutDvrr", 0))
            TaskTimeoutTask = CInt(StA("TaskTimeoutTask", 0))
            ' 20240915
            MelneNor.UGrid.KeyDownReturnFilterMode = CInt(StA("KeyDownReturnFilterMode", clsPGAllUsersSettings.enumKeyDownReturnFilterMode.ReturnStandard))
            MelneNor.UGrid.KeyDownReturnMode = CInt(StA("KeyDownReturnMode", clsPGAllUsersSettings.enumKeyDownReturnMode.ReturnStandard))

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Export entry point: checks the connection, asks for a file, then runs DsToZip as a single
    ''' MyTask and reports the result. If another task is active, nothing happens after the dialog.
    ''' </summary>
    Public Sub DsToZipWithDlg()
        Try
            ' Ends before any dialog appears when CheckCnnTables reports False.
            If Not _dbDc.CheckCnnTables(True) Then Exit Sub

            Dim strZipDst As String = ""
            Using dlgFile As New SaveFileDialog
                With dlgFile
                    .Title = Rm.GetString("SFD_Text", "{0}- Datei speichern", "ZIP")
                    .Filter = Rm.GetString("SFD_Filter", "Datei (*.{0})|*.{0}", "zip")
                    If .ShowDialog = Windows.Forms.DialogResult.Cancel Then
                        Exit Sub
                    Else
                        strZipDst = .FileName
                    End If
                End With
            End Using

            ' An existing file at the chosen path is removed before a new archive is built. When a
            ' task is active, the file is left alone.
            If _objTask Is Nothing AndAlso IO.File.Exists(strZipDst) Then EvteVik.EvteVik.FileDelete(strZipDst, True)
            If _objTask Is Nothing Then
                ' A non-Nothing _objTask marks a running export, import or save, so this block is
                ' the guard against starting two at once.
                _objTask = New SolmeFen.MyTask(Me, SolmeFen.MyTask.enumMyTask.mtForm, Rm.GetString("msg_DsToZip", "Daten zippen"))
                Try
                    ' The lambda reads _objTask when the task body runs, which is after the field
                    ' has been set on the line above. ErrMsg is read right after Run to choose the
                    ' message.
                    _objTask.TaskAdd(New Task(Sub() DsToZip(_objTask, strZipDst, True)))
                    _objTask.Run(Me, TaskTimeoutTask)
                    If _objTask.ErrMsg.Length = 0 Then
                        MyMsgBox.Show(Rm.GetString("Msg_Ready", "Fertig"), MsgBoxStyle.Information, Nothing)
                    Else
                        MyMsgBox.Show(_objTask.ErrMsg, MsgBoxStyle.Critical, Nothing)
                    End If
                Finally
                    ' Cleared, also when Run throws, so the next export, import or save can start.
                    _objTask = Nothing
                End Try
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ' über MyTask
    Private Sub DsToZip(ByVal objMyTask As MyTask, ByVal strZipDst As String, ByVal bolMsg As Boolean)
        ' Builds the archive content inside a MyTask, so it must run on a Task thread. Any
        ' exception, including cancellation, is rethrown to MyTask.
        Try
            ' Task.CurrentId is Nothing outside a task, and .Value would then throw. The id
            ' selects this task's progress object from objMyTask.
            Dim intProgressId As Int32 = Task.CurrentId.Value
            Dim objProgress As LorvotroProgressChangedEventArgs = Nothing
            If objMyTask IsNot Nothing Then objProgress = objMyTask(intProgressId)

            ' If the database dataset cannot be loaded, no archive is written.
            Dim dsNcData0 As DsNcData = GetDsFromDb(objMyTask)
            If dsNcData0 Is Nothing Then Exit Sub
            ' A separate dataset receives the merge, so dsNcData0 stays unchanged and can be
            ' stored as NcDataOrg.xml.
            Dim dsNcData As New DsNcData
            If objProgress IsNot Nothing Then
                With objProgress
                    .ProgressState = LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText
                    .ProgressText = "DataSet Merge"
                    .ProgressValue = 0
                End With
            End If
            ' The export merges with False; DsFromZip merges with True.
            If Not MyTask.DataSetMerge(objMyTask, dsNcData, dsNcData0, False) Then Exit Sub
            ' Commits the merge, normalizes DBNull, date and data types, then commits again so the
            ' normalized values are the current row state before GetXml.
            dsNcData.AcceptChanges()
            ClsDataExchange.DataSetSetDbNullAndDateTimeAndDatatype(dsNcData)
            dsNcData.AcceptChanges()

            ' Placeholders that DsFromZip compares case-insensitively and replaces with real
            ' target directories on import.
            Dim strDirs() As String = {"$(Filename)\Job",
                                       "$(Filename)\Nc",
                                       "$(Filename)\Opt"
                                      }
            For Each dsRow As DataRow In dsNcData.Tables("Machine").Rows
                dsRow.Item("PepsDirectory") = strDirs(0)
                dsRow.Item("NcDirectory") = strDirs(1)
                dsRow.Item("OptNcDirectory") = strDirs(2)
            Next
            dsNcData.AcceptChanges()
            Dim lstlstFiles As New List(Of List(Of String))
            ' xml
            lstlstFiles.Add(New List(Of String)({Nothing, "NcDataOrg.xml", dsNcData0.GetXml()}))
            lstlstFiles.Add(New List(Of String)({Nothing, "NcData.xml", dsNcData.GetXml()}))
            If objProgress IsNot Nothing Then
                With objProgress
                    .ProgressState = LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText Or LorvotroProgressChangedEventArgs.ProgressStateType.ProgressValue Or LorvotroProgressChangedEventArgs.ProgressStateType.ProgressMax
                    .ProgressValue = 0
                    ' The maximum is the full NcData row count. Rows with a reference electrode
                    ' are skipped before the increment, so the value can stop below the maximum.
                    .ProgressMax = dsNcData0.Tables("NcData").Rows.Count
                End With
            End If
            ' NcData
            For Each dsRow As DataRow In dsNcData0.Tables("NcData").Rows
                Dim camData0 As New CamData(Country, dsRow)
                ' Reference-electrode records contribute no files to the archive.
                If camData0.HasRefElectrode Then Continue For
                ' Cancellation is checked before and after each record's file search.
                ' ThrowIfCancellationRequested raises OperationCanceledException.
                If objMyTask.Po.CancellationToken.IsCancellationRequested Then
                    objMyTask.Po.CancellationToken.ThrowIfCancellationRequested()
                End If
                ' Files are located from the original row, using the search depth and mode loaded
                ' in Init.
                Dim camFile0 As New CamFiles(camData0, Depth, FileSearchMode, objMyTask, objProgress)
                With objProgress
                    .ProgressValue += 1
                End With
                ' camData
                Dim dRow As DataRow = dsNcData.Tables("NcData").Rows.Find(dsRow("Filename"))
                Dim camData As New CamData(Country, dRow)
                ' Attachement
                ' Rekursiv fremde Verweise löschen (Deep=True)
                ' zip-Verzeichnisstruktur = Standard (DatStruct=enumCamDatStructurMode.DatNc)
                lstlstFiles.AddRange(camFile0.GetCamFilesCopy(camData,
                                                              True,
                                                              True,
                                                              enumCamFileRenameMode.RenameIgnore,
                                                              enumCamFileRenameMode.RenameIgnore,
                                                              enumCamDatStructurMode.DatNc))
                If objMyTask.Po.CancellationToken.IsCancellationRequested Then
                    objMyTask.Po.CancellationToken.ThrowIfCancellationRequested()
                End If
            Next
            If objProgress IsNot Nothing Then
                With objProgress
                    .ProgressState = LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText
                    .ProgressText = "ZIP erstellen"
                    .ProgressMax = lstlstFiles.Count
                End With
            End If
            Dim lstMsg As New List(Of String)
            ' The cancellation token comes from Cts here, while the loop above checks Po. Problems
            ' are collected in lstMsg rather than thrown.
            EvteVik.EvteVik.ZipCompressDs(strZipDst, lstlstFiles, True, True, lstMsg, objMyTask.Cts.Token, objProgress)
            ' Any collected message becomes one exception with the messages joined by line breaks,
            ' so MyTask reports it as an error.
            If lstMsg.Count <> 0 Then
                Throw New Exception(String.Join(vbNewLine, lstMsg.ToArray))
            End If

        Catch ex As Exception
            Throw ex
        End Try
    End Sub

    ''' <summary>
    ''' Import entry point: checks the connection, asks for an existing zip, runs DsFromZip in a
    ''' MyTask, then reloads machine and tool data.
    ''' </summary>
    Public Sub DsFromZipWithDlg()
        Try
            If Not _dbDc.CheckCnnTables(True) Then Exit Sub

            ' MDF oder Zip auswählen
            Dim strZipSrc As String = ""
            Using dlgFile As New OpenFileDialog
                With dlgFile
                    .Title = Rm.GetString("OFD_Text", "{0}- Datei wählen", "ZIP")
                    .Filter = Rm.GetString("OFD_Filter", "Datei (*.{0})|*.{0}", "zip")
                    .CheckFileExists = True
                    If .ShowDialog = Windows.Forms.DialogResult.Cancel Then
                        Exit Sub
                    Else
                        strZipSrc = .FileName
                    End If
                End With
            End Using

            ' Zip in die DB übertragen
            If _objTask Is Nothing Then
                ' Same guard as the export. A busy _objTask skips the import but still reaches the
                ' reload below.
                _objTask = New MyTask(Me, MyTask.enumMyTask.mtForm, Rm.GetString("msg_DsFromZip", "DsFromZip"))
                Try
                    ' Called with bolZipDemo False, so the demo directory mapping in DsFromZip is
                    ' not used from this dialog.
                    _objTask.TaskAdd(New Task(Sub() DsFromZip(_objTask, strZipSrc, False)))
                    _objTask.Run(Me, TaskTimeoutTask)
                    If _objTask.ErrMsg.Length = 0 Then
                        MyMsgBox.Show(Rm.GetString("Msg_Ready", "Fertig"), MsgBoxStyle.Information, Nothing)
                    Else
                        MyMsgBox.Show(_objTask.ErrMsg, MsgBoxStyle.Critical, Nothing)
                    End If
                Finally
                    _objTask = Nothing
                End Try
            End If

            ' Runs after success, failure or a skipped import alike.
            DsNcDataMachineRefresh()
            ToolDbDataLoad()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ' über MyTask
    Public Function DsFromZip(ByVal objMyTask As MyTask, ByVal strZipSrc As String, ByVal bolZipDemo As Boolean) As Boolean

        ' Returns False when the database dataset, either XML entry or the merge fails, or when
        ' extraction logs errors. Exceptions are rethrown unchanged.
        Try
            Dim dsNcData As DsNcData = GetDsFromDb(objMyTask)
            If dsNcData Is Nothing Then Return False

            ' Same Task.CurrentId requirement as in DsToZip.
            Dim intProgressId As Int32 = Task.CurrentId.Value
            Dim objProgress As LorvotroProgressChangedEventArgs = Nothing
            If objMyTask IsNot Nothing Then
                objProgress = objMyTask(intProgressId)
                With objProgress
                    .ProgressState = LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText
                    .ProgressText = "ZipRead"
                    .ProgressValue = 0
                End With
            End If

            ' A missing entry returns Nothing and leaves the dataset empty instead of failing.
            ' Only a read error returns False.
            Dim strXmlOrg As String = EvteVik.EvteVik.ZipEntryToString(strZipSrc, "NcDataOrg.xml")
            Dim dsNcDataOrg As New DsNcData
            If strXmlOrg IsNot Nothing AndAlso Not MyTask.DataSetStringReader(objMyTask, strXmlOrg, dsNcDataOrg) Then Return False
            Dim strXml As String = EvteVik.EvteVik.ZipEntryToString(strZipSrc, "NcData.xml")
            Dim dsNcData0 As New DsNcData
            If strXml IsNot Nothing AndAlso Not MyTask.DataSetStringReader(objMyTask, strXml, dsNcData0) Then Return False
            If objProgress IsNot Nothing Then
                With objProgress
                    .ProgressState = LorvotroProgressChangedEventArgs.ProgressStateType.ProgressText
                    .ProgressText = "DataSet Merge"
                    .ProgressValue = 0
                End With
            End If
            ' Merges the adjusted NcData.xml content into the database dataset. NcDataOrg.xml is
            ' used below only to look up each machine's source directories.
            If Not MyTask.DataSetMerge(objMyTask, dsNcData, dsNcData0, True) Then Return False

            Dim dtMachine As DataTable = Nothing

            ' The demo table copy holds the machine rows searched in the demo block below. Without
            ' demo mode it stays Nothing and that block is skipped.
            If bolZipDemo Then dtMachine = clsPeps.DtCamMachine.Copy()


            ' strDir holds the three target directories (Job, Nc, Opt) per machine, based on
            ' DirJob. strDirOrg holds the source directories from NcDataOrg.
            Dim DirType As Integer = 0
            Dim DirJob As String = "$(Temp)"
            Dim strDir(2) As String
            Dim DirTypeOrg As Integer = 0
            Dim strDirOrg(2) As String
            Dim MachineDirNcEqualJob As Boolean = False
            Dim MachineDirOptEqualNc As Integer = 0
            For Each dsRow As DataRow In dsNcData.Tables("Machine").Rows
                ' The two flags are reset per machine so one machine's result cannot carry over to
                ' the next.
                MachineDirNcEqualJob = False
                MachineDirOptEqualNc = 0
                Dim dRow As DataRow = dsNcDataOrg.Tables("Machine").Rows.Find(dsRow("Machine"))
                If dRow IsNot Nothing Then
                    DirTypeOrg = CInt(NZ(dRow("DirectoryType"), 0))
                    strDirOrg(0) = CStr(NZ(dRow("PepsDirectory"), ""))
                    strDirOrg(1) = CStr(NZ(dRow("NcDirectory"), ""))
                    strDirOrg(2) = CStr(NZ(dRow("OptNcDirectory"), ""))
                    ' Maschine ist Job = Nc/Opt gleich Job?
                    If DirTypeOrg = EnumCamDirType.dirAll Or (DirTypeOrg And EnumCamDirType.dirNc) = EnumCamDirType.dirNc Then
                        If strDirOrg(1).IndexOf(strDirOrg(0), StringComparison.CurrentCultureIgnoreCase) > -1 Or
                           strDirOrg(0).Length > 0 And strDirOrg(1).Length = 0 Then
                            ' Replacing Nc with Job here makes the Opt test below compare against
                            ' the Job directory.
                            strDirOrg(1) = strDirOrg(0)
                            MachineDirNcEqualJob = True
                        End If
                    End If
                    ' Maschine ist Nc = Opt gleich Nc?
                    If DirTypeOrg = EnumCamDirType.dirAll Or (DirTypeOrg And EnumCamDirType.dirOpt) = EnumCamDirType.dirOpt Then
                        ' Flag 2 means the source Opt directory was empty, and flag 1 means it lay
                        ' inside Nc or was literally "opt". Example: Nc C:\W\Nc with an empty Opt
                        ' gives 2.
                        If strDirOrg(2).IndexOf(strDirOrg(1), StringComparison.CurrentCultureIgnoreCase) > -1 Or
                           (strDirOrg(1).Length > 0 And strDirOrg(2).Length = 0 Or strDirOrg(2).ToLower = "opt") Then
                            If strDirOrg(2).Length = 0 Then MachineDirOptEqualNc = 2 Else MachineDirOptEqualNc = 1
                        End If
                    End If
                End If

                ' The target layout is $(Temp)\Job and $(Temp)\Nc. Nc is folded into Job, and Opt
                ' becomes the relative "Opt" or empty, only if the imported row's type also has
                ' the matching bit.
                DirType = CInt(NZ(dsRow("DirectoryType"), 0))
                strDir(0) = EvteVik.EvteVik.PathCombine(DirJob, "Job")
                If (DirType = EnumCamDirType.dirAll Or (DirType And EnumCamDirType.dirNc) = EnumCamDirType.dirNc) And MachineDirNcEqualJob Then
                    strDir(1) = EvteVik.EvteVik.PathCombine(DirJob, "Job")
                Else
                    strDir(1) = EvteVik.EvteVik.PathCombine(DirJob, "Nc")
                End If
                If (DirType = EnumCamDirType.dirAll Or (DirType And EnumCamDirType.dirOpt) = EnumCamDirType.dirOpt) And MachineDirOptEqualNc > 0 Then
                    If MachineDirOptEqualNc = 1 Then strDir(2) = "Opt" Else strDir(2) = ""
                Else
                    strDir(2) = EvteVik.EvteVik.PathCombine(DirJob, "Opt")
                End If

                ' demo
                If bolZipDemo AndAlso dtMachine.Rows.Count > 0 Then
                    ' Key
                    Dim strMachine As String = dsRow("Machine").ToString
                    ' The filename and -s values parsed from PepsCall serve as fuzzy keys when the
                    ' machine name is not found.
                    Dim dic As Specialized.StringDictionary = clsPeps.GetPrgCallDic(dsRow("PepsCall").ToString)
                    Dim filename As String = String.Empty
                    Dim filenameDir As String = String.Empty
                    Dim stra As String = String.Empty
                    Dim straDir As String = String.Empty
                    If dic.ContainsKey("filename") Then
                        filename = dic("filename")
                        ' At least three backslashes are needed. The result is the name of the
                        ' folder two levels above the file.
                        If MelneNor.Text.CountString(filename, "\", CompareMethod.Text) >= 3 Then
                            ' c:\data\dim\x64\temp\training\preset.dim
                            ' 012    345678901234567890123456789012345
                            filenameDir = System.IO.Path.GetDirectoryName(filename)
                            ' c:\data\dim\x64\temp\training
                            filenameDir = System.IO.Path.GetDirectoryName(filenameDir)
                            ' training
                            filenameDir = System.IO.Path.GetFileNameWithoutExtension(filenameDir)
                        End If
                    End If
                    If dic.ContainsKey("-s") Then
                        stra = dic("-s")
                        ' Only the last path segment of the -s value is matched.
                        straDir = System.IO.Path.GetFileName(stra)
                    End If
                    Dim demoRows() As DataRow = Nothing
                    Dim demoRow As DataRow = dtMachine.Rows.Find(strMachine)
                    If demoRow Is Nothing AndAlso filename.Length > 0 AndAlso stra.Length > 0 Then
                        ' Brackets around [, ], * and % and doubled quotes make values match
                        ' literally in DataTable.Select: 50% becomes 50[%], and O'Hara becomes
                        ' O''Hara. If filenameDir is empty, its pattern matches every PepsCall.
                        Dim likeEscape As Func(Of String, String) = Function(s As String) System.Text.RegularExpressions.Regex.Replace(s, "[\[\]\*%]", "[$0]").Replace("'", "''")
                        demoRows = dtMachine.Select(String.Format("PepsCall LIKE '%{0}%' AND PepsCall LIKE '%-s%' AND PepsCall LIKE '%{1}%'", likeEscape(filenameDir), likeEscape(straDir)))
                        If demoRows.Count > 0 Then demoRow = demoRows(0)
                    End If
                    ' The fallback takes the directories the machine had at export time.
                    If demoRow Is Nothing Then
                        demoRow = dsNcDataOrg.Tables("Machine").Rows.Find(strMachine)
                    End If

                    If demoRow IsNot Nothing Then
                        Dim strDirDemo(2) As String
                        strDirDemo(0) = demoRow("PepsDirectory").ToString.Trim
                        strDirDemo(1) = demoRow("NcDirectory").ToString.Trim
                        strDirDemo(2) = demoRow("OptNcDirectory").ToString.Trim
                        ' PepsDirectory, wenn ComDocsDir
                        If strDirDemo(0).Length > 0 AndAlso
                           strDirDemo(0).StartsWith(EvteVik.EvteVik.ComDocsDir, StringComparison.CurrentCultureIgnoreCase) Then
                            strDir(0) = strDirDemo(0)
                        End If
                        ' NcDirectory, wenn kein ComDocsDir --> PepsDirectory, wenn ComDocsDir
                        If strDirDemo(1).Length > 0 Then
                            If strDirDemo(1).StartsWith(EvteVik.EvteVik.ComDocsDir, StringComparison.CurrentCultureIgnoreCase) Then
                                strDir(1) = strDirDemo(1)
                            ElseIf strDirDemo(0).StartsWith(EvteVik.EvteVik.ComDocsDir, StringComparison.CurrentCultureIgnoreCase) Then
                                strDir(1) = strDirDemo(0)
                            End If
                        End If
                        ' OptNcDirectory, wenn kein ComDocsDir --> ""
                        If strDirDemo(2).Length > 0 Then
                            If strDirDemo(2).StartsWith(EvteVik.EvteVik.ComDocsDir, StringComparison.CurrentCultureIgnoreCase) Then
                                strDir(2) = strDirDemo(2)
                            Else
                                ' An Opt directory outside ComDocsDir is cleared.
                                strDir(2) = String.Empty
                            End If
                        Else
                            strDir(2) = String.Empty
                        End If
                    End If
                End If

                ' Only placeholder values (with or without $(Filename)\) or nulls are replaced,
                ' compared case-insensitively. NZ maps DBNull to the placeholder, so empty columns
                ' are filled too. Opt goes through GetStrDbValue because strDir(2) may be empty.
                If NZ(dsRow("PepsDirectory"), "$(Filename)\Job").ToString.ToLower = "$(Filename)\Job".ToLower Then
                    dsRow("PepsDirectory") = strDir(0)
                End If
                If NZ(dsRow("NcDirectory"), "$(Filename)\Nc").ToString.ToLower = "$(Filename)\Nc".ToLower Then
                    dsRow("NcDirectory") = strDir(1)
                End If
                If NZ(dsRow("OptNcDirectory"), "$(Filename)\Opt").ToString.ToLower = "$(Filename)\Opt".ToLower Then
                    dsRow("OptNcDirectory") = GetStrDbValue(strDir(2))
                End If
                If NZ(dsRow("PepsDirectory"), "Job").ToString.ToLower = "Job".ToLower Then
                    dsRow("PepsDirectory") = strDir(0)
                End If
                If NZ(dsRow("NcDirectory"), "Nc").ToString.ToLower = "Nc".ToLower Then
                    dsRow("NcDirectory") = strDir(1)
                End If
                If NZ(dsRow("OptNcDirectory"), "Opt").ToString.ToLower = "Opt".ToLower Then
                    dsRow("OptNcDirectory") = GetStrDbValue(strDir(2))
                End If
            Next
            ' Machine and merged data are saved before extraction, so the database keeps them even
            ' if extraction later logs errors.
            DsUpdate(objMyTask, dsNcData)

            ' Attachement
            Dim lstlstFiles As New List(Of List(Of String))
            ' Iterates the imported NcData rows, skipping reference-electrode records as the
            ' export does. The same GetCamFilesCopy flags make the entry layout match the one
            ' written by DsToZip.
            For Each dsRow As DataRow In dsNcData0.Tables("NcData").Rows
                Dim camData0 As New CamData(Country, dsRow)
                If camData0.HasRefElectrode Then Continue For
                ' The source for this CamFiles is the archive itself, not a directory search.
                Dim camFile0 As New CamFiles(camData0, strZipSrc)
                ' camData
                Dim dr As DataRow = dsNcData.Tables("NcData").Rows.Find(dsRow("Filename"))
                Dim camData As New CamData(Country, dr)
                ' Attachement
                ' Rekursiv fremde Verweise löschen (Deep=True)
                ' zip-Verzeichnisstruktur = Standard (DatStruct=enumCamDatStructurMode.DatNc)
                lstlstFiles.AddRange(camFile0.GetCamFilesCopy(camData,
                                                              True,
                                                              True,
                                                              enumCamFileRenameMode.RenameIgnore,
                                                              enumCamFileRenameMode.RenameIgnore,
                                                              enumCamDatStructurMode.DatNc))
            Next
            Dim lstError As New List(Of String)
            ' 20241022
            EvteVik.EvteVik.ZipUncompressDb(objMyTask, strZipSrc, lstlstFiles, True, False, True, False, lstError)

            Dim bolError As Boolean = (lstError.Count <> 0)

            ' Fehler ins Log schreiben
            Dim dtLog As New clsDtLog
            ' Extraction errors are logged under the archive path, and a log with rows makes the
            ' result False.
            If bolError Then dtLog.Add(strZipSrc, String.Join(vbNewLine, lstError.ToArray))
            If dtLog.HasRows Then
                Return False
            Else
                ' Erfolgreich
                Return True
            End If

        Catch ex As Exception
            ' A bare Throw keeps the original stack trace for MyTask.
            Throw
        End Try
    End Function

#End Region

End Class
