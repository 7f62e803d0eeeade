' Lets the user pick a scanned PDF from a scan folder and move it, under a generated name, into a
' job directory derived from XML order data and database lookups. On Shown, DataLoad fills the
' left list with the scan files (newest preselected) and the right list with the target path built
' by GetPdfLstFiles from the XML table. OK, or automatic mode when there is exactly one scan,
' calls ScanRun, which moves the selected scan to each listed target. The target list can be
' renamed by double-click before moving, and scans can be opened for viewing.
Imports System.Windows.Forms
Public Class dlgScan
    Private _xmlFile As String
    ''' <summary>
    ''' Order data from the XML file's "ncdata" table; set by DataLoad and read by GetPdfLstFiles,
    ''' so it must be loaded before target names are built.
    ''' </summary>
    Private _dtX As DataTable = Nothing
    Private _ScanDir As String = ""
    Private _ScanSearchPattern As String = ""
    ''' <summary>
    ''' Compared with enumScanDlgMode.scNoDialog in DataLoad to decide whether the move runs without
    ''' user interaction.
    ''' </summary>
    Private _ScanDlgMode As Int32 = 0

    Public Sub New(xmlFile As String)
        InitializeComponent()
        _xmlFile = xmlFile
    End Sub

    ' OK-Schaltfläche (ändern Sie den Code in dieser Methode entsprechend Ihren Anforderungen)
    Private Sub OK_Button_Click(sender As System.Object, e As System.EventArgs) Handles OK_Button.Click
        Try
            ' The dialog stays open when ScanRun returns False, which happens when no single scan
            ' is selected, when no target exists, or when a move throws.
            If ScanRun() Then
                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    ' Abbrechen-Schaltfläche (ändern Sie den Code in dieser Methode entsprechend Ihren Anforderungen)
    Private Sub Cancel_Button_Click(sender As System.Object, e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub dlgScan_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Saves the window size on every close, whether by OK, Cancel or automatic mode.
            LayoutSaveSize(Me, StU, clsGlobal.LayoutSave)
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical)
        End Try
    End Sub

    Private Sub dlgScan_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Me.Text = "CAMMAN -> Scan"
            Me.Icon = Rm.GetIcon("CamExcel_Scan")
            Me.OK_Button.Text = ""
            Me.Cancel_Button.Text = ""
            Me.OK_Button.Image = Rm.GetImage("Button_Accept", Size16)
            Me.Cancel_Button.Image = Rm.GetImage("Button_Cancel", Size16)
            Me.Button1.Text = ""
            Me.Button1.Image = Rm.GetImage("ToolSettings", Size16)

            LayoutLoadSize(Me, StU)
            CursorPosition(Me)

            ' Missing settings get defaults and are saved at once, so later reads of StA return
            ' strings. Shown repeats this and re-reads both values before loading data.
            If IsNothing(StA("ScanDir")) Then
                StA("ScanDir") = "C:\ESM\SCAN"
                StA.Save()
            End If
            If IsNothing(StA("ScanSearchPattern")) Then
                StA("ScanSearchPattern") = "ESM*.pdf"
                StA.Save()
            End If
            _ScanDir = StA("ScanDir")
            _ScanSearchPattern = StA("ScanSearchPattern")
            ' Only Load reads the dialog mode; Shown re-reads the folder and pattern but not this
            ' value.
            _ScanDlgMode = StA("ScanDlgMode", 0)
            With ListView1
                .View = View.Details
                ' The column key "src" is used later to auto-size it; items store the full path as
                ' key so ScanRun and the double-click handler can read it from Name.
                .Columns.Add("src", "Quelle   (Öffnen mit Doppelklick)")
                .FullRowSelect = True
                .HideSelection = False
                .MultiSelect = False
            End With
            With ListView2
                .View = View.Details
                .Columns.Add("dst", "Ziel")
                .FullRowSelect = True
                .HideSelection = False
                .MultiSelect = False
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            SettingsShow()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Function LoadDataFromXml() As DataTable
        Dim ds As New DataSet

        ds.ReadXml(_xmlFile)
        ds.AcceptChanges()
        ' Returns only the "ncdata" table; other tables in the file are ignored.
        Return ds.Tables("ncdata")
    End Function

    Private Sub LoadDataScan()
        Try
            ' A missing scan folder leaves ListView1 as it was, not cleared.
            If Not IO.Directory.Exists(_ScanDir) Then
                Exit Sub
            End If
            Dim files() As String
            files = IO.Directory.GetFiles(_ScanDir, _ScanSearchPattern, IO.SearchOption.TopDirectoryOnly)
            ' Each creation time is read once; the names are sorted along with their times.
            Dim creationTimes As Date() = Array.ConvertAll(files, Function(f As String) IO.File.GetCreationTime(f))
            ' Array.Sort with a key array reorders files to match ascending creation times, so the
            ' last item is the newest scan.
            Array.Sort(creationTimes, files)
            With ListView1
                .Items.Clear()
                For Each file As String In files
                    ' Key and text are both the full path; ScanRun reads Name, so it is the key
                    ' that is used as the move source.
                    .Items.Add(file, file, 0)
                Next
                If .Items.Count > 0 Then
                    ' Preselects the newest scan: the files are sorted by creation time.
                    .Items(.Items.Count - 1).Selected = True
                End If
                ' A width of -2 makes WinForms size the column to fit both header and content.
                .Columns("src").Width = -2
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Function ScanRun() As Boolean
        Try
            ' Requires exactly one selected scan and at least one target, else returns False
            ' without touching files.
            If ListView1.SelectedItems.Count = 1 Then
                If ListView2.Items.Count > 0 Then
                    For Each item1 As ListViewItem In ListView1.SelectedItems
                        For Each item2 As ListViewItem In ListView2.Items
                            ' Source is the item key (full scan path); destination is the item
                            ' Text, which ListView2_DoubleClick may have renamed, so renames apply
                            ' here.
                            IO.File.Move(item1.Name, item2.Text)
                        Next
                    Next
                    Return True
                End If
            End If
            Return False
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
            Return False
        End Try
    End Function

    Private Function GetPdfLstFiles() As List(Of String)
        Dim result As New List(Of String)
        Dim pepsDir As String = Nothing
        Dim ncDir As String = Nothing
        Dim targetFile As String = Nothing
        Dim fileNo As Int32 = 1
        Dim fileNoStr As String = ""
        Dim sourceDirs As New List(Of String)
        Dim fileNoLength As String = "00"
        ' Placeholders in brackets are filled from XML columns; [FileNo] is filled later with a
        ' running number padded per fileNoLength.
        Dim format As String = "[OrderNumber]_SCAN_[FileNo].pdf"
        Dim dt As DataTable = Nothing

        If _dtX.Rows.Count > 0 Then
            For Each c As DataColumn In _dtX.Columns
                ' Each XML column whose name appears in brackets (case ignored) is replaced by the
                ' first row's value, or by nothing when DBNull. Example: OrderNumber "4711" gives
                ' "4711_SCAN_[FileNo].pdf".
                If format.IndexOf("[" & c.ColumnName & "]", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    If Not IsDBNull(_dtX.Rows(0).Item(c.ColumnName)) Then
                        format = Replace(format, "[" & c.ColumnName & "]", _dtX.Rows(0).Item(c.ColumnName).ToString, 1, -1, CompareMethod.Text)
                    Else
                        format = Replace(format, "[" & c.ColumnName & "]", "", 1, -1, CompareMethod.Text)
                    End If
                End If
            Next
        End If
        For Each r As DataRow In _dtX.Rows
            ' Looks up each XML row in the database; when none is found a new key is fetched, the
            ' row is inserted and the lookup repeated, so the rest of the loop normally sees a
            ' record.
            dt = GetDataTableCaq(Settings.CaqDataSource, Settings.CaqInitialCatalog, Settings.CaqUserId, Settings.CaqPassword, Settings.CaqFilter, r)

            If dt.Rows.Count = 0 Then
                'Is not in Database
                Dim idxC As String = GetDataTableCaqPk(Settings.CaqDataSource, Settings.CaqInitialCatalog, Settings.CaqUserId, Settings.CaqPassword, Settings.CaqFilenameTotalWidth)
                GetDataTableCaqRowAdd(Settings.CaqDataSource, Settings.CaqInitialCatalog, Settings.CaqUserId, Settings.CaqPassword, idxC, r)
                'Reload Caq
                dt = GetDataTableCaq(Settings.CaqDataSource, Settings.CaqInitialCatalog, Settings.CaqUserId, Settings.CaqPassword, Settings.CaqFilter, r)
            End If
            If dt.Rows.Count > 0 Then
                'Is in Database
                pepsDir = dt.Rows(0).Item("PepsDirectory").ToString
                ncDir = dt.Rows(0).Item("NcDirectory").ToString
                Dim dirType As Int32 = CType(dt.Rows(0).Item("DirectoryType"), Int32)
                Dim filename As String = CType(dt.Rows(0).Item("Filename"), String)

                ' Directory type 1 means the record's Filename is appended as a subfolder to both
                ' base directories before the subfolders are created.
                If dirType = 1 Then
                    If pepsDir.Length > 0 Then
                        pepsDir = IO.Path.Combine(pepsDir, filename)
                    End If
                    If ncDir.Length > 0 Then
                        ncDir = IO.Path.Combine(ncDir, filename)
                    End If
                End If
                DirSubCreate(pepsDir, Settings.CaqDirSubJob)
                DirSubCreate(ncDir, Settings.CaqDirSubNc)

                'Target
                ncDir = pepsDir
                If Not IsNothing(Settings.CaqSubDir) AndAlso Settings.CaqSubDir.Length > 0 Then
                    ncDir = IO.Path.Combine(ncDir, Settings.CaqSubDir)
                End If
                If Not IO.Directory.Exists(ncDir) Then
                    IO.Directory.CreateDirectory(ncDir)
                End If
                ' idx is the position of [FileNo] in the already filled name, which is also where
                ' the number sits in existing file names.
                Dim idx As Int32 = format.IndexOf("[" & "FileNo" & "]")
                If idx > -1 And fileNoLength.Length > 0 Then
                    ' Each 0 in "00" becomes ?, so "4711_SCAN_[FileNo].pdf" becomes the search
                    ' pattern "4711_SCAN_??.pdf".
                    Dim sr As String = Replace(format, "[" & "FileNo" & "]", fileNoLength.Replace("0", "?"), 1, -1, CompareMethod.Text)
                    Dim sourceFiles As New System.Collections.Generic.List(Of String)
                    sourceFiles.AddRange(System.IO.Directory.GetFiles(ncDir, sr, IO.SearchOption.TopDirectoryOnly))
                    sr = IO.Path.ChangeExtension(sr, ".pdf")
                    sourceFiles.AddRange(System.IO.Directory.GetFiles(ncDir, sr, IO.SearchOption.TopDirectoryOnly))
                    If sourceFiles.Count > 0 Then
                        Dim max As Int32 = 0
                        For Each f As String In sourceFiles
                            ' The two characters at idx are parsed; with "4711_SCAN_03.pdf"
                            ' existing, idx is 10, s is "03", max becomes 3 and fileNo becomes 4.
                            ' Names whose digits do not parse are skipped.
                            Dim s As String = IO.Path.GetFileName(f).Substring(idx, fileNoLength.Length)
                            Dim c As Int32 = 0
                            If Int32.TryParse(s, c) Then
                                If c > max Then
                                    max = c
                                End If
                            End If
                        Next
                        ' fileNo is not reset between rows, so numbering only increases across XML
                        ' rows.
                        If max >= fileNo Then
                            fileNo = max + 1
                        End If
                    End If
                    ' The "00" custom format pads the number, so 4 becomes "04" and the target is
                    ' "4711_SCAN_04.pdf".
                    fileNoStr = fileNo.ToString(fileNoLength)
                    targetFile = Replace(format, "[" & "FileNo" & "]", fileNoStr, 1, -1, CompareMethod.Text)
                    If Not sourceDirs.Contains(ncDir) Then
                        sourceDirs.Add(ncDir)
                    End If
                Else
                    ' Without a [FileNo] placeholder the filled format is used as is, so an
                    ' existing file of that name is not avoided.
                    targetFile = format
                    If Not sourceDirs.Contains(ncDir) Then
                        sourceDirs.Add(ncDir)
                    End If
                End If
            End If
        Next
        ' Only the first collected directory yields a result, so the list holds at most one path,
        ' combined with the file name last set in the loop and forced to a .pdf extension. An
        ' empty XML table gives an empty list.
        For l As Int32 = 0 To sourceDirs.Count - 1
            If l = 0 Then
                Dim b As String = IO.Path.Combine(sourceDirs(l), targetFile)
                Dim fileNew As String = IO.Path.ChangeExtension(targetFile, ".pdf")
                Dim c As String = IO.Path.Combine(sourceDirs(l), fileNew)
                result.Add(c)
            End If
        Next
        Return result
    End Function

    Private Sub SettingsShow()
        Try
            ' The settings dialog opens only when the input equals the admin password. Settings are
            ' reloaded only when it returns OK.
            If MyInputBoxPassword() = AdminPassword() Then
                Dim f As New dlgSettings
                If f.ShowDialog(Me) = DialogResult.OK Then
                    Settings.LoadSettings()
                End If
                ' A form shown with ShowDialog is not disposed when it closes, so it is disposed
                ' here explicitly.
                f.Dispose()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub dlgScan_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Try
            If ListView1.Columns.Count > 0 Then
                ' Keeps the single column auto-sized to header and content after each resize;
                ' errors here are swallowed so resizing never shows a message.
                ListView1.Columns(0).Width = -2
            End If
            If ListView2.Columns.Count > 0 Then
                ListView2.Columns(0).Width = -2
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub dlgScan_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            Me.Text = "CAMMAN -> Scan"
            Me.Icon = Rm.GetIcon("CamExcel_Scan")
            'Load Stores
            If IsNothing(StA("ScanDir")) Then
                StA("ScanDir") = "C:\ESM\SCAN"
                StA.Save()
            End If
            If IsNothing(StA("ScanSearchPattern")) Then
                StA("ScanSearchPattern") = "ESM*.pdf"
                StA.Save()
            End If
            _ScanDir = StA("ScanDir")
            _ScanSearchPattern = StA("ScanSearchPattern")

            ' Focus goes to Button2, which reloads both lists when pressed.
            Button2.Focus()

            DataLoad()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try

    End Sub

    Private Sub DataLoad()
        Try
            ' Order matters: scans first, then the XML table, since GetPdfLstFiles reads _dtX.
            LoadDataScan()
            _dtX = LoadDataFromXml()
            Dim items As List(Of String) = GetPdfLstFiles()
            With ListView2
                .Items.Clear()
                For Each item As String In items
                    .Items.Add(item, item, 0)
                Next
                If .Items.Count > 0 Then
                    ' The first target is preselected; ScanRun moves to every target regardless of
                    ' selection.
                    .Items.Item(0).Selected = True
                End If
                .Columns("dst").Width = -2
            End With

            ' Automatic mode runs the move and closes with OK only when exactly one scan exists,
            ' it is selected (LoadDataScan preselects it) and a target was built; otherwise the
            ' dialog waits for the user.
            If _ScanDlgMode = enumScanDlgMode.scNoDialog Then
                If ListView1.Items.Count = 1 Then
                    If ListView1.SelectedItems.Count = 1 Then
                        If ListView2.Items.Count > 0 Then
                            If ScanRun() Then
                                Me.DialogResult = System.Windows.Forms.DialogResult.OK
                                Me.Close()
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub ListView1_DoubleClick(sender As Object, e As EventArgs) Handles ListView1.DoubleClick
        Try
            If ListView1.SelectedItems.Count = 0 Then
                Exit Sub
            End If
            For Each item As ListViewItem In ListView1.SelectedItems
                Using p As New System.Diagnostics.Process()
                    ' The key holds the full path; with shell execute the file opens in the
                    ' program registered for its type. Disposing the Process object does not close
                    ' that program.
                    p.StartInfo.FileName = item.Name
                    p.StartInfo.UseShellExecute = True
                    p.Start()
                End Using
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            DataLoad()
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

    Private Sub ListView2_DoubleClick(sender As Object, e As EventArgs) Handles ListView2.DoubleClick
        Try
            If ListView2.SelectedItems.Count = 0 Then
                Exit Sub
            End If
            For Each item As ListViewItem In ListView2.SelectedItems
                Dim d As String = IO.Path.GetDirectoryName(item.Text)
                Dim f As String = IO.Path.GetFileNameWithoutExtension(item.Text)
                Dim ext As String = IO.Path.GetExtension(item.Text)
                ' InputBox returns an empty string on Cancel, so Cancel or a blank entry leaves
                ' the name unchanged; the folder and extension are always kept.
                f = InputBox("Name", "Umbennen", f).Trim
                If f.Length > 0 Then
                    ' Only Text changes, which is what ScanRun uses as the destination; the item
                    ' key keeps the original path.
                    item.Text = IO.Path.Combine(d, f & ext)
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, My.Application.Info.AssemblyName)
        End Try
    End Sub

End Class
