' Handles the events of a machine-settings grid and sets up the form's dock layout. A button click
' in a cell opens a file dialog, a folder dialog or a list editor, seeded from the cell's current
' text, and writes the choice back into the row. Choosing a .env file in PepsCall fills most of
' the row from that file's settings. Mouse-up shows context popups or toggles row expansion,
' depending on the grid element under the pointer. Data errors are shown on the cell or row, and
' update and cancel events clear them. The sort handler keeps each column's last sort indicator in
' its Tag, so sorting cycles through none, ascending, descending and back to none.
Imports System.IO
Imports System.Collections.Specialized
Imports Infragistics.Win
Imports MelneNor
Imports EvteVik
Imports GalbeVex
Imports GalsaRen
Imports QuadaVo
Partial Public Class frmMachine
    Inherits System.Windows.Forms.Form

#Region "Grid Events"
    ''' <summary>
    ''' Each branch opens its dialog, and the cell is written only when the user confirms with OK.
    ''' Cancelling leaves the row as it was.
    ''' </summary>
    Private Sub UltraGrid1_ClickCellButton(sender As Object, e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.ClickCellButton
        Try
            Try
                ' A column key that no Case matches falls through and nothing happens.
                Select Case e.Cell.Column.Key
                    Case "PepsCall"
                        Dim PepsCall As String = ""
                        Dim OFD As New OpenFileDialog()
                        OFD.CheckFileExists = True
                        ' The filter text comes from the resource manager. The second argument is
                        ' the filter used when no resource entry exists.
                        OFD.Filter = clsGlobal.Rm.GetString("OFD_Filter_frmMachine_PepsCall", "Dateien|*.exe;*.env|Alle Dateien|*.*")
                        ' The current call is parsed into arguments so the dialog can reopen at
                        ' the file in use. A call built by this handler stores the .env path after
                        ' -s, so -s is preferred over the executable's file name.
                        Dim dicArgs As StringDictionary = clsPeps.GetPrgCallDic(e.Cell.Text)
                        If dicArgs.ContainsKey("filename") Then
                            Dim OFDFilenam As String = dicArgs("filename")
                            If dicArgs.ContainsKey("-s") Then
                                OFDFilenam = dicArgs("-s")
                            End If
                            ' The dialog is seeded only when the previous file still exists;
                            ' otherwise it opens at its default location.
                            If File.Exists(OFDFilenam) Then
                                OFD.InitialDirectory = Path.GetDirectoryName(OFDFilenam)
                                OFD.FileName = Path.GetFileName(OFDFilenam)
                            End If
                        End If
                        If OFD.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            PepsCall = OFD.FileName
                        End If
                        ' The dialog is disposed before any processing. From here on, the
                        ' selection is held only in PepsCall.
                        OFD.Dispose()
                        OFD = Nothing
                        ' An empty result means the dialog was cancelled, and the cell keeps its
                        ' old value.
                        If PepsCall.Length = 0 Then
                            Exit Sub
                        End If
                        ' A .env file fills the whole row from its contents. Any other file is
                        ' stored only as the call in this cell.
                        If Path.GetExtension(PepsCall).ToLower = ".env" Then
                            Dim envpath As String = PepsCall
                            Dim strPeps As String = ""
                            ' The installation root is cut from the env path at a \PROFILES\
                            ' folder when one is present (case-insensitive test), otherwise at
                            ' \POST\. Every later path is built from this root.
                            If envpath.IndexOf("\PROFILES\", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                                strPeps = MelneNor.Text.GetStrLeft(envpath, "\PROFILES\")
                            Else
                                strPeps = MelneNor.Text.GetStrLeft(envpath, "\POST\")
                            End If
                            ' The machine group is the env file's name without its extension, e.g.
                            ' ...\Mill5.env gives Mill5.
                            Dim MachineGroupName As String = Path.GetFileNameWithoutExtension(envpath)
                            ' The -t entry of the env file gives the machine type, which picks the
                            ' executable and file extensions below.
                            Dim strMachineType As String = TxtFile.ReadLine(envpath, "-t")
                            ' The default executable is SolidCutA.exe when it exists under the
                            ' root's System folder, else solidcut.exe, else empty. Only the bare
                            ' name is kept because it is later joined to the PEPSEXEC directory.
                            Dim PepsExecFileName As String = Path.Combine(strPeps, "System\SolidCutA.exe")
                            If File.Exists(PepsExecFileName) Then
                                PepsExecFileName = "SolidCutA.exe"
                            Else
                                PepsExecFileName = Path.Combine(strPeps, "System\solidcut.exe")
                                If File.Exists(PepsExecFileName) Then
                                    PepsExecFileName = "solidcut.exe"
                                Else
                                    PepsExecFileName = ""
                                End If
                            End If
                            ' These defaults apply when the machine type matches none of the cases
                            ' below, and the solid-cut executable chosen above is kept then.
                            Dim PepsFileExtension As String = "VDM"
                            Dim PepsBakFileExtension As String = "VDS"
                            Dim PepsRefFileExtension As String = "VDM"
                            Dim PepsRefBakFileExtension As String = "VDS"
                            ' LCase makes the type match case-insensitive. Wire, proburn and
                            ' punching get empty reference extensions, so those two row cells are
                            ' cleared.
                            Select Case LCase(strMachineType)
                                Case "milling", "surface"
                                    PepsExecFileName = "pepscut.exe"
                                    PepsFileExtension = "MIL"
                                    PepsBakFileExtension = "SEC"
                                    PepsRefFileExtension = "VDM"
                                    PepsRefBakFileExtension = "VDS"
                                Case "wire"
                                    PepsExecFileName = "pepscut.exe"
                                    PepsFileExtension = "VDM"
                                    PepsBakFileExtension = "VDS"
                                    PepsRefFileExtension = ""
                                    PepsRefBakFileExtension = ""
                                Case "turning"
                                    PepsExecFileName = "pepscut.exe"
                                    PepsFileExtension = "TUR"
                                    PepsBakFileExtension = "SEC"
                                    PepsRefFileExtension = "VDM"
                                    PepsRefBakFileExtension = "VDS"
                                Case "proburn", "punching"
                                    PepsExecFileName = "pepsfab.exe"
                                    PepsFileExtension = "VDM"
                                    PepsBakFileExtension = "VDS"
                                    PepsRefFileExtension = ""
                                    PepsRefBakFileExtension = ""
                            End Select
                            Dim call1 As String = ""
                            ' Extra arguments from the global setting PepsCmdArgs go at the end of
                            ' the call.
                            Dim stlCmdArgs As String = clsGlobal.StA("PepsCmdArgs", "")
                            Dim strList As New List(Of String)
                            ' strList holds: 0 the full executable path (root, then the PEPSEXEC
                            ' value, then the executable), 1 the root, 2 the env path, and
                            ' optionally 3 a -c argument split off below.
                            strList.Add(strPeps & "\" & TxtFile.ReadLine(envpath, "PEPSEXEC=") & "\" & PepsExecFileName)
                            strList.Add(strPeps)
                            strList.Add(envpath)
                            ' A -c that occurs before the last .env, for example inside a folder
                            ' name, is ignored by resetting pos. Only a -c after the .env is split
                            ' into item 3 and removed from the path.
                            Dim pos As Integer = strList.Item(2).LastIndexOf("-c", StringComparison.CurrentCultureIgnoreCase)
                            Dim posenv As Integer = strList.Item(2).LastIndexOf(".env", StringComparison.CurrentCultureIgnoreCase)
                            If pos > -1 AndAlso pos < posenv Then
                                pos = -1
                            End If
                            If pos > -1 Then
                                strList.Add(strList.Item(2).Substring(pos))
                                strList.Item(2) = strList.Item(2).Remove(pos)
                            End If
                            ' Quotes, braces and surrounding blanks are stripped from every entry,
                            ' including the split-off -c argument.
                            For ix As Integer = 0 To strList.Count - 1
                                strList.Item(ix) = strList.Item(ix).Replace("""", "")
                                strList.Item(ix) = strList.Item(ix).Trim()
                                strList.Item(ix) = strList.Item(ix).Replace("{", "")
                                strList.Item(ix) = strList.Item(ix).Replace("}", "")
                            Next
                            ' Only the three path entries are requoted when they contain a space;
                            ' a -c argument is inserted unquoted.
                            For ix As Integer = 0 To 2
                                strList.Item(ix) = strList.Item(ix).Replace("""", "")
                                If strList.Item(ix).IndexOf(" ", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                                    strList.Item(ix) = """" & strList.Item(ix) & """"
                                End If
                            Next

                            ' The trailing backslash is removed from the root before it is used as
                            ' the -d value.
                            strList.Item(1) = clsGlobal.LastBackSlashRemove(strList.Item(1))
                            ' Without a -c argument, the literal placeholder -c$(Country) is
                            ' inserted; $(FileName) is always left as a literal placeholder.
                            ' Example: C:\Peps\bin\pepscut.exe -dC:\Peps
                            ' -sC:\Peps\PROFILES\Mill.env -c$(Country) $(FileName). Trim drops the
                            ' trailing blank when no extra arguments are set.
                            If pos = -1 Then
                                call1 = String.Format("{0} -d{1} -s{2} -c$(Country) $(FileName) {3}", strList.Item(0), strList.Item(1), strList.Item(2), stlCmdArgs).Trim
                            Else
                                call1 = String.Format("{0} -d{1} -s{2} {3} $(FileName) {4}", strList.Item(0), strList.Item(1), strList.Item(2), strList.Item(3), stlCmdArgs).Trim
                            End If

                            ' In this branch PepsCall and envpath are the same file, so NCDATADIR=
                            ' is read from the env file, with PEPSTAPE= as the fallback.
                            Dim strNCDATADIR As String = TxtFile.ReadLine(PepsCall, "NCDATADIR=")
                            If strNCDATADIR = "" Then
                                strNCDATADIR = TxtFile.ReadLine(envpath, "PEPSTAPE=")
                            End If
                            ' A value with neither a drive colon nor a double backslash counts as
                            ' relative and is joined to the installation root.
                            If Not strNCDATADIR.IndexOf(":", StringComparison.CurrentCultureIgnoreCase) > -1 And Not strNCDATADIR.IndexOf("\\", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                                strNCDATADIR = EvteVik.EvteVik.PathCombine(strPeps, strNCDATADIR)
                            End If
                            ' Every \NC\ segment becomes \JOB\ (case-insensitive, all
                            ' occurrences), e.g. C:\Peps\DATA\NC\ gives C:\Peps\DATA\JOB\. The
                            ' result is the Peps directory.
                            strNCDATADIR = Replace(strNCDATADIR, "\NC\", "\JOB\", 1, -1, CompareMethod.Text)
                            Dim strPepsDirectory As String = strNCDATADIR
                            ' The NC directory is derived from the same settings in the same way
                            ' but keeps its \NC\ segment, so the two directory cells stay
                            ' siblings.
                            Dim strNcDirectory As String = TxtFile.ReadLine(PepsCall, "NCDATADIR=")
                            If strNcDirectory = "" Then
                                strNcDirectory = TxtFile.ReadLine(envpath, "PEPSTAPE=")
                            End If
                            If Not strNcDirectory.IndexOf(":", StringComparison.CurrentCultureIgnoreCase) > -1 And Not strNcDirectory.IndexOf("\\", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                                strNcDirectory = EvteVik.EvteVik.PathCombine(strPeps, strNcDirectory)
                            End If
                            ' NCDATAEXT= is upper-cased. The NCPROGRAM= fallback is used as read,
                            ' without upper-casing.
                            Dim NcFileExtension As String = UCase(TxtFile.ReadLine(envpath, "NCDATAEXT="))
                            If NcFileExtension = "" Then
                                NcFileExtension = TxtFile.ReadLine(envpath, "NCPROGRAM=")
                            End If
                            Dim SetFileExtension As String = "SET"
                            Dim DatFileExtension As String = "DAT"
                            Dim NestFileExtension As String = "CFG"
                            Dim OptNcFileExtension As String = "DEV"
                            ' The NC export directory is set to the Temp environment variable.
                            Dim ncexportdir As String = Environ("Temp")
                            Dim NcExportFileExtensions As New List(Of String)
                            ' The NC pattern is left out when no NC extension was found. SET and
                            ' DAT are constants and are always added, so with extension NC the
                            ' result is *.NC;*.SET;*.DAT.
                            If NcFileExtension.Length > 0 Then
                                NcExportFileExtensions.Add("*." & NcFileExtension)
                            End If
                            If SetFileExtension.Length > 0 Then
                                NcExportFileExtensions.Add("*." & SetFileExtension)
                            End If
                            If DatFileExtension.Length > 0 Then
                                NcExportFileExtensions.Add("*." & DatFileExtension)
                            End If
                            Dim strNcExportFileExtensions As String = String.Join(";", NcExportFileExtensions.ToArray)
                            ' Each text value passes through GetStrDbValue before it is stored.
                            ' DirectoryType is set to 1 for rows built from a .env file.
                            e.Cell.Row.Cells("Machine").Value = clsGlobal.GetStrDbValue(MachineGroupName)
                            e.Cell.Row.Cells("DirectoryType").Value = 1
                            e.Cell.Row.Cells("PepsCall").Value = clsGlobal.GetStrDbValue(call1)
                            e.Cell.Row.Cells("PepsDirectory").Value = clsGlobal.GetStrDbValue(strPepsDirectory)
                            e.Cell.Row.Cells("PepsFileExtension").Value = clsGlobal.GetStrDbValue(PepsFileExtension)
                            e.Cell.Row.Cells("PepsBakFileExtension").Value = clsGlobal.GetStrDbValue(PepsBakFileExtension)
                            e.Cell.Row.Cells("PepsRefFileExtension").Value = clsGlobal.GetStrDbValue(PepsRefFileExtension)
                            e.Cell.Row.Cells("PepsRefBakFileExtension").Value = clsGlobal.GetStrDbValue(PepsRefBakFileExtension)
                            e.Cell.Row.Cells("NcExportDirectory").Value = clsGlobal.GetStrDbValue(ncexportdir)
                            e.Cell.Row.Cells("NcDirectory").Value = clsGlobal.GetStrDbValue(strNcDirectory)
                            e.Cell.Row.Cells("NcFileExtension").Value = clsGlobal.GetStrDbValue(NcFileExtension)
                            e.Cell.Row.Cells("SetFileExtension").Value = clsGlobal.GetStrDbValue(SetFileExtension)
                            e.Cell.Row.Cells("DatFileExtension").Value = clsGlobal.GetStrDbValue(DatFileExtension)
                            e.Cell.Row.Cells("NestFileExtension").Value = clsGlobal.GetStrDbValue(NestFileExtension)
                            e.Cell.Row.Cells("OptNcFileExtension").Value = clsGlobal.GetStrDbValue(OptNcFileExtension)
                            e.Cell.Row.Cells("NcExportDirectory").Value = clsGlobal.GetStrDbValue(ncexportdir)
                            e.Cell.Row.Cells("NcExportFileExtensions").Value = clsGlobal.GetStrDbValue(strNcExportFileExtensions)
                        Else ' Not env
                            ' A path with a space is wrapped in quotes so that it stays one token
                            ' when the call is parsed again.
                            If PepsCall.IndexOf(" ") = -1 Then
                                e.Cell.Value = PepsCall
                            Else
                                e.Cell.Value = """" & PepsCall & """"
                            End If
                        End If
                    ' Only the executable's file name seeds this dialog; unlike PepsCall there is
                    ' no -s lookup. Quoting works as in the non-env PepsCall case.
                    Case "DncCall"
                        Dim OFD As New OpenFileDialog
                        OFD.CheckFileExists = True
                        OFD.Filter = clsGlobal.Rm.GetString("OFD_Filter_frmMachine_DncCall", "Dateien|*.exe|Alle Dateien|*.*")
                        Dim dicArgs As StringDictionary = clsPeps.GetPrgCallDic(e.Cell.Text)
                        If dicArgs.ContainsKey("filename") Then
                            Dim OFDFilenam As String = dicArgs("filename")
                            If File.Exists(OFDFilenam) Then
                                OFD.InitialDirectory = Path.GetDirectoryName(OFDFilenam)
                                OFD.FileName = Path.GetFileName(OFDFilenam)
                            End If
                        End If
                        If OFD.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            If OFD.FileName.IndexOf(" ") = -1 Then
                                e.Cell.Value = OFD.FileName
                            Else
                                e.Cell.Value = """" & OFD.FileName & """"
                            End If
                        End If
                        OFD.Dispose()
                        OFD = Nothing
                    ' The cell text is used directly as a path, and the chosen file is stored
                    ' without quotes.
                    Case "TemplateFile"
                        Dim OFD As New OpenFileDialog
                        OFD.CheckFileExists = True
                        OFD.Filter = clsGlobal.Rm.GetString("OFD_Filter_frmMachine_TemplateFile", "Alle Dateien|*.*")
                        Dim Filename As String = e.Cell.Text
                        If File.Exists(Filename) Then
                            OFD.InitialDirectory = Path.GetDirectoryName(Filename)
                            OFD.FileName = Path.GetFileName(Filename)
                        End If
                        If OFD.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            e.Cell.Value = OFD.FileName
                        End If
                        OFD.Dispose()
                        OFD = Nothing
                    ' Each folder column starts the browser at the current cell text and writes
                    ' the chosen folder back only on OK.
                    Case "PepsDirectory"
                        Dim fbd As New FolderBrowserDialog()
                        fbd.SelectedPath = e.Cell.Text
                        If fbd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            e.Cell.Value = fbd.SelectedPath
                        End If
                        fbd.Dispose()
                        fbd = Nothing
                    Case "NcDirectory"
                        Dim fbd As New FolderBrowserDialog()
                        fbd.SelectedPath = e.Cell.Text
                        If fbd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            e.Cell.Value = fbd.SelectedPath
                        End If
                        fbd.Dispose()
                        fbd = Nothing
                    Case "OptNcDirectory"
                        Dim fbd As New FolderBrowserDialog()
                        fbd.SelectedPath = e.Cell.Text
                        If fbd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            e.Cell.Value = fbd.SelectedPath
                        End If
                        fbd.Dispose()
                        fbd = Nothing
                    Case "NcExportDirectory"
                        Dim fbd As New FolderBrowserDialog()
                        fbd.SelectedPath = e.Cell.Text
                        If fbd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            e.Cell.Value = fbd.SelectedPath
                        End If
                        fbd.Dispose()
                        fbd = Nothing
                    Case "ExportDirectory"
                        Dim fbd As New FolderBrowserDialog()
                        fbd.SelectedPath = e.Cell.Text
                        If fbd.ShowDialog() = Windows.Forms.DialogResult.OK Then
                            e.Cell.Value = fbd.SelectedPath
                        End If
                        fbd.Dispose()
                        fbd = Nothing
                    ' The list editor gets the column caption, the current text and ";" as
                    ' separator, and its EditText replaces the cell value.
                    Case "NcExportFileExtensions"
                        Dim dlg As New dlgStrArray(e.Cell.Column.Header.Caption, e.Cell.Text, ";")
                        If dlg.ShowDialog = Windows.Forms.DialogResult.OK Then
                            e.Cell.Value = dlg.EditText
                        End If
                        dlg.Dispose()
                        dlg = Nothing
                End Select
            Catch ex As Exception
                ' The inner handler reports any failure from the dialogs or file reads with the
                ' full exception text. The outer handler catches only what escapes the inner one.
                MsgBox(ex.ToString, MsgBoxStyle.Critical)
                Exit Sub
            End Try
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' LastElementEntered is taken as the element under the pointer. From it come the column header
    ''' and cell contexts that decide which branch runs.
    ''' </summary>
    Private Sub UltraGrid1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles UltraGrid1.MouseUp
        Try
            Dim ug As UltraWinGrid.UltraGrid = CType(sender, UltraWinGrid.UltraGrid)
            Dim uie As UIElement = ug.DisplayLayout.UIElement.LastElementEntered
            If uie Is Nothing Then
                Exit Sub
            End If
            Dim clickColumn As UltraWinGrid.ColumnHeader = CType(uie.GetContext(GetType(UltraWinGrid.ColumnHeader)), UltraWinGrid.ColumnHeader)
            Dim clickCell As UltraWinGrid.UltraGridCell = CType(uie.GetContext(GetType(UltraWinGrid.UltraGridCell)), UltraWinGrid.UltraGridCell)
            ' Releasing the mouse outside a data cell ends any active cell edit first.
            If clickCell Is Nothing Then
                ug.PerformAction(UltraWinGrid.UltraGridAction.ExitEditMode)
            End If
            ' While a cell is still in edit mode, no popup or expansion action runs.
            If DataCellIsInEditMode() Then
                Exit Sub
            End If
            ' A right click on the row area records the band under the pointer in _BandIndex (0
            ' when there is none) and passes the screen position to the popup through its Tag.
            ' When no element is found at the point, _BandIndex keeps its earlier value.
            If TypeOf uie Is UltraWinGrid.RowSelectorHeaderUIElement Or TypeOf uie Is UltraWinGrid.RowColRegionIntersectionUIElement Or TypeOf uie Is UltraWinGrid.RowCellAreaUIElement Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    Dim elem As UIElement = ug.DisplayLayout.UIElement.ElementFromPoint(e.Location)
                    If elem IsNot Nothing Then
                        Dim band As UltraWinGrid.UltraGridBand = CType(elem.GetContext(GetType(UltraWinGrid.UltraGridBand)), UltraWinGrid.UltraGridBand)
                        If band IsNot Nothing Then
                            _BandIndex = band.Index
                        Else
                            _BandIndex = 0
                        End If
                    End If
                    UltraToolbarsManager1.Tools("MenuPopupProperty").Tag = sender.PointToScreen(e.Location)
                    UltraToolbarsManager1.ShowPopup("MenuPopupProperty")
                End If
            ElseIf TypeOf uie Is UltraWinGrid.RowSelectorUIElement Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    Dim uGridRow As UltraWinGrid.UltraGridRow = ug.ActiveRow
                    If uGridRow Is Nothing Then
                        Exit Sub
                    End If
                    If uGridRow.Band.Index = 0 Then
                        UltraToolbarsManager1.ShowPopup("MenuPopupRows")
                    End If
                Else
                    UltraGrid1.UpdateData()
                End If
            ElseIf TypeOf uie Is TextUIElement And clickColumn IsNot Nothing Then
                If e.Button = Windows.Forms.MouseButtons.Right Then
                    UltraToolbarsManager1.ShowPopup("MenuPopupColumn")
                End If
            ElseIf TypeOf uie Is UltraWinGrid.ExpansionIndicatorUIElement Then
                If e.Button = Windows.Forms.MouseButtons.Middle Then
                    UGrid.GetExpandToggle(UltraGrid1, CType(uie, UltraWinGrid.ExpansionIndicatorUIElement).Row, 0)
                ElseIf e.Button = Windows.Forms.MouseButtons.Right Then
                    UGrid.GetExpandToggle(UltraGrid1, CType(uie, UltraWinGrid.ExpansionIndicatorUIElement).Row, 1)
                End If
            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Both inserted and updated rows go through DataUpdate.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowInsert(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles UltraGrid1.AfterRowInsert
        DataUpdate()
    End Sub
    Private Sub UltraGrid1_AfterRowUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles UltraGrid1.AfterRowUpdate
        DataUpdate()
    End Sub

    ''' <summary>
    ''' Passing Nothing removes any error marker left on the cell by the Error handler.
    ''' </summary>
    Private Sub UltraGrid1_AfterCellCancelUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellCancelUpdate
        Try
            UGrid.SetUgError(e.Cell, Nothing)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' A successful cell update clears its error marker in the same way.
    ''' </summary>
    Private Sub UltraGrid1_AfterCellUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.AfterCellUpdate
        Try
            UGrid.SetUgError(e.Cell, Nothing)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Cancelling a row edit clears the row-level error marker.
    ''' </summary>
    Private Sub UltraGrid1_AfterRowCancelUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.RowEventArgs) Handles UltraGrid1.AfterRowCancelUpdate
        Try
            UGrid.SetUgError(e.Row, Nothing)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Exit Sub
        End Try
    End Sub
    Private Sub UltraGrid1_BeforeRowUpdate(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.CancelableRowEventArgs) Handles UltraGrid1.BeforeRowUpdate
    End Sub
    ''' <summary>
    ''' When an edit returns a cell to its original value, the error marker is cleared with an empty
    ''' string. If Value is Nothing, Equals throws and the catch ends the handler silently.
    ''' </summary>
    Private Sub UltraGrid1_CellChange(sender As Object, e As Infragistics.Win.UltraWinGrid.CellEventArgs) Handles UltraGrid1.CellChange
        Try
            If Not e.Cell.IsDataCell Then
                Exit Sub
            End If
            If e.Cell.DataChanged AndAlso e.Cell.Value.Equals(e.Cell.OriginalValue) Then
                UGrid.SetUgError(e.Cell, "")
            End If
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' The error text is attached to the failing cell, or to the row when no cell is given.
    ''' e.Cancel stops the grid's default error handling, so only the marker is shown.
    ''' </summary>
    Private Sub UltraGrid1_Error(sender As Object, e As Infragistics.Win.UltraWinGrid.ErrorEventArgs) Handles UltraGrid1.Error
        Try
            If e.DataErrorInfo.Cell IsNot Nothing Then
                UGrid.SetUgError(e.DataErrorInfo.Cell, e.DataErrorInfo.ErrorText)
            ElseIf e.DataErrorInfo.Row IsNot Nothing Then
                UGrid.SetUgError(e.DataErrorInfo.Row, e.DataErrorInfo.ErrorText)
            End If
            e.Cancel = True
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' A column whose previous indicator (kept in Tag) was Descending and has now changed is reset
    ''' to None. This turns a third click into "unsorted".
    ''' </summary>
    Private Sub UltraGrid1_AfterSortChange(ByVal sender As Object, ByVal e As Infragistics.Win.UltraWinGrid.BandEventArgs) Handles UltraGrid1.AfterSortChange
        Try
            Dim i As Integer = 0
            ' The index is not advanced after a reset because clearing the indicator takes the
            ' column out of SortedColumns, and the next column moves to position i.
            While i < e.Band.SortedColumns.Count
                Dim publishSortInfo As Boolean = True
                If e.Band.SortedColumns(i).Tag IsNot Nothing Then
                    Dim sort As Infragistics.Win.UltraWinGrid.SortIndicator = CType(e.Band.SortedColumns(i).Tag, Infragistics.Win.UltraWinGrid.SortIndicator)
                    Dim SortNew As Infragistics.Win.UltraWinGrid.SortIndicator = e.Band.SortedColumns(i).SortIndicator
                    If sort <> SortNew Then
                        If sort = Infragistics.Win.UltraWinGrid.SortIndicator.Descending Then
                            e.Band.SortedColumns(i).Tag = Infragistics.Win.UltraWinGrid.SortIndicator.None
                            e.Band.SortedColumns(i).SortIndicator = Infragistics.Win.UltraWinGrid.SortIndicator.None
                            publishSortInfo = False
                        End If
                    End If
                End If
                If publishSortInfo Then
                    i += 1
                End If
            End While
            ' Every column's current indicator is saved in its Tag for the next comparison. Before
            ' the first sort change the Tags are Nothing, so nothing is reset then.
            For Each column As UltraWinGrid.UltraGridColumn In e.Band.Columns
                column.Tag = column.SortIndicator
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Exit Sub
        End Try
    End Sub

#End Region

#Region "Private Methods"
    ''' <summary>
    ''' The dock layout is loaded from a per-user XML file named after the form, e.g.
    ''' frmMachine_UltraDockManager1.xml for a form named frmMachine. Without that file, only the
    ''' drag-window style is set.
    ''' </summary>
    Private Sub UltraDockManagerInit()
        Try
            UDockMng.SuspendSTAThreadWarning(UltraDockManager1)
            Dim layoutFileName As String = EvteVik.EvteVik.PathCombine(EvteVik.EvteVik.ComDocsAppUserDir(), String.Format("{0}_{1}.xml", Name, "UltraDockManager1"))
            If System.IO.File.Exists(layoutFileName) Then
                UltraDockManager1.LoadFromXML(layoutFileName)
            Else
                ' Standardlayout
                UltraDockManager1.DragWindowStyle = Infragistics.Win.UltraWinDock.DragWindowStyle.LayeredWindowWithIndicators
            End If
        Catch ex As Exception
            ' A failure while loading the layout is reported, and the form keeps the dock
            ' manager's current layout.
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
            Exit Sub
        End Try
    End Sub

#End Region

End Class
