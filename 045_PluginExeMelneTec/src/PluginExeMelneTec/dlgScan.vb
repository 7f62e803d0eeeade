' Lists scanned files from a configured folder, works out a numbered destination path from job
' data in an XML file, and moves the chosen scan there. The Load handler reads the scan folder,
' search pattern and mode from settings. Shown and Button2 then run DataLoad, which fills
' ListView1 with the scans and ListView2 with the target from GetPdfLstFiles. ScanRun does the
' move, either from the OK button or automatically in mode 0 when exactly one scan exists.
' Double-clicking a row opens a scan or renames a target.
Namespace PluginExeMelneTec
Public Class dlgScan

#Region "Member"
    ''' <summary>
    ''' Path given to the constructor; LoadDataFromXml reads it again on every DataLoad, so edits to
    ''' the file show up after a reload.
    ''' </summary>
    Private _xmlFile As String
    ''' <summary>
    ''' Holds the "ncdata" table. DataLoad sets it before calling GetPdfLstFiles, which uses it
    ''' without a null check, so that call order must be kept.
    ''' </summary>
    Private _dtX As DataTable = Nothing
    Private _ScanDir As String = ""
    Private _ScanSearchPattern As String = ""
    ''' <summary>
    ''' Only the value 0 lets DataLoad move a single scan without user confirmation.
    ''' </summary>
    Private _ScanDlgMode As Integer = 0
#End Region

    Sub New(ByVal xmlFile As String)
        InitializeComponent()
        _xmlFile = xmlFile
    End Sub

#Region "Okay Button, Cancel Button"
    Private Sub OK_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles OK_Button.Click
        Try
            ' ScanRun returns False when there is no single selected scan or no target, and also
            ' after its own caught errors, so the dialog then stays open.
            If ScanRun() Then
                Me.DialogResult = DialogResult.OK
                Me.Close()
            End If
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, EvteVik.EvteVik.AsmName())
        End Try
    End Sub

    Private Sub Cancel_Button_Click(ByVal sender As Object, ByVal e As EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub
#End Region

#Region "dlgScan"
    ''' <summary>
    ''' Also runs when DataLoad closes the dialog automatically, so the layout is saved on every
    ''' close.
    ''' </summary>
    Private Sub dlgScan_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Try
            ' Layout der Form sichern
            MelneNor.MyForm.LayoutSaveSize(Me, clsGlobal.StU, clsGlobal.LayoutSave)
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, Nothing)
        End Try
    End Sub

    Private Sub dlgScan_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Me.Text = "CAMMAN -> SCAN"
            Me.Icon = clsGlobal.Rm.GetIcon("CamExcel_Scan")

            OK_Button.Text = ""
            Cancel_Button.Text = ""
            OK_Button.Image = clsGlobal.Rm.GetImage("Button_Accept", clsGlobal.Size16)
            Cancel_Button.Image = clsGlobal.Rm.GetImage("Button_Cancel", clsGlobal.Size16)

            Button1.Text = ""
            Button1.Image = clsGlobal.Rm.GetImage("ToolSettings", clsGlobal.Size16)

            ' Loads the saved form layout.
            MelneNor.MyForm.LayoutLoadSize(Me, clsGlobal.StU)

            ' my Curser on Default Button 
            MelneNor.MyForm.CursorPosition(Me)

            ' Missing keys get defaults that are saved once, so later loads read the stored
            ' values.
            If IsNothing(clsGlobal.StA.Item("ScanDir", Nothing)) Then
                clsGlobal.StA.Item("ScanDir", Nothing) = "C:\ED_ESM\SCAN"
                clsGlobal.StA.Save()
            End If
            If IsNothing(clsGlobal.StA.Item("ScanSearchPattern", Nothing)) Then
                clsGlobal.StA.Item("ScanSearchPattern", Nothing) = "*.pdf"
                clsGlobal.StA.Save()
            End If

            _ScanDir = CType(clsGlobal.StA.Item("ScanDir", Nothing), String)
            ' Placeholders are resolved only in the directory; the search pattern is used
            ' unchanged.
            _ScanDir = EvteVik.EvteVik.PathReplacePlaceholder(_ScanDir)
            _ScanSearchPattern = CType(clsGlobal.StA.Item("ScanSearchPattern", Nothing), String)

            _ScanDlgMode = CType(clsGlobal.StA.Item("ScanDlgMode", 0), Integer)

            ' Überschrift des Appl.
            Me.Text = String.Format("CAMMAN -> SCAN - [{0}\{1}]", _ScanDir, _ScanSearchPattern)

            ' The column keys "src" and "dst" are used later to auto-size the columns. Each item's
            ' Name holds the full file path.
            With ListView1
                .View = View.Details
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
            MsgBox(ex.ToString(), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, EvteVik.EvteVik.AsmName())
        End Try
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Try
            SettingsShow()
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, EvteVik.EvteVik.AsmName())
        End Try
    End Sub

    ''' <summary>
    ''' Reads the whole XML file into a new DataSet. The DataTableCollection indexer returns Nothing
    ''' if there is no table named "ncdata".
    ''' </summary>
    Private Function LoadDataFromXml() As DataTable
        Dim Ds As DataSet = New DataSet
        Ds.ReadXml(_xmlFile)
        Ds.AcceptChanges()
        Return Ds.Tables("ncdata")
    End Function

    Private Sub LoadDataScan()
        Try
            ' A missing folder returns before Items.Clear, so the list keeps whatever it showed
            ' before.
            If Not System.IO.Directory.Exists(_ScanDir) Then Return

            Dim files As String() = System.IO.Directory.GetFiles(_ScanDir, _ScanSearchPattern, IO.SearchOption.TopDirectoryOnly)
            ' Each creation time is read once; the names are sorted along with their times.
            Dim creationTimes As Date() = Array.ConvertAll(files, Function(f As String) System.IO.File.GetCreationTime(f))
            ' Array.Sort(keys, items) orders the paths oldest first by creation time, so the last
            ' item is the newest scan.
            Array.Sort(creationTimes, files)
            With ListView1
                .Items.Clear()
                For Each strF In files
                    ' Key and text are both the full path; ScanRun takes the source from Name.
                    .Items.Add(strF, strF, 0)
                Next
                If .Items.Count > 0 Then .Items(.Items.Count - 1).Selected = True  ' zeigt den neuesten Scan an
                ' A width of -2 sizes the column to fit both its header and its contents.
                .Columns("src").Width = -2
            End With
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, EvteVik.EvteVik.AsmName())
        End Try
    End Sub

    Private Function ScanRun() As Boolean
        Try
            ' File.Move throws if the target already exists. The catch below then reports the
            ' error and returns False.
            If ListView1.SelectedItems.Count = 1 AndAlso ListView2.Items.Count > 0 Then
                For Each item1 As ListViewItem In ListView1.SelectedItems
                    For Each item2 As ListViewItem In ListView2.Items
                        System.IO.File.Move(item1.Name, item2.Text)  ' produktiv
                    Next
                Next
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, EvteVik.EvteVik.AsmName())
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Builds the destination list. First the name template is filled from the first XML row. Then,
    ''' for each row, the job record is fetched or created, its directories are resolved and the
    ''' next free file number is found. Only the first collected job directory produces an entry.
    ''' </summary>
    Private Function GetPdfLstFiles() As List(Of String)
        Dim lstPdfFiles As List(Of String) = New List(Of String)
#Region "Nc-Data ..."
        Dim dt As DataTable = Nothing
        Dim strJobDir As String = Nothing
        Dim sNextFname As String = Nothing
        Dim FileNumOut As String = Nothing
        Dim FileNumNext As Integer = 1
        Dim FileNumMax As Integer = Nothing
        Dim lstJobDir As List(Of String) = New List(Of String)
        Dim strJobDirLast As String = ""
#End Region
        ' Serves both as the digit count and as the numeric format, so numbers are padded to two
        ' digits.
        Dim sDefLength = "00"
        Dim sDefFileName = "[OrderNumber]_SCAN_[FileNo].pdf"
#Region "Replace Filename Groups..."
        ' Only row 0 fills the template, and matching is case-insensitive. For example,
        ' OrderNumber "4711" gives "4711_SCAN_[FileNo].pdf". A DBNull value removes the
        ' placeholder.
        If _dtX.Rows.Count > 0 Then
            For Each c1 As DataColumn In _dtX.Columns
                If sDefFileName.IndexOf($"[{c1.ColumnName}]", StringComparison.CurrentCultureIgnoreCase) > -1 Then
                    If Not IsDBNull(_dtX.Rows(0)(c1.ColumnName)) Then
                        sDefFileName = Replace(sDefFileName, $"[{c1.ColumnName}]", _dtX.Rows(0)(c1.ColumnName).ToString, 1, -1, CompareMethod.Text)
                    Else
                        sDefFileName = Replace(sDefFileName, $"[{c1.ColumnName}]", "", 1, -1, CompareMethod.Text)
                    End If
                End If
            Next
        End If
#End Region

        For Each r1 As DataRow In _dtX.Rows
            '-------------------------------------------
#Region "Dictionary / Collection ..."

            dt = clsGlobal.GetDataTableCaq(clsGlobal.Settings.DcCnn, clsGlobal.Settings.CaqFilter, r1)

            ' A missing record is added under a newly generated key and then read again, so the
            ' later steps get a row.
            If dt.Rows.Count = 0 Then ' Record is missing - create dummy record
                Dim sPk As String = clsGlobal.GetDataTableCaqPk(clsGlobal.Settings.DcCnn, clsGlobal.Settings.CaqFilenameTotalWidth)
                clsGlobal.GetDataTableCaqRowAdd(clsGlobal.Settings.DcCnn, sPk, r1)
                dt = clsGlobal.GetDataTableCaq(clsGlobal.Settings.DcCnn, clsGlobal.Settings.CaqFilter, r1)
            End If
#End Region

            If dt.Rows.Count > 0 Then

#Region "dt.Rows(0)"
                Dim strPepsDir As String = dt.Rows(0).Item("PepsDirectory").ToString
                strPepsDir = EvteVik.EvteVik.PathReplacePlaceholder(strPepsDir)
                Dim strNcDir As String = dt.Rows(0).Item("NcDirectory").ToString
                strNcDir = EvteVik.EvteVik.PathReplacePlaceholder(strNcDir)
                Dim lDirectoryType As Integer = dt.Rows(0).Item("DirectoryType")
                Dim sFilename As String = dt.Rows(0).Item("Filename")
#Region "Path combine"
                ' DirectoryType 1 appends the record's Filename as a subfolder to both
                ' directories; empty directories are left empty.
                If lDirectoryType = 1 Then
                    If strPepsDir.Length > 0 Then strPepsDir = System.IO.Path.Combine(strPepsDir, sFilename)
                    If strNcDir.Length > 0 Then strNcDir = System.IO.Path.Combine(strNcDir, sFilename)
                End If
#End Region
#Region "DirSub create"
                clsGlobal.DirSubCreate(strPepsDir, clsGlobal.Settings.CaqDirSubJob)
                clsGlobal.DirSubCreate(strNcDir, clsGlobal.Settings.CaqDirSubNc)
#End Region
#Region "Get File No from JobDir..."
                ' The job directory is the Peps directory plus the optional CaqSubDir. It is
                ' created if missing so that GetFiles below does not throw.
                strJobDir = strPepsDir
                If Not IsNothing(clsGlobal.Settings.CaqSubDir) AndAlso clsGlobal.Settings.CaqSubDir.Length > 0 Then
                    strJobDir = System.IO.Path.Combine(strJobDir, clsGlobal.Settings.CaqSubDir)
                End If
                If Not System.IO.Directory.Exists(strJobDir) Then
                    System.IO.Directory.CreateDirectory(strJobDir)
                End If
#End Region
                ' Character position of "[FileNo]" in the filled template. The number replaces the
                ' placeholder at the same position, so existing names carry their digits at this
                ' offset.
                Dim iFileNo As Integer = sDefFileName.IndexOf($"[{"FileNo"}]")
                If iFileNo > -1 And sDefLength.Length > 0 Then
                    ' Each digit becomes the "?" wildcard, for example "4711_SCAN_??.pdf".
                    Dim sDefFileNameX As String = Replace(sDefFileName, $"[{"FileNo"}]", sDefLength.Replace("0", "?"), 1, -1, CompareMethod.Text)
                    Dim lstFiles As List(Of String) = New List(Of String)
                    lstFiles.AddRange(IO.Directory.GetFiles(strJobDir, sDefFileNameX, IO.SearchOption.TopDirectoryOnly))
                    ' With the default template the extension is already ".pdf", so this search
                    ' repeats the first one; duplicates do not change the maximum.
                    sDefFileNameX = System.IO.Path.ChangeExtension(sDefFileNameX, ".pdf")
                    lstFiles.AddRange(IO.Directory.GetFiles(strJobDir, sDefFileNameX, IO.SearchOption.TopDirectoryOnly))
                    If lstFiles.Count > 0 Then
                        FileNumMax = 0
                        For Each sDefFileNameX In lstFiles
                            ' For example, "4711_SCAN_07.pdf" yields "07", which parses to 7.
                            ' Parts that are not numbers are skipped.
                            Dim sNum As String = System.IO.Path.GetFileName(sDefFileNameX).Substring(iFileNo, sDefLength.Length)
                            Dim iNum As Integer = 0
                            If Integer.TryParse(sNum, iNum) AndAlso iNum > FileNumMax Then FileNumMax = iNum
                        Next
                        ' FileNumNext starts at 1 and is never reset inside the row loop, so the
                        ' number carries over from earlier rows and never goes down.
                        If FileNumMax >= FileNumNext Then
                            FileNumNext = FileNumMax + 1
                        End If
                    End If
                    ' For example, 8 formats as "08", while 123 stays "123" because the format
                    ' sets only a minimum width.
                    Dim iNextNumber As String = FileNumNext.ToString(sDefLength)
                    sNextFname = Replace(sDefFileName, $"[{"FileNo"}]", iNextNumber, 1, -1, CompareMethod.Text)
                    If Not lstJobDir.Contains(strJobDir) Then
                        lstJobDir.Add(strJobDir)
                    End If
                Else
                    ' Without "[FileNo]" the name is fixed, so a second scan to the same folder
                    ' makes the move fail.
                    sNextFname = sDefFileName
                    If Not lstJobDir.Contains(strJobDir) Then
                        lstJobDir.Add(strJobDir)
                    End If
                End If
#End Region
            End If
        Next

        ' Only the first directory is used, combined with the name left by the last processed row
        ' and with its extension forced to .pdf. If no record row was found, the list stays empty.
        For i As Integer = 0 To lstJobDir.Count - 1
            If i = 0 Then
                Dim fn1 As String = System.IO.Path.Combine(lstJobDir(i), sNextFname)

                Dim fn2 As String = System.IO.Path.ChangeExtension(sNextFname, ".pdf")
                Dim fn2d As String = System.IO.Path.Combine(lstJobDir(i), fn2)
                lstPdfFiles.Add(fn2d)
            End If
        Next

        Return lstPdfFiles
    End Function

    ''' <summary>
    ''' A wrong password or a cancelled prompt returns without a message. Settings are reloaded only
    ''' when the dialog ends with OK.
    ''' </summary>
    Private Sub SettingsShow()
        Try
            Dim s As String = InputBox("Kennwort:")
            If s <> clsGlobal.AdminPassword() Then Return
            Dim dlg As dlgSettings = New dlgSettings
            If dlg.ShowDialog(Me) = DialogResult.OK Then
                clsGlobal.Settings.LoadSettings()
            End If
            dlg.Dispose()
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, EvteVik.EvteVik.AsmName())
        End Try
    End Sub

    Private Sub dlgScan_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Try
            ' Refits the single column of each list to the new width.
            If Me.ListView1.Columns.Count > 0 Then Me.ListView1.Columns(0).Width = -2
            If Me.ListView2.Columns.Count > 0 Then Me.ListView2.Columns(0).Width = -2
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs after Load has read the settings, and when the form is already visible, so a message or
    ''' an automatic close happens on screen.
    ''' </summary>
    Private Sub dlgScan_Shown(sender As Object, e As EventArgs) Handles Me.Shown
        Try
            Button2.Focus()
            DataLoad()
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, EvteVik.EvteVik.AsmName())
        End Try
    End Sub

    ''' <summary>
    ''' Order matters: scans first, then the XML table, then the targets that depend on _dtX, and
    ''' last the optional automatic move.
    ''' </summary>
    Private Sub DataLoad()
        Try
            LoadDataScan()

            _dtX = LoadDataFromXml()

            Dim lstDst As List(Of String) = GetPdfLstFiles()
            With ListView2
                .Items.Clear()
                For Each strF In lstDst
                    .Items.Add(strF, strF, 0)
                Next
                ' The first target is preselected, although ScanRun uses every item in the list.
                If .Items.Count > 0 Then .Items(0).Selected = True
                .Columns("dst").Width = -2
            End With

            ' Exactly one file in the scan folder, already selected by LoadDataScan, triggers the
            ' move without the OK button.
            If _ScanDlgMode = 0 AndAlso
                ListView1.Items.Count = 1 AndAlso
                ListView1.SelectedItems.Count = 1 AndAlso
                ListView2.Items.Count > 0 Then
                If ScanRun() Then
                    Me.DialogResult = DialogResult.OK
                    Me.Close()
                End If
            End If
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, EvteVik.EvteVik.AsmName())
        End Try
    End Sub

    Private Sub ListView1_DoubleClick(sender As Object, e As EventArgs) Handles ListView1.DoubleClick
        Try
            If ListView1.SelectedItems.Count = 0 Then Return
            For Each item1 As ListViewItem In ListView1.SelectedItems
                ' UseShellExecute opens the file in its associated application. Using disposes
                ' only the Process object, not the application it started.
                Using p As Process = New Process()
                    p.StartInfo.FileName = item1.Name
                    p.StartInfo.UseShellExecute = True
                    p.Start()
                End Using
            Next
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, EvteVik.EvteVik.AsmName())
        End Try
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Try
            ' Re-reads the folder and recomputes the numbers, which picks up new scans and files
            ' moved in the meantime.
            DataLoad()
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, EvteVik.EvteVik.AsmName())
        End Try
    End Sub

    Private Sub ListView2_DoubleClick(sender As Object, e As EventArgs) Handles ListView2.DoubleClick
        Try
            If ListView2.SelectedItems.Count = 0 Then Return
            For Each item1 As ListViewItem In ListView2.SelectedItems
                ' Renaming keeps the directory and extension. A cancelled InputBox returns an
                ' empty string, which leaves the item unchanged. ScanRun moves the scan to the
                ' edited text, but the item's Name key is not updated.
                Dim p As String = System.IO.Path.GetDirectoryName(item1.Text)
                Dim f As String = System.IO.Path.GetFileNameWithoutExtension(item1.Text)
                Dim ext As String = System.IO.Path.GetExtension(item1.Text)
                f = InputBox("Name", "Umbennen", f).Trim
                If f.Length > 0 Then
                    item1.Text = System.IO.Path.Combine(p, f & ext)
                End If
            Next
        Catch ex As Exception
            MsgBox(ex.ToString(), MsgBoxStyle.Critical Or MsgBoxStyle.SystemModal, EvteVik.EvteVik.AsmName())
        End Try
    End Sub
#End Region

End Class
End Namespace
