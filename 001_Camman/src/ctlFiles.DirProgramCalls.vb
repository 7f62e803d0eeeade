' Resolves the configured program-call folders for the current CAM file set and lets the user
' create subfolders or start an external program for a folder or file. The DsCtlFileDir property
' copies the Dirs configuration once, replaces the $(...) folder placeholders with the current
' paths and expands each row's exe list into the flat table _dtT, one row per program and file
' pattern. The subfolder and program-call methods read that property first, which is what fills
' _dtT. They then select rows by matching a folder or file name against the stored Dir, DirSubDir
' and Ext values used as LIKE patterns. Results leave the control as RowUpdate2 and ToolClick
' events, and the watcher handlers at the end log each Job, Nc and Opt change and pass it on.
Imports System.ComponentModel
Imports System.IO
Imports EvteVik
Imports Infragistics.Win
Imports Infragistics.Win.UltraWinTree
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinTabbedMdi
Imports GalsaRen.clsPropertyGrid
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinGrid.ExcelExport
Imports Infragistics.Documents.Report
Imports Infragistics.Documents.Report.Document
Imports Infragistics.Documents.Report.Report
Imports Infragistics.Documents.Excel
Imports QuadaVo
Imports System.Data.SqlClient
Imports JalleLia

Partial Public Class ctlFiles
  Inherits System.Windows.Forms.UserControl

  ''' <summary>
  ''' Normalises an extension list in place: blank entries are dropped and entries without a dot get
  ''' "*." in front, e.g. {"nc", " ", "*.mpf"} becomes {"*.nc", "*.mpf"}. Non-blank entries are not
  ''' trimmed, and an entry like ".nc" is kept as it is because it already contains a dot.
  ''' </summary>
  Private Sub LstExtCorrection(ByRef lstExt As List(Of String))
    ' Runs backwards so RemoveAt does not shift entries that still have to be checked.
    For i = lstExt.Count - 1 To 0 Step -1
      If lstExt(i).Trim.Length = 0 Then
        lstExt.RemoveAt(i)
      ElseIf lstExt(i).IndexOf(".") = -1 Then
        lstExt(i) = "*." & lstExt(i)
      End If
    Next
  End Sub

  ''' <summary>
  ''' Built on first access and cached in _dsCtlFileDir, together with _dtT; while _dsCtlFileDir
  ''' stays set, later accesses return the same dataset, so path values changed afterwards are not
  ''' applied here. Returns Nothing while _CamFiles is Nothing, which sends the callers below into
  ''' their Catch blocks.
  ''' </summary>
  Private ReadOnly Property DsCtlFileDir() As JalleLia.DsCtlFileDir
    Get
      If _CamFiles Is Nothing Then Return Nothing
      If _dsCtlFileDir Is Nothing Then
        ' Rows.Find looks up by primary key, so tableMachine needs a key holding the names listed
        ' in Exes.
        Dim tableMachine As DataTable = CType(clsGlobal.GetParentForm(Me), PluginIface.IFrmData).tableMachine
        Dim psExes = CType(CType(clsGlobal.GetParentForm(Me), PluginIface.IFrmData).pluginExeServices, PluginExeServices)
        ' One row per folder, program and file pattern; this is the table the program-call methods
        ' filter and hand to their dialogs.
        _dtT = New DataTable("Dirs")
        With _dtT
          .Columns.Add("Dir")
          .Columns.Add("SubDir")
          .Columns.Add("DirSubDir")
          .Columns.Add("Exe")
          .Columns.Add("IsMachine", GetType(System.Boolean))
          .Columns.Add("Tpl")
          .Columns.Add("Ext")
          .Columns.Add("IsPepsCall", GetType(System.Boolean))
        End With
        ' The placeholders are resolved in a merged copy, so the source dataset keeps its $(...)
        ' tokens for a later rebuild.
        _dsCtlFileDir = New JalleLia.DsCtlFileDir
        _dsCtlFileDir.Merge(DsCtlFileDirWithPlaceholder)

        'Pos, welche in Dir die Platzhalter enthält...
        Dim lin As String = ""
        Dim ersatz As String = ""
        Dim dirValue As String = ""
        Dim dirPlaceholder = ""
        Dim subdirPlaceholder = ""

        Dim dirSubDirPlaceholder = ""
        Dim extPlaceholder = ""
        Dim tplExt = ""
        Dim isPepsCall = False
        Dim row As DataRow
        For Each row In _dsCtlFileDir.Tables("Dirs").Rows
          ' Each token is replaced case-insensitively and only when the current value is
          ' non-empty; an empty value leaves the token in the path. Example: "$(DirJob)\Out" with
          ' DirJob "C:\Jobs\A1" becomes "C:\Jobs\A1\Out".
          dirPlaceholder = CType(row.Item("Dir"), String)
          lin = "$(DirJobBase)"
          ersatz = _CamFiles.DirJobBase
          If ersatz.Length > 0 AndAlso dirPlaceholder.IndexOf(lin, StringComparison.CurrentCultureIgnoreCase) > -1 Then dirPlaceholder = Replace(dirPlaceholder, lin, ersatz, 1, -1, CompareMethod.Text)
          lin = "$(DirJob)"
          ersatz = _CamFiles.DirJob
          If ersatz.Length > 0 AndAlso dirPlaceholder.IndexOf(lin, StringComparison.CurrentCultureIgnoreCase) > -1 Then dirPlaceholder = Replace(dirPlaceholder, lin, ersatz, 1, -1, CompareMethod.Text)
          lin = "$(DirNcBase)"
          ersatz = _CamFiles.DirNcBase
          If ersatz.Length > 0 AndAlso dirPlaceholder.IndexOf(lin, StringComparison.CurrentCultureIgnoreCase) > -1 Then dirPlaceholder = Replace(dirPlaceholder, lin, ersatz, 1, -1, CompareMethod.Text)
          lin = "$(DirNc)"
          ersatz = _CamFiles.DirNc
          If ersatz.Length > 0 AndAlso dirPlaceholder.IndexOf(lin, StringComparison.CurrentCultureIgnoreCase) > -1 Then dirPlaceholder = Replace(dirPlaceholder, lin, ersatz, 1, -1, CompareMethod.Text)
          lin = "$(DirOpt)"
          ersatz = _CamFiles.DirOpt
          If ersatz.Length > 0 AndAlso dirPlaceholder.IndexOf(lin, StringComparison.CurrentCultureIgnoreCase) > -1 Then dirPlaceholder = Replace(dirPlaceholder, lin, ersatz, 1, -1, CompareMethod.Text)
          lin = "$(Filename)"
          ersatz = _CamFiles.Filename
          If ersatz.Length > 0 AndAlso dirPlaceholder.IndexOf(lin, StringComparison.CurrentCultureIgnoreCase) > -1 Then dirPlaceholder = Replace(dirPlaceholder, lin, ersatz, 1, -1, CompareMethod.Text)
          ' Written back so that the Dirs table selected by GetSubDir and GetSubDirCount holds
          ' resolved paths.
          row.Item("Dir") = dirPlaceholder
          ' DirSubDir joins Dir and SubDir with a backslash, e.g. SubDir "NC" gives
          ' "C:\Jobs\A1\Out\NC"; without SubDir it equals Dir, so file lookups on DirSubDir also
          ' work for rows without a subfolder.
          If Not IsDBNull(row.Item("SubDir")) AndAlso row.Item("SubDir").ToString.Trim.Length > 0 Then
            dirValue = CType(row.Item("Dir"), String)
            subdirPlaceholder = CType(row.Item("SubDir"), String)
            dirSubDirPlaceholder = dirValue & "\" & subdirPlaceholder
          Else
            dirValue = CType(row.Item("Dir"), String)
            subdirPlaceholder = ""
            dirSubDirPlaceholder = dirValue
          End If
          If Not IsDBNull(row.Item("Exes")) AndAlso row.Item("Exes").ToString.Trim.Length > 0 Then
            ' Each exe in the semicolon list can add rows from both the machine table and the
            ' add-in programs, so one exe may appear as machine rows and as add-in rows.
            Dim az = row.Item("Exes").ToString.Split(";"c)
            For Each exe In az
              Dim rowMachine = tableMachine.Rows.Find(exe)
              If Not rowMachine Is Nothing Then
                ' The template name without extension goes to Tpl; its extension is the fallback
                ' file pattern.
                tplExt = clsGlobal.NZ(rowMachine("TemplateFile"), "")
                extPlaceholder = Path.GetExtension(tplExt)
                tplExt = Path.GetFileNameWithoutExtension(tplExt)
                isPepsCall = clsPeps.IsPepsCall(clsGlobal.NZ(rowMachine("PepsCall"), ""))
                ' An explicit PepsFileExtension list wins over the template extension: "h;;mpf"
                ' gives two rows with Ext "*.h" and "*.mpf". Only when that list is empty and the
                ' template has an extension, e.g. "tpl.nc", is one row with Ext "*.nc" added; a
                ' machine with neither adds no row.
                If (clsGlobal.NZ(rowMachine("PepsFileExtension"), "").Trim.Length > 0) Then
                  Dim lstExt As New List(Of String)
                  lstExt.AddRange(clsGlobal.NZ(rowMachine("PepsFileExtension"), "").Split(";"))
                  Call LstExtCorrection(lstExt)
                  For Each ext In lstExt
                    Dim rNew = _dtT.NewRow
                    rNew("Dir") = dirValue
                    rNew("SubDir") = subdirPlaceholder
                    rNew("DirSubDir") = dirSubDirPlaceholder
                    rNew("Exe") = exe
                    rNew("IsMachine") = True
                    rNew("Tpl") = tplExt
                    rNew("Ext") = ext
                    rNew("IsPepsCall") = isPepsCall
                    _dtT.Rows.Add(rNew)
                  Next

                ElseIf extPlaceholder.Length > 0 Then
                  Dim rNew = _dtT.NewRow
                  rNew("Dir") = dirValue
                  rNew("SubDir") = subdirPlaceholder
                  rNew("DirSubDir") = dirSubDirPlaceholder
                  rNew("Exe") = exe
                  rNew("IsMachine") = True
                  rNew("Tpl") = tplExt
                  rNew("Ext") = "*" & extPlaceholder
                  rNew("IsPepsCall") = isPepsCall
                  _dtT.Rows.Add(rNew)
                End If
              End If
              ' Same expansion for add-in programs, looked up under "PluginExe_" & exe, with
              ' IsMachine False and the PepsCall flag taken from the program path.
              If psExes.PluginExeInfos.ContainsKey("PluginExe_" & exe) Then
                tplExt = psExes.PluginExeInfos("PluginExe_" & exe).Template
                extPlaceholder = Path.GetExtension(tplExt)
                tplExt = Path.GetFileNameWithoutExtension(tplExt)
                isPepsCall = clsPeps.IsPepsCall(psExes.PluginExeInfos("PluginExe_" & exe).Path)
                If (psExes.PluginExeInfos("PluginExe_" & exe).Extensions.Length > 0) Then
                  Dim lstExt As New List(Of String)
                  lstExt.AddRange(psExes.PluginExeInfos("PluginExe_" & exe).Extensions.Split(";"c))
                  Call LstExtCorrection(lstExt)
                  For Each ext In lstExt
                    Dim rNew = _dtT.NewRow
                    rNew("Dir") = dirValue
                    rNew("SubDir") = subdirPlaceholder
                    rNew("DirSubDir") = dirSubDirPlaceholder
                    rNew("Exe") = exe
                    rNew("IsMachine") = False
                    rNew("Tpl") = tplExt
                    rNew("Ext") = ext
                    rNew("IsPepsCall") = isPepsCall
                    _dtT.Rows.Add(rNew)
                  Next
                ElseIf extPlaceholder.Length > 0 Then
                  Dim rNew = _dtT.NewRow
                  rNew("Dir") = dirValue
                  rNew("SubDir") = subdirPlaceholder
                  rNew("DirSubDir") = dirSubDirPlaceholder
                  rNew("Exe") = exe
                  rNew("IsMachine") = False
                  rNew("Tpl") = tplExt
                  rNew("Ext") = "*" & extPlaceholder
                  rNew("IsPepsCall") = isPepsCall
                  _dtT.Rows.Add(rNew)
                End If
              End If
            Next
          End If
        Next
        ' Marks every row unchanged so the built tables carry no pending edits.
        _dtT.AcceptChanges()
        _dsCtlFileDir.AcceptChanges()
      End If
      Return _dsCtlFileDir
    End Get
  End Property

  ''' <summary>
  ''' Counts Dirs rows whose Dir matches baseDir. In these Select filters the stored column is the
  ''' right-hand LIKE pattern, so a Dir with a leading or trailing * matches a whole family of
  ''' folders; quotes in baseDir are doubled to keep the literal intact. Any error, including a
  ''' Nothing dataset, yields 0.
  ''' </summary>
  Private Function GetSubDirCount(baseDir As String) As Integer
    Try
      Dim table = Me.DsCtlFileDir.Tables("Dirs")
      If table.Rows.Count = 0 Then Return 0
      Dim rows = table.Select("'" & Replace(baseDir, "'", "''") & "' like Dir")
      Return rows.Count

    Catch ex As Exception
      Return 0
    End Try
  End Function

  ''' <summary>
  ''' Decides which subfolders to create under baseDir, filling hsSubDir with names and hsDir with
  ''' full paths. Without Dirs rows, baseDir itself is the only entry. One matching row is taken
  ''' directly, e.g. SubDir " NC " gives "NC" and "C:\Jobs\A1\NC"; several open a multi-select list
  ''' with the first preselected. Returns False on cancel, an empty selection or an error, and True
  ''' otherwise, also when no row matches and both sets stay empty.
  ''' </summary>
  Private Function GetSubDir(baseDir As String, ByRef hsDir As SortedSet(Of String), ByRef hsSubDir As SortedSet(Of String)) As Boolean
    Try
      Dim sImportFileDirValuesField As String = clsGlobal.StA("ImportFileDirValuesField", "")
      Dim dt = Me.DsCtlFileDir.Tables("Dirs")
      If dt.Rows.Count = 0 Then
        hsDir.Add(baseDir)
        Return True
      End If
      Dim rows = dt.Select("'" & Replace(baseDir, "'", "''") & "' like Dir AND NOT(SubDir IS NULL)")
      If rows.Count = 1 Then
        hsSubDir.Add(clsGlobal.NZ(rows(0)("SubDir"), "").ToString.Trim)

        ' Loops over the whole set, so names the caller already put into hsSubDir are combined
        ' with baseDir as well.
        For Each SubDir In hsSubDir
          hsDir.Add(Path.Combine(baseDir, SubDir))
        Next

      ElseIf rows.Count > 1 Then
        Dim dlg As New dlgCtlFileDir
        dlg.Text = baseDir
        dlg.ListBox1.Items.Clear()
        dlg.ListBox1.SelectionMode = SelectionMode.MultiExtended
        For Each row In rows
          If IsDBNull(row.Item("SubDir")) Then
            dlg.ListBox1.Items.Add("")
          Else
            dlg.ListBox1.Items.Add(row.Item("SubDir"))
          End If
        Next
        If dlg.ListBox1.Items.Count > 0 Then dlg.ListBox1.SelectedIndex = 0
        Dim dr = dlg.ShowDialog(Me)
        If dr = DialogResult.OK Then
          If dlg.ListBox1.SelectedIndex > -1 Then
            hsSubDir.UnionWith(dlg.ListBox1.SelectedItems.Cast(Of String))
          End If
          If hsSubDir.Count > 0 Then
            For Each SubDir In hsSubDir
              hsDir.Add(Path.Combine(baseDir, SubDir))
            Next
            Return True
          End If
          Return False
        Else
          Return False
        End If
      End If
      Return True
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Creates the folders chosen by GetSubDir that do not exist yet and adds each one to the tree
  ''' directly. Creation runs between FileSystemWatcherStop and FileSystemWatcherStart, with the
  ''' restart in Finally so a failing CreateDirectory still turns watching back on. RowUpdate2
  ''' carries the subfolder names and is skipped when only baseDir itself was handled.
  ''' </summary>
  Private Sub SubDirCreate(baseDir As String)
    Try
      Dim SetDirs As New SortedSet(Of String)
      Dim SetSubDirs As New SortedSet(Of String)
      If Not GetSubDir(baseDir, SetDirs, SetSubDirs) Then Exit Sub
      FileSystemWatcherStop()
      Try
        For Each SubDir In SetDirs
          If Not System.IO.Directory.Exists(SubDir) Then
            System.IO.Directory.CreateDirectory(SubDir)
            TreeViewNodeAddDir(SubDir)
          End If
        Next
      Finally
        FileSystemWatcherStart()
      End Try
      If (SetSubDirs.Count > 0) Then
        Dim e As New ctlFilesEventArgs(SetSubDirs)
        RaiseEvent RowUpdate2(Me, e)
      End If
    Catch ex As Exception
      MsgBox(ex.ToString, vbCritical)
    End Try
  End Sub

  ''' <summary>
  ''' Offers the program calls configured for a folder. Rows are matched on Dir first; only when
  ''' none match is DirSubDir tried, and the dialog is then told that baseDir is a subfolder.
  ''' </summary>
  Private Sub RunProgramCallDir(baseDir As String)
    'PC/file/Pc/dir
    'wichtig unter dir und subdir !!
    Try
      Dim IsSubDorIsBaseD = False
      Dim sImportFileDirValuesField As String = clsGlobal.StA("ImportFileDirValuesField", "")
      ' Reading the property first is what builds _dtT, so this line must stay before the _dtT
      ' checks.
      Dim dt = Me.DsCtlFileDir.Tables("Dirs")
      If dt.Rows.Count = 0 Then Exit Sub
      If _dtT.Rows.Count = 0 Then Exit Sub
      Dim rows = _dtT.Select("'" & Replace(baseDir, "'", "''") & "' like Dir")
      If rows.Count = 0 Then
        rows = _dtT.Select("'" & Replace(baseDir, "'", "''") & "' like DirSubDir")
        IsSubDorIsBaseD = True
      End If
      If rows.Count = 0 Then Exit Sub
      Dim dlg80 As New dlgCtlFileDirPcDir
      dlg80.Text = clsGlobal.Rm.GetString(dlg80.Name & "_Text",
                                "Programm mit Datei im Verzeichnis: '{0}' starten",
                                baseDir)

      dlg80._FilenameOrg = _CamFiles.Filename
      dlg80._DirType = EnumCamDirType.file
      ' The dialog gets Job only when baseDir lies under the matching base folder and the current
      ' directory type allows it; otherwise it stays file.
      If (_CamFiles.DirJobBase.Length > 0 And baseDir.IndexOf(_CamFiles.DirJobBase, StringComparison.CurrentCultureIgnoreCase) > -1) And (_CamFiles.DirType = EnumCamDirType.dirAll Or (_CamFiles.DirType And EnumCamDirType.dirJob) = EnumCamDirType.dirJob) Then
        dlg80._DirType = EnumCamDirType.dirJob
      ElseIf _CamFiles.DirNcBase.Length > 0 And baseDir.IndexOf(_CamFiles.DirNcBase, StringComparison.CurrentCultureIgnoreCase) > -1 And (_CamFiles.DirType = EnumCamDirType.dirAll Or (_CamFiles.DirType And EnumCamDirType.dirNc) = EnumCamDirType.dirNc) Then
        dlg80._DirType = EnumCamDirType.dirJob
      End If
      dlg80._IsSubDir = IsSubDorIsBaseD
      ' Clone copies only the schema, so the dialog receives just the matching rows and works on
      ' its own table, not on _dtT.
      dlg80._Dt = _dtT.Clone
      rows.CopyToDataTable(dlg80._Dt, LoadOption.OverwriteChanges)

      dlg80.Owner = clsGlobal.GetParentForm(Me)
      Dim _dr As DialogResult = dlg80.ShowDialog()
      If _dr = Windows.Forms.DialogResult.OK Then
        Dim aDir As New SortedSet(Of String)
        aDir.Add(dlg80._SubDir)
        ' The target path is baseDir, then the chosen subfolder, then the chosen file name.
        Dim dir = EvteVik.EvteVik.PathCombine(baseDir, dlg80._SubDir)
        dir = EvteVik.EvteVik.PathCombine(dir, dlg80._Filename)
        ' Index 1 copies the folder of that target to the clipboard, index 2 the full path; any
        ' other choice copies nothing.
        Select Case dlg80.ComboBox1.SelectedIndex
          Case 1
            Windows.Forms.Clipboard.SetText(Path.GetDirectoryName(dir))
          Case 2
            Windows.Forms.Clipboard.SetText(dir)
          Case Else
        End Select

        If (aDir.Count > 0) Then
          Dim e As New ctlFilesEventArgs(aDir)
          RaiseEvent RowUpdate2(Me, e)
        End If
        ' Machine programs go through the shared "ToolProgramCall" tool with the exe as argument;
        ' add-in programs use their tool key "PluginExe_<exe>".
        If dlg80._IsMachine Then
          RaiseEvent ToolClick("ToolProgramCall", New ctlFilesEventArgs("ToolProgramCall", dir, dlg80._Exe, "CtlFileDirPcDir", dlg80._IsMultiProgramCallFilename))
        Else
          RaiseEvent ToolClick("PluginExe_" & dlg80._Exe, New ctlFilesEventArgs("PluginExe_" & dlg80._Exe, dir, "", "CtlFileDirPcDir", dlg80._IsMultiProgramCallFilename))
        End If
      End If

    Catch ex As Exception
      MsgBox(ex.ToString, vbCritical)
    End Try
  End Sub

  ''' <summary>
  ''' File counterpart of RunProgramCallDir: a row applies when the file's folder matches DirSubDir
  ''' and its name matches Ext, e.g. "C:\Jobs\A1\Out\NC\part1.nc" matches DirSubDir
  ''' "C:\Jobs\A1\Out\NC" with Ext "*.nc". The match uses the full file name, so the extension in
  ''' the Ext pattern carries the type test.
  ''' </summary>
  Private Sub RunProgramCallFile(strFile As String)
    'PC/dir/Pc/file
    Try
      Dim dt = Me.DsCtlFileDir.Tables("Dirs")
      If dt.Rows.Count = 0 Then Exit Sub
      Dim ext = Path.GetExtension(strFile)
      ext = ext.Replace(".", "")
      Dim dir = Path.GetDirectoryName(strFile)
      Dim file = Path.GetFileName(strFile)
      If _dtT.Rows.Count = 0 Then Exit Sub
      Dim rows = _dtT.Select("'" & Replace(dir, "'", "''") & "' like DirSubDir AND '" & Replace(file, "'", "''") & "' like Ext")
      If rows.Count = 0 Then Exit Sub
      Dim dlg80 As New dlgCtlFileDirPcFile
      dlg80.Text = clsGlobal.Rm.GetString(dlg80.Name & "_Text",
                                "Programm mit Datei: '{0}' starten",
                                strFile)
      dlg80._Dt = _dtT.Clone
      rows.CopyToDataTable(dlg80._Dt, LoadOption.OverwriteChanges)

      dlg80.Owner = clsGlobal.GetParentForm(Me)
      Dim _dr As DialogResult = dlg80.ShowDialog()
      If _dr = Windows.Forms.DialogResult.OK Then
        Select Case dlg80.ComboBox1.SelectedIndex
          Case 1
            Windows.Forms.Clipboard.SetText(Path.GetDirectoryName(strFile))
          Case 2
            Windows.Forms.Clipboard.SetText(strFile)
          Case Else
        End Select
        If dlg80._IsMachine Then
          ' Unlike the folder call, the last argument here is the dialog's PepsCall flag for
          ' machines and False for add-ins.
          RaiseEvent ToolClick("ToolProgramCall", New ctlFilesEventArgs("ToolProgramCall", strFile, dlg80._Exe, "CtlFileDirPcDir", dlg80._IsPepsCall))
        Else
          RaiseEvent ToolClick("PluginExe_" & dlg80._Exe, New ctlFilesEventArgs("PluginExe_" & dlg80._Exe, strFile, "", "CtlFileDirPcDir", False))
        End If
      End If

    Catch ex As Exception
      MsgBox(ex.ToString, vbCritical)
    End Try
  End Sub

  ''' <summary>
  ''' Same row selection as RunProgramCallDir without the dialog, so True here means that method
  ''' will find rows for baseDir.
  ''' </summary>
  Private Function HasProgramCallsDir(baseDir As String) As Boolean
    Try
      Dim dt = Me.DsCtlFileDir.Tables("Dirs")
      If dt.Rows.Count = 0 Then Return False
      If _dtT.Rows.Count = 0 Then Return False
      Dim rows = _dtT.Select("'" & Replace(baseDir, "'", "''") & "' like Dir")
      If rows.Count = 0 Then rows = _dtT.Select("'" & Replace(baseDir, "'", "''") & "' like DirSubDir")
      If rows.Count > 0 Then Return True
      Return False
    Catch ex As Exception
      Return False
    End Try
  End Function

  ''' <summary>
  ''' Same filter as RunProgramCallFile without the dialog, so True here means that method will
  ''' offer rows for strFile.
  ''' </summary>
  Private Function HasProgramCallsFile(strFile As String, strExt As String) As Boolean
    Try
      Dim dt = Me.DsCtlFileDir.Tables("Dirs")
      If dt.Rows.Count = 0 Then Return False
      strExt = strExt.Replace(".", "")
      Dim dir = Path.GetDirectoryName(strFile)
      Dim file = Path.GetFileName(strFile)
      If _dtT.Rows.Count = 0 Then Return False
      Dim rows = _dtT.Select("'" & Replace(dir, "'", "''") & "' like DirSubDir AND '" & Replace(file, "'", "''") & "' like Ext")
      If rows.Count > 0 Then Return True
      Return False
    Catch ex As Exception
      Return False
    End Try
  End Function

#Region " FileSystemWatcher "

#Region "FileSystemWatcher Job"

  Private WithEvents _dsCtlFileDirWithPlaceholder As JalleLia.DsCtlFileDir

  ''' <summary>
  ''' Each watcher event is logged through ErrorAdd as "&lt;kind&gt;:
  ''' &lt;ChangeType&gt;;&lt;path&gt;", applied to the file list and then reported with
  ''' FireRowUpdate. Created and Renamed pass the category of their watcher, Job here, while Deleted
  ''' needs only the path.
  ''' </summary>
  Private Sub _fwJob_Created(sender As Object, e As System.IO.FileSystemEventArgs) Handles _fwJob.Created
    ErrorAdd("Created: " & e.ChangeType.ToString & ";" & e.FullPath)
    FileSystemWatcherCreate(e.FullPath, EnumCamFileType.Job)
    FireRowUpdate(sender, e)
  End Sub

  Private Sub _fwJob_Deleted(sender As Object, e As System.IO.FileSystemEventArgs) Handles _fwJob.Deleted
    ErrorAdd("Deleted: " & e.ChangeType.ToString & ";" & e.FullPath)
    FileSystemWatcherDelete(e.FullPath)
    FireRowUpdate(sender, e)
  End Sub

  ''' <summary>
  ''' Reading the exception can itself fail, in which case the message of that failure is logged
  ''' instead.
  ''' </summary>
  Private Sub _fwJob_Error(sender As Object, e As System.IO.ErrorEventArgs) Handles _fwJob.Error
    Try
      ErrorAdd(e.GetException.Message)
    Catch ex As Exception
      ErrorAdd(ex.Message)
    End Try
  End Sub

  Private Sub _fwJob_Renamed(sender As Object, e As System.IO.RenamedEventArgs) Handles _fwJob.Renamed
    ErrorAdd("Renamed: " & e.ChangeType.ToString & ";" & e.FullPath)
    FileSystemWatcherRename(e.FullPath, e.OldFullPath, EnumCamFileType.Job)
    FireRowUpdate(sender, e)
  End Sub
#End Region

#Region "FileSystemWatcher Nc"
  ''' <summary>
  ''' Same sequence as the Job handlers, tagging created and renamed files as Nc.
  ''' </summary>
  Private Sub _fwNc_Created(sender As Object, e As System.IO.FileSystemEventArgs) Handles _fwNc.Created
    ErrorAdd("Created: " & e.ChangeType.ToString & ";" & e.FullPath)
    FileSystemWatcherCreate(e.FullPath, EnumCamFileType.Nc)
    FireRowUpdate(sender, e)
  End Sub

  Private Sub _fwNc_Deleted(sender As Object, e As System.IO.FileSystemEventArgs) Handles _fwNc.Deleted
    ErrorAdd("Deleted: " & e.ChangeType.ToString & ";" & e.FullPath)
    FileSystemWatcherDelete(e.FullPath)
    FireRowUpdate(sender, e)
  End Sub

  Private Sub _fwNc_Error(sender As Object, e As System.IO.ErrorEventArgs) Handles _fwNc.Error
    Try
      ErrorAdd(e.GetException.Message)
    Catch ex As Exception
      ErrorAdd(ex.Message)
    End Try
  End Sub

  Private Sub _fwNc_Renamed(sender As Object, e As System.IO.RenamedEventArgs) Handles _fwNc.Renamed
    ErrorAdd("Renamed: " & e.ChangeType.ToString & ";" & e.FullPath)
    FileSystemWatcherRename(e.FullPath, e.OldFullPath, EnumCamFileType.Nc)
    FireRowUpdate(sender, e)
  End Sub
#End Region

#Region "FileSystemWatcher Opt"
  ''' <summary>
  ''' Same sequence again, with Opt as the file category.
  ''' </summary>
  Private Sub _fwOpt_Created(sender As Object, e As System.IO.FileSystemEventArgs) Handles _fwOpt.Created
    ErrorAdd("Created: " & e.ChangeType.ToString & ";" & e.FullPath)
    FileSystemWatcherCreate(e.FullPath, EnumCamFileType.Opt)
    FireRowUpdate(sender, e)
  End Sub

  Private Sub _fwOpt_Deleted(sender As Object, e As System.IO.FileSystemEventArgs) Handles _fwOpt.Deleted
    ErrorAdd("Deleted: " & e.ChangeType.ToString & ";" & e.FullPath)
    FileSystemWatcherDelete(e.FullPath)
    FireRowUpdate(sender, e)
  End Sub

  Private Sub _fwOpt_Error(sender As Object, e As System.IO.ErrorEventArgs) Handles _fwOpt.Error
    Try
      ErrorAdd(e.GetException.Message)
    Catch ex As Exception
      ErrorAdd(ex.Message)
    End Try
  End Sub

  Private Sub _fwOpt_Renamed(sender As Object, e As System.IO.RenamedEventArgs) Handles _fwOpt.Renamed
    ErrorAdd("Renamed: " & e.ChangeType.ToString & ";" & e.FullPath)
    FileSystemWatcherRename(e.FullPath, e.OldFullPath, EnumCamFileType.Opt)
    FireRowUpdate(sender, e)
  End Sub
#End Region

#End Region

End Class
