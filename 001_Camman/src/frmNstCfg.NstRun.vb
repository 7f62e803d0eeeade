' Builds and starts a nesting run from the form's nest configuration tables. It first checks the
' configuration row and builds a one-machine NC dataset, which supplies the external program call
' and its directories. It then turns the sheet and order-part tables into case-insensitive
' dictionaries of clsNstSht and clsNstPrt objects and writes them as a text .cfg file in a
' temporary "CamNest" folder. dlgPeps starts the external program with that file, either through a
' generated kbf statement file or directly. If LoadNstPrg then reports saved output from the .log
' file, dlgNstCfgPrg shows the result.
Imports System.Text
Imports System.IO
Imports SolmeFen
Imports MelneNor
Imports MelneNorResources
Imports Infragistics.Win.UltraWinGrid
Imports EvteVik
Imports MelneNorSettings
Imports BrariTro
Imports PluginIface
Imports MelneNorSerializable

Partial Public Class frmNstCfg
    Inherits System.Windows.Forms.Form
    Implements IFrmData

#Region "Local Variables"

#End Region

    ''' <summary>
    ''' Each check below returns early with a message and starts no run, and any exception ends in
    ''' the critical message box at the bottom, so a partial run leaves files and member state as
    ''' far as it got.
    ''' </summary>
    Private Sub NstRun()
        Try

            ' This code page, read from the "DataFileInfoEn" setting, is used for every text file
            ' written here: AutoImport.txt, the .cfg file and the kbf statement file.
            Dim encoding = System.Text.Encoding.GetEncoding(CInt(StA("DataFileInfoEn", 0)))

            ' Only the first NestCfg row is read; an empty table throws here and lands in the
            ' outer Catch.
            Dim drCfg As DataRow = _objDs.Tables("NestCfg").Rows(0)
            mNstCfg = New clsNstCfg
            mNstCfg.Filename = NZ(drCfg("CfgFilename"), "")
            mNstCfg.Machine = NZ(drCfg("CfgMachine"), "")
            mNstCfg.Material = NZ(drCfg("CfgMaterial"), "")
            mNstCfg.Materialthickness = NZ(drCfg("CfgMaterialthickness"), 0)
            mNstCfg.Offset = NZ(drCfg("CfgOffset"), 0)
            mNstCfg.Partdistance = NZ(drCfg("CfgPartdistance"), 0)

            ' The caption of every failing field is gathered so the user sees all of them in one
            ' message. Text fields must be non-empty and numeric ones strictly positive, so an
            ' Offset of 0 is reported even if the calculated offset is used later.
            Dim mCNstCfg As New List(Of String)
            If mNstCfg.Filename.Length = 0 Then mCNstCfg.Add(" - " & _objDs.Tables("NestCfg").Columns("CfgFilename").Caption)
            If mNstCfg.Machine.Length = 0 Then mCNstCfg.Add(" - " & _objDs.Tables("NestCfg").Columns("CfgMachine").Caption)
            If mNstCfg.Material.Length = 0 Then mCNstCfg.Add(" - " & _objDs.Tables("NestCfg").Columns("CfgMaterial").Caption)
            If mNstCfg.Materialthickness <= 0.0 Then mCNstCfg.Add(" - " & _objDs.Tables("NestCfg").Columns("CfgMaterialthickness").Caption)
            If mNstCfg.Offset <= 0.0 Then mCNstCfg.Add(" - " & _objDs.Tables("NestCfg").Columns("CfgOffset").Caption)
            If mNstCfg.Partdistance <= 0.0 Then mCNstCfg.Add(" - " & _objDs.Tables("NestCfg").Columns("CfgPartdistance").Caption)

            If mCNstCfg.Count > 0 Then
                MyMsgBox.Show(Rm.GetString("Msg_InfoNestCfgCheckPara") & vbNewLine & Join(mCNstCfg.ToArray, vbNewLine), MsgBoxStyle.Information, Rm.GetString("Msg_Info"))
                Exit Sub
            End If

            ' A fresh dataset holding just the chosen machine row and one synthetic Prg row lets
            ' CamData resolve machine-specific paths and values for this run without touching the
            ' form's dataset.
            Dim objDs As New JalleLia.DsNcData

            Dim drM As DataRow = _objDs.Tables("Machine").Rows.Find(mNstCfg.Machine)
            ' ItemArray is copied because a DataRow can belong to only one table; adding drM
            ' itself would throw.
            objDs.Tables("Machine").Rows.Add(drM.ItemArray)
            ' AcceptChanges makes the copied row look loaded rather than a pending insert.
            objDs.Tables("Machine").AcceptChanges()

            Dim drD As DataRow = objDs.Tables("NcData").NewRow

            drD("Filename") = mNstCfg.Filename
            ' The configuration filename doubles as the program number.
            drD("ProgramNumber") = mNstCfg.Filename
            drD("Machine") = mNstCfg.Machine
            drD("DataType") = JalleLia.enumCamDataType.Prg

            objDs.Tables("NcData").Rows.Add(drD)
            objDs.Tables("NcData").AcceptChanges()
            objDs.FillMachineLocal(_dbDc.DataCnnKey)

            Dim NcData As New JalleLia.CamData(clsGlobal.Country, drD)
            Dim strFilename = NcData.GetFile("FullFileJob")

            Dim strCall As String = NcData.GetValStr("PepsCall")
            ' The quote handling is applied only to calls recognised by IsPepsCall, and before
            ' parameters are replaced.
            If clsPeps.IsPepsCall(strCall) Then strCall = clsPeps.PepsCallSetQuoteMark(strCall)

            strCall = NcData.ReplaceParams(strCall, strFilename, Nothing, Nothing)
            ' The parsed call is keyed by "filename", "args", "-s" and "-d", and those keys are
            ' read further down; a failed CheckPrgCall ends the run here.
            Dim CPrgCall = clsPeps.GetPrgCallDic(strCall)
            If Not clsPeps.CheckPrgCall(CPrgCall) Then Exit Sub

            If clsPeps.IsPepsCall(CPrgCall("filename")) Then clsPeps.PepsIniSetDirNc(CPrgCall("-s"), NcData.DirType, NcData.DirNc, CPrgCall("-d"))

            ' The status is set before the folder and data checks below, and this method does not
            ' set it back on any of its exits.
            clsPeps.SetPepsCamStatus(True, _dbDc)


            Dim strCfgDir = ""

            ' The temp folder is reused across runs: files matching the listed patterns are
            ' removed if it exists, otherwise it is created.
            strCfgDir = EvteVik.PathCombine(TmpDir, "CamNest")
            If Directory.Exists(strCfgDir) Then
                Dim PtrnA As List(Of String) = GetFileListSearchPatternLike(strCfgDir, 0, FileSearchMode, "*.*", "*.xml;*.dat")
                FilesDelete(PtrnA, False, False, False, Nothing)
            Else
                Directory.CreateDirectory(strCfgDir)
            End If
            Dim strNstDir As String = strCfgDir
            Dim strFilenameNst = ""

            ' All four dictionaries are replaced on each run, and their keys ignore case, so "S1"
            ' and "s1" count as the same sheet or part.
            mCNstSht = New Dictionary(Of String, clsNstSht)(StringComparer.OrdinalIgnoreCase)
            mCNstOrdPrt = New Dictionary(Of String, clsNstPrt)(StringComparer.OrdinalIgnoreCase)
            mCNstPrt = New Dictionary(Of String, clsNstPrt)(StringComparer.OrdinalIgnoreCase)
            mCNstPrg = New Dictionary(Of String, clsNstPrg)(StringComparer.OrdinalIgnoreCase)

            Dim strMissingSheet As String = ""
            Dim strMissingPrt As String = ""
            Dim strPrtDxf As String = ""

            Dim objSht As clsNstSht = Nothing
            Dim objPrt As clsNstPrt = Nothing
            Dim objPrtOrd As clsNstPrt = Nothing
            Dim camDataPrt As JalleLia.CamData = Nothing

            ' Setting the sort on the form table's DefaultView persists on that view; ToTable then
            ' takes a sorted snapshot so sheets are read in filename order.
            _objDs.Tables("NestCfgSheet").DefaultView.Sort = "CfgSheetFilename ASC"
            Dim drc = _objDs.Tables("NestCfgSheet").DefaultView.ToTable

            For Each dr As DataRow In drc.Rows

                objSht = New clsNstSht
                objSht.key = NZ(dr("CfgSheetFilename"), "")
                objSht.Sheet = objSht.key

                ' An empty Filename marks a sheet that does not exist yet: it gets a new .vdm path
                ' in the temp folder, any leftover file there is deleted, and SheetRel comes from
                ' GetNstSheetRel unless _NstCfgShtNewRel is 0.
                If NZ(dr("Filename"), "").ToString.Length = 0 Then
                    strFilenameNst = EvteVik.PathCombine(strNstDir, objSht.key & ".vdm")

                    objSht.Path = strFilenameNst
                    If File.Exists(objSht.Path) Then
                        FileDelete(objSht.Path, False)
                    End If
                    objSht.IsNew = True
                    If _NstCfgShtNewRel = 0 Then
                        objSht.SheetRel = objSht.Sheet
                    Else
                        objSht.SheetRel = clsNst.GetNstSheetRel(objSht.Sheet)
                    End If
                Else
                    ' An existing sheet's path is resolved through its own machine row. A missing
                    ' file is only collected as a " - name (path)" line here; the user decides
                    ' later whether to go on.
                    camDataPrt = GetCamDataFromDataRow(dr)
                    objSht.Path = camDataPrt.GetFile("FullFileJob")
                    If Not File.Exists(objSht.Path) Then
                        If Len(strMissingSheet) = 0 Then
                            strMissingSheet = " - " & objSht.Sheet & " (" & objSht.Path & ")"
                        Else
                            strMissingSheet &= vbNewLine & " - " & objSht.Sheet & " (" & objSht.Path & ")"
                        End If
                    End If
                    objSht.IsNew = False
                    objSht.SheetRel = objSht.Sheet

                End If

                ' In Calculate mode every sheet gets mNstCfg.OffsetCal; otherwise the entered
                ' Offset is used.
                If _NstOffsetMode = clsPGAllUsersSettings.enumNstOffsetMode.Calculate Then
                    objSht.Offset = mNstCfg.OffsetCal
                Else
                    objSht.Offset = mNstCfg.Offset
                End If
                objSht.Material = NZ(dr("CfgSheetMaterial"), "")
                objSht.Thickness = NZ(dr("CfgSheetMaterialThickness"), 0)
                objSht.Width = NZ(dr("CfgSheetWidth"), 0)
                objSht.Height = NZ(dr("CfgSheetHeight"), 0)
                objSht.ValSet = NZ(dr("CfgSheetCount"), 0)
                objSht.ValActual = 0

                ' Add throws on a duplicate key (ignoring case), which aborts the run through the
                ' outer Catch.
                mCNstSht.Add(objSht.key, objSht)

            Next

            ' AutoImport.txt is rebuilt each run; lines "dxfpath;jobpath" are appended below for
            ' each missing part that has a DXF beside its job path.
            Dim StrFilenameAifr As String = EvteVik.PathCombine(TmpDir, "AutoImport.txt")
            If File.Exists(StrFilenameAifr) Then
                FileDelete(StrFilenameAifr, False)
            End If

            ' An empty comparison set skips the per-row comparison entirely.
            Dim hsPrtComp As HashSet(Of NstPrtComp) = clsNst.GetHsNstPrtComparison
            Dim hsOrdPrtSel = New List(Of String)
            Dim hsCfgPrtSel = New List(Of String)
            Dim strPrtCompare As String = ""

            ' Orders are read by date first, then order, part and assembly filename, which fixes
            ' which row's settings a part takes first.
            _objDs.Tables("NestCfgOrd").DefaultView.Sort = "XODate01 ASC, CfgOrdFilename ASC, CfgOrdPrtFilename ASC, CfgOrdAsmFilename ASC"
            Dim dtCfgOrd = _objDs.Tables("NestCfgOrd").DefaultView.ToTable
            Dim liPrtMissing As New List(Of String)

            For Each dr As DataRow In dtCfgOrd.Rows

                objPrtOrd = New clsNstPrt
                objPrtOrd.Ord = NZ(dr("CfgOrdFilename"), "")
                objPrtOrd.Prt = NZ(dr("CfgOrdPrtFilename"), "")
                objPrtOrd.Asm = NZ(dr("CfgOrdAsmFilename"), "")
                ' Example: order "A1", part "P7" and no assembly give key "A1_P7"; with assembly
                ' "G2" it becomes "A1_P7_G2". A repeated key throws on Add.
                objPrtOrd.key = objPrtOrd.Ord & "_" & objPrtOrd.Prt
                If Len(objPrtOrd.Asm) > 0 Then objPrtOrd.key &= "_" & objPrtOrd.Asm

                camDataPrt = GetCamDataFromDataRow(dr)
                objPrtOrd.Path = camDataPrt.GetFile("FullFileJob")

                objPrtOrd.Rot = NZ(dr("NestRotation"), 0)
                objPrtOrd.Pri = NZ(dr("CfgOrdPrtPriority"), 0)
                objPrtOrd.Mode = NZ(dr("Nestmode"), "")
                objPrtOrd.Material = NZ(dr("CfgOrdPrtMaterial"), "")
                objPrtOrd.Thickness = NZ(dr("MaterialThickness"), 0)
                objPrtOrd.ValOpen = NZ(dr("CfgOrdPrtCount"), 0)
                objPrtOrd.ValSet = NZ(dr("CfgOrdPrtPrgCount"), 0)
                objPrtOrd.ValActual = 0

                mCNstOrdPrt.Add(objPrtOrd.key, objPrtOrd)

                ' This second object merges order rows per part filename for the .cfg file. If P7
                ' appears in two orders with ValSet 3 and 2, one entry with ValSet 5 is written,
                ' while path, rotation, priority and mode come from the first row in sort order.
                objPrt = New clsNstPrt
                objPrt.Prt = objPrtOrd.Prt
                objPrt.key = objPrtOrd.Prt
                objPrt.Path = objPrtOrd.Path
                objPrt.Rot = objPrtOrd.Rot
                objPrt.Pri = objPrtOrd.Pri
                objPrt.Mode = objPrtOrd.Mode
                objPrt.Material = objPrtOrd.Material
                objPrt.Thickness = objPrtOrd.Thickness
                objPrt.ValOpen = objPrtOrd.ValOpen
                objPrt.ValSet = objPrtOrd.ValSet
                objPrt.ValActual = 0

                If mCNstPrt.ContainsKey(objPrt.key) Then
                    mCNstPrt(objPrt.key).ValOpen += objPrt.ValOpen
                    mCNstPrt(objPrt.key).ValSet += objPrt.ValSet
                Else
                    mCNstPrt.Add(objPrt.key, objPrt)
                    ' The file check runs only on a part's first occurrence, so each missing part
                    ' is listed once.
                    If Not File.Exists(objPrt.Path) Then
                        If Len(strMissingPrt) = 0 Then
                            strMissingPrt = " - " & objPrt.Prt & " (" & objPrt.Path & ")"
                        Else
                            strMissingPrt &= vbNewLine & " - " & objPrt.Prt & " (" & objPrt.Path & ")"
                        End If
                        ' The DXF is looked for in the job file's folder under the part name, for
                        ' example P7 gives "...\P7.dxf".
                        strPrtDxf = Path.GetDirectoryName(objPrtOrd.Path) & "\" & objPrt.Prt & ".dxf"
                        If File.Exists(strPrtDxf) Then
                            TxtFile.Write(StrFilenameAifr, strPrtDxf & ";" & objPrtOrd.Path, True, encoding)
                        End If
                        liPrtMissing.Add(objPrt.Prt)
                    End If
                End If

                ' A non-empty comparison result marks a row whose data differs; its text goes into
                ' the message and its part name into the grid selection.
                If hsPrtComp.Count > 0 Then
                    strPrtCompare = clsNst.GetNstPrtCompare(hsPrtComp, dr)
                    If strPrtCompare.Length > 0 Then
                        hsCfgPrtSel.Add(strPrtCompare)
                        hsOrdPrtSel.Add(objPrt.Prt)

                    End If
                End If

            Next

            If mCNstOrdPrt.Count = 0 Then
                MyMsgBox.Show(Rm.GetString("Msg_InfoNestPartIsMissing", "Auftragsteile fehlen!"), MsgBoxStyle.Information, Rm.GetString("Msg_Info"))
                Exit Sub
            End If

            ' Missing part files or comparison differences block the run: the offending rows are
            ' selected in the grid, one combined message is shown, and no .cfg is written.
            If liPrtMissing.Count > 0 Or hsCfgPrtSel.Count > 0 Then
                Dim strMissing As String = ""
                If liPrtMissing.Count > 0 Then
                    strMissing = Rm.GetString("Msg_InfoNestPartIsMissing", "Auftragsteile fehlen!") & vbNewLine & vbNewLine & strMissingPrt
                End If
                If hsCfgPrtSel.Count > 0 Then
                    If strMissing.Length > 0 Then strMissing &= vbNewLine & vbNewLine
                    strMissing &= Rm.GetString("Msg_InfoNestPartComparison", "Auftragsteile Daten!") & vbNewLine & vbNewLine & String.Join(vbNewLine, hsCfgPrtSel.ToArray)
                End If

                ' The HashSet removes duplicate part names so each is selected once.
                Dim hsOrdPrtSelAll As New HashSet(Of String)
                hsOrdPrtSelAll.UnionWith(liPrtMissing)
                hsOrdPrtSelAll.UnionWith(hsOrdPrtSel)

                UgOrdPrtSel(hsOrdPrtSelAll)
                NstMsgBoxShow(strMissing)

                Exit Sub
            End If

            ' Sheets are checked only after the parts pass. Missing sheet files are a warning: OK
            ' goes on and Cancel aborts.
            If mCNstSht.Count = 0 Then
                MyMsgBox.Show(Rm.GetString("Msg_InfoNestSheetIsMissing", "Bleche fehlen!"), MsgBoxStyle.Information, Rm.GetString("Msg_Info"))
                Exit Sub
            Else
                If Len(strMissingSheet) > 0 Then
                    If MyMsgBox.Show(Rm.GetString("Msg_InfoNestSheetIsMissing", "Bleche fehlen!") & vbNewLine & vbNewLine & strMissingSheet, MsgBoxStyle.OkCancel Or MsgBoxStyle.Information, Rm.GetString("Msg_Info")) = MsgBoxResult.Cancel Then
                        Exit Sub
                    End If
                End If
            End If

            ' Both files are named after the configuration filename. Any old ones are deleted so
            ' that LoadNstPrg cannot read a stale log from an earlier run.
            Dim strFilenameCfg As String = EvteVik.PathCombine(strCfgDir, mNstCfg.Filename & ".cfg")
            Dim strFilenamePrg As String = EvteVik.PathCombine(strCfgDir, mNstCfg.Filename & ".log")
            If File.Exists(strFilenameCfg) Then
                FileDelete(strFilenameCfg, False)
            End If
            If File.Exists(strFilenamePrg) Then
                FileDelete(strFilenamePrg, False)
            End If

            ' Format: the first line holds the sheet count only, then one line per sheet, then one
            ' per part. Example sheet line with count 2, offset 0.5, 3000 by 1500: "'...\S1.vdm'
            ' N2 O.5 X3000 Y1500", because Str$ gives " .5" with a period whatever the culture,
            ' and Trim drops the space.
            Dim sdTopLine = New StringBuilder
            sdTopLine.AppendLine(mCNstSht.Count)


            For Each itmSht In mCNstSht
                sdTopLine.AppendLine("'" & itmSht.Value.Path & "'" & Space(1) & "N" & itmSht.Value.ValSet & Space(1) & "O" & Trim(Str$(itmSht.Value.Offset)) & Space(1) & "X" & Trim(Str$(itmSht.Value.Width)) & Space(1) & "Y" & Trim(Str$(itmSht.Value.Height)))
            Next
            For Each itmPrt In mCNstPrt
                ' Part lines carry N count, B rotation and P priority; the F field is added only
                ' when a nest mode is set.
                If Len(itmPrt.Value.Mode) > 0 Then
                    sdTopLine.AppendLine("'" & itmPrt.Value.Path & "'" & Space(1) & "N" & itmPrt.Value.ValSet & Space(1) & "B" & itmPrt.Value.Rot & Space(1) & "P" & itmPrt.Value.Pri & Space(1) & "F" & itmPrt.Value.Mode)
                Else
                    sdTopLine.AppendLine("'" & itmPrt.Value.Path & "'" & Space(1) & "N" & itmPrt.Value.ValSet & Space(1) & "B" & itmPrt.Value.Rot & Space(1) & "P" & itmPrt.Value.Pri)
                End If
            Next

            TxtFile.Write(strFilenameCfg, sdTopLine.ToString, False, encoding)

            ' Job and NC directories are created only when a path is configured.
            If NcData.DirJob.Length > 0 And Not Directory.Exists(NcData.DirJob) Then
                Directory.CreateDirectory(NcData.DirJob)
            End If
            If NcData.DirNc.Length > 0 And Not Directory.Exists(NcData.DirNc) Then
                Directory.CreateDirectory(NcData.DirNc)
            End If

            ' This changes the working directory for the whole process, and it stays changed after
            ' the method returns.
            Directory.SetCurrentDirectory(strCfgDir)

            ' If a process from the "PepsExes" list is already running, the user is asked to close
            ' it first; Cancel aborts the run.
            Dim strPeps As String = StA("PepsExes", "")
            Dim lngPid As Integer = Pro.GetProcessesByNames(strPeps)

            If lngPid <> 0 Then
                Using Dlg As New dlgPeps With {.Mode = dlgPeps.enumMode.Close}
                    If Dlg.ShowDialog(Me) = DialogResult.Cancel Then
                        Exit Sub
                    Else
                        lngPid = 0
                    End If
                End Using
            End If

            ' The gap setting is a ';'-separated list. Its first three fields go to WriteINIValue
            ' with the part distance as the value, for example 2.5 written as "2.5". With fewer
            ' than three fields nothing is written.
            Dim strDefaultNestgap() As String
            If NcData.GetValStr("DfltNestGap").Length = 0 Then
                strDefaultNestgap = clsNst.GetDfltNestGap(CPrgCall("-s"), CPrgCall("-d")).Split(";"c)
            Else
                strDefaultNestgap = NcData.GetValStr("DfltNestGap").Split(";"c)
            End If

            If strDefaultNestgap.GetUpperBound(0) >= 2 Then
                MelneNorIniFile.WriteINIValue(strDefaultNestgap(0), strDefaultNestgap(1), strDefaultNestgap(2), Trim(Str(Val(mNstCfg.Partdistance))))
            End If

            ' The shell mode defaults to Kbf, and the wait after launch defaults to 500 ms.
            Dim eNstPepsShell As clsPGAllUsersSettings.enumNstPepsShellMode = CInt(StA("NstPepsShell", clsPGAllUsersSettings.enumNstPepsShellMode.Kbf))
            Dim intTime As Integer = CInt(StA("NstWaitTime", 500))

            ' The folder under the "-d" directory is appended to this process's PATH only when it
            ' is not already there; programs started from this process inherit it.
            Dim strDirForObds As String = PathCombine(CPrgCall("-d"), "support\opticam\bin")
            Dim strPath As String = Environment.GetEnvironmentVariable("PATH")
            strPath = strPath.TrimEnd(";"c)

            If Not StrContainsVal(strDirForObds, strPath) Then
                strPath &= ";" & strDirForObds
                Environment.SetEnvironmentVariable("PATH", strPath)
            End If

            Select Case eNstPepsShell
                Case clsPGAllUsersSettings.enumNstPepsShellMode.Kbf
                    ' The kbf statements set a flag, call cm_nest with the quoted .cfg path, and
                    ' then run nes on it; the file is passed to the program with "-k".
                    Dim strKbfStatements As String = "i_CammanNestActive=1" & vbCrLf &
                                                        "cal cm_nest nest1 '" & strFilenameCfg & "'" & vbCrLf
                    strKbfStatements &= "nes '" & strFilenameCfg & "' 1"

                    Dim strFilenameKbfStatements As String = EvteVik.PathCombine(TmpDir, "CamNest.kbf")
                    TxtFile.Write(strFilenameKbfStatements, strKbfStatements, False, encoding)

                    Dim strArgs As String = CPrgCall("args") & " -k " & Chr(34) & strFilenameKbfStatements & Chr(34)

                    Using Dlg As New dlgPeps With {.Mode = 3, .ExeFile = CPrgCall("filename"), .Args = strArgs, .Filename = mNstCfg.Filename}
                        If Dlg.ShowDialog(Me) = DialogResult.Cancel Then
                            Exit Sub
                        Else
                            lngPid = Dlg.ProId
                        End If
                    End Using
                    ' A process id of 0 or -1 counts as a failed start. Otherwise the thread waits
                    ' the configured time before the log is read.
                    If lngPid = 0 Or lngPid = -1 Then
                        Exit Sub
                    Else
                        System.Threading.Thread.Sleep(intTime)
                    End If

                Case Else
                    ' In every other mode the dialog receives the .cfg path directly, the call
                    ' arguments are passed unchanged, and there is no extra wait.
                    Using Dlg As New dlgPeps With {.Mode = 4, .ExeFile = CPrgCall("filename"), .Args = CPrgCall("args"), .Filename = mNstCfg.Filename}
                        Dlg.CfgFile = strFilenameCfg
                        If Dlg.ShowDialog(Me) = DialogResult.Cancel Then
                            Exit Sub
                        Else
                            lngPid = Dlg.ProId
                        End If
                    End Using

            End Select

            ' The form reloads its rows only if the log yields saved output and the user confirms
            ' with OK; Owner is cleared again before disposal.
            Dim boSaved As Boolean = LoadNstPrg(strFilenamePrg)

            If boSaved Then
                Using dlg As New dlgNstCfgPrg
                    dlg.Owner = Me
                    If dlg.ShowDialog = DialogResult.OK Then
                        LoadDataRows(Me)
                    End If
                    dlg.Owner = Nothing
                End Using
            End If


        Catch ex As Exception
            ' The full exception text, stack included, is shown.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    ''' <summary>
    ''' Selects every order row whose part filename is in hs. Single quotes are doubled for the
    ''' Select filter, and each row's index in the DataTable is used as its list index in the first
    ''' grid row's child band. Any exception is ignored, so the selection may be incomplete.
    ''' </summary>
    Private Sub UgOrdPrtSel(hs As HashSet(Of String))
        Try
            UltraGrid1.Selected.Rows.Clear()
            Dim dt As DataTable = _objDs.Tables("NestCfgOrd")
            For Each Itm As String In hs
                Dim drs As DataRow() = dt.Select("CfgOrdPrtFilename = '" & Itm.Replace("'", "''") & "'")
                For Each dr As DataRow In drs
                    UltraGrid1.Rows(0).ChildBands("FK_NestCfgOrd_NestCfg").Rows.GetRowWithListIndex(dt.Rows.IndexOf(dr)).Selected = True
                Next
            Next
        Catch ex As Exception
        End Try
    End Sub


#Region "Local Functions"

    ''' <summary>
    ''' The row must carry a Machine column whose value is a primary key in the form's Machine
    ''' table; the CamData built from both rows resolves that row's job file paths.
    ''' </summary>
    Public Function GetCamDataFromDataRow(ByRef drD As DataRow) As JalleLia.CamData

        Dim strMachine As String = drD("Machine")
        Dim drM = _objDs.Tables("Machine").Rows.Find(strMachine)
        Return New JalleLia.CamData(clsGlobal.Country, drD, drM)

    End Function

#End Region

End Class
