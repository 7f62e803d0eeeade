Imports System.Data.Common
Imports System.IO
Imports System.Reflection
Imports Infragistics.Win.UltraWinToolbars

''' <summary>
''' The dialog plug-ins (PluginDll) as frmData runs them on its selected record: the host's own instance of the
''' plug-in, Main, Parent = the part window, CalledBy, then its form. The form is shown modeless and runs to its
''' end; the dialogs and message boxes it opens are answered from a timer, so none stays open.
''' </summary>
Public Class DialogPluginsTests

    Private Shared ReadOnly AppDir As String = Path.Combine(AppContext.BaseDirectory, "../../../../../bin/app")

    Private Shared Function PumpUntil(ByVal cond As Func(Of Boolean), ByVal ms As Integer) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew
        While Not cond() AndAlso sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return cond()
    End Function

    Private Shared Sub Sql(ByVal cnnStr As String, ByVal strSql As String, ParamArray values() As Object)
        Using cnn As DbConnection = DbProviderFactories.GetFactory("System.Data.OleDb").CreateConnection
            cnn.ConnectionString = cnnStr
            cnn.Open()
            Using cmd As DbCommand = cnn.CreateCommand()
                cmd.CommandText = strSql
                For i As Integer = 0 To values.Length - 1
                    Dim p As DbParameter = cmd.CreateParameter()
                    p.ParameterName = "@p" & i
                    p.Value = values(i)
                    cmd.Parameters.Add(p)
                Next
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Starts CAMMAN with the plug-in entry key shown in the part windows (the plug-in list, Plugins.xml) and opens
    ''' frmData_Prt on the standard database with the records of one machine (job folders in the temp folder), the first
    ''' one selected.
    ''' </summary>
    Private Shared Function OpenPartWindow(ByVal frm As Form, ByVal key As String, ByVal strMachine As String, ParamArray filenames() As String) As Object
        Dim asm As Assembly = Assembly.LoadFrom(Path.Combine(AppDir, "Camman.exe"))
        frm.Show()
        Assert.True(PumpUntil(Function() frm.Text.Contains(EvteVik.EvteVik.DbStd()), 60000), frm.Text)
        Dim cnnStr As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & EvteVik.EvteVik.DbStd()
        Sql(cnnStr, "DELETE FROM NCDATA WHERE Machine=@p0", strMachine)
        Sql(cnnStr, "DELETE FROM MACHINE WHERE Machine=@p0", strMachine)
        Sql(cnnStr, "INSERT INTO MACHINE (Machine, DirectoryType, PepsDirectory) VALUES (@p0, 1, @p1)", strMachine, Path.Combine(Path.GetTempPath, "DialogPluginsTests"))
        For Each strFilename As String In filenames
            Sql(cnnStr, "INSERT INTO NCDATA (Filename, Programnumber, Machine, DataType) VALUES (@p0, @p0, @p1, 0)", strFilename, strMachine)
        Next
        asm.GetType("Camman.clsGlobal").GetProperty("DsNcDataMachine").SetValue(Nothing, Nothing)
        Dim ds As DataSet = CType(Activator.CreateInstance(asm.GetType("Camman.clsDsPlugins")), DataSet)
        CObj(ds).DataLoad()
        ds.Tables("Plugin").Rows.Find(key)("Show") = 1
        ds.WriteXml(CStr(asm.GetType("Camman.clsGlobal").GetMethod("GetFilePlugins").Invoke(Nothing, Nothing)))
        frm.GetType.GetMethod("UltraToolbarsManager1_ToolClick", BindingFlags.NonPublic Or BindingFlags.Instance).
            Invoke(frm, New Object() {Nothing, New ToolClickEventArgs(New ButtonTool("ToolfrmDataPrt"), Nothing)})
        Dim child As Form = Nothing
        Assert.True(PumpUntil(Function()
                                  child = frm.MdiChildren.FirstOrDefault(Function(f) f.Name = "frmData_Prt")
                                  Return child IsNot Nothing AndAlso child.Visible
                              End Function, 60000))
        ' A row filter that an earlier run left on the part window is taken off.
        CType(CObj(child).objUltraGrid, Infragistics.Win.UltraWinGrid.UltraGrid).DisplayLayout.Bands(0).ColumnFilters.ClearAllFilters()
        CObj(child).FilterRowApply(True)
        CObj(child).FilenameSet(filenames(0))
        Assert.Equal(filenames(0), CStr(CObj(child).FilenameGet()))
        Return child
    End Function

    ''' <summary>
    ''' As frmData.PluginDllRun with the host's plug-in of key: Main, Parent, CalledBy, then its form, shown modeless
    ''' while answer handles each dialog or message box it opens; work is what the user does in the form. Returns once
    ''' the form is closed and the host has closed the plug-in.
    ''' </summary>
    Private Shared Sub RunPlugin(ByVal child As Object, ByVal key As String, ByVal answer As Action(Of Form), Optional ByVal work As Action(Of Form) = Nothing)
        Dim plugin As Object = child.pluginDllServices.PluginDllGet(key).Instance
        plugin.Main(New Object() {plugin.Parameters(key)("par")})
        plugin.Parent = child
        plugin.CalledBy = CStr(child.Name)
        Dim frmPlugin As Form = plugin.MainInterface
        Using t As New Timer With {.Interval = 200}
            AddHandler t.Tick, Sub()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(o) o.Modal).ToList
                                       answer(f)
                                   Next
                               End Sub
            t.Start()
            frmPlugin.Show()
            If work IsNot Nothing Then
                Assert.True(PumpUntil(Function() frmPlugin.Visible, 10000))
                work(frmPlugin)
            End If
            Assert.True(PumpUntil(Function() frmPlugin.IsDisposed OrElse Not frmPlugin.Visible, 120000))
        End Using
        child.pluginDllServices.PluginDllClose(key)
    End Sub

    <Fact>
    Public Sub PriteRenXReportReplacesAColumnOfTheSelectedRecords()
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Dim asm As Assembly = Assembly.LoadFrom(Path.Combine(AppDir, "Camman.exe"))
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            Dim key As String = "PluginDllPriteRenXReport_replace"
            Dim child As Object = OpenPartWindow(frm, key, "RPT", "RPT1", "RPT2", "RPT3")
            Dim grid As Infragistics.Win.UltraWinGrid.UltraGrid = child.objUltraGrid
            grid.Selected.Rows.Clear()
            For Each row As Infragistics.Win.UltraWinGrid.UltraGridRow In grid.Rows
                row.Selected = CStr(row.Cells("Filename").Value) <> "RPT3"
            Next

            ' In dlgReplace the user picks the column and types the new value.
            RunPlugin(child, key, Sub(f)
                                      If f.Name <> "dlgReplace" Then Return
                                      Dim cb As ComboBox = f.GetType.GetProperty("ComboBox1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
                                      cb.SelectedItem = cb.Items.Cast(Of Object).First(Function(i) CStr(i.Text) = "DataComment")
                                      CType(f.GetType.GetProperty("TextBox2", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), TextBox).Text = "replaced"
                                      CType(f.GetType.GetProperty("OK_Button", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), Button).PerformClick()
                                  End Sub)

            Dim dt As New DataTable
            Using cnn As DbConnection = DbProviderFactories.GetFactory("System.Data.OleDb").CreateConnection
                cnn.ConnectionString = CStr(child.dbDc.CnnStr)
                cnn.Open()
                Dim cmd As DbCommand = cnn.CreateCommand
                cmd.CommandText = "SELECT Filename, DataComment FROM NCDATA WHERE Machine='RPT' ORDER BY Filename"
                dt.Load(cmd.ExecuteReader)
            End Using
            Assert.Equal({"replaced", "replaced", ""}, dt.Rows.Cast(Of DataRow).Select(Function(r) If(IsDBNull(r("DataComment")), "", CStr(r("DataComment")))).ToArray)
            frm.Close()
        End Using
    End Sub
    <Fact>
    Public Sub CadConverterWritesTheFormatsCheckedForTheRecordsFileThroughTheCadSystem()
        CadConverterWritesTheRecordsFileAsStl("PluginDllCadConverter_Solidworks")
    End Sub
    <Fact>
    Public Sub CadConverterWritesTheRecordsFileThroughARegisteredInventor()
        ' An Inventor install as its setup registers it: the program folder under the version's key.
        Dim regBase As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
        Using reg As Microsoft.Win32.RegistryKey = regBase.CreateSubKey("Software\Autodesk\Inventor\RegistryVersion28.0")
            reg.SetValue("InventorLocation", Path.Combine(Path.GetTempPath, "DialogPluginsTests", "Inventor", "Bin"))
        End Using
        Try
            CadConverterWritesTheRecordsFileAsStl("PluginDllCadConverter_Inventor")
        Finally
            regBase.DeleteSubKeyTree("Software\Autodesk")
        End Try
    End Sub
    ''' <summary>
    ''' The CAD converter of key on the record's model file, selected in the part window's file pane: "stl" ticked, OK.
    ''' A message box is closed, and so is the converter if it stays open.
    ''' </summary>
    Private Shared Sub CadConverterWritesTheRecordsFileAsStl(ByVal key As String)
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Dim asm As Assembly = Assembly.LoadFrom(Path.Combine(AppDir, "Camman.exe"))
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            Dim child As Object = OpenPartWindow(frm, key, "CAD", "CAD1")
            ' The record's model file, selected in the part window's file pane.
            Dim strDir As String = CStr(child.objCamData.DirJob)
            Directory.CreateDirectory(strDir)
            Dim strSrc As String = Path.Combine(strDir, "CAD1.stp")
            File.WriteAllText(strSrc, "ISO-10303-21;")
            Dim strDst As String = Path.ChangeExtension(strSrc, ".stl")
            If File.Exists(strDst) Then File.Delete(strDst)
            ' The pane in its list view (the tree's keys don't name the files here), the file's item active.
            child.GetType.GetMethod("UltraToolbarsManager1_ToolClick", BindingFlags.NonPublic Or BindingFlags.Instance).
                Invoke(child, New Object() {Nothing, New ToolClickEventArgs(New ButtonTool("ToolFiles"), Nothing)})
            Dim ctlFiles As Object = Nothing
            Assert.True(PumpUntil(Function()
                                      ctlFiles = child.GetType.GetProperty("_CtlFiles", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(child)
                                      Return ctlFiles IsNot Nothing
                                  End Function, 10000))
            ctlFiles.ViewMode = 1
            child.FilenameSet("CAD1")
            Dim lv As Infragistics.Win.UltraWinListView.UltraListView = ctlFiles.GetType.GetProperty("UltraListView1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(ctlFiles)
            Dim item As Infragistics.Win.UltraWinListView.UltraListViewItem = Nothing
            Assert.True(PumpUntil(Function()
                                      item = lv.Items.Cast(Of Infragistics.Win.UltraWinListView.UltraListViewItem).FirstOrDefault(Function(i) i.SubItems.Exists("Path") AndAlso CStr(i.SubItems("Path").Value) = strSrc)
                                      Return item IsNot Nothing
                                  End Function, 10000))
            lv.ActiveItem = item
            Assert.Equal(strSrc, CStr(child.ctlFilesActiveFile()))

            RunPlugin(child, key, Sub(f) If f.GetType.Name.Contains("MessageBox") Then f.Close(),
                      Sub(f)
                          Dim lst As CheckedListBox = f.Controls.OfType(Of CheckedListBox).First
                          lst.SetItemChecked(lst.Items.IndexOf("stl"), True)
                          f.AcceptButton.PerformClick()
                          If Not f.IsDisposed Then f.Close()
                      End Sub)

            Assert.Equal("ISO-10303-21;", File.ReadAllText(strDst))
            frm.Close()
        End Using
    End Sub
    <Fact>
    Public Sub MastercamStopsAtItsLicenceCheckWithoutALicence()
        ' A Mastercam install as its setup writes it: program and shared folder in the registry, the shared
        ' folder with its report folders.
        Dim strShared As String = Path.Combine(Path.GetTempPath, "DialogPluginsTests", "Mastercam")
        Directory.CreateDirectory(Path.Combine(strShared, "common", "reports", "XML"))
        Directory.CreateDirectory(Path.Combine(strShared, "common", "reports", "SST"))
        Dim regBase As Microsoft.Win32.RegistryKey = Microsoft.Win32.RegistryKey.OpenBaseKey(Microsoft.Win32.RegistryHive.LocalMachine, Microsoft.Win32.RegistryView.Registry64)
        Using reg As Microsoft.Win32.RegistryKey = regBase.CreateSubKey("Software\CNC Software, Inc.\Mastercam 2024")
            reg.SetValue("Directory", strShared)
            reg.SetValue("SharedDir", strShared)
        End Using
        Try
            System.Data.OleDb.Sqlite.AccessFactory.Register()
            Dim asm As Assembly = Assembly.LoadFrom(Path.Combine(AppDir, "Camman.exe"))
            Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
                Dim key As String = "PluginDllMastercam_main"
                Dim child As Object = OpenPartWindow(frm, key, "MC", "MC1")
                ' The operator self-check choices, as a layout gives column Integer02 its value list.
                Dim vl As New Infragistics.Win.ValueList
                vl.ValueListItems.Add(1, "1 - i.O.")
                vl.ValueListItems.Add(2, "2 - n.i.O.")
                CType(child.objUltraGrid, Infragistics.Win.UltraWinGrid.UltraGrid).DisplayLayout.Bands(0).Columns("Integer02").ValueList = vl
                Dim strStatus As String = Nothing
                Dim bolOk As Boolean = True
                ' No licence: the licence check's message is closed, and the form keeps OK off.
                RunPlugin(child, key, Sub(f) If f.GetType.Name.Contains("MessageBox") Then f.Close(),
                          Sub(f)
                              Dim ok As Button = f.GetType.GetProperty("OK_Button", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)
                              PumpUntil(Function() Not ok.Enabled, 20000)
                              bolOk = ok.Enabled
                              strStatus = CType(f.GetType.GetProperty("ToolStripStatusLabel1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), ToolStripStatusLabel).Text
                              CType(f.GetType.GetProperty("Cancel_Button", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), Button).PerformClick()
                          End Sub)
                Assert.False(bolOk)
                Assert.Equal("Lizenz ist abgelaufen!", strStatus)
                frm.Close()
            End Using
        Finally
            regBase.DeleteSubKeyTree("Software\CNC Software, Inc.")
        End Try
    End Sub
    Friend Shared Function Descendants(ByVal c As Control) As IEnumerable(Of Control)
        Return c.Controls.Cast(Of Control).SelectMany(Function(x) {x}.Concat(Descendants(x)))
    End Function

    ''' <summary>
    ''' CAMMAN started, Config → Plugins, the row of key, PluginProps: in the plug-in's settings dialog the user selects lstDcs, opens it ("...")
    ''' and adds the connection of each database file (Add, BrariTroDlg, OK), double-clicks the row of the setting switchOn
    ''' where one is named (a tool's False becomes True), then closes the dialog and the Plugins window.
    ''' The user's steps are taken from a timer, one a tick; other boxes (the question to save the plug-in list) are closed.
    ''' </summary>
    Friend Shared Sub AddDcsInPluginProps(ByVal frm As Form, ByVal key As String, ByVal switchOn As String, ParamArray dbFiles() As String)
        Dim toolClick As Action(Of Form, String) = Sub(f, k) f.GetType.GetMethod("UltraToolbarsManager1_ToolClick", BindingFlags.NonPublic Or BindingFlags.Instance).
            Invoke(f, New Object() {Nothing, New ToolClickEventArgs(New ButtonTool(k), Nothing)})
        frm.Show()
        Assert.True(PumpUntil(Function() frm.Text.Contains(EvteVik.EvteVik.DbStd()), 60000), frm.Text)
        toolClick(frm, "ToolPlugins")
        Dim plugins As Form = frm.MdiChildren.Single(Function(f) f.Name = "frmPlugins")
        Dim grid As Infragistics.Win.UltraWinGrid.UltraGrid = plugins.GetType.GetProperty("UltraGrid1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(plugins)
        grid.ActiveRow = grid.Rows.Cast(Of Infragistics.Win.UltraWinGrid.UltraGridRow).Single(Function(r) CStr(r.Cells("Key").Value) = key)
        Dim steps As Integer = 0, added As Integer = 0
        Using t As New Timer With {.Interval = 300}
            AddHandler t.Tick, Sub()
                                   Dim f As Form = Application.OpenForms.Cast(Of Form).LastOrDefault(Function(o) o.Modal)
                                   Dim click As Action(Of Func(Of Button, Boolean)) = Sub(match)
                                                                                          Dim btn As Button = Descendants(f).OfType(Of Button).FirstOrDefault(match)
                                                                                          If btn Is Nothing Then f.Close() Else f.BeginInvoke(New MethodInvoker(AddressOf btn.PerformClick))
                                                                                      End Sub
                                   Dim pg As PropertyGrid = If(f Is Nothing, Nothing, Descendants(f).OfType(Of PropertyGrid).FirstOrDefault)
                                   If f Is Nothing Then
                                   ElseIf f.GetType.Name.EndsWith("CollectionForm") Then
                                       added += 1 : click(Function(b) b.Text = If(added <= dbFiles.Length, "Add", "OK"))
                                   ElseIf f.GetType.Name = "BrariTroDlg" Then
                                       For Each nv In {({"_txtDataSource", "MicrosoftAccess"}), ({"_cboDataProvider", "System.Data.OleDb"}), ({"_txtCnnStr", "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & dbFiles(added - 1)})}
                                           CType(f.GetType.GetField(nv(0), BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), Control).Text = nv(1)
                                       Next
                                       f.AcceptButton.PerformClick()
                                   ElseIf pg IsNot Nothing AndAlso (steps = 0 OrElse steps = 2 AndAlso switchOn IsNot Nothing) Then
                                       ' The user clicks the row of lstDcs or of switchOn (in its category or, sorted by name, at the top level).
                                       Dim root As GridItem = pg.SelectedGridItem
                                       While root.Parent IsNot Nothing : root = root.Parent : End While
                                       pg.SelectedGridItem = root.GridItems.Cast(Of GridItem).SelectMany(Function(c) {c}.Concat(c.GridItems.Cast(Of GridItem))).
                                           First(Function(i) i.PropertyDescriptor IsNot Nothing AndAlso i.PropertyDescriptor.Name = If(steps = 0, "lstDcs", switchOn))
                                       If steps = 2 Then
                                           ' and double-clicks its name, in the line of its value box
                                           Dim view As Control = Descendants(pg).First(Function(c) c.GetType.Name = "PropertyGridView")
                                           Dim pt As Point = view.PointToScreen(New Point(20, view.Controls.Cast(Of Control).First(Function(c) c.Visible).Top + 5))
                                           Process.Start("xdotool", $"mousemove {pt.X} {pt.Y} click --repeat 2 1").WaitForExit()
                                       End If
                                       steps += 1
                                   ElseIf pg IsNot Nothing AndAlso steps = 1 Then
                                       ' The "..." of lstDcs, the selected row, lies inside the dialog (a dialog without it is closed).
                                       steps = 2 : click(Function(b) b.Visible AndAlso f.ClientRectangle.Contains(f.RectangleToClient(b.RectangleToScreen(b.ClientRectangle))))
                                   Else
                                       f.Close()
                                   End If
                               End Sub
            t.Start()
            toolClick(plugins, "ToolPluginProps")
            plugins.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Config → Plugins, 008's row, PluginProps: in its settings dialog the user adds the connection of a second database to
    ''' lstDcs (a copy of the standard one, its record on another machine) and closes; 008's report then lists that database's
    ''' record.
    ''' </summary>
    <Fact>
    Public Sub PluginsWindowOpensTheSettingsDialogOfItsSelectedPlugin()
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Using frm As Form = CType(Activator.CreateInstance(Assembly.LoadFrom(Path.Combine(AppDir, "Camman.exe")).GetType("Camman.frmMdi")), Form)
            Dim key As String = "PluginDllPriteRenXReport_main"
            Dim child As Object = OpenPartWindow(frm, key, "XRP", "XRP1")
            Dim second As String = Path.Combine(Path.GetTempPath, "DialogPluginsTests2.accdb")
            File.Copy(EvteVik.EvteVik.DbStd(), second, True)
            Sql("Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & second, "UPDATE NCDATA SET Machine='XRP2' WHERE Filename='XRP1'")
            File.Delete(Path.Combine(EvteVik.EvteVik.TmpDir, "Report.txt"))
            AddDcsInPluginProps(frm, key, Nothing, second)
            ' The report's message boxes are closed.
            RunPlugin(child, key, Sub(f) f.Close())
            Assert.Contains("XRP2", File.ReadAllText(Path.Combine(EvteVik.EvteVik.TmpDir, "Report.txt")))
            frm.Close()
        End Using
    End Sub

End Class
