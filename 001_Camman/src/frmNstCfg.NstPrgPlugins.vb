' Reads a nesting log into program records and spreads the produced part counts over the ordered
' parts; it also handles grid events and starts plugin controls and external tools for the nesting
' configuration form. LoadNstPrg rebuilds mCNstPrg from PRG, SHEET, PART and UTILISATION lines. It
' expects mCNstSht, mCNstPrt and mCNstOrdPrt to be filled already, and it raises the ValActual
' counters held in those shared collections. Grid handlers send top-band deletes through
' NstCfgOrdDel and call DataSave after a deletion. Plugin feedback opens a control on a file, and
' PluginExeRun fills in placeholders, checks the file lock, writes CamInfo data and starts the
' process.
Imports MelneNor
Imports MelneNor.UGrid
Imports Infragistics.Win.Misc
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars

Partial Public Class frmNstCfg
    Inherits System.Windows.Forms.Form
    Implements PluginIface.IFrmData

#Region "member"

#End Region

#Region "Properties"

#End Region


#Region "Prg-File"

    ''' <summary>
    ''' Builds each program record line by line: PRG starts a record, SHEET and PART fill it, and
    ''' UTILISATION adds it to mCNstPrg. The result is False for a missing or empty file, an
    ''' unmatched sheet or any exception, and True otherwise.
    ''' </summary>
    Private Function LoadNstPrg(ByVal sLogFile As String) As Boolean
        Try
            ' The dictionary is reset before any check, so a missing file leaves an empty
            ' dictionary rather than old programs. Keys are matched ignoring case.
            mCNstPrg = New Dictionary(Of String, clsNstPrg)(StringComparer.OrdinalIgnoreCase)

            If Not System.IO.File.Exists(sLogFile) Then Return False

            Dim itm As String
            Dim FileLines = MelneNor.TxtFile.ReadToList(sLogFile)
            If FileLines.Count = 0 Then Return False
            Dim tag As Object, sPrtNr As String
            ' These initial objects keep SHEET or PART lines that come before any PRG line from
            ' hitting Nothing. Such data is lost unless a UTILISATION line commits the record.
            Dim CNstPrg = New clsNstPrg()
            Dim CNstPrtA = New clsNstPrt()
            '
            For Each itm In FileLines
                ' InStr returning 1 means the line starts with the tag, ignoring case.
                If InStr(1, itm, "PRG;", vbTextCompare) = 1 Then
                    tag = Split(itm, ";", -1, CompareMethod.Text)
                    sPrtNr = tag(1)
                    ' InStr searches the whole string, so ".vdm" anywhere in the name counts as
                    ' present. For example "P100" becomes "P100.vdm".
                    If InStr(1, sPrtNr, ".vdm", vbTextCompare) = 0 Then sPrtNr += ".vdm"
                    ' Only a file that exists is turned into its long path form. Otherwise the
                    ' name is kept as written.
                    If System.IO.File.Exists(sPrtNr) Then sPrtNr = MelneNor.WinApi.GetLongPath(sPrtNr)

                    CNstPrg = New clsNstPrg()
                    CNstPrg.key = IO.Path.GetFileNameWithoutExtension(sPrtNr)
                    CNstPrg.Path = sPrtNr

                    GoTo NextRow
                ElseIf InStr(1, itm, "SHEET;", vbTextCompare) = 1 Then
                    tag = Split(itm, ";", -1, CompareMethod.Text)
                    ' Field layout is tag(2) = how often the program runs, then width, height and
                    ' thickness. Val gives 0 for text that is not a number.
                    CNstPrg.ValActual = Val(tag(2))
                    CNstPrg.Width = Val(tag(3))
                    CNstPrg.Height = Val(tag(4))
                    CNstPrg.Thickness = Val(tag(5))

                    ' The first sheet whose width and height match exactly is used, and thickness
                    ' is not compared. That sheet's ValActual adds up the runs of every program
                    ' placed on it.
                    For Each entry In mCNstSht
                        If entry.Value.Width = CNstPrg.Width And entry.Value.Height = CNstPrg.Height Then
                            CNstPrg.Sheet = entry.Value.key
                            entry.Value.ValActual += CNstPrg.ValActual
                            Exit For
                        End If
                    Next

                    ' No matching sheet aborts the whole load with a message. Programs committed
                    ' before this point stay in mCNstPrg.
                    If Len(CNstPrg.Sheet) = 0 Then
                        MyMsgBox.Show(clsGlobal.Rm.GetString("MSG_InfoNest004", "Für das Material: '{1}' [{2} x {3}] wurde kein Blech gefunden!{0}{0}Nesten Abbrechen!", vbCrLf, CNstPrg.key, CNstPrg.Width, CNstPrg.Height), MsgBoxStyle.Information, clsGlobal.Rm.GetString("Msg_Info"))
                        Return False
                    End If
                    GoTo NextRow
                ElseIf InStr(1, itm, "PART;", vbTextCompare) = 1 Then
                    tag = Split(itm, ";", -1, CompareMethod.Text)
                    CNstPrtA = New clsNstPrt()
                    ' PART layout is tag(1) = count per run, tag(2) = part key, tag(3) = format.
                    ' ValSet is runs times count, e.g. 3 runs × 4 = 12.
                    CNstPrtA.key = tag(2)
                    CNstPrtA.ValCount = Val(tag(1))
                    CNstPrtA.ValSet = CNstPrg.ValActual * CNstPrtA.ValCount
                    CNstPrtA.ValActual = CNstPrtA.ValSet
                    CNstPrtA.Format = tag(3)
                    CNstPrtA.Prt = CNstPrtA.key

                    '20181211:InfoFelder auffüllen
                    If mCNstPrt.ContainsKey(CNstPrtA.key) Then
                        CNstPrtA.Path = mCNstPrt.Item(CNstPrtA.key).Path
                        CNstPrtA.Rot = mCNstPrt.Item(CNstPrtA.key).Rot
                        CNstPrtA.Pri = mCNstPrt.Item(CNstPrtA.key).Pri
                        CNstPrtA.Mode = mCNstPrt.Item(CNstPrtA.key).Mode
                        CNstPrtA.Material = mCNstPrt.Item(CNstPrtA.key).Material
                        CNstPrtA.Thickness = mCNstPrt.Item(CNstPrtA.key).Thickness
                        CNstPrtA.IsAdd = False
                        mCNstPrt.Item(CNstPrtA.key).ValActual += CNstPrtA.ValActual
                    Else
                        CNstPrtA.IsAdd = True
                    End If
                    ' A part key repeated within one program throws here, which aborts the load.
                    CNstPrg.PrgPrts.Add(CNstPrtA.key, CNstPrtA)
                    GoTo NextRow
                ElseIf InStr(1, itm, "UTILISATION;", vbTextCompare) = 1 Then
                    tag = Split(itm, ";", -1, CompareMethod.Text)
                    CNstPrg.Utilisation = Val(tag(1))
                    ' Only this line commits a program, so a PRG block without a UTILISATION line
                    ' is dropped.
                    mCNstPrg.Add(CNstPrg.key, CNstPrg)
                    GoTo NextRow
                End If
NextRow:
            Next

            '''''Bestellte Teile eintragen/updaten
            Dim dblActual As Long
            ' Three passes per program hand each part's remaining ValActual to the order parts
            ' whose Prt matches it. The first pass fills up to ValSet (ordered), the second up to
            ' ValOpen (scrap), and the third gives the rest without a limit. Programs are handled
            ' in mCNstPrg order, so earlier programs fill orders first.
            For Each NstPrg In mCNstPrg
                '''''Stückzahl der bestellten Teile übertragen'''''
                For Each PrgPrtA In NstPrg.Value.PrgPrts
                    ' Each pass takes away what it hands over, so only the remainder reaches the
                    ' next order part or pass.
                    If PrgPrtA.Value.ValActual > 0 Then
                        For Each OrdPrtA In mCNstOrdPrt
                            If StrComp(OrdPrtA.Value.Prt, PrgPrtA.Key, vbTextCompare) = 0 Then
                                ' An order part gets an entry in this program's OrdPrts the first
                                ' time it matches a part that still has quantity, whether or not
                                ' it has room left. The later passes only use entries that already
                                ' exist.
                                If Not NstPrg.Value.OrdPrts.ContainsKey(OrdPrtA.Key) Then
                                    Dim CNstPrtB = New clsNstPrt()
                                    CNstPrtB.key = OrdPrtA.Key
                                    NstPrg.Value.OrdPrts.Add(OrdPrtA.Key, CNstPrtB)
                                    CNstPrtB.Format = OrdPrtA.Value.Format
                                    CNstPrtB.Ord = OrdPrtA.Value.Ord
                                    CNstPrtB.Prt = OrdPrtA.Value.Prt
                                    CNstPrtB.Asm = OrdPrtA.Value.Asm
                                    '20181211:InfoFelder auffüllen
                                    CNstPrtB.Path = OrdPrtA.Value.Path
                                    CNstPrtB.Rot = OrdPrtA.Value.Rot
                                    CNstPrtB.Pri = OrdPrtA.Value.Pri
                                    CNstPrtB.Mode = OrdPrtA.Value.Mode
                                    CNstPrtB.Material = OrdPrtA.Value.Material
                                    CNstPrtB.Thickness = OrdPrtA.Value.Thickness
                                End If
                                ' Example: ValSet 10, order ValActual 6, program part 7. Since 6+7
                                ' > 10, dblActual = 4, the order reaches 10 and the program part
                                ' keeps 3. An order already above ValSet gets nothing.
                                If OrdPrtA.Value.ValActual <= OrdPrtA.Value.ValSet Then
                                    With NstPrg.Value.OrdPrts(OrdPrtA.Key)
                                        If (OrdPrtA.Value.ValActual + PrgPrtA.Value.ValActual) <= OrdPrtA.Value.ValSet Then
                                            dblActual = PrgPrtA.Value.ValActual
                                            .ValActual += dblActual
                                            OrdPrtA.Value.ValActual += dblActual
                                            PrgPrtA.Value.ValActual = 0
                                        Else
                                            dblActual = OrdPrtA.Value.ValSet - OrdPrtA.Value.ValActual
                                            .ValActual += dblActual
                                            OrdPrtA.Value.ValActual += dblActual
                                            PrgPrtA.Value.ValActual = PrgPrtA.Value.ValActual - dblActual
                                        End If
                                    End With
                                End If
                            End If
                        Next
                    End If
                Next

                '''''Ausschuss eintragen'''''
                For Each PrgPrtA In NstPrg.Value.PrgPrts
                    If PrgPrtA.Value.ValActual > 0 Then
                        For Each PrtA In mCNstOrdPrt
                            If StrComp(PrtA.Value.Prt, PrgPrtA.Key, vbTextCompare) = 0 Then
                                ' This is the same capping as the first pass, but against ValOpen.
                                ' Example: ValOpen 12, order ValActual 10, remainder 3 gives a
                                ' transfer of 2 and leaves 1.
                                If PrtA.Value.ValActual <= PrtA.Value.ValOpen Then
                                    ' Scrap goes only to entries created in the first pass for
                                    ' this program.
                                    If NstPrg.Value.OrdPrts.ContainsKey(PrtA.Key) Then
                                        With NstPrg.Value.OrdPrts(PrtA.Key)
                                            If (PrtA.Value.ValActual + PrgPrtA.Value.ValActual) <= PrtA.Value.ValOpen Then
                                                dblActual = PrgPrtA.Value.ValActual
                                                .ValActual += dblActual
                                                PrtA.Value.ValActual += dblActual
                                                PrgPrtA.Value.ValActual = 0
                                            Else
                                                dblActual = PrtA.Value.ValOpen - PrtA.Value.ValActual
                                                .ValActual += dblActual
                                                PrtA.Value.ValActual += dblActual
                                                PrgPrtA.Value.ValActual = PrgPrtA.Value.ValActual - dblActual
                                            End If
                                        End With
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next

                '''''Pseudoteile eintragen,eintragen OHNE Anteilübertrag(Pseudoteile Teilepositionen sind NICHT bestellt und nicht Kommissioniert)
                For Each PrgPrta In NstPrg.Value.PrgPrts
                    ' The first matching order part with an entry takes the whole remainder with
                    ' no limit. The program part then drops to 0, so later matches receive
                    ' nothing.
                    If PrgPrta.Value.ValActual > 0 Then
                        For Each PrtA In mCNstOrdPrt
                            If StrComp(PrtA.Value.Prt, PrgPrta.Key, vbTextCompare) = 0 Then
                                If NstPrg.Value.OrdPrts.ContainsKey(PrtA.Key) Then
                                    With NstPrg.Value.OrdPrts(PrtA.Key)
                                        dblActual = PrgPrta.Value.ValActual
                                        .ValActual += dblActual
                                        PrtA.Value.ValActual += dblActual
                                        PrgPrta.Value.ValActual = 0
                                    End With
                                End If
                            End If
                        Next
                    End If
                Next
            Next

            ' Reached only after every committed program has been distributed.
            Return True
        Catch ex As Exception
            ' Counters on the shared collections that were raised before the exception keep their
            ' new values.
            MsgBox(ex.ToString, vbCritical)
            Return False
        End Try
    End Function

#End Region

#Region "Grid"

    Private Sub UltraGrid1_AfterSelectChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.AfterSelectChangeEventArgs) Handles UltraGrid1.AfterSelectChange
        Try
            ' Restyles the active row on each selection change, using the settings in
            ' clsGlobal.StA.
            ChangeActiveRowAppearance(sender, clsGlobal.StA)
        Catch ex As Exception
            MsgBox(ex.ToString, vbCritical)
        End Try
    End Sub

    Private Sub UltraGrid1_BeforeRowsDeleted(sender As Object, e As BeforeRowsDeletedEventArgs) Handles UltraGrid1.BeforeRowsDeleted
        Try
            ' Only the band of the first row is checked. A delete in the top band is cancelled and
            ' handled by NstCfgOrdDel, while child-band deletes go ahead normally.
            If e.Rows.Count > 0 Then
                If e.Rows(0).Band.Index = 0 Then
                    e.Cancel = True
                    NstCfgOrdDel()
                Else
                    Return
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, vbCritical)
        End Try
    End Sub

    Private Sub UltraGrid1_AfterRowsDeleted(sender As Object, e As EventArgs) Handles UltraGrid1.AfterRowsDeleted
        Try
            ' Saves the data once the grid has finished a deletion.
            DataSave()
        Catch ex As Exception
            MsgBox(ex.ToString, vbCritical)
        End Try
    End Sub


    Private Sub NstMsgBoxShow(ByVal sMsg As String)
        ' Shows the message in a fixed-width, non-wrapping, vertically scrolling text box so
        ' multi-line text keeps its columns. The OK button is hidden, and the dialog is disposed
        ' after it closes.
        Dim f As dlgInfo = New dlgInfo With {
            .Name = "dlgNstMsg",
            .Text = clsGlobal.Rm.GetString("dlgNstMsgBox_Text", "Fehler"),
            .Icon = Me.Icon
        }
        f.OK_Button.Visible = False
        Dim TextBox1 = New TextBox
        f.Panel1.Controls.Add(TextBox1)
        TextBox1.Dock = DockStyle.Fill
        TextBox1.Font = New Font("Consolas", 10)
        TextBox1.WordWrap = False
        TextBox1.Multiline = True
        TextBox1.ScrollBars = ScrollBars.Vertical
        TextBox1.Text = sMsg
        f.ShowDialog(Me)
        f.Dispose()
    End Sub


    Private Sub UltraGrid1_BeforeCellListDropDown(sender As Object, e As CancelableCellEventArgs) Handles UltraGrid1.BeforeCellListDropDown
        Try
            ' Group-by and other non-data rows are skipped.
            If Not e.Cell.Row.IsDataRow Then Return

            If TypeOf e.Cell.Column.ValueList Is UltraDropDown Then
                Dim ddList = DirectCast(e.Cell.ValueListResolved, UltraDropDown)
                ' Widens the drop-down list to the width of the cell. The column's ValueList type
                ' is checked, but the list actually cast is the cell's resolved one.
                If ddList IsNot Nothing Then ddList.DropDownWidth = e.Cell.Column.CellSizeResolved.Width
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, vbCritical)
        End Try
    End Sub

#End Region

#Region "PluginCtlServices"

    Private Sub _pluginCtlServices_OnFeedback(ByVal sender As Object, ByVal e As PluginIface.PluginCtlIface.IPluginEventArgs) Handles _pluginCtlServices.OnFeedback
        Try
            ' "WebFocus" and anything starting with "ToolWebBrowser" are ignored. Text starting
            ' with "PluginCtl" opens a control, and any other text is shown as a message.
            If e.Feedback = "WebFocus" Then Return
            If e.Feedback.StartsWith("ToolWebBrowser") Then Return

            If e.Feedback.StartsWith("PluginCtl") Then
                ' Splits at the first ';' only, so semicolons inside the file path are kept.
                ' Example: "PluginCtlCad;C:\a.dxf" gives Key "PluginCtlCad" and sFocus "C:\a.dxf".
                ' Text with no ';' makes tag(1) throw, which the catch reports.
                Dim tag() = e.Feedback.Split(New Char() {CChar(";")}, 2)
                Dim Key = Replace(tag(0), "Tool", "", 1, -1, CompareMethod.Text)
                Dim sFocus = tag(1)

                CtrlShow(Key)
                Dim Ctrl = CtrlGet(Key)
                If Ctrl Is Nothing Then Return

                ' The caption, start parameter and file name are set only when the feedback came
                ' from a plugin other than the named control. The parameter carries the license
                ' code type, the country and /open.
                If e.Plugin.Name <> tag(0) Then
                    Dim Ctl = _pluginCtlServices.PluginCtlGet(Ctrl.Name)
                    CtrlCaption(Ctrl.Name, e.Plugin.Caption & "/" & Ctl.Instance.Caption & String.Format(" - [{0}]", sFocus))
                    Ctl.Instance.Parameter = "/firmcodetype " & CInt(clsGlobal.LicenseFirmCodeType) & " /country " & clsGlobal.Country & " /open"
                    Ctl.Instance.Filename = sFocus
                    Ctl = Nothing
                End If
            Else
                MsgBox(e.Feedback, vbInformation, e.Plugin.Name)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, vbCritical)
        End Try
    End Sub

#End Region

#Region "PluginExeServices"

    Private Sub PluginExeRun(ByVal key As String)
        Try
            ' An unknown key returns without any message.
            If Not _pluginExeServices.PluginExeInfos.ContainsKey(key) Then Return

            Dim sActiveFile As String
            Dim sSelFiles As List(Of String)
            ' With no file control, the active file and selection are Nothing when passed to
            ' ReplaceParams and CamInfo.
            If _CtlFiles Is Nothing Then
                sActiveFile = Nothing
                sSelFiles = Nothing
            Else
                sActiveFile = _CtlFiles.ActiveCamFile2
                sSelFiles = _CtlFiles.SelFiles
            End If

            Dim o = CType(_pluginExeServices.PluginExeInfos.Item(key), PluginExeInfo)
            Dim sPath = o.Path
            Dim sParameter = o.Parameter
            Dim sFullFile = o.FullFile
            Dim sTempl = o.Template

            Dim hwnd As IntPtr = IntPtr.Zero

            ' The file lock is only taken when the parameter needs file data. A lock fault, or a
            ' lock held by another user, stops the run.
            If _objCamData IsNot Nothing AndAlso (sParameter.IndexOf("CamInfo.xml", StringComparison.CurrentCultureIgnoreCase) > -1 _
                Or sParameter.IndexOf("$(FullFile", StringComparison.CurrentCultureIgnoreCase) > -1 _
                Or sParameter.IndexOf("$(Filename)", StringComparison.CurrentCultureIgnoreCase) > -1) Then
                'Also alles was Dateiinformationen braucht
                Dim e = _objDataEdit.FileLockGet(_objCamData.Filename, True, "")
                If (e = enumFileLock.Fault) Or (e = enumFileLock.OtherUser) Then Return

                ' When archiving is on and the record is archived, the user must confirm, and
                ' Cancel stops the run.
                If CBool(clsGlobal.StA("DataArchive", False)) Then
                    If CInt(_objCamData.GetVal("DataArchive", 0)) Then
                        If MyMsgBox.Show(clsGlobal.Rm.GetString("Msg_DataArchiveStatusEdit", "Der Datensatz ({1}) ist {2}!{0}Trotzdem bearbeiten?", vbCrLf, _objCamData.Filename, clsGlobal.GetLayColCaption("DataArchive")),
                                            MsgBoxStyle.OkCancel + MsgBoxStyle.Question + MsgBoxStyle.DefaultButton2,
                                            clsGlobal.Rm.GetString("Msg_Question", "Frage")) = MsgBoxResult.Cancel Then Return
                    End If
                End If
            End If

            ' With no current record, only path placeholders are replaced. Otherwise ReplaceParams
            ' also uses the active file and the selected files.
            If _objCamData Is Nothing Then
                'Pfade normieren
                sPath = EvteVik.EvteVik.PathReplacePlaceholder(sPath)
                sParameter = EvteVik.EvteVik.PathReplacePlaceholder(sParameter)
                sFullFile = EvteVik.EvteVik.PathReplacePlaceholder(sFullFile)
                sTempl = EvteVik.EvteVik.PathReplacePlaceholder(sTempl)
            Else
                'Parameterersetzungen
                sPath = _objCamData.ReplaceParams(sPath, "", sActiveFile, sSelFiles)
                sParameter = _objCamData.ReplaceParams(sParameter, "", sActiveFile, sSelFiles)
                sFullFile = _objCamData.ReplaceParams(sFullFile, "", sActiveFile, sSelFiles)
                sTempl = _objCamData.ReplaceParams(sTempl, "", sActiveFile, sSelFiles)
            End If

            'Parameterersetzungen: Hwnd
            If sParameter.IndexOf("$(hwnd)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                ' The parent form handle is kept in hwnd so the window can be enabled again after
                ' a waiting start.
                hwnd = Me.ParentForm.Handle
                sParameter = Replace(sParameter, "$(hwnd)", hwnd.ToString, 1, -1, CompareMethod.Text)
            End If

            'Parameterersetzungen: FullFile
            If sParameter.IndexOf("$(FullFile)", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                ' Runs after the replacements above, so the parameter gets the already resolved
                ' sFullFile.
                sParameter = Replace(sParameter, "$(FullFile)", sFullFile, 1, -1, CompareMethod.Text)
            End If

            ' The template is copied to the target only when both paths are set, the target is
            ' missing and the template exists. An existing target is never overwritten.
            If sFullFile.Length > 0 AndAlso sTempl.Length > 0 Then
                'Dateien voher kopieren, falls sie nicht vorhanden sind
                If Not System.IO.File.Exists(sFullFile) AndAlso System.IO.File.Exists(sTempl) Then
                    Dim files As List(Of String) = New List(Of String)({sTempl, sFullFile})
                    Dim bMoveDirectoryTree As Boolean = True
                    Dim bMoveToRecycleBin As Boolean = True
                    EvteVik.EvteVik.FileCopy(files, bMoveDirectoryTree, bMoveToRecycleBin)
                End If
            End If

            If _CtlFiles IsNot Nothing Then
                ' CamInfo is written before the process starts, with the selected files when there
                ' is a file control and Nothing otherwise.
                clsCamInfo.Write(sParameter, UltraGrid1, _CtlFiles.SelFiles, _dbDc.CnnStr)
            Else
                clsCamInfo.Write(sParameter, UltraGrid1, Nothing, _dbDc.CnnStr)
            End If

            Dim win = clsProcess.GetWindowStyle(o.WinStyle)
            ' NetShell and Open return at once. Every other mode waits for the process to exit,
            ' then enables the window again if $(hwnd) was used.
            If o.CallMode = clsProcess.StartType.NetShell Then
                clsGlobal.Pro.ShellNew(sPath, sParameter, win)
            ElseIf o.CallMode = clsProcess.StartType.Open Then
                clsGlobal.Pro.ShellOpen(sPath, sParameter, win)
            Else
                clsGlobal.Pro.ShellWait(sPath, sParameter, win)
                If hwnd <> IntPtr.Zero Then MelneNor.WinApi.EnableWindow(hwnd)
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, vbCritical)
        End Try
    End Sub

#End Region

End Class
