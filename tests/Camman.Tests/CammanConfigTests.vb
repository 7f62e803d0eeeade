Imports System.IO
Imports System.Reflection
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars

''' <summary>
''' CAMMAN's configuration: the all-users settings of the settings dialog (Camman.exe, loaded from the
''' app folder as in CammanStartTests), the add-in and plug-in windows and CammanMaintenance's backup of the settings and layouts.
''' </summary>
Public Class CammanConfigTests

    <Fact>
    Public Sub AllUsersSettingsSaveThenLoadKeepsChangedValueAndDcXml()
        Dim asm As Assembly = Assembly.LoadFrom(Path.Combine(AppContext.BaseDirectory, "../../../../../bin/app/Camman.exe"))
        Dim strFile As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString & ".xml")
        Try
            Dim st As New MelneNorSettings.MelneNorSettings(strFile)
            st("DcXml") = "Dc.xml"
            Dim objSettings As Object = Activator.CreateInstance(asm.GetType("Camman.clsPGAllUsersSettings"), st)
            objSettings.DataFileInfoEn = 1250
            Assert.True(objSettings.HasChanges())
            objSettings.SaveSettings()

            Dim objLoaded As Object = Activator.CreateInstance(asm.GetType("Camman.clsPGAllUsersSettings"), New MelneNorSettings.MelneNorSettings(strFile))
            Assert.Equal(1250, CInt(objLoaded.DataFileInfoEn))
            Assert.Equal("Dc.xml", CStr(objLoaded.DcXml))
        Finally
            File.Delete(strFile)
        End Try
    End Sub

    ''' <summary>Lets the message loop run until cond holds or the time is up.</summary>
    Private Shared Function PumpUntil(ByVal cond As Func(Of Boolean), ByVal ms As Integer) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew
        While Not cond() AndAlso sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return cond()
    End Function

    Private Shared Sub ToolClick(ByVal frm As Form, ByVal key As String)
        frm.GetType.GetMethod("UltraToolbarsManager1_ToolClick", BindingFlags.NonPublic Or BindingFlags.Instance).
            Invoke(frm, New Object() {Nothing, New ToolClickEventArgs(New ButtonTool(key), Nothing)})
    End Sub

    ''' <summary>
    ''' Config → Addins as CAMMAN opens it: Save with nothing changed asks nothing (the grid's cell edit, ended
    ''' unchanged when the window was activated, marked its row changed); a typed caption is asked about and saved;
    ''' closing with an edit asks too, and Cancel keeps the window and the edit.
    ''' </summary>
    <Fact>
    Public Sub AddinsWindowAsksToSaveOnlyAnEdit()
        Dim asm As Assembly = Assembly.LoadFrom(Path.Combine(AppContext.BaseDirectory, "../../../../../bin/app/Camman.exe"))
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            frm.Show()
            Assert.True(PumpUntil(Function() frm.Text.Contains(EvteVik.EvteVik.DbStd()), 60000), frm.Text)
            ToolClick(frm, "ToolAddins")
            Dim child As Form = Nothing
            Assert.True(PumpUntil(Function()
                                      child = frm.MdiChildren.FirstOrDefault(Function(f) f.Name = "frmAddins")
                                      Return child IsNot Nothing AndAlso child.Visible
                                  End Function, 60000))
            Dim asked As Integer = 0
            Dim answer As DialogResult = DialogResult.Yes
            Using t As New Timer With {.Interval = 200}
                AddHandler t.Tick, Sub()
                                       For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(o) o.Modal).ToList
                                           asked += 1
                                           f.DialogResult = answer
                                       Next
                                   End Sub
                t.Start()
                ToolClick(child, "ToolSave")
                Assert.Equal(0, asked)

                Dim grid As UltraGrid = CType(child.Controls.Find("UltraGrid1", True)(0), UltraGrid)
                grid.ActiveCell = grid.Rows(0).Cells("Caption")
                grid.PerformAction(UltraGridAction.EnterEditMode)
                grid.ActiveCell.EditorResolved.Value = "Addin CT"
                ToolClick(child, "ToolSave")
                Assert.Equal(1, asked)
                Assert.Contains("<Caption>Addin CT</Caption>", File.ReadAllText(Path.Combine(EvteVik.EvteVik.ComDocsAppDir(), "Addins.xml")))

                ' Closing with an edit asks too; Cancel keeps the window and its edit.
                grid.ActiveCell = grid.Rows(0).Cells("Caption")
                grid.PerformAction(UltraGridAction.EnterEditMode)
                grid.ActiveCell.EditorResolved.Value = "Addin CT2"
                answer = DialogResult.Cancel
                child.Close()
                Assert.Equal(2, asked)
                Assert.False(child.IsDisposed)
                answer = DialogResult.Yes
                ToolClick(child, "ToolSave")
            End Using
            Assert.Contains("<Caption>Addin CT2</Caption>", File.ReadAllText(Path.Combine(EvteVik.EvteVik.ComDocsAppDir(), "Addins.xml")))
            frm.Close()
        End Using
    End Sub

    ''' <summary>CAMMAN started and Config → Plugins clicked in its menu: the Plugins window's PluginProps tool is merged into the menu.</summary>
    Private Shared Function StartWithPluginsWindow() As Form
        Dim frm As Form = StartCamman()
        PrilaTixTests.ClickTool(frm, "ToolPlugins")
        Assert.True(PumpUntil(Function() PrilaTixTests.FindTool(frm, "ToolPluginProps") IsNot Nothing, 10000), "merged")
        Return frm
    End Function

    ''' <summary>CAMMAN started from the app folder, its standard database open.</summary>
    Private Shared Function StartCamman() As Form
        Dim asm As Assembly = Assembly.LoadFrom(Path.Combine(AppContext.BaseDirectory, "../../../../../bin/app/Camman.exe"))
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Dim frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
        frm.Show()
        Assert.True(PumpUntil(Function() frm.Text.Contains(EvteVik.EvteVik.DbStd()), 60000), frm.Text)
        Return frm
    End Function

    ''' <summary>The tab of CAMMAN's main menu.</summary>
    Private Shared Function MenuTab(frm As Form, key As String) As ToolStripMenuItem
        Return CType(frm.Controls.OfType(Of UltraToolbarsDockArea).SelectMany(Function(a) a.Controls.OfType(Of MenuStrip)).Single.Items(key), ToolStripMenuItem)
    End Function

    ''' <summary>The user's click (xdotool) on the item's middle, or on its right end (a split button's arrow).</summary>
    Private Shared Sub XClick(it As ToolStripItem, Optional bolRight As Boolean = False)
        Dim pt As Point = it.Owner.PointToScreen(New Point(If(bolRight, it.Bounds.Right - 4, it.Bounds.X + it.Bounds.Width \ 2), it.Bounds.Y + it.Bounds.Height \ 2))
        Process.Start("xdotool", $"mousemove {pt.X} {pt.Y} click 1")
    End Sub

    ''' <summary>Whether the item's drop-down is shown; it is closed then, so the next test's first menu click finds no menu open.</summary>
    Private Shared Function ShownThenHidden(it As ToolStripDropDownItem) As Boolean
        ShownThenHidden = it.DropDown.Visible
        it.HideDropDown()
    End Function

    ''' <summary>The steps, one every 1.5 s, in the program's message loop (Application.Run), which ends after the last.</summary>
    Private Shared Sub RunSteps(ParamArray steps() As Action)
        Dim ctx As New ApplicationContext
        Dim intStep As Integer = 0
        Using tmr As New Timer With {.Interval = 1500}
            AddHandler tmr.Tick, Sub()
                                     steps(intStep)()
                                     intStep += 1
                                     If intStep = steps.Length Then ctx.ExitThread()
                                 End Sub
            tmr.Start()
            Application.Run(ctx)
        End Using
    End Sub

    ''' <summary>
    ''' Config → Plugins, clicked in CAMMAN's menu, merges the Plugins window's PluginProps tool into the menu; it goes when the window closes.
    ''' </summary>
    <Fact>
    Public Sub PluginsWindowsToolLeavesTheMenuWithTheWindow()
        Using frm As Form = StartWithPluginsWindow()
            frm.MdiChildren.Single(Function(f) f.Name = "frmPlugins").Close()
            Assert.True(PumpUntil(Function() PrilaTixTests.FindTool(frm, "ToolPluginProps") Is Nothing, 10000))
            frm.Close()
        End Using
    End Sub

    <Fact>
    Public Sub MenuLeftWithEscapeStaysUsableWhenTheWindowCloses()
        Using frm As Form = StartWithPluginsWindow()
            ' In the program's message loop the user clicks File (xdotool) and leaves it with Escape, the Plugins window
            ' closes, the user clicks Config: its menu drops down.
            Dim bolShown As Boolean = False
            RunSteps(Sub() XClick(MenuTab(frm, "RibbonTabFile")),
                     Sub() Process.Start("xdotool", "key Escape"),
                     Sub() frm.MdiChildren.Single(Function(f) f.Name = "frmPlugins").Close(),
                     Sub() XClick(MenuTab(frm, "RibbonTabConfig")),
                     Sub() bolShown = ShownThenHidden(MenuTab(frm, "RibbonTabConfig")))
            Assert.True(bolShown)
            frm.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Config → Settings: the user opens the drop-down of the grid's filter split button, leaves it with Escape, the dialog
    ''' closes, the user clicks Config: its menu drops down.
    ''' </summary>
    <Fact>
    Public Sub SettingsFilterLeftWithEscapeLeavesTheMenuUsable()
        Using frm As Form = StartCamman()
            Dim dlg As Form = Nothing
            Dim split = Function() CType(dlg.Controls.Find("GalsaRen1", False)(0).Controls.OfType(Of ToolStrip).Single.Items("ToolStripSplitButton1"), ToolStripSplitButton)
            Dim bolOpen As Boolean = False, bolShown As Boolean = False
            RunSteps(Sub() XClick(MenuTab(frm, "RibbonTabConfig")),
                     Sub() XClick(PrilaTixTests.FindTool(frm, "ToolSettings")),
                     Sub()
                         dlg = Application.OpenForms("dlgSettings")
                         XClick(split(), True)
                     End Sub,
                     Sub()
                         bolOpen = split().DropDown.Visible
                         Process.Start("xdotool", "key Escape")
                     End Sub,
                     Sub() dlg.Close(),
                     Sub() XClick(MenuTab(frm, "RibbonTabConfig")),
                     Sub() bolShown = ShownThenHidden(MenuTab(frm, "RibbonTabConfig")))
            Assert.True(bolOpen)
            Assert.True(bolShown)
            frm.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Config → Plugins, 018's row, PluginProps: "Dcam" typed into the settings' filter box leaves the Dcam settings and not
    ''' Inventor's; the box emptied shows Inventor's again.
    ''' </summary>
    <Fact>
    Public Sub PluginPropsFilterBoxFiltersTheSettings()
        Using frm As Form = StartWithPluginsWindow()
            Dim plugins As Form = frm.MdiChildren.Single(Function(f) f.Name = "frmPlugins")
            Dim grid As UltraGrid = plugins.GetType.GetProperty("UltraGrid1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(plugins)
            grid.ActiveRow = grid.Rows.Cast(Of UltraGridRow).Single(Function(r) CStr(r.Cells("Key").Value) = "PluginDllCadConverter_Solidworks")
            Dim pg As PropertyGrid = Nothing
            Dim shown = Function()
                            Dim gi As GridItem = pg.SelectedGridItem
                            While gi.Parent IsNot Nothing : gi = gi.Parent : End While
                            Return gi.GridItems.Cast(Of GridItem).SelectMany(Function(c) c.GridItems.Cast(Of GridItem)).Select(Function(i) i.Label).ToArray
                        End Function
            Dim strFiltered As String() = Nothing, strAll As String() = Nothing
            RunSteps(Sub() XClick(MenuTab(frm, "RibbonTabTool")),
                     Sub() XClick(PrilaTixTests.FindTool(frm, "ToolPluginProps")),
                     Sub()
                         pg = Application.OpenForms.Cast(Of Form).Single(Function(f) f.Modal).Controls.OfType(Of PropertyGrid).Single
                         XClick(pg.Controls.OfType(Of ToolStrip).Single.Items("tstbFilterText"))
                     End Sub,
                     Sub() Process.Start("xdotool", "type Dcam"),
                     Sub()
                         strFiltered = shown()
                         Process.Start("xdotool", "key ctrl+a BackSpace")
                     End Sub,
                     Sub()
                         strAll = shown()
                         pg.FindForm.Close()
                     End Sub,
                     Sub() plugins.Close())
            Assert.Contains("DcamArgs", strFiltered)
            Assert.DoesNotContain("IvArgs", strFiltered)
            Assert.Contains("IvArgs", strAll)
            frm.Close()
        End Using
    End Sub

    <Fact>
    Public Sub MaintenanceSaveThenRestoreBringsBackSettingsFile()
        ' dlgStLaySave refuses when the CAMMAN program is not beside it.
        Dim strCammanFile As String = Path.Combine(EvteVik.EvteVik.AppDir(), "Camman.exe")
        Dim bolCammanFile As Boolean = Not File.Exists(strCammanFile)
        Dim strFile As String = Path.Combine(EvteVik.EvteVik.ComDocsAppDir(), "CammanConfigTests.xml")
        Dim strDir As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString)
        Try
            If bolCammanFile Then File.WriteAllText(strCammanFile, "")
            File.WriteAllText(strFile, "<Settings />")
            Using dlg As New CammanMaintenance.dlgStLaySave
                dlg.Show()
                Dim tbSource As Control = dlg.Controls.Find("TextBox1", True)(0)
                Assert.True(PumpUntil(Function() tbSource.Text.Length > 0, 10000))
                dlg.Controls.Find("TextBox2", True)(0).Text = strDir
                dlg.Controls.Find("TextBox3", True)(0).Text = "save"
                CType(dlg.Controls.Find("OK_Button", True)(0), Button).PerformClick()
                Assert.Equal(DialogResult.OK, dlg.DialogResult)
            End Using
            File.Delete(strFile)

            CammanMaintenance.clsGlobal.RestoreZip(Path.Combine(strDir, "save.zip"))
            Assert.Equal("<Settings />", File.ReadAllText(strFile))
        Finally
            If bolCammanFile Then File.Delete(strCammanFile)
            File.Delete(strFile)
            If Directory.Exists(strDir) Then Directory.Delete(strDir, True)
        End Try
    End Sub

    <Fact>
    Public Sub MaintenanceSeesStartedCammanUntilItEnds()
        ' CAMMAN started in its folder as the README says; under Mono its process is named after mono.
        Dim strAppDir As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../../bin/app"))
        Dim strCammanFile As String = Path.Combine(strAppDir, "Camman.exe")
        Using p As Process = Process.Start(New ProcessStartInfo("mono", "Camman.exe") With {.UseShellExecute = False, .WorkingDirectory = strAppDir})
            Try
                Assert.True(CammanMaintenance.clsGlobal.CammanIsRunning(strCammanFile))
                Task.Delay(2000).ContinueWith(Sub(t) p.Kill())
                Assert.False(CammanMaintenance.clsGlobal.CammanIsRunning(strCammanFile))
            Finally
                If Not p.HasExited Then p.Kill()
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub MaintenanceWaitsOnWhenAnotherCammanEnds()
        ' Two CAMMANs of the folder; the one listed later (the higher process id) ends while the first is waited for.
        Dim strAppDir As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../../bin/app"))
        Dim strCammanFile As String = Path.Combine(strAppDir, "Camman.exe")
        Dim ps As Process() = Enumerable.Range(0, 2).Select(Function(i) Process.Start(New ProcessStartInfo("mono", "Camman.exe") With {.UseShellExecute = False, .WorkingDirectory = strAppDir})).OrderBy(Function(p) p.Id).ToArray
        Try
            Task.Delay(2000).ContinueWith(Sub(t) ps(1).Kill())
            Task.Delay(4000).ContinueWith(Sub(t) ps(0).Kill())
            Assert.False(CammanMaintenance.clsGlobal.CammanIsRunning(strCammanFile))
        Finally
            For Each p As Process In ps.Where(Function(o) Not o.HasExited)
                p.Kill()
            Next
        End Try
    End Sub

    <Fact>
    Public Sub PepsCamStatusOfTheDataWindowsLoadTasksWritesCammanCfgAtOnce()
        ' ToolDbDataLoad loads every data window in a task of its own, each setting the status; a failed registry or
        ' camman.cfg write ends in a message box on its task, which hung the load.
        Dim asm As Assembly = Assembly.LoadFrom(Path.Combine(AppContext.BaseDirectory, "../../../../../bin/app/Camman.exe"))
        Dim mi As MethodInfo = asm.GetType("Camman.clsPeps").GetMethod("SetPepsCamStatus")
        Dim tasks As Task() = Enumerable.Range(0, 6).Select(Function(i) Task.Run(Sub() mi.Invoke(Nothing, New Object() {True, Nothing}))).ToArray
        Assert.True(Task.WaitAll(tasks, 30000))
        Assert.Contains("DbNameCurrent=", File.ReadAllText(Path.Combine(EvteVik.EvteVik.ComDocsAppDir(), "camman.cfg")))
    End Sub
End Class
