' Launches the external program configured for the current data row, and refreshes file viewers
' when the file control reports a row change. PrgCall checks locks on the record and the target
' file, expands the row's PepsCall template into a parsed call dictionary, then follows one of
' four paths: a Peps call on the job file, a Peps call on another file, a plugin, or a plain shell
' start. The Peps paths either reuse or start a process through dlgPeps. They pass sheet or CAD
' import macros either as a .kbf file on the command line or as posted messages, then record the
' process id against the file. A change in directory status between start and end requeries the
' file list. The RowUpdate handlers react to the file control's events by updating multi-call
' filenames, the web browser and plugin controls whose extensions match the changed file.
Option Compare Text

Imports System.IO
Imports Camman.clsGlobal
Imports Camman.clsPGAllUsersSettings
Imports System.Collections.Specialized
Imports GalsaRen
Imports MelneNor
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinTree
Imports PluginIface
Imports WibuCmNET
Imports JalleLia
Imports EvteVik
Imports System.Text
Imports Infragistics.Win

Partial Public Class frmData
    Inherits System.Windows.Forms.Form
    Implements IFrmData

    ''' <summary>
    ''' An empty strFullFile means the job file. A non-empty strMachine builds CamData from the
    ''' current grid row plus that machine row instead of cloning _objCamData. lstCadFiles carries
    ''' the CAD files for a CamCadLog import.
    ''' </summary>
    Private Sub PrgCall(strFullFile As String,
                        Optional strMachine As String = "",
                        Optional bolIsMultiProgramCallFilename As Boolean = False,
                        Optional lstCadFiles As List(Of String) = Nothing)

        ' Any exception ends the call and is shown in a message box, not rethrown. Every early
        ' Exit Sub below also skips FileLockProcessIdSet and the directory-status check at the
        ' end.
        Try

            Dim hwnd As IntPtr = IntPtr.Zero
            Dim pepsMode As clsPGAllUsersSettings.enumPepsMode
            Dim pepsPrgCallDirNcCreate As Boolean
            Dim pepsCamCadMode As clsPGAllUsersSettings.enumPepsCamCadMode
            Dim en As Encoding
            Dim strFileJob As String
            Dim strFilenameCadImported As String = ""
            Dim intDirStatusStart As Integer
            Dim intDirStatusEnd As Integer

            ' When SqlSelectVisibleColumns returns True, the current row is refreshed before
            ' _objCamData is checked and used.
            If SqlSelectVisibleColumns() Then
                DataRowRefresh2()
            End If

            If _objCamData Is Nothing Then
                Exit Sub
            End If

            ' Captured before anything is created or launched, so the end of the method can
            ' compare it with intDirStatusEnd and requery the file list only when it differs.
            intDirStatusStart = _objCamData.GetDirStatus()

            Dim objCamData As CamData
            Dim strActiveCamFile As String = Nothing
            Dim lstSelFilesWithZip As List(Of String) = Nothing
            Dim intProId As Integer = 0

            ' With no machine name, a clone of the form's current CamData is used. With one, a new
            ' CamData combines the current binding row and the machine row.
            If strMachine.Length = 0 Then
                objCamData = _objCamData.Clone()
            Else

                Dim drCur As DataRow = CType(_bm.Current, DataRowView).Row

                ' Rows.Find searches by the Machine table's primary key and returns Nothing when
                ' no row matches strMachine.
                Dim drMachine As DataRow = CType(_objDs, DataSet).Tables("Machine").Rows.Find(strMachine)
                objCamData = New CamData(Country, drCur, drMachine)

            End If

            ' Both values stay Nothing without a file control; they are only consumed by
            ' ReplaceParams below.
            If Not _CtlFiles Is Nothing Then
                strActiveCamFile = _CtlFiles.ActiveCamFile2
                lstSelFilesWithZip = _CtlFiles.SelFilesWithZip
            End If

            strFileJob = objCamData.GetFile("FullFileJob")

            Dim fileLockEdit As enumFileLock
            Dim strLockInfo As String = ""

            pepsMode = StA("PepsMode", enumPepsMode.SingleMode)
            pepsPrgCallDirNcCreate = StA("PepsPrgCallDirNcCreate", False)
            pepsCamCadMode = StA("PepsCamCadMode", enumPepsCamCadMode.CamCadStd)
            ' Encoding used for every .kbf macro file written below, built from the DataFileInfoEn
            ' code page number.
            en = Encoding.GetEncoding(CInt(StA("DataFileInfoEn", 0)))

            ' Record-level lock check: a Fault or a lock held by another user ends the call
            ' silently, before any file, directory or process is touched.
            fileLockEdit = _objDataEdit.FileLockGet(objCamData.Filename, True, strLockInfo)

            If fileLockEdit = enumFileLock.Fault Or fileLockEdit = enumFileLock.OtherUser Then
                Exit Sub
            End If

            ' An empty target falls back to the job file only if that file exists. Otherwise
            ' strFullFile stays empty and is still treated as the job file through
            ' bolIsFullFileJob.
            If strFullFile.Length = 0 AndAlso File.Exists(strFileJob) Then
                strFullFile = strFileJob
            End If

            Dim fileLockStart As enumFileLockProcessId
            Dim intLockProcessId As Integer

            ' The process-id lock is checked on whichever file will be opened: the job file when
            ' no target is given, otherwise the target itself.
            If strFullFile.Length = 0 Then
                intLockProcessId = 0
                strLockInfo = ""
                fileLockStart = _objDataEdit.FileLockProcessIdGet(strFileJob, intLockProcessId, True, strLockInfo)
            Else
                intLockProcessId = 0
                strLockInfo = ""
                fileLockStart = _objDataEdit.FileLockProcessIdGet(strFullFile, intLockProcessId, True, strLockInfo)
            End If

            If fileLockStart = enumFileLockProcessId.Fault Or fileLockStart = enumFileLockProcessId.OtherUser Then
                Exit Sub
            End If

            ' abfrage ob nc daten archiviert sind
            If StA("DataArchive", False) AndAlso CInt(objCamData.GetVal("DataArchive", 0)) Then
                ' Only asked when archiving is enabled and the row is flagged archived. Cancel is
                ' the default button and aborts the call.
                If MyMsgBox.Show(
                    rm.GetString("Msg_DataArchiveStatusEdit", "Der Datensatz ({1}) ist {2}!{0}Trotzdem bearbeiten?",
                                 New Object() {vbCrLf, objCamData.Filename, GetLayColCaption("DataArchive")}),
                 MsgBoxStyle.Question Or MsgBoxStyle.OkCancel Or MsgBoxStyle.DefaultButton2,
                 rm.GetString("Msg_Question", "Frage")) = MsgBoxResult.Cancel Then
                    Exit Sub
                End If
            End If

            Dim strPepsCall As String

            ' PepsCall is the row's command-line template. Quote marks are set only for Peps
            ' calls, and ReplaceParams then fills it from the target file, active file and
            ' selected files.
            strPepsCall = objCamData.GetValStr("PepsCall")

            If clsPeps.IsPepsCall(strPepsCall) Then
                strPepsCall = clsPeps.PepsCallSetQuoteMark(strPepsCall)
            End If

            strPepsCall = objCamData.ReplaceParams(strPepsCall, strFullFile, strActiveCamFile, lstSelFilesWithZip)

            ' The $(hwnd) placeholder is replaced case-insensitively with the parent form's
            ' handle. hwnd stays Zero otherwise, which later decides whether EnableWindow runs
            ' after a waited start.
            If strPepsCall.IndexOf("$(hwnd)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                hwnd = ParentForm.Handle
                strPepsCall = Replace(strPepsCall, "$(hwnd)", hwnd.ToString, , , CompareMethod.Text)
            End If


            Dim dicPrgCall As StringDictionary
            ' Parsed into the keys the branches below read: filename, args, prg, -s and -d.
            dicPrgCall = clsPeps.GetPrgCallDic(strPepsCall)

            Dim bolIsPluginM As Boolean

            ' A plugin filename is replaced by its resolved path before validation, so
            ' CheckPrgCall and the plugin branch see the mapped path.
            bolIsPluginM = clsPluginM.IsPluginM(dicPrgCall("filename"))

            If bolIsPluginM Then
                dicPrgCall("filename") = clsPluginM.GetPluginMPath(dicPrgCall("filename"))
            End If

            ' A False result ends the call before any directory, template copy or data file is
            ' written.
            If Not clsPeps.CheckPrgCall(dicPrgCall) Then
                Exit Sub
            End If

            Dim bolIsFullFileJob As Boolean
            Dim bolIsPepsCall As Boolean

            ' True when the target equals the job file (case-insensitive) or is empty. For
            ' example, strFullFile "" gives True even when the job file does not exist yet.
            bolIsFullFileJob = String.Compare(strFullFile, strFileJob, True) = 0 Or strFullFile.Length = 0

            bolIsPepsCall = clsPeps.IsPepsCall(dicPrgCall("filename"))

            If bolIsPepsCall Then

                ' Sheet data skips the CAD handling. In the standard modes a missing job file goes
                ' through GetImpFile, whose False result aborts; the imported name it returns
                ' drives the import macro later.
                If objCamData.NcDataType <> enumCamDataType.Sht Then

                    If pepsCamCadMode <> enumPepsCamCadMode.CamCadLog Then

                        If Not File.Exists(strFileJob) Then
                            If Not clsCamCadLog.GetImpFile(Me, strFileJob, objCamData.DirType, objCamData.DirJob,
                                                           pepsCamCadMode, strFilenameCadImported) Then

                                Exit Sub
                            End If
                        End If

                    ElseIf pepsCamCadMode = enumPepsCamCadMode.CamCadLog AndAlso lstCadFiles Is Nothing Then

                        ' CamCadLog mode without a CAD list: the CAD log is shown and the call
                        ' ends, either when CheckCadFiles rejects the file or when the file is
                        ' missing. The latter also opens the CAD file selection. A call that
                        ' passes lstCadFiles skips this block.
                        If strFullFile.Length = 0 Then
                            strFullFile = strFileJob
                        End If

                        If File.Exists(strFullFile) Then

                            If Not clsCamCadLog.CheckCadFiles(strFullFile) Then
                                CamCadLogShow()
                                CamCadLogUpdate(strFullFile, strMachine, bolIsMultiProgramCallFilename)
                                Exit Sub
                            End If

                        Else
                            CamCadLogShow()
                            CamCadLogUpdate(strFullFile, strMachine, bolIsMultiProgramCallFilename)
                            CamCadLogOfdCad()
                            Exit Sub
                        End If

                    End If

                End If

                ' Runs for every Peps call, sheets included, passing the call's -s and -d values
                ' together with the row's DirType and DirNc.
                clsPeps.PepsIniSetDirNc(dicPrgCall("-s"), objCamData.DirType, objCamData.DirNc, dicPrgCall("-d"))

            End If

            ' Last-edit data is only updated when the target is the job file and that file is not
            ' read-only.
            If _dataLastEdit = enumDataLastEdit.LastEditRowAndPrg Or _dataLastEdit = enumDataLastEdit.LastEditPrg Then

                If bolIsFullFileJob Then

                    If Not EvteVik.EvteVik.FileIsReadOnly(strFullFile) Then
                        DataRowLastEditRowAndPrgUpdate()
                    End If

                End If

            End If

            ' MultiProgramCallFilenamesUpdate runs only when MultiProgramCallFilenameUpdate
            ' reports True for this file.
            If bolIsMultiProgramCallFilename Then

                If MultiProgramCallFilenameUpdate(strFullFile) Then
                    MultiProgramCallFilenamesUpdate(strFullFile)
                End If

            End If

            ' Written before launching with the expanded call string. Any -k arguments appended
            ' further down are not part of what is written here.
            objCamData.WriteDataFileInfo(StA("DataFileInfo", Nothing), strFullFile, strPepsCall,
                 StA("DataFileInfoEn", 0), StA("DataFileInfoMode", enumDataFile.Standard))

            clsPeps.SetPepsCamStatus(True, _dbDc)

            ' Job-file path: the job directory and, if configured, the NC directory are ensured,
            ' OptiCam data is written, and a missing job file is seeded from the FullFileJobTpl
            ' template. strFullFile is then set to the job file, which also fills it when it was
            ' empty.
            If bolIsFullFileJob Then

                If objCamData.DirJob.Length > 0 AndAlso Not Directory.Exists(objCamData.DirJob) Then
                    Directory.CreateDirectory(objCamData.DirJob)
                End If

                'write opticam
                If pepsPrgCallDirNcCreate And objCamData.DirNc.Length > 0 AndAlso Not Directory.Exists(objCamData.DirNc) Then
                    Directory.CreateDirectory(objCamData.DirNc)
                End If

                clsOptiCam.OptiCamWrite(objCamData)

                If Not File.Exists(strFileJob) Then

                    Dim strTpl As String

                    strTpl = objCamData.GetFile("FullFileJobTpl")

                    If File.Exists(strTpl) Then

                        ' Overwrite is False; the File.Exists check above keeps an existing job
                        ' file from being replaced.
                        File.Copy(strTpl, strFileJob, False)

                    End If

                End If

                Dim strDirJob As String

                strDirJob = objCamData.DirJob
                ' The process-wide current directory changes here and stays changed after the
                ' method returns.
                Directory.SetCurrentDirectory(strDirJob)

                strFullFile = strFileJob

            Else

                ' Other-file path: the file's directory is created, and the file is seeded from
                ' the same FullFileJobTpl template when it does not exist.
                EvteVik.EvteVik.FileDirectoryCreate(strFullFile)

                If Not File.Exists(strFullFile) Then

                    Dim strTpl As String

                    strTpl = objCamData.GetFile("FullFileJobTpl")

                    If File.Exists(strTpl) Then

                        File.Copy(strTpl, strFullFile, False)

                    End If

                End If

                Directory.SetCurrentDirectory(Path.GetDirectoryName(strFullFile))

            End If

            If bolIsFullFileJob And bolIsPepsCall Then

                Pro.GetProcessKey(dicPrgCall("filename"), dicPrgCall("args"))

                ' If a process already has this file, it is activated and the call ends. An
                ' activation failure is ignored, and no new lock process id is recorded.
                intProId = clsPeps.GetProIdByCamFile(strFullFile)

                If intProId <> 0 Then

                    Try

                        clsPeps.PepsAppActivate(intProId)

                    Catch ex As Exception
                    End Try

                    Exit Sub

                End If

                ' After this block, intProId 0 means start a new process and any other value means
                ' reuse it. SingleMode asks the user to close running PepsExes processes and then
                ' always starts fresh. EnvMode reuses the process stored under the -s key, and
                ' other modes start fresh.
                If pepsMode = enumPepsMode.SingleMode Then

                    Dim strExeFront As String

                    strExeFront = StA("PepsExes", "")
                    intProId = Pro.GetProcessesByNames(strExeFront)

                    If intProId Then

                        Using dlg As New dlgPeps

                            dlg.Mode = dlgPeps.enumMode.Close

                            If dlg.ShowDialog(Me) = DialogResult.Cancel Then
                                Exit Sub
                            End If
                        End Using

                        intProId = 0

                    End If

                ElseIf pepsMode = enumPepsMode.EnvMode Then

                    intProId = Pro(dicPrgCall("-s"))

                Else
                    intProId = 0
                End If

                Dim bolPepsMacroKbf As Boolean = False
                Dim strPepsMacro As String = ""

                ' Sheet data uses the sheet-open macro. Its Kbf flag chooses between a .kbf file
                ' on the command line and a posted message.
                If objCamData.NcDataType = enumCamDataType.Sht Then

                    bolPepsMacroKbf = StA("PepsMacroSheetOpenKbf", False)
                    strPepsMacro = StA("PepsMacroSheetOpen", "")

                End If

                Dim bolPepsMacroImportKbf As Boolean = False
                Dim strPepsMacroImport As String = ""

                ' In CamCadLog mode the import template is formatted later, once per CAD file. In
                ' the other modes it is formatted once here with the imported name; for example,
                ' template "IMP {0}" and "a.dxf" give "IMP a.dxf".
                If objCamData.NcDataType <> enumCamDataType.Sht Then

                    If pepsCamCadMode = enumPepsCamCadMode.CamCadLog AndAlso lstCadFiles IsNot Nothing AndAlso lstCadFiles.Count > 0 Then

                        bolPepsMacroImportKbf = StA("PepsMacroFileImportKbf", False)
                        strPepsMacroImport = StA("PepsMacroFileImport", "")

                    ElseIf pepsCamCadMode <> enumPepsCamCadMode.CamCadLog AndAlso strFilenameCadImported.Length > 0 Then

                        bolPepsMacroImportKbf = StA("PepsMacroFileImportKbf", False)
                        strPepsMacroImport = StA("PepsMacroFileImport", "")
                        strPepsMacroImport = String.Format(strPepsMacroImport, strFilenameCadImported)

                    End If

                End If

                Dim hwndProcess As IntPtr = 0

                ' New process: macros flagged Kbf are written to a temp .kbf file and appended as
                ' -k. The dictionary is then reparsed, because dlgPeps reads args from it, not
                ' from strPepsCall.
                If intProId = 0 Then

                    If objCamData.NcDataType = enumCamDataType.Sht And bolPepsMacroKbf And strPepsMacro.Length > 0 Then

                        Dim strPepsMacroFile As String

                        strPepsMacroFile = EvteVik.EvteVik.PathCombine(Environment.GetEnvironmentVariable("Temp"), "CamSht.kbf")
                        TxtFile.Write(strPepsMacroFile, strPepsMacro, False, en)
                        ' The path is quoted so a Temp directory containing spaces stays one
                        ' argument when GetPrgCallDic reparses the call.
                        strPepsCall &= " -k """ & strPepsMacroFile & """"
                        dicPrgCall = clsPeps.GetPrgCallDic(strPepsCall)

                    End If

                    If objCamData.NcDataType <> enumCamDataType.Sht Then

                        If bolPepsMacroImportKbf AndAlso strPepsMacroImport.Length > 0 AndAlso
                            pepsCamCadMode = enumPepsCamCadMode.CamCadLog AndAlso
                            lstCadFiles IsNot Nothing AndAlso lstCadFiles.Count > 0 Then

                            Dim strPepsMacroImportFile As String

                            strPepsMacroImportFile = EvteVik.EvteVik.PathCombine(Environment.GetEnvironmentVariable("Temp"), "CamFImp.kbf")

                            Dim sb As New StringBuilder

                            ' One formatted line per CAD file. For example, "IMP {0}" with a.dxf
                            ' and b.dxf gives two lines, and Trim drops the trailing line break.
                            For Each strCadFiles As String In lstCadFiles
                                sb.AppendLine(String.Format(strPepsMacroImport, strCadFiles))
                            Next
                            TxtFile.Write(strPepsMacroImportFile, sb.ToString.Trim(), False, en)

                            strPepsCall &= " -k """ & strPepsMacroImportFile & """"
                            dicPrgCall = clsPeps.GetPrgCallDic(strPepsCall)

                        ElseIf objCamData.NcDataType <> enumCamDataType.Sht Then

                            If bolPepsMacroImportKbf AndAlso strPepsMacroImport.Length > 0 AndAlso
                                pepsCamCadMode <> enumPepsCamCadMode.CamCadLog AndAlso
                                strFilenameCadImported.Length > 0 Then

                                Dim strPepsMacroImportFile As String

                                strPepsMacroImportFile = EvteVik.EvteVik.PathCombine(Environment.GetEnvironmentVariable("Temp"), "CamFImp.kbf")
                                ' strPepsMacroImport was already formatted with
                                ' strFilenameCadImported above, so it is written as is.
                                TxtFile.Write(strPepsMacroImportFile, strPepsMacroImport, False, en)
                                strPepsCall &= " -k """ & strPepsMacroImportFile & """"
                                dicPrgCall = clsPeps.GetPrgCallDic(strPepsCall)

                            End If

                        End If

                    End If

                    ' dlgPeps in ChangeStart mode gets the executable, args and target file and
                    ' returns ProId. Cancel ends the call with no process id recorded.
                    Using dlg As New dlgPeps

                        dlg.Mode = dlgPeps.enumMode.ChangeStart
                        dlg.ExeFile = dicPrgCall("filename")
                        dlg.Args = dicPrgCall("args")
                        dlg.FullFile = strFullFile

                        If dlg.ShowDialog(Me) = DialogResult.Cancel Then
                            Exit Sub
                        End If

                        intProId = dlg.ProId
                    End Using
                    ' Stored under the -s key, which is where an EnvMode call looks up a process
                    ' to reuse.
                    Pro(dicPrgCall("-s")) = intProId
                    hwndProcess = Pro.GetProcessIdHwnd(intProId)

                Else

                    ' A reused process got no -k argument, so both Kbf flags are cleared and the
                    ' macros below are posted as messages instead.
                    bolPepsMacroKbf = False
                    bolPepsMacroImportKbf = False

                    Using dlg As New dlgPeps

                        dlg.Mode = dlgPeps.enumMode.Change
                        dlg.ProId = intProId
                        dlg.FullFile = strFullFile

                        If dlg.ShowDialog(Me) = DialogResult.Cancel Then
                            Exit Sub
                        End If

                        intProId = dlg.ProId
                    End Using
                    hwndProcess = Pro.GetProcessIdHwnd(intProId)

                End If

                ' The Sht sheet-open macro is posted only when it was not passed as a .kbf file.
                ' This covers a reused process and the case where PepsMacroSheetOpenKbf is off.
                If objCamData.NcDataType = enumCamDataType.Sht And Not bolPepsMacroKbf And strPepsMacro.Length > 0 Then

                    ' Posted to the window found for the process id, with the shared sleep and
                    ' DoEvents settings.
                    WinApi.PostMessage(hwndProcess, strPepsMacro, clsGlobal.WinApiPostMessageSleep, clsGlobal.WinApiPostMessageDoEvents)

                End If

                ' Import macros are posted only when they were not written to a .kbf file: one
                ' message per CAD file in CamCadLog mode, otherwise the single preformatted macro.
                If objCamData.NcDataType <> enumCamDataType.Sht Then

                    If Not bolPepsMacroImportKbf AndAlso strPepsMacroImport.Length > 0 AndAlso
                        pepsCamCadMode = enumPepsCamCadMode.CamCadLog AndAlso
                        lstCadFiles IsNot Nothing AndAlso lstCadFiles.Count > 0 Then

                        For Each strCadFiles As String In lstCadFiles
                            WinApi.PostMessage(hwndProcess,
                                               String.Format(strPepsMacroImport, strCadFiles),
                                               clsGlobal.WinApiPostMessageSleep, clsGlobal.WinApiPostMessageDoEvents)

                        Next

                    ElseIf objCamData.NcDataType <> enumCamDataType.Sht Then

                        If Not bolPepsMacroImportKbf AndAlso strPepsMacroImport.Length > 0 AndAlso
                            pepsCamCadMode <> enumPepsCamCadMode.CamCadLog AndAlso
                            strFilenameCadImported.Length > 0 Then

                            WinApi.PostMessage(hwndProcess, strPepsMacroImport, clsGlobal.WinApiPostMessageSleep, clsGlobal.WinApiPostMessageDoEvents)

                        End If

                    End If

                End If

                ' Once a CAD list has been handled, the CAD log dialog saves its data if it
                ' exists.
                If Not lstCadFiles Is Nothing AndAlso Not _DlgCamCadLog Is Nothing Then

                    _DlgCamCadLog.DataSave()

                End If


            ElseIf Not bolIsFullFileJob And bolIsPepsCall Then

                ' Same flow as the job-file path, but without the sheet macro and without the
                ' non-CamCadLog import; only a CamCadLog CAD list produces import macros here.
                Pro.GetProcessKey(dicPrgCall("filename"), dicPrgCall("args"))

                intProId = clsPeps.GetProIdByCamFile(strFullFile)

                If intProId <> 0 Then

                    Try

                        clsPeps.PepsAppActivate(intProId)

                    Catch ex As Exception
                    End Try

                    Exit Sub

                End If

                If pepsMode = enumPepsMode.SingleMode Then

                    Dim strExeFront As String

                    strExeFront = StA("PepsExes", "")
                    intProId = Pro.GetProcessesByNames(strExeFront)

                    If intProId Then

                        Using dlg As New dlgPeps

                            dlg.Mode = dlgPeps.enumMode.Close

                            If dlg.ShowDialog(Me) = DialogResult.Cancel Then
                                Exit Sub
                            End If
                        End Using

                        intProId = 0

                    End If

                ElseIf pepsMode = enumPepsMode.EnvMode Then

                    intProId = Pro(dicPrgCall("-s"))

                Else
                    intProId = 0
                End If

                Dim bolPepsMacroImportKbf As Boolean = False
                Dim strPepsMacroImport As String = ""

                If objCamData.NcDataType <> enumCamDataType.Sht Then

                    If pepsCamCadMode = enumPepsCamCadMode.CamCadLog AndAlso lstCadFiles IsNot Nothing AndAlso lstCadFiles.Count > 0 Then

                        bolPepsMacroImportKbf = StA("PepsMacroFileImportKbf", False)
                        strPepsMacroImport = StA("PepsMacroFileImport", "")

                    End If

                End If

                Dim hwndProcess As IntPtr = 0

                ' intProId 0 starts through dlgPeps in ChangeStart mode; any other value is reused
                ' through Change mode.
                If intProId = 0 Then

                    If objCamData.NcDataType <> enumCamDataType.Sht Then

                        If bolPepsMacroImportKbf AndAlso strPepsMacroImport.Length > 0 AndAlso
                            pepsCamCadMode = enumPepsCamCadMode.CamCadLog AndAlso
                            lstCadFiles IsNot Nothing AndAlso lstCadFiles.Count > 0 Then

                            Dim strPepsMacroImportFile As String

                            strPepsMacroImportFile = EvteVik.EvteVik.PathCombine(Environment.GetEnvironmentVariable("Temp"), "CamFImp.kbf")

                            Dim sb As New StringBuilder

                            For Each strCadFiles As String In lstCadFiles
                                sb.AppendLine(String.Format(strPepsMacroImport, strCadFiles))
                            Next
                            TxtFile.Write(strPepsMacroImportFile, sb.ToString.Trim(), False, en)
                            strPepsCall &= " -k """ & strPepsMacroImportFile & """"
                            dicPrgCall = clsPeps.GetPrgCallDic(strPepsCall)

                        End If

                    End If

                    Using dlg As New dlgPeps

                        dlg.Mode = dlgPeps.enumMode.ChangeStart
                        dlg.ExeFile = dicPrgCall("filename")
                        dlg.Args = dicPrgCall("args")
                        dlg.FullFile = strFullFile

                        If dlg.ShowDialog(Me) = DialogResult.Cancel Then
                            Exit Sub
                        End If

                        intProId = dlg.ProId
                    End Using
                    Pro(dicPrgCall("-s")) = intProId
                    hwndProcess = Pro.GetProcessIdHwnd(intProId)

                Else

                    ' A reused process receives no -k argument, so the import macros fall through
                    ' to posting below.
                    bolPepsMacroImportKbf = False

                    Using dlg As New dlgPeps

                        dlg.Mode = dlgPeps.enumMode.Change
                        dlg.ProId = intProId
                        dlg.FullFile = strFullFile

                        If dlg.ShowDialog(Me) = DialogResult.Cancel Then
                            Exit Sub
                        End If

                        intProId = dlg.ProId
                    End Using
                    hwndProcess = Pro.GetProcessIdHwnd(intProId)

                End If

                If objCamData.NcDataType <> enumCamDataType.Sht Then

                    If Not bolPepsMacroImportKbf AndAlso strPepsMacroImport.Length > 0 AndAlso
                        pepsCamCadMode = enumPepsCamCadMode.CamCadLog AndAlso
                        lstCadFiles IsNot Nothing AndAlso lstCadFiles.Count > 0 Then

                        For Each strCadFiles As String In lstCadFiles
                            WinApi.PostMessage(hwndProcess,
                                               String.Format(strPepsMacroImport, strCadFiles),
                                               clsGlobal.WinApiPostMessageSleep, clsGlobal.WinApiPostMessageDoEvents)
                        Next

                    End If

                End If

                If Not lstCadFiles Is Nothing AndAlso Not _DlgCamCadLog Is Nothing Then

                    _DlgCamCadLog.DataSave()

                End If


            ElseIf bolIsPluginM Then

                ' Plugin path: CamInfo is written for the prg key, with selected files when a file
                ' control exists. intProId stays 0, so the lock below records 0.
                If Not _CtlFiles Is Nothing Then
                    clsCamInfo.Write(dicPrgCall("prg"), UltraGrid1, _CtlFiles.SelFiles, _cnnStr)
                Else
                    clsCamInfo.Write(dicPrgCall("prg"), UltraGrid1, Nothing, _cnnStr)
                End If

                Dim pluginIFace As PluginMIface.IPlugin

                pluginIFace = clsPluginM.GetPluginM(dicPrgCall("filename"))

                ' strFileJob is reused to hold the template path handed to the plugin.
                strFileJob = objCamData.GetFile("FullFileJobTpl")

                pluginIFace.Open(dicPrgCall("args"), strFullFile, strFileJob, objCamData.GetDs())

            Else

                If Not _CtlFiles Is Nothing Then
                    clsCamInfo.Write(dicPrgCall("prg"), UltraGrid1, _CtlFiles.SelFiles, _cnnStr)
                Else
                    clsCamInfo.Write(dicPrgCall("prg"), UltraGrid1, Nothing, _cnnStr)
                End If

                Dim intStartTyp As Integer

                ' MachineExtra02 picks the start type, compared against clsProcess.StartType; any
                ' unmatched value uses the waited start in the final branch.
                intStartTyp = objCamData.GetVal("MachineExtra02", 1)

                If intStartTyp = clsProcess.StartType.NetShell Then

                    intProId = Pro.ShellNew(dicPrgCall("filename"), dicPrgCall("args"), ProcessWindowStyle.Normal)

                ElseIf intStartTyp = clsProcess.StartType.Open Then

                    intProId = Pro.ShellOpen(dicPrgCall("filename"), dicPrgCall("args"), ProcessWindowStyle.Normal)

                ElseIf intStartTyp = clsProcess.StartType.ShellWait Then

                    ' After a waited start, the parent window is re-enabled if its handle was put
                    ' in the call. DsNcDataMachine is cleared before DsNcDataMachineRefresh, and
                    ' the MDI parent reloads its tool data.
                    intProId = Pro.ShellWait(dicPrgCall("filename"), dicPrgCall("args"), ProcessWindowStyle.Normal)

                    If hwnd <> IntPtr.Zero Then
                        WinApi.EnableWindow(hwnd)
                    End If

                    clsGlobal.DsNcDataMachine = Nothing

                    DsNcDataMachineRefresh()
                    CType(ParentForm, frmMdi).ToolDbDataLoad()

                Else

                    intProId = Pro.ShellWait(dicPrgCall("filename"), dicPrgCall("args"), ProcessWindowStyle.Normal)

                    If hwnd <> IntPtr.Zero Then
                        WinApi.EnableWindow(hwnd)
                    End If

                    ' When the args mention CamInfo.xml, all selected rows are refreshed to match
                    ' the CamInfo written for the selection; otherwise only the current row is
                    ' refreshed.
                    If dicPrgCall("args").IndexOf("CamInfo.xml", StringComparison.CurrentCultureIgnoreCase) = -1 Then
                        DataRowRefresh2()
                    Else
                        DataRowsRefreshSelected()
                    End If

                End If

            End If

            ' Reached by every path that did not exit early. It records the process id for the
            ' target file, which is 0 for the plugin path.
            _objDataEdit.FileLockProcessIdSet(strFullFile, intProId)

            ' Compared with the status captured at the start; a difference requeries the file list
            ' and updates the CtlFiles control.
            intDirStatusEnd = _objCamData.GetDirStatus()

            If intDirStatusStart <> intDirStatusEnd Then
                If Not _objCamFiles Is Nothing Then
                    _objCamFiles.Requery(Me, clsGlobal.TaskTimeoutCamFiles,
                                         rm.GetString("msg_GetCamFiles", "Dateien laden"))
                End If
                CtrlUpdateByName("CtlFiles")

            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try


    End Sub

    ''' <summary>
    ''' Handles the file control's RowUpdate for the active data row. It updates multi-call
    ''' filenames, then refreshes the web browser and each created plugin control whose extension
    ''' list matches the changed file.
    ''' </summary>
    Private Sub _CtlFiles_RowUpdate(sender As Object, e As ctlFilesEventArgs) Handles _CtlFiles.RowUpdate
        Try

            Dim ug As UltraGridRow
            Dim strExt As String

            ug = UltraGrid1.ActiveRow
            If ug Is Nothing Then Exit Sub

            If Not ug.IsDataRow Then Exit Sub

            MultiProgramCallFilenamesUpdateRowFromCtlFiles(ug, e)

            strExt = Path.GetExtension(e.File)

            If Not _WebBrowser Is Nothing AndAlso Not _objCamFiles Is Nothing Then


                Dim strWebBrowserExts As String
                Dim strWebBrowserExtsStar As String

                strWebBrowserExts = clsGlobal.StA("WebBrowserExts", "")
                ' The configured extension list is converted by GetExtentionsWithStarDot into the
                ' pattern form that StrLikeVal matches against.
                strWebBrowserExtsStar = EvteVik.EvteVik.GetExtentionsWithStarDot(strWebBrowserExts)

                If MelneNor.Text.StrLikeVal(strExt, strWebBrowserExtsStar) Then

                    ' Refreshed when the control shows nothing yet (empty Tag), or when it shows
                    ' this file and the file is no longer a key in dicFile.
                    If _WebBrowser.Tag.ToString.Length = 0 Or
                        (_WebBrowser.Tag = e.File AndAlso Not _objCamFiles.dicFile.ContainsKey(_WebBrowser.Tag)) Then

                        CtrlUpdate(_WebBrowser)

                    End If

                End If

            End If

            Dim pluginTuple As KeyValuePair(Of String, PluginCtl)
            Dim ctl As Control
            Dim strExts As String

            ' The same rule is applied to each plugin control that CtrlGet currently returns,
            ' using that plugin's own extension list from PluginCtlInfos.
            For Each pluginTuple In _pluginCtlServices.PluginCtls

                ctl = CtrlGet(pluginTuple.Key)

                If Not ctl Is Nothing Then

                    strExts = EvteVik.EvteVik.GetExtentionsWithStarDot(_pluginCtlServices.PluginCtlInfos(pluginTuple.Key).Extensions)

                    If MelneNor.Text.StrLikeVal(strExt, strExts) Then

                        If ctl.Tag.ToString.Length = 0 Or
                            (ctl.Tag = e.File AndAlso Not _objCamFiles Is Nothing AndAlso Not _objCamFiles.dicFile.ContainsKey(ctl.Tag)) Then

                            CtrlUpdate(ctl)

                        End If

                    End If

                End If

            Next

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Handles RowUpdate2 by passing the event's HsSubDir to ImportFileDirValuesFieldUpdate. Errors
    ''' are shown, not rethrown.
    ''' </summary>
    Private Sub _CtlFiles_RowUpdate2(sender As Object, e As ctlFilesEventArgs) Handles _CtlFiles.RowUpdate2
        Try

            ImportFileDirValuesFieldUpdate(e.HsSubDir)

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

  End Class
