Imports System.Data.Common
Imports System.IO
Imports System.Reflection

''' <summary>
''' The data panes (PluginCtl plug-ins) as CAMMAN loads them: its PluginCtlServices creates
''' "&lt;file&gt;.Plugin" from the plug-in's dll in the app folder, the pane is shown, Init and LoadLayout
''' are called on it, then the record's file or data is handed to it.
''' </summary>
Public Class DataPanesTests

    Private Shared ReadOnly AppDir As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../../bin/app"))

    ''' <summary>The plug-in created by the host's PluginCtlServices, its pane shown in a form as frmData shows it.</summary>
    Private Shared Function LoadPane(ByVal key As String, ByVal frm As Form) As PluginIface.PluginCtlIface.IPlugin
        Dim asm As Assembly = Assembly.LoadFrom(Path.Combine(AppDir, "Camman.exe"))
        Dim services As Object = Activator.CreateInstance(asm.GetType("Camman.PluginCtlServices"))
        Dim info As Object = Activator.CreateInstance(asm.GetType("Camman.PluginCtlInfo"))
        info.Key = key
        info.Path = Path.Combine(AppDir, key & ".dll")
        services.PluginCtlInfos.Add(info)
        Dim plugin As PluginIface.PluginCtlIface.IPlugin = services.PluginCtlGet(key).Instance
        Dim ctrl As Object = plugin.MainInterface
        ctrl.Name = key
        ctrl.Dock = DockStyle.Fill
        frm.Controls.Add(ctrl)
        frm.Show()
        ctrl.Init(frm.Name, Path.GetTempPath)
        ctrl.LoadLayout()
        Return plugin
    End Function

    Private Shared Function PumpUntil(ByVal cond As Func(Of Boolean), ByVal ms As Integer) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew
        While Not cond() AndAlso sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return cond()
    End Function

    Private Shared Function Sql(ByVal cnnStr As String, ByVal strSql As String, ParamArray values() As Object) As Object
        Using cnn As DbConnection = DbProviderFactories.GetFactory("System.Data.OleDb").CreateConnection
            cnn.ConnectionString = cnnStr
            cnn.Open()
            Dim cmd As DbCommand = cnn.CreateCommand()
            cmd.CommandText = strSql
            For i As Integer = 0 To values.Length - 1
                Dim p As DbParameter = cmd.CreateParameter()
                p.ParameterName = "@p" & i
                p.Value = values(i)
                cmd.Parameters.Add(p)
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Private Shared Sub ToolClick(ByVal frm As Object, ByVal key As String)
        frm.GetType.GetMethod("UltraToolbarsManager1_ToolClick", BindingFlags.NonPublic Or BindingFlags.Instance).
            Invoke(frm, New Object() {Nothing, New Infragistics.Win.UltraWinToolbars.ToolClickEventArgs(New Infragistics.Win.UltraWinToolbars.ButtonTool(key), Nothing)})
    End Sub

    ''' <summary>
    ''' CAMMAN started with the pane of key shown in its part windows (Plugins.xml), records of machine DP_M (NC folder
    ''' DataPanesTestsNc in the temp folder) in the standard database (column memoCol holding memo, where {0} stands for
    ''' the record's name), frmData_Prt open on the first one and the pane opened by its tool as frmData opens it.
    ''' </summary>
    Private Shared Function OpenPaneInPartWindow(ByVal frm As Form, ByVal key As String, ByVal memoCol As String, ByVal memo As String, ParamArray filenames() As String) As Form
        Dim asm As Assembly = Assembly.LoadFrom(Path.Combine(AppDir, "Camman.exe"))
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        frm.Show()
        Assert.True(PumpUntil(Function() frm.Text.Contains(EvteVik.EvteVik.DbStd()), 60000), frm.Text)
        Dim cnnStr As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & EvteVik.EvteVik.DbStd()
        Sql(cnnStr, "DELETE FROM NCDATA WHERE Machine='DP_M'")
        Sql(cnnStr, "DELETE FROM MACHINE WHERE Machine='DP_M'")
        Sql(cnnStr, "INSERT INTO MACHINE (Machine, DirectoryType, NcDirectory) VALUES ('DP_M', 0, @p0)", Path.Combine(Path.GetTempPath, "DataPanesTestsNc"))
        For Each strFilename As String In filenames
            Sql(cnnStr, "INSERT INTO NCDATA (Filename, ProgramNumber, Machine, DataType, " & memoCol & ") VALUES (@p0, @p0, 'DP_M', 0, @p1)", strFilename, If(memo Is Nothing, Nothing, String.Format(memo, strFilename)))
        Next
        asm.GetType("Camman.clsGlobal").GetProperty("DsNcDataMachine").SetValue(Nothing, Nothing)
        Dim ds As DataSet = CType(Activator.CreateInstance(asm.GetType("Camman.clsDsPlugins")), DataSet)
        CObj(ds).DataLoad()
        ds.Tables("Plugin").Rows.Find(key)("Show") = 1
        ds.WriteXml(CStr(asm.GetType("Camman.clsGlobal").GetMethod("GetFilePlugins").Invoke(Nothing, Nothing)))
        ToolClick(frm, "ToolfrmDataPrt")
        Dim child As Form = Nothing
        Assert.True(PumpUntil(Function()
                                  child = frm.MdiChildren.FirstOrDefault(Function(f) f.Name = "frmData_Prt")
                                  Return child IsNot Nothing AndAlso child.Visible
                              End Function, 60000))
        ' A row filter that an earlier run left on the part window is taken off.
        CType(CObj(child).objUltraGrid, Infragistics.Win.UltraWinGrid.UltraGrid).DisplayLayout.Bands(0).ColumnFilters.ClearAllFilters()
        CObj(child).FilterRowApply(True)
        CObj(child).FilenameSet(filenames(0))
        ' The part window hands the record to its panes on its update timer: a test's own hand-over comes after it, and so
        ' does the pane's opening (its own first load, which runs the message loop, then meets no tick).
        Dim timer As Timer = CType(child.GetType.GetProperty("TimerUpdate", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(child), Timer)
        Assert.True(PumpUntil(Function() Not timer.Enabled, 10000))
        ToolClick(child, key)
        Assert.True(PumpUntil(Function() child.Controls.Find(key, True).Length = 1, 10000))
        Assert.True(PumpUntil(Function() Not timer.Enabled, 10000))
        Return child
    End Function

    <Fact>
    Public Sub TextViewShowsTheLinesOfTheRecordsFile()
        Dim file As String = Path.Combine(Path.GetTempPath, "DataPanesTests.nc")
        IO.File.WriteAllText(file, "N10 G0 X0" & vbLf & "N20 M30" & vbLf)
        Using frm As New Form
            Dim plugin = LoadPane("PluginCtlTextView", frm)
            Assert.Contains("*.nc", plugin.Extentions)
            plugin.Parameter = "/firmcodetype 0 /country 49"
            plugin.Filename = file
            Dim box As TextBox = plugin.MainInterface.Controls.OfType(Of TextBox).Single
            Assert.Equal(New String() {"N10 G0 X0", "N20 M30", ""}, box.Lines)
            plugin.Filename = Path.Combine(Path.GetTempPath, "DataPanesTests.missing.nc")
            Assert.Equal("", box.Text)
            plugin.IDispose()
        End Using
    End Sub
    <Fact>
    Public Sub DataSetsLoadsTheRecordOfTheStandardDbIntoItsGrid()
        Using frm As Form = CType(Activator.CreateInstance(Assembly.LoadFrom(Path.Combine(AppDir, "Camman.exe")).GetType("Camman.frmMdi")), Form)
            Dim child As Object = OpenPaneInPartWindow(frm, "PluginCtlDataSets", "Memo01", Nothing, "DP100", "DP200")
            Dim plugin As Object = child.pluginCtlServices.PluginCtlGet("PluginCtlDataSets").Instance
            ' The databases to read (setting lstDcs): the one of the part window.
            Dim settings As Object = plugin.MainInterface.GetType.Assembly.GetType("PluginCtlDataSets.clsGlobal").GetField("AppSettings").GetValue(Nothing)
            settings.Item("lstDcs") = New ObjectModel.ObservableCollection(Of BrariTro.BrariTroCls) From {child.dbDc}
            plugin.Filename = ""
            Dim grid As Infragistics.Win.UltraWinGrid.UltraGrid = CType(plugin.MainInterface, Control).Controls.Find("UltraGrid1", True).Single
            Assert.Equal({"DP100"}, grid.Rows.Cast(Of Infragistics.Win.UltraWinGrid.UltraGridRow).Select(Function(r) CStr(r.Cells("Filename").Value)).ToArray)
            Assert.Equal(CStr(child.dbDc.DataCnnKey), CStr(grid.Rows(0).Cells("Key").Value))
            Assert.Equal("DP_M", CStr(grid.Rows(0).Cells("Machine").Value))
            frm.Close()
        End Using
    End Sub

    ''' <summary>
    ''' 042 with two databases that both hold the record, both added to lstDcs in its settings dialog (Config → Plugins,
    ''' PluginProps) before the part window opens: its records and files grids lie in the pane's view
    ''' (no drop-down list covers them), the files grid the user works in offers the zip, and the delete tool (switched on
    ''' there too) of the menu that a right click on the second database's row opens moves its record to the recycle bin,
    ''' the part window's one stays.
    ''' </summary>
    <Fact>
    Public Sub DataSetsJobsReachTheRecordInTwoDatabases()
        Using frm As Form = CType(Activator.CreateInstance(Assembly.LoadFrom(Path.Combine(AppDir, "Camman.exe")).GetType("Camman.frmMdi")), Form), answer As Timer = XlsxListPluginsTests.AnswerMessageBox(DialogResult.Yes)
            File.Delete(Path.Combine(EvteVik.EvteVik.ComDocsAppUserDir, "frmData_Prt_UltraDockManager1.xml"))
            AddHandler frm.Load, Sub() frm.Size = New Size(1200, 1000)
            Dim secondFile As String = Path.Combine(Path.GetTempPath, "DataPanesTests2.accdb")
            DialogPluginsTests.AddDcsInPluginProps(frm, "PluginCtlDataSets", "ToolDeleteFromDb", EvteVik.EvteVik.DbStd(), secondFile)
            ' The second database is there when the pane first reads both; it takes the record once that is made.
            File.Copy(EvteVik.EvteVik.DbStd(), secondFile, True)
            Dim child As Object = OpenPaneInPartWindow(frm, "PluginCtlDataSets", "Memo01", Nothing, "DP150")
            Dim plugin As Object = child.pluginCtlServices.PluginCtlGet("PluginCtlDataSets").Instance
            ' The record's NC file, in the machine's NC folder.
            Dim ncDir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, "DataPanesTestsNc")).FullName
            File.WriteAllText(Path.Combine(ncDir, "DP150.nc"), "N10 M30")
            Sql(CStr(child.dbDc.CnnStr), "UPDATE MACHINE SET NcDirectory=@p0, NcFileExtension='nc' WHERE Machine='DP_M'", ncDir)
            Dim second As String = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & secondFile
            File.Copy(EvteVik.EvteVik.DbStd(), secondFile, True)
            plugin.Filename = ""
            Dim pane As Control = plugin.MainInterface
            Dim grids = {"UltraGrid1", "UltraGrid2"}.Select(Function(n) CType(pane.Controls.Find(n, True).Single, Infragistics.Win.UltraWinGrid.UltraGrid)).ToArray
            Assert.Equal(2, grids(0).Rows.Count)
            For Each g In grids
                Dim r As Rectangle = pane.RectangleToClient(g.RectangleToScreen(g.ClientRectangle))
                Assert.True(pane.ClientRectangle.Contains(r) AndAlso r.Width > 20, g.Name & " " & r.ToString)
            Next
            Assert.DoesNotContain(CType(plugin.MainInterface.colUDropDown, Control.ControlCollection).Cast(Of Control), Function(c) c.Visible)
            ' A click in a grid makes it the pane's active control (the pane's MouseUp does the same).
            CType(pane, ContainerControl).ActiveControl = grids(1)
            grids(1).Selected.Rows.AddRange(grids(1).Rows.Cast(Of Infragistics.Win.UltraWinGrid.UltraGridRow).ToArray)
            Assert.True(CType(pane.GetType.GetProperty("UltraToolbarsManager1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(pane), Infragistics.Win.UltraWinToolbars.UltraToolbarsManager).Tools("ToolZip").SharedProps.Visible)
            ' The user clicks the row selector of the second database's record, right-clicks it and clicks its menu's first item (xdotool).
            Dim dgv As DataGridView = grids(0).Controls.OfType(Of DataGridView).First
            Dim rc As Rectangle = dgv.GetCellDisplayRectangle(-1, dgv.Rows.Cast(Of DataGridViewRow).First(Function(r) Equals(r.Cells("Key").Value, "DataPanesTests2.accdb")).Index, False)
            Dim pt As Point = dgv.PointToScreen(New Point(rc.X + rc.Width \ 2, rc.Y + rc.Height \ 2))
            For Each strAction As String In {$"mousemove {pt.X} {pt.Y} click 1", "click 3", "mousemove_relative 20 10 click 1"}
                Process.Start("xdotool", strAction).WaitForExit()
                PumpUntil(Function() False, 500)
            Next
            Assert.Equal(0, CInt(Sql(second, "SELECT COUNT(*) FROM NCDATA WHERE Filename='DP150'")))
            Assert.Equal(1, CInt(Sql(CStr(child.dbDc.CnnStr), "SELECT COUNT(*) FROM NCDATA WHERE Filename='DP150'")))
            frm.Close()
        End Using
    End Sub

    ''' <summary>
    ''' 042's records grid lists the files of its active record below it (band 1): the user clicks the record's row selector,
    ''' then the row selector of one file row and Ctrl+clicks the other's (xdotool); the pane offers Zip, FileRemove (switched
    ''' on in its settings) and ClipboardCopy for them, and FileRemove, answered Yes, deletes both files; the pane's reload
    ''' that follows shows no error box.
    ''' </summary>
    <Fact>
    Public Sub DataSetsFileRowsSelectedUnderARecordAreRemovedTogether()
        Dim boxes As New List(Of String)
        Using frm As Form = CType(Activator.CreateInstance(Assembly.LoadFrom(Path.Combine(AppDir, "Camman.exe")).GetType("Camman.frmMdi")), Form), answer As Timer = XlsxListPluginsTests.AnswerMessageBox(DialogResult.Yes, boxes)
            File.Delete(Path.Combine(EvteVik.EvteVik.ComDocsAppUserDir, "frmData_Prt_UltraDockManager1.xml"))
            AddHandler frm.Load, Sub() frm.Size = New Size(1200, 1000)
            DialogPluginsTests.AddDcsInPluginProps(frm, "PluginCtlDataSets", "ToolFileRemove", EvteVik.EvteVik.DbStd())
            Dim ncDir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath, "DataPanesTestsNc")).FullName
            Dim files As String() = {"DP600.nc", "DP600.txt"}.Select(Function(f) Path.Combine(ncDir, f)).ToArray
            For Each f As String In files : File.WriteAllText(f, "N10 M30") : Next
            Dim child As Object = OpenPaneInPartWindow(frm, "PluginCtlDataSets", "Memo01", Nothing, "DP600")
            Dim pane As Control = child.pluginCtlServices.PluginCtlGet("PluginCtlDataSets").Instance.MainInterface
            ' the records and, below them, the files of the active record
            Dim dgvs As DataGridView() = pane.Controls.Find("UltraGrid1", True).Single.Controls.OfType(Of DataGridView).ToArray
            Assert.True(PumpUntil(Function() dgvs(1).Rows.Count >= 2, 10000))
            CammanExchangeTests.XClick(dgvs(0), dgvs(0).GetCellDisplayRectangle(-1, 0, True), "click 1")
            CammanExchangeTests.XClick(dgvs(1), dgvs(1).GetCellDisplayRectangle(-1, 0, True), "click 1")
            CammanExchangeTests.XClick(dgvs(1), dgvs(1).GetCellDisplayRectangle(-1, 1, True), "keydown ctrl", "click 1", "keyup ctrl")
            Dim tbm As Object = pane.GetType.GetProperty("UltraToolbarsManager1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(pane)
            Assert.All({"ToolZip", "ToolFileRemove", "ToolClipboardCopy"}, Sub(k) Assert.True(CBool(tbm.Tools(k).SharedProps.Visible), k))
            ToolClick(pane, "ToolFileRemove")
            Assert.DoesNotContain(files, AddressOf File.Exists)
            ' the pane's reload after the files' removal shows no error box (the question's is the only one)
            PumpUntil(Function() boxes.Count > 1, 3000)
            Assert.Single(boxes)
            frm.Close()
        End Using
    End Sub

    <Fact>
    Public Sub PriteRenNumbersShowsTheRecordsNumbersSortedAndSavesThemInItsMemo()
        Using frm As Form = CType(Activator.CreateInstance(Assembly.LoadFrom(Path.Combine(AppDir, "Camman.exe")).GetType("Camman.frmMdi")), Form)
            Dim child As Object = OpenPaneInPartWindow(frm, "PluginCtlPriteRenNumbers", "Memo01", "<DS><T1 U1=""H000002"" /><T1 U1=""H000001"" /></DS>", "DP300")
            Dim ctl As Control = CType(child, Form).Controls.Find("PluginCtlPriteRenNumbers", True).Single
            Dim grid As Infragistics.Win.UltraWinGrid.UltraGrid = ctl.Controls.Find("UltraGrid1", True).Single
            Dim numbers = Function() grid.Rows.Cast(Of Infragistics.Win.UltraWinGrid.UltraGridRow).Select(Function(r) CStr(r.Cells("U1").Value)).ToArray
            Assert.Equal({"H000002", "H000001"}, numbers())
            child.pluginCtlServices.PluginCtlsDataReadOnly = False
            ToolClick(ctl, "ToolSort")
            Assert.Equal({"H000001", "H000002"}, numbers())
            child.pluginCtlServices.PluginCtlsDataUpdate()
            Dim memo As String = CStr(CType(child.DV, DataView)(0)("Memo01"))
            Assert.True(memo.IndexOf("H000001") < memo.IndexOf("H000002"), memo)
            frm.Close()
        End Using
    End Sub

    Private Shared ReadOnly XplatUI As Type = GetType(Control).Assembly.GetType("System.Windows.Forms.XplatUI")

    ''' <summary>The user's input as Mono's X11 driver posts it: the message goes through the message loop.</summary>
    Private Shared Sub Post(ByVal hwnd As IntPtr, ByVal msg As Integer, ByVal wParam As Integer, ByVal lParam As Integer)
        Dim msgType As Type = GetType(Control).Assembly.GetType("System.Windows.Forms.Msg")
        XplatUI.GetMethod("PostMessage", BindingFlags.NonPublic Or BindingFlags.Static, Nothing, {GetType(IntPtr), msgType, GetType(IntPtr), GetType(IntPtr)}, Nothing).
            Invoke(Nothing, {hwnd, [Enum].ToObject(msgType, msg), New IntPtr(wParam), New IntPtr(lParam)})
        Application.DoEvents()
    End Sub

    ''' <summary>
    ''' A left click at a point of the control, then the keys: each to the window that has the keyboard focus (none: it is
    ''' lost), offered first to its control's PreProcessMessage (ProcessDialogKey) as the program's message loop does.
    ''' </summary>
    Friend Shared Sub ClickAndType(ByVal c As Control, ByVal pt As Point, ParamArray keys() As Keys)
        Post(c.Handle, &H201, 1, pt.Y << 16 Or pt.X)
        Post(c.Handle, &H202, 0, pt.Y << 16 Or pt.X)
        For Each k As Keys In keys
            For Each msg As Integer In {&H100, &H101}
                Dim focus As IntPtr = CType(XplatUI.GetMethod("GetFocus", BindingFlags.NonPublic Or BindingFlags.Static).Invoke(Nothing, Nothing), IntPtr)
                Dim m As Message = Message.Create(focus, msg, New IntPtr(k), New IntPtr(1))
                If focus <> IntPtr.Zero AndAlso Control.FromHandle(focus).PreProcessControlMessage(m) <> PreProcessControlState.MessageProcessed Then Post(focus, msg, k, 1)
            Next
        Next
    End Sub

    ''' <summary>
    ''' In the part window's edit mode the user clicks a number cell of the 030 pane (a grid in a dock pane) and types
    ''' a short number: the keys go to that grid, and 030 makes the typed key a full H number.
    ''' </summary>
    <Fact>
    Public Sub PriteRenNumbersTakesANumberTypedIntoItsCell()
        Using frm As Form = CType(Activator.CreateInstance(Assembly.LoadFrom(Path.Combine(AppDir, "Camman.exe")).GetType("Camman.frmMdi")), Form)
            ' a window of the screen's size with the panes as a new user's come (not as the tests before left them)
            File.Delete(Path.Combine(EvteVik.EvteVik.ComDocsAppUserDir, "frmData_Prt_UltraDockManager1.xml"))
            AddHandler frm.Load, Sub() frm.Size = New Size(1200, 1000)
            Dim child As Form = OpenPaneInPartWindow(frm, "PluginCtlPriteRenNumbers", "Memo01", "<DS><T1 U1=""H000001"" /></DS>", "DP350")
            PrilaTixTests.ClickTool(frm, "ToolEdit")
            Dim grid As Infragistics.Win.UltraWinGrid.UltraGrid = child.Controls.Find("PluginCtlPriteRenNumbers", True).Single.Controls.Find("UltraGrid1", True).Single
            Dim dgv As DataGridView = grid.Controls.OfType(Of DataGridView).First
            Dim cell As Rectangle = dgv.GetCellDisplayRectangle(dgv.Columns("U1").Index, 0, False)
            Assert.True(cell.Height > 0, cell.ToString)
            ClickAndType(dgv, New Point(cell.X + 5, cell.Y + cell.Height \ 2), Keys.D1, Keys.D2, Keys.Enter)
            Assert.Equal("H000012", CStr(grid.Rows(0).Cells("U1").Value))
            frm.Close()
        End Using
    End Sub

    ''' <summary>
    ''' In the part window's edit mode the user drags the first of the 030 pane's two number rows onto the second (xdotool): it
    ''' goes after the second, and the pane's save writes that order into the record's memo.
    ''' </summary>
    <Fact>
    Public Sub PriteRenNumbersRowDraggedOntoAnotherGoesAfterItAndIsSavedSo()
        Using frm As Form = CType(Activator.CreateInstance(Assembly.LoadFrom(Path.Combine(AppDir, "Camman.exe")).GetType("Camman.frmMdi")), Form)
            File.Delete(Path.Combine(EvteVik.EvteVik.ComDocsAppUserDir, "frmData_Prt_UltraDockManager1.xml"))
            AddHandler frm.Load, Sub() frm.Size = New Size(1200, 1000)
            Dim child As Object = OpenPaneInPartWindow(frm, "PluginCtlPriteRenNumbers", "Memo01", "<DS><T1 U1=""H000001"" /><T1 U1=""H000002"" /></DS>", "DP370")
            PrilaTixTests.ClickTool(frm, "ToolEdit")
            Dim grid As Infragistics.Win.UltraWinGrid.UltraGrid = CType(child, Form).Controls.Find("PluginCtlPriteRenNumbers", True).Single.Controls.Find("UltraGrid1", True).Single
            Dim dgv As DataGridView = grid.Controls.OfType(Of DataGridView).First
            XDrag(dgv, dgv.GetCellDisplayRectangle(-1, 0, False), dgv.GetCellDisplayRectangle(-1, 1, False))
            Assert.Equal({"H000002", "H000001"}, grid.Rows.Cast(Of Infragistics.Win.UltraWinGrid.UltraGridRow).Select(Function(r) CStr(r.Cells("U1").Value)).ToArray)
            child.pluginCtlServices.PluginCtlsDataUpdate()
            Dim memo As String = CStr(CType(child.DV, DataView)(0)("Memo01"))
            Assert.True(memo.IndexOf("H000002") < memo.IndexOf("H000001"), memo)
            frm.Close()
        End Using
    End Sub

    ''' <summary>
    ''' The user's drag (xdotool): a click in the middle of rc (it selects a row), the button pressed there and the mouse
    ''' moved in steps to the middle of rcTo (Ctrl held from the second step on where ctrl), released; the message loop runs before
    ''' (a window just shown is drawn) and meanwhile.
    ''' </summary>
    Friend Shared Sub XDrag(ByVal c As Control, ByVal rc As Rectangle, ByVal rcTo As Rectangle, Optional ByVal ctrl As Boolean = False)
        Dim p0 As Point = c.PointToScreen(New Point(rc.X + rc.Width \ 2, rc.Y + rc.Height \ 2))
        Dim p1 As Point = c.PointToScreen(New Point(rcTo.X + rcTo.Width \ 2, rcTo.Y + rcTo.Height \ 2))
        Dim steps As List(Of String) = Enumerable.Range(1, 5).Select(Function(i) $"mousemove {p0.X + (p1.X - p0.X) * i \ 5} {p0.Y + (p1.Y - p0.Y) * i \ 5} sleep 0.2").ToList
        If ctrl Then steps.Insert(1, "keydown ctrl")
        PumpUntil(Function() False, 500)
        Using xdo As Process = Process.Start("xdotool", $"mousemove {p0.X} {p0.Y} click 1 sleep 1 mousedown 1 sleep 0.3 {String.Join(" ", steps)} mouseup 1 sleep 0.5 keyup ctrl")
            PumpUntil(Function() xdo.HasExited, 20000)
        End Using
        PumpUntil(Function() False, 500)
    End Sub

    ''' <summary>
    ''' The code service's stand-in runs on a free port of 127.0.0.1 (url its address) while CAMMAN shows the 030 pane in the
    ''' part window of the record strFilename; the setting UidBaseUri is set to strUri before, or to url where strUri is Nothing.
    ''' body gets CAMMAN, the part window and url.
    ''' </summary>
    Private Shared Sub WithUidServiceAndPane(ByVal strUri As String, ByVal strFilename As String, ByVal body As Action(Of Form, Object, String))
        Dim tcp As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        tcp.Start()
        Dim url As String = "http://127.0.0.1:" & CType(tcp.LocalEndpoint, Net.IPEndPoint).Port & "/GetCode"
        tcp.Stop()
        Dim st As New MelneNorSettings.MelneNorSettings(Path.Combine(EvteVik.EvteVik.ComDocsAppDir, "PluginCtlPriteRenNumbers.xml"))
        st("UidBaseUri") = If(strUri, url)
        st.Save()
        Using service As Process = Process.Start(New ProcessStartInfo("mono", """" & Path.Combine(AppDir, "UidCodeService.exe") & """ " & url) With {.UseShellExecute = False, .RedirectStandardOutput = True})
            service.StandardOutput.ReadLine()
            Try
                Using frm As Form = CType(Activator.CreateInstance(Assembly.LoadFrom(Path.Combine(AppDir, "Camman.exe")).GetType("Camman.frmMdi")), Form)
                    body(frm, OpenPaneInPartWindow(frm, "PluginCtlPriteRenNumbers", "Memo01", "<DS><T1 U1=""H000001"" /></DS>", strFilename), url)
                    frm.Close()
                End Using
            Finally
                service.Kill()
            End Try
        End Using
    End Sub

    ''' <summary>
    ''' The user fills the record's SAP number (Text06), name and order number, which the dialog offers, and clicks the UID
    ''' button of the first number cell; where the dialog shows the address url the user asks the service and takes its UID,
    ''' else cancels. The cell's number comes back; the dialog is disposed after use.
    ''' </summary>
    Private Shared Function UidIntoCell(ByVal child As Object, ByVal url As String) As String
        Dim dr As DataRowView = CType(child.DV, DataView)(0)
        dr("Text06") = "1234567890123-045" : dr("Name") = "AB-Part" : dr("ProjectName") = "ORD-1"
        child.pluginCtlServices.PluginCtlsDataReadOnly = False
        Dim ctl As Control = CType(child, Form).Controls.Find("PluginCtlPriteRenNumbers", True).Single
        Dim grid As Infragistics.Win.UltraWinGrid.UltraGrid = ctl.Controls.Find("UltraGrid1", True).Single
        Dim dlg As Form = Nothing
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               dlg = Application.OpenForms.OfType(Of Form).FirstOrDefault(Function(f) f.Name = "dlgUid")
                               If dlg Is Nothing Then Exit Sub
                               t.Stop()
                               If dlg.Controls.Find("TextBox1", True).Single.Text = url Then CType(dlg.Controls.Find("Button2", True).Single, Button).PerformClick()
                               CType(dlg.Controls.Find(If(CObj(dlg).Uid.Length > 0, "OK_Button", "Cancel_Button"), True).Single, Button).PerformClick()
                           End Sub
        t.Start()
        ctl.GetType.GetMethod("UltraGrid1_ClickCellButton", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(ctl, New Object() {grid, New Infragistics.Win.UltraWinGrid.CellEventArgs(grid.Rows(0).Cells("U1"))})
        Assert.True(dlg.IsDisposed)
        Return CStr(grid.Rows(0).Cells("U1").Value)
    End Function

    ''' <summary>
    ''' The UID button of a number cell asks the code service that the setting UidBaseUri names (here its stand-in) with
    ''' the record's SAP number (Text06) and puts the UID it answers into the cell.
    ''' </summary>
    <Fact>
    Public Sub PriteRenNumbersPutsTheUidOfTheCodeServiceIntoTheCell()
        WithUidServiceAndPane(Nothing, "DP500", Sub(frm, child, url) Assert.Equal("1234567890-04_0001", UidIntoCell(child, url)))
    End Sub

    ''' <summary>
    ''' With the part window showing the 030 pane, the user sets UidBaseUri to the code service in Config → Plugins, the
    ''' pane's row, PluginProps (clicks the setting's value box, types the address, Return) and closes the settings: the
    ''' pane's UID dialog asks that service, not the address the pane opened with.
    ''' </summary>
    <Fact>
    Public Sub PriteRenNumbersUidDialogTakesTheAddressSetInPluginProps()
        WithUidServiceAndPane("http://127.0.0.1:9/GetCode", "DP510",
                              Sub(frm, child, url)
            PrilaTixTests.ClickTool(frm, "ToolPlugins")
            Dim plugins As Form = frm.MdiChildren.Single(Function(f) f.Name = "frmPlugins")
            Dim grid As Infragistics.Win.UltraWinGrid.UltraGrid = plugins.GetType.GetProperty("UltraGrid1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(plugins)
            grid.ActiveRow = grid.Rows.Cast(Of Infragistics.Win.UltraWinGrid.UltraGridRow).Single(Function(r) CStr(r.Cells("Key").Value) = "PluginCtlPriteRenNumbers")
            Dim ticks As Integer = 0
            Using t As New Timer With {.Interval = 300}
                AddHandler t.Tick, Sub()
                                       Dim pg As PropertyGrid = Application.OpenForms.OfType(Of Form).Where(Function(f) f.Modal).SelectMany(Function(f) f.Controls.OfType(Of PropertyGrid)).FirstOrDefault
                                       If pg Is Nothing Then Exit Sub
                                       ticks += 1
                                       If ticks = 1 Then
                                           ' The user clicks the setting's value box, types the address and Return.
                                           Dim root As GridItem = pg.SelectedGridItem
                                           While root.Parent IsNot Nothing : root = root.Parent : End While
                                           pg.SelectedGridItem = root.GridItems.Cast(Of GridItem).SelectMany(Function(c) {c}.Concat(c.GridItems.Cast(Of GridItem))).
                                               First(Function(i) i.PropertyDescriptor IsNot Nothing AndAlso i.PropertyDescriptor.Name = "UidBaseUri")
                                           Dim view As Control = pg.Controls.Cast(Of Control).SelectMany(Function(c) c.Controls.Cast(Of Control)).First(Function(c) c.GetType.Name = "PropertyGridView")
                                           Dim box As Control = view.Controls.Cast(Of Control).First(Function(c) c.Visible)
                                           Dim pt As Point = box.PointToScreen(New Point(box.Width \ 2, box.Height \ 2))
                                           Process.Start("xdotool", $"mousemove {pt.X} {pt.Y} click 1 sleep 0.5 key ctrl+a type {url}").WaitForExit()
                                           Process.Start("xdotool", "key Return")
                                       ElseIf CStr(pg.SelectedGridItem.Value) = url OrElse ticks > 30 Then
                                           pg.FindForm.Close()
                                       End If
                                   End Sub
                t.Start()
                Assert.True(PumpUntil(Function() PrilaTixTests.FindTool(frm, "ToolPluginProps") IsNot Nothing, 10000))
                PrilaTixTests.ClickTool(frm, "ToolPluginProps")
            End Using
            plugins.Close()
            Assert.Equal("1234567890-04_0001", UidIntoCell(child, url))
                              End Sub)
    End Sub

    ''' <summary>
    ''' The memo pane shows the memo (DataComment) of the record the user selects as rows; a row edited in the part
    ''' window's edit mode goes back into the memo, which the window writes to the database; cleared panes show no rows
    ''' until the action ends.
    ''' </summary>
    <Fact>
    Public Sub MemoUgViewShowsAndSavesTheSelectedRecordsMemo()
        Using frm As Form = CType(Activator.CreateInstance(Assembly.LoadFrom(Path.Combine(AppDir, "Camman.exe")).GetType("Camman.frmMdi")), Form)
            Dim child As Object = OpenPaneInPartWindow(frm, "PluginCtlMemoUgView", "DataComment", "<NewDataSet><Memo><Pos>1</Pos><Note>{0}</Note></Memo><Memo><Pos>2</Pos><Note>second</Note></Memo></NewDataSet>", "DP410", "DP420")
            Dim cnnStr As String = CStr(child.dbDc.CnnStr)
            Dim grid As Infragistics.Win.UltraWinGrid.UltraGrid = CType(child, Form).Controls.Find("PluginCtlMemoUgView", True).Single.Controls.Find("UltraGrid1", True).Single
            Dim notes = Function() grid.Rows.Cast(Of Infragistics.Win.UltraWinGrid.UltraGridRow).Select(Function(r) r.Cells("Pos").Value & " " & r.Cells("Note").Value).ToArray
            Assert.Equal({"1 DP410", "2 second"}, notes())
            child.FilenameSet("DP420")
            Dim timer As Timer = CType(child.GetType.GetProperty("TimerUpdate", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(child), Timer)
            Assert.True(PumpUntil(Function() Not timer.Enabled, 10000))
            Assert.Equal({"1 DP420", "2 second"}, notes())
            child.DataReadOnlyOff()
            Assert.Equal({"1 DP420", "2 second"}, notes())
            grid.Rows(0).Cells("Note").Value = "edited"
            grid.UpdateData()
            child.DataUpdateToDb()
            Dim saved As New DataSet
            saved.ReadXml(New StringReader(CStr(Sql(cnnStr, "SELECT DataComment FROM NCDATA WHERE Filename='DP420'"))))
            Assert.Equal({"1 edited", "2 second"}, saved.Tables("Memo").Rows.Cast(Of DataRow).Select(Function(r) r("Pos") & " " & r("Note")).ToArray)
            ' An action (a delete) clears the panes: CtrlsClear sets the pane's Text to its caption, which is no memo XML.
            child.InAction = True
            Assert.Equal(0, grid.Rows.Count)
            ' When the action ends, the pane reads the record's memo again (not its caption, which a save would write).
            child.InAction = False
            Assert.Equal({"1 edited", "2 second"}, notes())
            frm.Close()
        End Using
    End Sub

    ''' <summary>
    ''' In the part window's edit mode the user clicks the add row of the memo pane (a grid in a dock pane) and types a
    ''' row: it is added below the memo's first row, which keeps its values.
    ''' </summary>
    <Fact>
    Public Sub MemoUgViewTakesARowTypedIntoItsAddRow()
        Using frm As Form = CType(Activator.CreateInstance(Assembly.LoadFrom(Path.Combine(AppDir, "Camman.exe")).GetType("Camman.frmMdi")), Form)
            File.Delete(Path.Combine(EvteVik.EvteVik.ComDocsAppUserDir, "frmData_Prt_UltraDockManager1.xml"))
            AddHandler frm.Load, Sub() frm.Size = New Size(1200, 1000)
            Dim child As Form = OpenPaneInPartWindow(frm, "PluginCtlMemoUgView", "DataComment", "<NewDataSet><Memo><Pos>1</Pos><Note>first</Note></Memo></NewDataSet>", "DP430")
            PrilaTixTests.ClickTool(frm, "ToolEdit")
            Dim grid As Infragistics.Win.UltraWinGrid.UltraGrid = child.Controls.Find("PluginCtlMemoUgView", True).Single.Controls.Find("UltraGrid1", True).Single
            Dim dgv As DataGridView = grid.Controls.OfType(Of DataGridView).First
            Dim cell As Rectangle = dgv.GetCellDisplayRectangle(dgv.Columns("Pos").Index, 1, False)
            Assert.True(cell.Height > 0, cell.ToString)
            ClickAndType(dgv, New Point(cell.X + 5, cell.Y + cell.Height \ 2), Keys.D2, Keys.Tab, Keys.X, Keys.Enter)
            Assert.Equal({"1 first", "2 x"}, grid.Rows.Cast(Of Infragistics.Win.UltraWinGrid.UltraGridRow).Select(Function(r) r.Cells("Pos").Value & " " & CStr(r.Cells("Note").Value).ToLower).ToArray)
            frm.Close()
        End Using
    End Sub

    ''' <summary>
    ''' With the 030 or the 041 pane in the part window and Edit on, the user clicks between two records (xdotool), also after
    ''' a click into the pane's grid: nothing was typed, so no question comes and no record is written. A value typed into the
    ''' pane's grid, then the other record clicked: the question comes (Yes) and the value is saved in the record's memo.
    ''' </summary>
    <Fact>
    Public Sub ChangingTheRecordWithoutAnEditInThePaneAsksNothing()
        For Each pane As String() In {({"PluginCtlPriteRenNumbers", "Memo01", "<DS><T1 U1=""H000001"" /></DS>", "U1", "key ctrl+a 1 2 Return", "H000012"}),
                                      ({"PluginCtlMemoUgView", "DataComment", "<NewDataSet><Memo><Pos>1</Pos><Note>n</Note></Memo></NewDataSet>", "Note", "key ctrl+a z z Tab", ">zz<"})}
            Using frm As Form = CType(Activator.CreateInstance(Assembly.LoadFrom(Path.Combine(AppDir, "Camman.exe")).GetType("Camman.frmMdi")), Form)
                File.Delete(Path.Combine(EvteVik.EvteVik.ComDocsAppUserDir, "frmData_Prt_UltraDockManager1.xml"))
                AddHandler frm.Load, Sub() frm.Size = New Size(1200, 1000)
                Dim child As Form = OpenPaneInPartWindow(frm, pane(0), pane(1), pane(2), "DP500", "DP510")
                PrilaTixTests.ClickTool(frm, "ToolEdit")
                Dim main As DataGridView = CType(CObj(child).objUltraGrid, Infragistics.Win.UltraWinGrid.UltraGrid).Controls.OfType(Of DataGridView).First
                Dim dgv As DataGridView = child.Controls.Find(pane(0), True).Single.Controls.Find("UltraGrid1", True).Single.Controls.OfType(Of DataGridView).First
                Dim timer As Timer = CType(child.GetType.GetProperty("TimerUpdate", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(child), Timer)
                Dim click = Sub(c As DataGridView, col As String, row As Integer, keys As String)
                                Dim rc As Rectangle = c.GetCellDisplayRectangle(c.Columns(col).Index, row, False)
                                Dim pt As Point = c.PointToScreen(New Point(rc.X + 5, rc.Y + rc.Height \ 2))
                                Process.Start("xdotool", $"mousemove {pt.X} {pt.Y} click 1 sleep 1 {keys}").WaitForExit()
                                PumpUntil(Function() False, 500)
                                Assert.True(PumpUntil(Function() Not timer.Enabled, 10000))
                            End Sub
                Dim asked As New List(Of String)
                Using answer As Timer = XlsxListPluginsTests.AnswerMessageBox(DialogResult.Yes, asked)
                    For i As Integer = 1 To 5
                        click(main, "Filename", i Mod 2, "")
                    Next
                    click(dgv, pane(3), 0, "")
                    click(main, "Filename", 0, "")
                    Assert.Empty(asked)
                    Assert.Equal(2, CInt(Sql(CStr(CObj(child).dbDc.CnnStr), "SELECT COUNT(*) FROM NCDATA WHERE Machine='DP_M' AND LastEditDate IS NULL")))
                    click(dgv, pane(3), 0, pane(4))
                    click(main, "Filename", 1, "")
                    Assert.Single(asked)
                End Using
                Assert.Equal(1, CInt(Sql(CStr(CObj(child).dbDc.CnnStr), $"SELECT COUNT(*) FROM NCDATA WHERE Machine='DP_M' AND {pane(1)} LIKE @p0", "%" & pane(5) & "%")))
                frm.Close()
            End Using
        Next
    End Sub

    <Fact>
    Public Sub MemoViewsMenuFindsTheTextOfItsFindBox()
        Using frm As Form = CType(Activator.CreateInstance(Assembly.LoadFrom(Path.Combine(AppDir, "Camman.exe")).GetType("Camman.frmMdi")), Form)
            Dim child As Form = OpenPaneInPartWindow(frm, "PluginCtlMemoUgView", "DataComment", "first line {0}", "DP430")
            ToolClick(child, "ToolMemoView")
            Dim memo As UserControl = Nothing
            Assert.True(PumpUntil(Function()
                                      memo = CType(child.GetType.GetProperty("_TbMemo", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(child), UserControl)
                                      Return memo IsNot Nothing AndAlso memo.Text = "first line DP430"
                                  End Function, 10000))
            Dim box As TextBox = CType(memo.GetType.GetProperty("TextBox1", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(memo), TextBox)
            ' A right click (WM_CONTEXTMENU) on the text opens the control's menu: Mono showed its TextBox's own menu
            ' (Control.context_menu, modal) instead.
            Assert.Null(GetType(Control).GetField("context_menu", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(box))
            Dim pt As Point = box.PointToScreen(New Point(5, 5))
            box.GetType.GetMethod("WndProc", BindingFlags.NonPublic Or BindingFlags.Instance).
                Invoke(box, New Object() {Message.Create(box.Handle, &H7B, box.Handle, New IntPtr(pt.Y << 16 Or pt.X))})
            Dim menu As ContextMenuStrip = box.ContextMenuStrip
            Assert.True(PumpUntil(Function() menu.Visible, 5000))
            CType(memo.GetType.GetProperty("ToolFindStr", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(memo), ToolStripTextBox).Text = "dp430"
            CType(memo.GetType.GetProperty("ToolFind", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(memo), ToolStripMenuItem).PerformClick()
            Assert.Equal("DP430", box.SelectedText)
            menu.Close()
            frm.Close()
        End Using
    End Sub
End Class
