Imports System.Data.Common
Imports System.IO
Imports System.Reflection
Imports Infragistics.Win.UltraWinToolbars
Imports Infragistics.Win.UltraWinTree

''' <summary>
''' The files pane (ctlFiles) of frmData_Prt as CAMMAN shows it for a record whose machine has a job
''' folder and a template: a program call on a folder of the pane makes the new file from the machine's
''' or the add-in's template, and a file copied to the clipboard is pasted into another folder of the record.
''' </summary>
Public Class FilesPaneTests

    Private Shared ReadOnly AppExe As String = Path.Combine(AppContext.BaseDirectory, "../../../../../bin/app/Camman.exe")
    Private Shared ReadOnly Flags As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance

    Private Shared Function PumpUntil(ByVal cond As Func(Of Boolean), ByVal ms As Integer) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew
        While Not cond() AndAlso sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return cond()
    End Function

    Private Shared Sub ToolClick(ByVal frm As Form, ByVal key As String)
        frm.GetType.GetMethod("UltraToolbarsManager1_ToolClick", Flags).
            Invoke(frm, New Object() {Nothing, New ToolClickEventArgs(New ButtonTool(key), Nothing)})
    End Sub

    ''' <summary>
    ''' CAMMAN started on the standard database with record FP1 of machine FP_M (job folder dir/job/FP1,
    ''' template dir/Part.job, program call: sh dir/prg.sh with the file), add-in FPAddin (*.txt, same
    ''' template and program), both offered for the job folder's subfolder CAM; frmData_Prt open on FP1
    ''' with its files pane showing strFile.
    ''' </summary>
    Private Shared Function OpenFilesPane(ByVal frm As Form, ByVal dir As String, ByVal strFile As String, ByRef tree As UltraTree) As Object
        Dim asm As Assembly = Assembly.LoadFrom(AppExe)
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Dim strAddins As String = Path.Combine(EvteVik.EvteVik.ComDocsAppDir(), "Addins.xml")
        Directory.CreateDirectory(EvteVik.EvteVik.ComDocsAppDir())
        Dim addins As XDocument = If(File.Exists(strAddins), XDocument.Load(strAddins), New XDocument(New XElement("AddIns")))
        addins.Root.Elements("AddIn").Where(Function(a) a.<Key>.Value = "FPAddin").Remove()
        addins.Root.Add(New XElement("AddIn", New XElement("Key", "FPAddin"), New XElement("Path", "/bin/sh"), New XElement("Show", 1),
                                     New XElement("Extensions", "txt"), New XElement("Template", Path.Combine(dir, "Part.job")),
                                     New XElement("Parameter", Path.Combine(dir, "prg.sh") & " $(FullFile)"), New XElement("WinStyle", 0), New XElement("CallMode", 0)))
        addins.Save(strAddins)
        File.WriteAllText(Path.Combine(EvteVik.EvteVik.ComDocsAppDir(), "CtlFileDir.xml"),
                          "<CtlFileDir><Dirs><Dir>$(DirJob)</Dir><SubDir>CAM</SubDir><Exes>FP_M;FPAddin</Exes></Dirs></CtlFileDir>")
        frm.Show()
        Assert.True(PumpUntil(Function() frm.Text.Contains(EvteVik.EvteVik.DbStd()), 60000), frm.Text)
        Using cnn As DbConnection = DbProviderFactories.GetFactory("System.Data.OleDb").CreateConnection
            cnn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & EvteVik.EvteVik.DbStd()
            cnn.Open()
            Dim cmd As DbCommand = cnn.CreateCommand
            cmd.CommandText = "DELETE FROM NCDATA WHERE Machine = 'FP_M'"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "DELETE FROM MACHINE WHERE Machine = 'FP_M'"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "INSERT INTO MACHINE (Machine, DirectoryType, PepsDirectory, PepsFileExtension, TemplateFile, PepsCall, NcDirectory) VALUES ('FP_M', 1, @p0, 'job', @p1, @p2, @p3)"
            For Each v As String In {Path.Combine(dir, "job"), Path.Combine(dir, "Part.job"), "/bin/sh " & Path.Combine(dir, "prg.sh") & " $(FullFileJob)", Path.Combine(dir, "nc")}
                Dim p As DbParameter = cmd.CreateParameter
                p.ParameterName = "@p" & cmd.Parameters.Count
                p.Value = v
                cmd.Parameters.Add(p)
            Next
            cmd.ExecuteNonQuery()
            cmd.Parameters.Clear()
            cmd.CommandText = "INSERT INTO NCDATA (Filename, Machine, DataType) VALUES ('FP1', 'FP_M', 0)"
            cmd.ExecuteNonQuery()
        End Using
        asm.GetType("Camman.clsGlobal").GetProperty("DsNcDataMachine").SetValue(Nothing, Nothing)
        ToolClick(frm, "ToolfrmDataPrt")
        Dim child As Form = Nothing
        Assert.True(PumpUntil(Function()
                                  child = frm.MdiChildren.FirstOrDefault(Function(f) f.Name = "frmData_Prt")
                                  Return child IsNot Nothing AndAlso child.Visible
                              End Function, 60000))
        CType(CObj(child).objUltraGrid, Infragistics.Win.UltraWinGrid.UltraGrid).DisplayLayout.Bands(0).ColumnFilters.ClearAllFilters()
        CObj(child).FilterRowApply(True)
        Assert.True(CObj(child).FilenameSet("FP1"))
        ToolClick(child, "ToolFiles")
        Dim ctl As Object = Nothing
        Dim t As UltraTree = Nothing
        Assert.True(PumpUntil(Function()
                                  ctl = child.GetType.GetProperty("_CtlFiles", Flags).GetValue(child)
                                  If ctl Is Nothing Then Return False
                                  t = CType(ctl.GetType.GetProperty("UltraTree1", Flags).GetValue(ctl), UltraTree)
                                  Return t.GetNodeByKey(strFile) IsNot Nothing
                              End Function, 30000))
        tree = t
        Return ctl
    End Function

    Private Shared Function NewDir() As String
        Dim dir As String = Path.Combine(Path.GetTempPath, "FilesPane_" & Guid.NewGuid.ToString("N"))
        Directory.CreateDirectory(Path.Combine(dir, "job", "FP1", "CAD"))
        File.WriteAllText(Path.Combine(dir, "job", "FP1", "FP1.job"), "JOB")
        File.WriteAllText(Path.Combine(dir, "Part.job"), "TEMPLATE")
        File.WriteAllText(Path.Combine(dir, "prg.sh"), "echo ""$1"" > """ & Path.Combine(dir, "started.txt") & """" & vbLf)
        Return dir
    End Function

    ''' <summary>The pane's program call on folder strDir, with row index chosen in its dialog (dlgCtlFileDirPcDir).</summary>
    Private Shared Sub ProgramCallDir(ByVal ctl As Object, ByVal strDir As String, ByVal index As Integer)
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   Dim dlg As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Name = "dlgCtlFileDirPcDir")
                                   If dlg Is Nothing Then Return
                                   t.Stop()
                                   CType(dlg.GetType.GetProperty("ComboBoxExe", Flags).GetValue(dlg), ComboBox).SelectedIndex = index
                                   CType(dlg.GetType.GetProperty("OK_Button", Flags).GetValue(dlg), Button).PerformClick()
                               End Sub
            t.Start()
            ctl.GetType.GetMethod("RunProgramCallDir", Flags).Invoke(ctl, {strDir})
        End Using
    End Sub

    <Fact>
    Public Sub ProgramCallOnAFolderMakesTheNewFileFromTheTemplateOfTheMachineOrAddinAndStartsItsProgram()
        Dim asm As Assembly = Assembly.LoadFrom(AppExe)
        Dim dir As String = NewDir()
        Dim strDir As String = Path.Combine(dir, "job", "FP1")
        Dim strStarted As String = Path.Combine(dir, "started.txt")
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            Dim tree As UltraTree = Nothing
            Dim ctl As Object = OpenFilesPane(frm, dir, strDir, tree)
            ' Row 0: machine FP_M (*.job), row 1: add-in FPAddin (*.txt).
            For Each strFile As String In {Path.Combine(strDir, "CAM", "FP1.job"), Path.Combine(strDir, "CAM", "FP1.txt")}
                File.Delete(strStarted)
                ProgramCallDir(ctl, strDir, If(strFile.EndsWith(".job"), 0, 1))
                Assert.Equal("TEMPLATE", File.ReadAllText(strFile))
                Assert.True(PumpUntil(Function() File.Exists(strStarted), 10000))
                Assert.Equal(strFile, File.ReadAllText(strStarted).Trim)
            Next
            frm.Close()
        End Using
    End Sub

    <Fact>
    Public Sub ClipboardCopyOfAFileOffersPasteOnAFolderAndPastesTheFileThere()
        Dim asm As Assembly = Assembly.LoadFrom(AppExe)
        Dim dir As String = NewDir()
        Dim strSrc As String = Path.Combine(dir, "job", "FP1", "FP1.job")
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            Dim tree As UltraTree = Nothing
            Dim ctl As Object = OpenFilesPane(frm, dir, strSrc, tree)
            tree.ActiveNode = tree.GetNodeByKey(strSrc)
            ctl.GetType.GetMethod("CopyToClipboard", Flags).Invoke(ctl, {False})
            Dim strDst As String = Path.Combine(dir, "job", "FP1", "CAD")
            tree.ActiveNode = tree.GetNodeByKey(strDst)
            ctl.GetType.GetMethod("UltraToolbarsManager_ToolsVisible", Flags).Invoke(ctl, Nothing)
            Dim tbm As UltraToolbarsManager = CType(ctl.GetType.GetProperty("UltraToolbarsManager1", Flags).GetValue(ctl), UltraToolbarsManager)
            Assert.True(tbm.Tools("ToolClipboardPaste").SharedProps.Visible)
            ctl.GetType.GetMethod("PasteFromClipboard", Flags).Invoke(ctl, Nothing)
            Assert.Equal("JOB", File.ReadAllText(Path.Combine(strDst, "FP1.job")))
            frm.Close()
        End Using
    End Sub

    ''' <summary>
    ''' OpenFilesPane with 042 beside the files pane: the standard database added to lstDcs in 042's settings dialog (Config → Plugins,
    ''' PluginProps) and switchOn (AllowDragFile) switched on there, the pane opened by its tool (View → DataSets) after the part window's
    ''' update timer, and the rows of FP1.job and FP1.txt (FP1's job folder) in its files grid selected by the user: a click on the
    ''' first row's selector, a Ctrl click on the second's (xdotool). Returns the first one's point; tree's node nc is FP1's NC folder.
    ''' </summary>
    Private Shared Function SelectDataSetsFiles(ByVal frm As Form, ByVal dir As String, ByVal switchOn As String, ByRef tree As UltraTree, ByRef nc As TreeNode) As Point
        File.WriteAllText(Path.Combine(dir, "job", "FP1", "FP1.txt"), "TXT")
        Directory.CreateDirectory(Path.Combine(dir, "nc", "FP1"))
        File.Delete(Path.Combine(EvteVik.EvteVik.ComDocsAppUserDir, "frmData_Prt_UltraDockManager1.xml"))
        AddHandler frm.Load, Sub() frm.Size = New Size(1200, 1000)
        DialogPluginsTests.AddDcsInPluginProps(frm, "PluginCtlDataSets", switchOn, EvteVik.EvteVik.DbStd())
        OpenFilesPane(frm, dir, Path.Combine(dir, "nc", "FP1"), tree)
        Dim child As Form = frm.MdiChildren.Single(Function(f) f.Name = "frmData_Prt")
        Dim timer As Timer = CType(child.GetType.GetProperty("TimerUpdate", Flags).GetValue(child), Timer)
        Assert.True(PumpUntil(Function() Not timer.Enabled, 10000))
        ToolClick(child, "PluginCtlDataSets")
        Dim grid As Infragistics.Win.UltraWinGrid.UltraGrid = Nothing
        Assert.True(PumpUntil(Function()
                                  grid = child.Controls.Find("UltraGrid2", True).OfType(Of Infragistics.Win.UltraWinGrid.UltraGrid).FirstOrDefault
                                  Return grid IsNot Nothing AndAlso grid.Rows.Count >= 2
                              End Function, 30000))
        ' (the databases that other tests put into lstDcs list the files again)
        Dim paths As List(Of String) = grid.Rows.Cast(Of Infragistics.Win.UltraWinGrid.UltraGridRow).Select(Function(r) CStr(r.Cells("Path").Value)).ToList
        Dim dgv As DataGridView = grid.Controls.OfType(Of DataGridView).First
        Dim pts = {"FP1.job", "FP1.txt"}.Select(Function(f) ScreenPoint(dgv, dgv.GetCellDisplayRectangle(-1, paths.IndexOf(Path.Combine(dir, "job", "FP1", f)), False))).ToArray
        XDo($"mousemove {pts(0).X} {pts(0).Y} click 1 sleep 0.5 keydown ctrl mousemove {pts(1).X} {pts(1).Y} click 1 keyup ctrl")
        nc = CType(tree, TreeView).Nodes.Find(Path.Combine(dir, "nc", "FP1"), True).Single
        Return pts(0)
    End Function

    ''' <summary>A point of rc (client coordinates of c) on the screen: its middle, at most 20 pixels from its left.</summary>
    Private Shared Function ScreenPoint(ByVal c As Control, ByVal rc As Rectangle) As Point
        Return c.PointToScreen(New Point(rc.X + Math.Min(rc.Width \ 2, 20), rc.Y + rc.Height \ 2))
    End Function

    ''' <summary>The user's input (xdotool), the message loop running meanwhile and half a second before and after.</summary>
    Private Shared Sub XDo(ByVal strCmd As String)
        PumpUntil(Function() False, 500)
        Using xdo As Process = Process.Start("xdotool", strCmd)
            PumpUntil(Function() xdo.HasExited, 20000)
        End Using
        PumpUntil(Function() False, 500)
    End Sub

    ''' <summary>xdotool's drag from p0 to p1: pressed, moved onto p1 in five steps, released.</summary>
    Private Shared Function XDrag(ByVal p0 As Point, ByVal p1 As Point) As String
        Return $"mousemove {p0.X} {p0.Y} mousedown 1 sleep 0.3 " & String.Join(" ", Enumerable.Range(1, 5).Select(Function(i) $"mousemove {p0.X + (p1.X - p0.X) * i \ 5} {p0.Y + (p1.Y - p0.Y) * i \ 5} sleep 0.2")) & " mouseup 1"
    End Function

    ''' <summary>The user drags the two selected rows of 042's files grid onto the NC folder of the files pane: they are copied there.</summary>
    <Fact>
    Public Sub DataSetsFilesDraggedOntoTheNcFolderAreCopiedThere()
        Dim dir As String = NewDir()
        Using frm As Form = CType(Activator.CreateInstance(Assembly.LoadFrom(AppExe).GetType("Camman.frmMdi")), Form), answer As Timer = XlsxListPluginsTests.AnswerMessageBox(DialogResult.OK)
            Dim tree As UltraTree = Nothing, nc As TreeNode = Nothing
            Dim p0 As Point = SelectDataSetsFiles(frm, dir, "AllowDragFile", tree, nc), p1 As Point = ScreenPoint(tree, nc.Bounds)
            ' The first row pressed and moved in steps onto the folder.
            XDo(XDrag(p0, p1))
            Assert.Equal("JOB", File.ReadAllText(Path.Combine(dir, "nc", "FP1", "FP1.job")))
            Assert.Equal("TXT", File.ReadAllText(Path.Combine(dir, "nc", "FP1", "FP1.txt")))
            frm.Close()
        End Using
    End Sub

    ''' <summary>
    ''' The user copies the two selected rows of 042's files grid (its menu's ClipboardCopy), right-clicks the NC folder of the files
    ''' pane and clicks ClipboardPaste in its menu: they are copied there.
    ''' </summary>
    <Fact>
    Public Sub DataSetsFilesCopiedToTheClipboardArePastedOnTheNcFolder()
        Dim dir As String = NewDir()
        Using frm As Form = CType(Activator.CreateInstance(Assembly.LoadFrom(AppExe).GetType("Camman.frmMdi")), Form), answer As Timer = XlsxListPluginsTests.AnswerMessageBox(DialogResult.OK)
            Dim tree As UltraTree = Nothing, nc As TreeNode = Nothing
            SelectDataSetsFiles(frm, dir, Nothing, tree, nc)
            PrilaTixTests.ClickTool(frm.MdiChildren.Single(Function(f) f.Name = "frmData_Prt").Controls.Find("PluginCtlDataSets", True).Single, "ToolClipboardCopy")
            Dim p0 As Point = ScreenPoint(tree, nc.Bounds)
            XDo($"mousemove {p0.X} {p0.Y} click 3")
            Dim menu As ContextMenuStrip = CType(tree, Control).ContextMenuStrip
            Dim paste As ToolStripItem = menu.Items.Cast(Of ToolStripItem).Single(Function(i) TypeOf i.Tag Is ToolBase AndAlso CType(i.Tag, ToolBase).Key = "ToolClipboardPaste")
            Dim p1 As Point = ScreenPoint(menu, paste.Bounds)
            XDo($"mousemove {p1.X} {p1.Y} click 1")
            Assert.Equal("JOB", File.ReadAllText(Path.Combine(dir, "nc", "FP1", "FP1.job")))
            Assert.Equal("TXT", File.ReadAllText(Path.Combine(dir, "nc", "FP1", "FP1.txt")))
            frm.Close()
        End Using
    End Sub

    ''' <summary>
    ''' The user clicks FP1.job in the files pane, then presses on FP1.txt and drags it onto the CAD folder in one motion: FP1.txt alone
    ''' is copied there. Then FP1.job Ctrl-clicked beside it, pressed and dragged onto the NC folder: both are copied there.
    ''' </summary>
    <Fact>
    Public Sub AFilePressedAndDraggedOntoAFolderIsCopiedThereAndASelectedOneDragsTheSelection()
        Dim dir As String = NewDir()
        Dim strDir As String = Path.Combine(dir, "job", "FP1")
        File.WriteAllText(Path.Combine(strDir, "FP1.txt"), "TXT")
        Directory.CreateDirectory(Path.Combine(dir, "nc", "FP1"))
        Using frm As Form = CType(Activator.CreateInstance(Assembly.LoadFrom(AppExe).GetType("Camman.frmMdi")), Form), answer As Timer = XlsxListPluginsTests.AnswerMessageBox(DialogResult.OK)
            AddHandler frm.Load, Sub() frm.Size = New Size(1200, 1000)
            Dim tree As UltraTree = Nothing
            OpenFilesPane(frm, dir, Path.Combine(dir, "nc", "FP1"), tree)
            ' (the pane's toolbar takes its second row after it is shown)
            PumpUntil(Function() False, 1000)
            Dim at = Function() {Path.Combine(strDir, "FP1.job"), Path.Combine(strDir, "FP1.txt"), Path.Combine(strDir, "CAD"), Path.Combine(dir, "nc", "FP1")}.
                Select(Function(k) ScreenPoint(tree, CType(tree, TreeView).Nodes.Find(k, True).Single.Bounds)).ToArray
            Dim pts As Point() = at()
            XDo($"mousemove {pts(0).X} {pts(0).Y} click 1")
            XDo(XDrag(pts(1), pts(2)))
            Assert.Equal("TXT", File.ReadAllText(Path.Combine(strDir, "CAD", "FP1.txt")))
            Assert.False(File.Exists(Path.Combine(strDir, "CAD", "FP1.job")))
            ' (the pane reads the folders again after the copy)
            Assert.True(PumpUntil(Function() tree.GetNodeByKey(Path.Combine(strDir, "CAD", "FP1.txt")) IsNot Nothing, 10000))
            pts = at()
            XDo($"mousemove {pts(1).X} {pts(1).Y} click 1 keydown ctrl mousemove {pts(0).X} {pts(0).Y} click 1 keyup ctrl")
            XDo(XDrag(pts(0), pts(3)))
            Assert.Equal("JOB", File.ReadAllText(Path.Combine(dir, "nc", "FP1", "FP1.job")))
            Assert.Equal("TXT", File.ReadAllText(Path.Combine(dir, "nc", "FP1", "FP1.txt")))
            frm.Close()
        End Using
    End Sub

    <Fact>
    Public Sub FilesFilterBoxTakesTheStripWidthAndItsTextFiltersTheTree()
        Dim dir As String = NewDir()
        Using frm As Form = CType(Activator.CreateInstance(Assembly.LoadFrom(AppExe).GetType("Camman.frmMdi")), Form)
            Dim tree As UltraTree = Nothing
            Dim ctl As Object = OpenFilesPane(frm, dir, Path.Combine(dir, "job", "FP1", "CAD"), tree)
            ctl.GetType.GetMethod("UltraToolbarsManager1_ToolClick", Flags).
                Invoke(ctl, New Object() {Nothing, New ToolClickEventArgs(New ButtonTool("ToolFilesFilter"), Nothing)})
            Dim filter As ToolStrip = CType(ctl.GetType.GetProperty("_CtlFilesFilter", Flags).GetValue(ctl), ToolStrip)
            Dim box As ToolStripTextBox = filter.Items.OfType(Of ToolStripTextBox).Single
            Application.DoEvents()
            ' Mono kept the hosted box at its default width in the middle of the stretched item.
            Assert.Equal(box.Width, box.TextBox.Width)
            Dim node As UltraTreeNode = tree.GetNodeByKey(Path.Combine(dir, "job", "FP1", "FP1.job"))
            box.TextBox.Text = "*.txt"
            CObj(filter).FilterApplyToTree()
            Assert.False(node.Visible)
            box.TextBox.Text = "*.job"
            CObj(filter).FilterApplyToTree()
            Assert.True(node.Visible)
            ' Emptied again: the pane keeps its filter for the part window's next opening (the other tests').
            box.TextBox.Text = ""
            CObj(filter).FilterApplyToTree()
            frm.Close()
        End Using
    End Sub
End Class
