' Builds the dialog's list of NC files and shows it as a checkable tree. DataLoad walks each data
' record, scans the record's job, NC and option folders, and fills the NcFile table of
' _DsDataLakeUt with hashes, export names, unique-ID results and file details. It then merges the
' file list saved in the record's Memo05 and refreshes the saved rows the scan did not find. Next
' it sets a Status per row by comparing Hash with ExportHash, and hands the sorted rows to
' TreeViewNodeAddFile, which builds root, base-folder, subfolder and file nodes colored by those
' statuses. The remaining helpers serialize the data-lake dataset, read connection-string keys,
' copy FileInfo fields into a row and draw small overlay bitmaps.
Imports System.IO
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTree

Partial Public Class dlgDataLake
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rebuilds everything from scratch on each call, so it can run again from Button2 without
    ''' leaving duplicate rows or nodes; any exception is shown in a message box instead of being
    ''' passed on.
    ''' </summary>
    Private Sub DataLoad()
        Try
            ' Disabled first so the dialog cannot be confirmed while data is rebuilt; the early
            ' exit for no records and the Catch path both leave it disabled.
            OK_Button.Enabled = False

            _DsDataLakeUt.Clear()
            UltraTree1.Nodes.Clear()

            ' The camera settings object is created once and then reused by later loads.
            If clsGlobal.StACam Is Nothing Then
                clsGlobal.StACam = New MelneNorSettings.MelneNorSettings(EvteVik.EvteVik.AllUserSettingsFileCam())
            End If
            ' Both search settings come from the shared settings with defaults (depth -1, all
            ' directories) and are passed unchanged to every CamFiles scan below.
            Dim FileSearchDepth As Integer = CInt(clsGlobal.StA("FileSearchDepth", -1))
            Dim FileSearchMode As EvteVik.enumFileSearchMode = CType(clsGlobal.StA("FileSearchMode", EvteVik.enumFileSearchMode.AllDirectories), EvteVik.enumFileSearchMode)


            _dtD = Nothing
            _dtM = Nothing
            Dim Msg As String = String.Empty
            ' Fills _dtD (one row per record) and _dtM (machine rows) by reference; localization
            ' runs before the empty check so the check sees the final table.
            GetNcData(_Filename, _dtD, _dtM, Msg)
            clsGlobal.NcDataLocalize(_dtD)
            If IsNothing(_dtD) OrElse _dtD.Rows.Count = 0 Then
                Dim Text As String = clsGlobal.Rm.GetString("msg_Ds0", "Kein Datensatz gewählt!")
                MsgBox(Text, MsgBoxStyle.Information)
                Exit Sub
            End If

            ' Collects files named in a saved Memo05 list that no longer exist on disk, across all
            ' records, so the final status pass leaves their Status at 1.
            Dim HsMissing As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
            For Each drD As DataRow In _dtD.Rows
                Dim Filename As String = drD.Item("Filename").ToString
                Dim Machine As String = drD.Item("Machine").ToString
                Dim Memo01 As String = drD.Item("Memo01").ToString
                Dim Memo05 As String = drD.Item("Memo05").ToString

                ' Takes the first machine row whose Machine matches the record; if none matches,
                ' indexing throws and the outer Catch reports it.
                Dim drM As DataRow = _dtM.Select($"Machine = '{Machine}'")(0)

                If Memo01.Length > 0 Then
                    ' The numbers dataset is rebuilt per record from Memo01 and set to Nothing
                    ' when Memo01 is empty, so one record's unique IDs never leak into the next.
                    _DsPriteRenNumbers3 = New PluginCtlPriteRenNumbers.clsDsPriteRenNumbers3
                    _DsPriteRenNumbers3.ReadXmlString(Memo01)
                Else
                    _DsPriteRenNumbers3 = Nothing
                End If
                ' The resulting set drives GetUniqueIDFromFilename and GetUniqueIDStatus for every
                ' file of this record, both for scanned and for Memo05 rows.
                _HsUniqueID = GetUniqueIDHashSet(_DsPriteRenNumbers3)

                ' The country setting defaults to "044"; the three folder paths derived here are
                ' kept in fields and used for placeholder replacement and DirBase selection.
                Dim clsCamData As JalleLia.CamData = New JalleLia.CamData(CStr(clsGlobal.StACam("PepsCountry", "044")), drD, drM)
                _DirJob = clsCamData.DirJob
                _DirNc = clsCamData.DirNc
                _DirOpt = clsCamData.DirOpt

                Dim clsCamFiles As JalleLia.CamFiles = New JalleLia.CamFiles(clsCamData, FileSearchDepth, FileSearchMode)
                Dim DataLakeSearchPatternDirs As String = _DataLakeSearchPatternDirs
                ' An empty pattern becomes "*"; the exclusion pattern gets no such default and is
                ' used as stored.
                If DataLakeSearchPatternDirs.Length = 0 Then DataLakeSearchPatternDirs = "*"
                Dim strDataLakeSearchPatternDirsUpper As String = DataLakeSearchPatternDirs.ToUpper
                ' A placeholder is replaced only when its folder is non-empty and the token
                ' occurs; otherwise the token stays in the pattern. Example: "$(DirNc)\*" with
                ' DirNc "D:\NC" becomes "D:\NC\*". The check reads the pattern taken before any
                ' replacement.
                If clsCamData.DirJob.Length > 0 AndAlso strDataLakeSearchPatternDirsUpper.IndexOf("$(DirJob)".ToUpper, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    DataLakeSearchPatternDirs = MelneNor.Text.Vb6Replace(DataLakeSearchPatternDirs, "$(DirJob)", clsCamData.DirJob, , , StringComparison.CurrentCultureIgnoreCase)
                End If
                If clsCamData.DirNc.Length > 0 AndAlso strDataLakeSearchPatternDirsUpper.IndexOf("$(DirNc)".ToUpper, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    DataLakeSearchPatternDirs = MelneNor.Text.Vb6Replace(DataLakeSearchPatternDirs, "$(DirNc)", clsCamData.DirNc, , , StringComparison.CurrentCultureIgnoreCase)
                End If
                If clsCamData.DirOpt.Length > 0 AndAlso strDataLakeSearchPatternDirsUpper.IndexOf("$(DirOpt)".ToUpper, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    DataLakeSearchPatternDirs = MelneNor.Text.Vb6Replace(DataLakeSearchPatternDirs, "$(DirOpt)", clsCamData.DirOpt, , , StringComparison.CurrentCultureIgnoreCase)
                End If
                Dim DataLakeSearchPatternExtensions As String = _DataLakeSearchPatternExtensions
                If DataLakeSearchPatternExtensions.Length = 0 Then DataLakeSearchPatternExtensions = "*"

                ' Holds the full paths this record's scan found, so the Memo05 refresh below can
                ' skip them.
                Dim HsF01 As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                For Each strF01 In clsCamFiles.dicFile.Keys
                    ' A scanned path is kept only if StrLikeVal accepts it for the folder pattern
                    ' and for the extension pattern and rejects it for the exclusion pattern.
                    If MelneNor.Text.StrLikeVal(strF01, DataLakeSearchPatternDirs) = False Then Continue For
                    If MelneNor.Text.StrLikeVal(strF01, DataLakeSearchPatternExtensions) = False Then Continue For
                    If MelneNor.Text.StrLikeVal(strF01, _DataLakeSearchPatternExclusions) = True Then Continue For

                    Dim FiF01 As New FileInfo(strF01)
                    ' Keys from the scan are checked again here, so a path gone since the scan
                    ' gets no row.
                    If FiF01.Exists Then
                        Dim drF01 As DataRow = _DsDataLakeUt.Tables("NcFile").NewRow
                        HsF01.Add(FiF01.FullName)
                        drF01.Item("FullFile") = FiF01.FullName
                        drF01.Item("Filename") = Filename
                        ' MD5 of the current content; the final pass compares it with ExportHash
                        ' to set Status.
                        drF01.Item("Hash") = EvteVik.EvteVik.GetMD5HashFromFile(FiF01.FullName)

                        ' The first base folder found anywhere in the path wins, in the order job,
                        ' NC, option; a path holding both DirJob and DirNc gets DirJob. If none is
                        ' found, DirBase keeps the column's default.
                        If clsCamData.DirJob.Length > 0 AndAlso strF01.IndexOf(clsCamData.DirJob, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                            drF01.Item("DirBase") = clsCamData.DirJob
                        ElseIf clsCamData.DirNc.Length > 0 AndAlso strF01.IndexOf(clsCamData.DirNc, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                            drF01.Item("DirBase") = clsCamData.DirNc
                        ElseIf clsCamData.DirOpt.Length > 0 AndAlso strF01.IndexOf(clsCamData.DirOpt, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                            drF01.Item("DirBase") = clsCamData.DirOpt
                        End If
                        Dim strDirBase As String = drF01.Item("DirBase").ToString

                        ' Runs after DirBase is set, so the row passed in already carries its base
                        ' folder.
                        Dim ExportFilename As String = GetExportFilename(drF01, FiF01)
                        drF01.Item("ExportFilename") = ExportFilename

                        ' UniqueIDStatus codes: 1 when no ID is taken from the file name, 0 when
                        ' GetUniqueIDStatus accepts the ID, 2 when it rejects it.
                        Dim uid As String = GetUniqueIDFromFilename(FiF01.Name, _HsUniqueID)
                        If uid.Length = 0 Then
                            drF01.Item("UniqueID") = DBNull.Value
                            drF01.Item("UniqueIDStatus") = 1
                        Else
                            drF01.Item("UniqueID") = uid
                            Dim uidok As Boolean = GetUniqueIDStatus(uid, _HsUniqueID)
                            If uidok = True Then
                                drF01.Item("UniqueIDStatus") = 0
                            Else
                                drF01.Item("UniqueIDStatus") = 2
                            End If
                        End If

                        GetFileInfo(drF01, FiF01)
                        _DsDataLakeUt.Tables("NcFile").Rows.Add(drF01)
                    End If
                Next strF01
                ' Commits the scanned rows before the Memo05 merge, so later edits start from
                ' unchanged rows.
                _DsDataLakeUt.AcceptChanges()

                If Memo05.Length > 0 Then

                    ' Memo05 holds the file list saved for this record; rows on it that the scan
                    ' did not find are still shown.
                    Dim dsMemo05 As clsDsDataLake = DsDataLakeFromMemo05(Memo05)
                    If DsIsEmpty(dsMemo05) = False AndAlso dsMemo05.Tables.Contains("NcFile") Then
                        ' With preserveChanges False the incoming values win for rows that match
                        ' by primary key; other rows are added to the table.
                        _DsDataLakeUt.Tables("NcFile").Merge(dsMemo05.Tables("NcFile"), False)
                        _DsDataLakeUt.AcceptChanges()

                        Dim HsMemo05 As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase)
                        For Each drM05 As DataRow In dsMemo05.Tables("NcFile").Rows
                            HsMemo05.Add(drM05("FullFile").ToString)
                        Next drM05

                        ' Walks the whole table, rows of earlier records included; the filter
                        ' keeps this record's Memo05 rows that its scan did not find.
                        For Each drF As DataRow In _DsDataLakeUt.Tables("NcFile").Rows
                            Dim FullFile As String = drF("FullFile").ToString
                            ' Rows this record's scan found on disk already carry fresh values;
                            ' only rows from this record's Memo05 that the scan did not find are
                            ' refreshed below.
                            If HsF01.Contains(FullFile) OrElse Not HsMemo05.Contains(FullFile) Then Continue For

                            Dim FiF01 As New FileInfo(FullFile)

                            ' A base folder stored in Memo05 is kept; one is derived, in the same
                            ' order as for scanned rows, only when the stored value is empty.
                            If drF("DirBase").ToString.Length = 0 Then
                                If clsCamData.DirJob.Length > 0 AndAlso FullFile.IndexOf(clsCamData.DirJob, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                                    drF("DirBase") = clsCamData.DirJob
                                ElseIf clsCamData.DirNc.Length > 0 AndAlso FullFile.IndexOf(clsCamData.DirNc, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                                    drF("DirBase") = clsCamData.DirNc
                                ElseIf clsCamData.DirOpt.Length > 0 AndAlso FullFile.IndexOf(clsCamData.DirOpt, StringComparison.CurrentCultureIgnoreCase) > -1 Then
                                    drF("DirBase") = clsCamData.DirOpt
                                End If
                            End If
                            Dim strDirBase As String = drF("DirBase").ToString

                            Dim ExportFilename As String = GetExportFilename(drF, FiF01)
                            drF("ExportFilename") = ExportFilename

                            ' Export name and unique-ID status are worked out again with this
                            ' record's current ID set, so saved values from Memo05 are replaced.
                            Dim uid As String = GetUniqueIDFromFilename(FiF01.Name, _HsUniqueID)
                            If uid.Length = 0 Then
                                drF.Item("UniqueID") = DBNull.Value
                                drF.Item("UniqueIDStatus") = 1
                            Else
                                drF("UniqueID") = uid
                                Dim uidok As Boolean = GetUniqueIDStatus(uid, _HsUniqueID)
                                If uidok = True Then
                                    drF("UniqueIDStatus") = 0
                                Else
                                    drF("UniqueIDStatus") = 2
                                End If
                            End If

                            ' A file that still exists gets a fresh hash and file details; a
                            ' missing one keeps its saved details, gets Status 1 and is recorded
                            ' in HsMissing.
                            If FiF01.Exists Then
                                drF.Item("Hash") = EvteVik.EvteVik.GetMD5HashFromFile(FiF01.FullName)
                                GetFileInfo(drF, FiF01)
                            Else
                                drF("Status") = 1
                                HsMissing.Add(FullFile)
                            End If
                        Next drF
                        _DsDataLakeUt.AcceptChanges()

                    End If
                End If

                _DsDataLakeUt.AcceptChanges()

            Next drD

            ' Rows in HsMissing are skipped, so their Status 1 set above is not overwritten.
            For Each drF As DataRow In _DsDataLakeUt.Tables("NcFile").Rows
                If HsMissing.Contains(drF("FullFile").ToString) Then Continue For
                Dim strHash As String = drF("Hash").ToString
                Dim strExportHash As String = drF("ExportHash").ToString
                Dim Status01 As Integer = 0
                ' Status from the two hashes: hash only gives 0, ExportHash only gives 1, both
                ' differ gives 2, both equal gives 3. Example: "A" and "" gives 0; "A" and "B"
                ' gives 2; two empty values are equal and give 3.
                If strHash.Length > 0 And strExportHash.Length = 0 Then
                    Status01 = 0
                ElseIf strHash.Length = 0 And strExportHash.Length > 0 Then
                    Status01 = 1
                ElseIf strHash <> strExportHash Then
                    Status01 = 2
                ElseIf strHash = strExportHash Then
                    Status01 = 3
                Else
                    Status01 = 0
                End If
                drF("Status") = Status01
            Next drF

            _DsDataLakeUt.AcceptChanges()

            '-------------------------------------------------------------------------------
            ' Jetzt kann das Programm und vor allem die Funktion CheckData richtig testen
            '-------------------------------------------------------------------------------

            Dim dvF As DataView = _DsDataLakeUt.Tables("NcFile").DefaultView
            ' Sorting by full path makes folders and files appear in path order within each parent
            ' node.
            dvF.Sort = "FullFile"

            ' Two passes: the first creates only folder nodes, the second adds the file leaves.
            ' Since nodes are appended in creation order, each parent lists its subfolders before
            ' its files.
            With UltraTree1
                For Each drvF As DataRowView In dvF
                    Dim drF As DataRow = drvF.Row
                    TreeViewNodeAddFile(drF, False)
                Next
                For Each drvF As DataRowView In dvF
                    Dim drF As DataRow = drvF.Row
                    TreeViewNodeAddFile(drF, True)
                Next

                .ExpandAll()
            End With

            ' Called only after the table and the tree are complete.
            CheckData()

        Catch ex As Exception
            ' SystemModal keeps the message above other windows; the full exception text, stack
            ' included, is shown.
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try

    End Sub
    ''' <summary>
    ''' Places one NcFile row in the tree under root (keyed by Filename, Tag 1), base folder (keyed
    ''' by DirBase, Tag 2) and subfolders (keyed by combined path, Tag 3), creating missing nodes.
    ''' When bolFile is True it also adds the file leaf (keyed by FullFile, Tag 4) and colors it
    ''' from Status and UniqueIDStatus; Tag 5 marks leaves shown grayed. Status must be non-null;
    ''' DataLoad sets it on every row before building the tree.
    ''' </summary>
    Private Sub TreeViewNodeAddFile(ByRef drF As DataRow, ByVal bolFile As Boolean)

        Dim FullFile As String = drF("FullFile").ToString
        Dim Filename As String = drF("Filename").ToString
        Dim DirBase As String = drF("DirBase").ToString
        Dim Status As Integer = CInt(drF("Status"))
        Dim UniqueIDStatus As Short
        Try
            ' A null UniqueIDStatus makes the conversion throw; the value then stays 0 and the
            ' leaf gets no gradient below.
            UniqueIDStatus = CType(drF("UniqueIDStatus"), Short)
        Catch ex As Exception
            ' Nichts machen, UniqueIDStatus wird Null belassen
        End Try

        Dim Extension As String = Path.GetExtension(FullFile)
        ' Root nodes always use the system icon for ".txt", whatever the file extensions.
        Dim ExtensionDir As String = ".txt"

        Dim ndF As UltraTreeNode = Nothing
        Dim ndD As UltraTreeNode = Nothing
        Dim nd As UltraTreeNode = Nothing
        Dim ndFileDs As UltraTreeNode = Nothing

        '----------------------------------------------------
        ' Root / Machine Memo01
        If UltraTree1.Nodes.Exists(Filename) Then
            ' Node keys make repeated calls idempotent: an existing node with the same key is
            ' reused, so both passes and rows sharing folders end up with one node per path.
            ndF = UltraTree1.Nodes(Filename)
        Else
            ndF = UltraTree1.Nodes.Add(Filename, Filename)    ' Root als Node in den Tree aufnehmen
            ndF.Tag = 1
            ndF.Override.ResetNodeAppearance()
            If Not _dicBmp.ContainsKey(ExtensionDir) Then
                ' A missing system icon falls back to a blank 16x16 bitmap, so the dictionary
                ' always holds an image for the key.
                _dicBmp.Add(ExtensionDir, If(MelneNor.MyIcon.GetSmallIconToBitmap(ExtensionDir), New Bitmap(16, 16)))
            End If
            ndF.Override.NodeAppearance.Image = _dicBmp.Item(ExtensionDir)
            ndF.Override.NodeAppearance.FontData.Bold = DefaultableBoolean.True
        End If

        '----------------------------------------------------
        ' DirBase
        If ndF.Nodes.Exists(DirBase) Then
            ' Base-folder and subfolder nodes read _dicBmp("Dir"), so that entry must already be
            ' in the dictionary before the first call.
            ndD = ndF.Nodes(DirBase)
        Else
            ndD = ndF.Nodes.Add(DirBase, DirBase)    ' Dir als Node in den Tree aufnehmen
            ndD.Tag = 2
            ndD.Override.ResetNodeAppearance()
            ndD.Override.NodeAppearance.Image = _dicBmp.Item("Dir")
        End If

        '----------------------------------------------------
        ' Unterdirs
        Dim sPath As String()
        Dim PathSeparator As Char() = {"\"c}
        ' Splits the part after DirBase into folder names plus the file name. Example: DirBase
        ' "C:\Job", FullFile "C:\Job\Sub\a.nc" gives "\Sub\a.nc", split into "Sub" and "a.nc";
        ' "Sub" becomes a folder node keyed "C:\Job\Sub" and "a.nc" the leaf.
        sPath = FullFile.Substring(DirBase.Length).Split(PathSeparator, StringSplitOptions.RemoveEmptyEntries)
        Dim strNd As String = DirBase
        nd = ndD
        ' Every element but the last is a folder; the last is the file name, handled only when
        ' bolFile is True.
        For intI = 0 To sPath.Count - 1
            If intI < sPath.Count - 1 Then
                ' The key is built from the full path so far, so two subfolders with the same name
                ' under different parents stay separate nodes.
                strNd = EvteVik.EvteVik.PathCombine(strNd, sPath(intI))
                If nd.Nodes.Exists(strNd) Then
                    nd = nd.Nodes(strNd)
                Else
                    nd = nd.Nodes.Add(strNd, sPath(intI))    ' Dir als Node in den Tree aufnehmen
                    nd.Tag = 3
                    nd.Override.ResetNodeAppearance()
                    nd.Override.NodeAppearance.Image = _dicBmp.Item("Dir")
                End If
            Else
                ' With bolFile False nothing is done for the last element, so the first pass
                ' creates folders only.
                If bolFile Then
                    If nd.Nodes.Exists(FullFile) Then
                        ndFileDs = nd.Nodes(FullFile)
                    Else
                        ndFileDs = nd.Nodes.Add(FullFile, sPath(intI))
                        ndFileDs.Tag = 4
                        ndFileDs.Override.ResetNodeAppearance()
                        If Not _dicBmp.ContainsKey(Extension) Then
                            ' The color icon and its grayscale copy are added together, so for
                            ' each file extension added here the ".Gray" entry used below exists
                            ' as well.
                            _dicBmp.Add(Extension, If(MelneNor.MyIcon.GetSmallIconToBitmap(Extension), New Bitmap(16, 16)))
                            _dicBmp.Add(Extension & ".Gray", DirectCast(MelneNorResources.MelneNorResourceManager.MakeGrayScale(_dicBmp.Item(Extension)), Bitmap))
                        End If
                        ndFileDs.Override.NodeAppearance.Image = _dicBmp.Item(Extension)
                    End If

                    ' Styling is reapplied even when the leaf already existed, so the current
                    ' Status and UniqueIDStatus always decide its look.
                    ndFileDs.Override.NodeStyle = NodeStyle.Standard
                    ' Status 1 and 3 are shown checked, grayed and tagged 5; Status 2 is checked
                    ' with its own background; any other value, 0 included, is left unchecked.
                    If Status = 1 Then
                        ' Internes File wird nicht übernommen
                        ndFileDs.Override.NodeAppearance.BackColor = _DataLakeUtNodeAppearanceBackColor_01
                        ndFileDs.CheckedState = CheckState.Checked
                        ndFileDs.Override.NodeAppearance.Image = _dicBmp.Item(Extension & ".Gray")
                        ndFileDs.Tag = 5
                        ndFileDs.Override.NodeAppearance.ForeColorDisabled = SystemColors.WindowText ' Normale Firbe, grau ist so dargestellt grau
                        ndFileDs.Override.NodeAppearance.ForeColor = SystemColors.GrayText     ' Zur Sicherheit hier auch noch Forecolor auf gray, damit wirds sicher funktionieren
                    ElseIf Status = 2 Then
                        ndFileDs.Override.NodeAppearance.BackColor = _DataLakeUtNodeAppearanceBackColor_02
                        ndFileDs.CheckedState = CheckState.Checked
                    ElseIf Status = 3 Then
                        ' Internes File wird nicht übernommen
                        ndFileDs.Override.NodeAppearance.BackColor = _DataLakeUtNodeAppearanceBackColor_03
                        ndFileDs.CheckedState = CheckState.Checked
                        ndFileDs.Override.NodeAppearance.Image = _dicBmp.Item(Extension & ".Gray")
                        ndFileDs.Tag = 5
                        ndFileDs.Override.NodeAppearance.ForeColorDisabled = SystemColors.WindowText ' Normale Firbe, grau ist so dargestellt grau
                        ndFileDs.Override.NodeAppearance.ForeColor = SystemColors.GrayText     ' Zur Sicherheit hier auch noch Forecolor auf gray, damit wirds sicher funktionieren
                    Else
                        ndFileDs.Override.NodeAppearance.BackColor = _DataLakeUtNodeAppearanceBackColor_00
                        ndFileDs.CheckedState = CheckState.Unchecked
                    End If
                    ' A missing or rejected unique ID adds a vertical gradient in its own second
                    ' color, also for the disabled state.
                    If UniqueIDStatus = 1 Then
                        ndFileDs.Override.NodeAppearance.BackGradientStyle = GradientStyle.Vertical
                        ndFileDs.Override.NodeAppearance.BackColor2 = _DataLakeUtNodeAppearanceBackColor2_01
                        ndFileDs.Override.NodeAppearance.BackColorDisabled2 = _DataLakeUtNodeAppearanceBackColor2_01
                        ' _DataLakeUniqueIDCheck is read as bit flags: bit 1 grays leaves with
                        ' UniqueIDStatus 1, bit 2 those with status 2. Example: 3 grays both, 2
                        ' only the rejected ones.
                        If (_DataLakeUniqueIDCheck And 1) = 1 Then
                            ndFileDs.Override.NodeAppearance.Image = _dicBmp.Item(Extension & ".Gray")
                            ndFileDs.Override.NodeAppearance.ForeColor = SystemColors.GrayText     ' Zur Sicherheit hier auch noch Forecolor auf gray, damit wirds sicher funktionieren
                            ndFileDs.Tag = 5
                        End If
                    ElseIf UniqueIDStatus = 2 Then
                        ndFileDs.Override.NodeAppearance.BackGradientStyle = GradientStyle.Vertical
                        ndFileDs.Override.NodeAppearance.BackColor2 = _DataLakeUtNodeAppearanceBackColor2_02
                        ndFileDs.Override.NodeAppearance.BackColorDisabled2 = _DataLakeUtNodeAppearanceBackColor2_02
                        If (_DataLakeUniqueIDCheck And 2) = 2 Then
                            ndFileDs.Override.NodeAppearance.Image = _dicBmp.Item(Extension & ".Gray")
                            ndFileDs.Override.NodeAppearance.ForeColor = SystemColors.GrayText     ' Zur Sicherheit hier auch noch Forecolor auf gray, damit wirds sicher funktionieren
                            ndFileDs.Tag = 5
                        End If
                    End If
                End If
            End If
        Next intI

    End Sub

    ''' <summary>
    ''' Reloads the file list first and runs DataLoadOutlook only after DataLoad has returned.
    ''' </summary>
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            DataLoad()
            DataLoadOutlook()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical + MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try

    End Sub


    ''' <summary>
    ''' Declared without a return type, so it returns Object: a DataSet read from the XML file, or
    ''' Nothing when the file does not exist.
    ''' </summary>
    Private Function GetDsCamInfo(ByVal xmlCamInfo As String)
        If File.Exists(xmlCamInfo) Then
            Dim dsCamInfo As New DataSet("CamInfo")
            dsCamInfo.ReadXml(xmlCamInfo)
            dsCamInfo.AcceptChanges()
            Return dsCamInfo
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the argument itself when it names an existing file, the Data Source of an OLE DB
    ''' string that mentions .mdb or .accdb, and "" otherwise. Example: "Provider=...;Data
    ''' Source=C:\x.mdb" gives "C:\x.mdb". A string the builder cannot parse also gives "".
    ''' </summary>
    Private Function GetCnnStrMdb(ByVal strCnnStr As String) As String
        Try
            If File.Exists(strCnnStr) Then
                Return strCnnStr
            ElseIf strCnnStr.IndexOf(".mdb", StringComparison.CurrentCultureIgnoreCase) > -1 OrElse _
                    strCnnStr.IndexOf(".accdb", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                Dim MdbCnnStrBuilder As Data.OleDb.OleDbConnectionStringBuilder
                MdbCnnStrBuilder = New Data.OleDb.OleDbConnectionStringBuilder(strCnnStr)
                Return MdbCnnStrBuilder.DataSource
            Else
                Return ""
            End If
        Catch ex As Exception
            ' Keine gültige Mdb-ConnectionString, oder Mdb-File nicht vorhanden!!
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' An existing Access file gives its name without extension ("C:\data\Job.mdb" gives "Job");
    ''' anything else is read as a SQL Server string and its Initial Catalog is returned. Parse
    ''' errors from that builder are not caught here.
    ''' </summary>
    Private Function GetKeyFromCnnStr(ByVal strCnnStr As String) As String
        Dim strMdb As String = GetCnnStrMdb(strCnnStr)
        If strMdb.Length > 0 AndAlso File.Exists(strMdb) Then
            Return Path.GetFileNameWithoutExtension(strMdb)
        End If

        ' Annahme: Struktur für SqlServer ConnectionString
        Dim Cnn As New SqlClient.SqlConnectionStringBuilder(strCnnStr)
        Return Cnn.InitialCatalog

    End Function
    ''' <summary>
    ''' Takes the Mdb column of the first DocumentElement row; a missing table or an empty table
    ''' gives "".
    ''' </summary>
    Private Function GetKeyFromXml(ByRef dsCamInfo As DataSet) As String
        If dsCamInfo.Tables.Contains("DocumentElement") AndAlso dsCamInfo.Tables("DocumentElement").Rows.Count > 0 Then
            Dim strMdb As String = CType(dsCamInfo.Tables("DocumentElement").Rows(0).Item("Mdb"), String)
            Return GetKeyFromCnnStr(strMdb)
        Else
            Return ""
        End If
    End Function
    ''' <summary>
    ''' Returns "" for an empty dataset; IgnoreSchema writes only the data, no inline schema.
    ''' </summary>
    Public Function DsDlToString(ByRef ds As clsDsDataLake) As String
        Dim strSerialized As String = String.Empty
        If Not DsIsEmpty(ds) Then
            Using sww As StringWriter = New StringWriter
                ds.WriteXml(sww, XmlWriteMode.IgnoreSchema)
                strSerialized = sww.ToString
            End Using
        End If
        Return strSerialized
    End Function

    ''' <summary>
    ''' A dataset counts as empty when it is Nothing, has no tables, or none of its tables has a
    ''' row.
    ''' </summary>
    Private Function DsIsEmpty(ByRef ds As DataSet) As Boolean
        If ds Is Nothing OrElse ds.Tables.Count = 0 Then
            Return True
        End If
        For Each dt As DataTable In ds.Tables
            If DtIsEmpty(dt) = False Then
                Return False
            End If
        Next

        Return True

    End Function

    ''' <summary>
    ''' DTDs are rejected and no external resources are resolved while reading; read errors are
    ''' swallowed, so callers get a clsDsDataLake, possibly empty, instead of an exception.
    ''' </summary>
    Public Function DsDlFromString(ByRef xmlData As String) As clsDsDataLake
        Dim ds As New clsDsDataLake
        Try
            Using sr As StringReader = New StringReader(xmlData)
                Dim xrs As New System.Xml.XmlReaderSettings
                xrs.DtdProcessing = System.Xml.DtdProcessing.Prohibit
                xrs.XmlResolver = Nothing
                Using xr As System.Xml.XmlReader = System.Xml.XmlReader.Create(sr, xrs)
                    ds.ReadXml(xr)
                End Using
            End Using
        Catch ex As Exception

        End Try
        Return ds

    End Function

    Private Function DtIsEmpty(ByRef dt As DataTable) As Boolean
        If dt Is Nothing OrElse dt.Rows.Count = 0 Then
            Return True
        Else
            Return False
        End If
    End Function


    ''' <summary>
    ''' Copies the FileInfo properties into the row's FileInfo columns; if one throws, for example
    ''' because the file vanished, only FileInfoExists is written again and fields assigned before
    ''' the failure keep their values.
    ''' </summary>
    Private Sub GetFileInfo(ByRef dr As DataRow, ByRef fi As System.IO.FileInfo)
        Try
            dr("FileInfoName") = fi.Name
            dr("FileInfoLength") = fi.Length
            dr("FileInfoDirectory") = fi.DirectoryName
            dr("FileInfoIsReadOnly") = fi.IsReadOnly
            dr("FileInfoExists") = fi.Exists
            dr("FileInfoExtension") = fi.Extension
            dr("FileInfoCreationTime") = fi.CreationTime
            dr("FileInfoLastAccessTime") = fi.LastAccessTime
            dr("FileInfoLastWriteTime") = fi.LastWriteTime
            dr("FileInfoAttributes") = fi.Attributes.ToString
        Catch ex As Exception
            dr("FileInfoExists") = fi.Exists
        End Try
    End Sub
    ''' <summary>
    ''' Takes the system icon for the path, or a blank 16x16 bitmap if that fails, and draws a
    ''' three-pixel-wide red cross over its lower-right quarter.
    ''' </summary>
    Private Function GetMissingBitmap(ByVal path As String) As Bitmap
        Dim bm As Bitmap = Nothing
        Try
            bm = MelneNor.MyIcon.GetSmallIcon(path).ToBitmap()
        Catch ex As Exception
            bm = New Bitmap(16, 16)
        End Try
        ' The Graphics object is disposed by the Using block; the bitmap itself is handed to the
        ' caller.
        Using gr As Graphics = Graphics.FromImage(bm)
            Dim pnRed As Pen = New Pen(System.Drawing.ColorTranslator.FromOle(RGB(218, 8, 8)), 1) ' Rot
            gr.DrawLine(pnRed, 8, 8, 14, 14)
            gr.DrawLine(pnRed, 8, 7, 15, 14)
            gr.DrawLine(pnRed, 9, 7, 15, 13)
            gr.DrawLine(pnRed, 9, 14, 15, 8)
            gr.DrawLine(pnRed, 8, 14, 15, 7)
            gr.DrawLine(pnRed, 8, 13, 14, 7)
        End Using
        Return bm
    End Function

    ''' <summary>
    ''' Draws a 16x16 yellow disc with a black outline, a white inner ring and a white cross in its
    ''' middle.
    ''' </summary>
    Private Function GetBitmapDirError() As Bitmap
        Dim bm As Bitmap = New Bitmap(16, 16)
        Using gr As Graphics = Graphics.FromImage(bm)
            Dim pnBlack As Pen = New Pen(System.Drawing.ColorTranslator.FromOle(RGB(0, 0, 0)), 1) ' Schwarz
            Dim brushExclamationMark As SolidBrush = New SolidBrush(System.Drawing.ColorTranslator.FromOle(RGB(234, 222, 0))) ' Gelb
            Dim pnW As Pen = New Pen(System.Drawing.ColorTranslator.FromOle(RGB(255, 255, 255)), 1) ' Weiss

            gr.DrawEllipse(pnBlack, 1, 1, 14, 14)
            gr.DrawEllipse(pnW, 2, 2, 12, 12)
            gr.FillEllipse(brushExclamationMark, 2, 2, 12, 12)

            gr.DrawLine(pnW, 5, 6, 10, 11)
            gr.DrawLine(pnW, 6, 6, 10, 10)
            gr.DrawLine(pnW, 6, 5, 11, 10)
            gr.DrawLine(pnW, 5, 10, 10, 5)
            gr.DrawLine(pnW, 6, 10, 10, 6)
            gr.DrawLine(pnW, 6, 11, 11, 6)
        End Using
        Return bm
    End Function

    ''' <summary>
    ''' Same drawing as GetBitmapDirError with a red disc instead of a yellow one.
    ''' </summary>
    Private Function GetBitmapFileError() As Bitmap
        Dim bm As Bitmap = New Bitmap(16, 16)
        Using gr As Graphics = Graphics.FromImage(bm)
            Dim pnBlack As Pen = New Pen(System.Drawing.ColorTranslator.FromOle(RGB(0, 0, 0)), 1) ' Schwarz
            Dim brushExclamationMark As SolidBrush = New SolidBrush(System.Drawing.ColorTranslator.FromOle(RGB(218, 8, 8))) ' Rot
            Dim pnW As Pen = New Pen(System.Drawing.ColorTranslator.FromOle(RGB(255, 255, 255)), 1) ' Weiss

            gr.DrawEllipse(pnBlack, 1, 1, 14, 14)
            gr.DrawEllipse(pnW, 2, 2, 12, 12)
            gr.FillEllipse(brushExclamationMark, 2, 2, 12, 12)

            gr.DrawLine(pnW, 5, 6, 10, 11)
            gr.DrawLine(pnW, 6, 6, 10, 10)
            gr.DrawLine(pnW, 6, 5, 11, 10)
            gr.DrawLine(pnW, 5, 10, 10, 5)
            gr.DrawLine(pnW, 6, 10, 10, 6)
            gr.DrawLine(pnW, 6, 11, 11, 6)
        End Using
        Return bm
    End Function

End Class
