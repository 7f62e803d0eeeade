Imports System.Data.Common
Imports System.IO
Imports System.Reflection
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars

''' <summary>
''' Camman's program calls: the part window on the standard database, with two records of a machine whose job
''' files lie in a folder of their own, hands the selected record to the programs it starts (CamInfo.xml, the
''' placeholders of an add-in's arguments, the SAP exchange files). Camman.exe is loaded from the app folder as
''' in CammanStartTests.
''' </summary>
Public Class CammanProgramCallTests
    Implements IDisposable

    Private Shared ReadOnly _AppDir As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../../bin/app"))
    Private ReadOnly _Dir As String = Path.Combine(Path.GetTempPath(), "CammanProgramCallTests")
    Private ReadOnly _Asm As Assembly = Assembly.LoadFrom(Path.Combine(_AppDir, "Camman.exe"))
    Private ReadOnly _Mdi As Form
    Private _Frm As Form
    Private ReadOnly _Ug As UltraGrid

    ''' <summary>Starts Camman, adds machine C5Laser (job files *.job in _Dir, the PEPS stand-in as its program call) with records P100 and P200, and
    ''' opens the part window with P100 selected. An add-in row is added to Addins.xml first.</summary>
    Public Sub New()
        If Directory.Exists(_Dir) Then Directory.Delete(_Dir, True)
        Directory.CreateDirectory(_Dir)
        File.WriteAllText(Path.Combine(_Dir, "P100.job"), "job P100")
        File.WriteAllText(Path.Combine(_Dir, "C5.env"), "")
        File.WriteAllText(Path.Combine(_Dir, "args.sh"), "#!/bin/sh" & vbLf & "echo ""$@"" > """ & Path.Combine(_Dir, "args.txt") & """" & vbLf)
        Process.Start("chmod", "+x """ & Path.Combine(_Dir, "args.sh") & """").WaitForExit()
        Dim strAddins As String = Path.Combine(EvteVik.EvteVik.ComDocsAppDir(), "Addins.xml")
        Directory.CreateDirectory(EvteVik.EvteVik.ComDocsAppDir())
        Dim addins As XDocument = If(File.Exists(strAddins), XDocument.Load(strAddins), New XDocument(New XElement("AddIns")))
        addins.Root.Elements("AddIn").Where(Function(a) a.<Key>.Value = "C5Args").Remove()
        addins.Root.Add(New XElement("AddIn", New XElement("Key", "C5Args"), New XElement("Path", Path.Combine(_Dir, "args.sh")),
                                     New XElement("Show", 1), New XElement("FullFile", "$(FullFileJob)"), New XElement("WinStyle", 0), New XElement("CallMode", 3),
                                     New XElement("Parameter", "/hwnd $(hwnd) /info $(Temp)/CamInfo.xml /file $(FullFile) /dir $(FullFileDir) /name $(Name) /key $(addinkey)")))
        addins.Save(strAddins)
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        _Mdi = CType(Activator.CreateInstance(_Asm.GetType("Camman.frmMdi")), Form)
        _Mdi.Show()
        Assert.True(PumpUntil(Function() _Mdi.Text.Contains(EvteVik.EvteVik.DbStd()), 60000), _Mdi.Text)
        Exec("DELETE FROM NCDATA WHERE Machine = 'C5Laser'")
        Exec("DELETE FROM MACHINE WHERE Machine = 'C5Laser'")
        Exec("INSERT INTO MACHINE (Machine, DirectoryType, PepsDirectory, PepsFileExtension, PepsCall) VALUES ('C5Laser', 0, '" & _Dir & "', 'job', '""" &
             Path.Combine(_AppDir, "solidcuta.exe") & """ -d" & _Dir & " -s" & Path.Combine(_Dir, "C5.env") & " $(FileName)')")
        Exec("INSERT INTO NCDATA (Filename, Machine, Name, OrderNumber, DataType) VALUES ('P100', 'C5Laser', 'Bracket', 'A-7', 0), ('P200', 'C5Laser', 'Cover', 'A-8', 0)")
        ' The machines are cached for all windows: they are read again, as after an edit in the machine window.
        Dim glb As Type = _Asm.GetType("Camman.clsGlobal")
        glb.GetProperty("DsNcDataMachine").SetValue(Nothing, Nothing)
        glb.GetMethod("DsNcDataMachineRefresh").Invoke(Nothing, Nothing)


        Dim toolClick As MethodInfo = _Mdi.GetType.GetMethod("UltraToolbarsManager1_ToolClick", BindingFlags.NonPublic Or BindingFlags.Instance)
        toolClick.Invoke(_Mdi, New Object() {Nothing, New ToolClickEventArgs(New ButtonTool("ToolfrmDataPrt"), Nothing)})
        Assert.True(PumpUntil(Function()
                                  _Frm = _Mdi.MdiChildren.FirstOrDefault(Function(f) f.Name = "frmData_Prt")
                                  Return _Frm IsNot Nothing AndAlso _Frm.Visible
                              End Function, 60000))
        _Ug = CType(Member(_Frm, "UltraGrid1"), UltraGrid)
        ' A row filter that an earlier run left on the part window is taken off.
        _Ug.DisplayLayout.Bands(0).ColumnFilters.ClearAllFilters()
        CObj(_Frm).FilterRowApply(True)
        ' A part window reopened from the last session has not loaded yet: it loads as the menu's reload does.
        ' Other tests may have left part records of their own in the standard database.
        Dim bothShown = Function() _Ug.Rows.Cast(Of UltraGridRow).Count(Function(r) {"P100", "P200"}.Contains(CStr(r.Cells("Filename").Value))) = 2
        If Not PumpUntil(bothShown, 5000) Then CObj(_Frm).DataLoad()
        Assert.True(PumpUntil(bothShown, 20000))
        _Ug.ActiveRow = _Ug.Rows.Cast(Of UltraGridRow).First(Function(r) CStr(r.Cells("Filename").Value) = "P100")
        _Ug.Selected.Rows.Add(_Ug.ActiveRow)
        Application.DoEvents()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The part window closes first with its filters cleared, so that the next start does not reopen it filtered.
        If _Frm IsNot Nothing Then
            _Frm.GetType.GetMethod("UltraToolbarsManager1_ToolClick", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(_Frm, New Object() {Nothing, New ToolClickEventArgs(New ButtonTool("ToolRowFilterClear"), Nothing)})
            _Frm.Close()
        End If
        _Mdi.Close()
        Exec("DELETE FROM NCDATA WHERE Machine = 'C5Laser'")
        Exec("DELETE FROM MACHINE WHERE Machine = 'C5Laser'")
        Dim strAddins As String = Path.Combine(EvteVik.EvteVik.ComDocsAppDir(), "Addins.xml")
        Dim addins As XDocument = XDocument.Load(strAddins)
        addins.Root.Elements("AddIn").Where(Function(a) a.<Key>.Value = "C5Args").Remove()
        addins.Save(strAddins)
        Directory.Delete(_Dir, True)
    End Sub

    Private Shared Function PumpUntil(ByVal cond As Func(Of Boolean), ByVal ms As Integer) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew
        While Not cond() AndAlso sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return cond()
    End Function

    Private Shared Function Member(ByVal obj As Object, ByVal strName As String) As Object
        Dim flags As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance
        Dim fi As FieldInfo = obj.GetType.GetField(strName, flags)
        If fi IsNot Nothing Then Return fi.GetValue(obj)
        Return obj.GetType.GetProperty(strName, flags).GetValue(obj)
    End Function

    Private Shared Function Exec(ByVal strSql As String) As DataTable
        Using cnn As DbConnection = DbProviderFactories.GetFactory("System.Data.OleDb").CreateConnection()
            cnn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & EvteVik.EvteVik.DbStd()
            cnn.Open()
            Using cmd As DbCommand = cnn.CreateCommand()
                cmd.CommandText = strSql
                Dim dt As New DataTable
                Using r As DbDataReader = cmd.ExecuteReader()
                    dt.Load(r)
                End Using
                Return dt
            End Using
        End Using
    End Function

    ''' <summary>Camman's all-user setting (StA).</summary>
    Private Sub SetStA(ByVal strKey As String, ByVal value As Object)
        Dim sta As Object = _Asm.GetType("Camman.clsGlobal").GetField("StA").GetValue(Nothing)
        sta(strKey) = value
    End Sub

    <Fact>
    Public Sub CamInfoWriteHandsOverTheSelectedRecordWithItsFilesAndMachine()
        Dim strInfo As String = Path.Combine(_Dir, "CamInfo.xml")
        _Asm.GetType("Camman.clsCamInfo").GetMethod("Write").Invoke(Nothing, New Object() {"prg.exe """ & strInfo & """ /Files /Machine", _Ug, New List(Of String) From {Path.Combine(_Dir, "P100.job")}, "cnn"})
        Dim doc As XElement = XElement.Load(strInfo)
        Assert.Equal("cnn", doc.<Mdb>.Value)
        Assert.Equal({"P100"}, doc.<NcData>.Select(Function(x) x.<Filename>.Value))
        Assert.Equal("Bracket", doc.<NcData>.<Name>.Value)
        Dim ncFile As XElement = doc.<NcFile>.Single
        Assert.Equal({"P100", Path.Combine(_Dir, "P100.job"), "-1"}, {ncFile.<FileName>.Value, ncFile.<FullFile>.Value, ncFile.<IsSelected>.Value})
        Assert.Equal("C5Laser", doc.<NcMachine>.<Machine>.Value)
    End Sub

    <Fact>
    Public Sub AddinProgramIsStartedWithTheRecordsPlaceholdersAndItsCamInfo()
        Dim toolClick As MethodInfo = _Frm.GetType.GetMethod("UltraToolbarsManager1_ToolClick", BindingFlags.NonPublic Or BindingFlags.Instance)
        toolClick.Invoke(_Frm, New Object() {Nothing, New ToolClickEventArgs(New ButtonTool("PluginExe_C5Args"), Nothing)})
        ' CallMode 3 waits for the program, so its arguments are there when the tool returns.
        Dim strInfo As String = Path.Combine(EvteVik.EvteVik.TmpDir(), "CamInfo.xml")
        Assert.Equal(String.Format("/hwnd {0} /info {1} /file {2} /dir {3} /name Bracket /key C5Args", _Mdi.Handle, strInfo, Path.Combine(_Dir, "P100.job"), _Dir),
                     File.ReadAllText(Path.Combine(_Dir, "args.txt")).Trim)
        Assert.Equal({"P100"}, XElement.Load(strInfo).<NcData>.Select(Function(x) x.<Filename>.Value))
    End Sub

    <Fact>
    Public Sub PepsCallStartsPepsWithTheRecordsJobAndLocksTheJobToItOncePepsShowsIt()
        SetStA("PepsExes", "/pepsfab.exe;/pepscut.exe;/solidcut.exe;/solidcuta.exe")
        ' Should dlgPeps never see PEPS, it and any message box are closed after 30 s instead of holding the run.
        Dim guard As New System.Windows.Forms.Timer With {.Interval = 30000}
        AddHandler guard.Tick, Sub()
                                   guard.Stop()
                                   For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.Modal).ToList
                                       f.Close()
                                   Next
                               End Sub
        guard.Start()
        Dim strJob As String = Path.Combine(_Dir, "P100.job")
        Dim dt As DataTable = Nothing
        Try
            Dim toolClick As MethodInfo = _Frm.GetType.GetMethod("UltraToolbarsManager1_ToolClick", BindingFlags.NonPublic Or BindingFlags.Instance)
            toolClick.Invoke(_Frm, New Object() {Nothing, New ToolClickEventArgs(New ButtonTool("ToolProgramCall"), Nothing)})
            ' dlgPeps returned OK: the job is locked to the PEPS process that shows it.
            dt = Exec("SELECT TaskId FROM FileLockTaskId WHERE Path = '" & strJob & "'")
            Assert.Equal(1, dt.Rows.Count)
            Dim strCmd As String = File.ReadAllText("/proc/" & CInt(dt.Rows(0)(0)) & "/cmdline").Replace(ChrW(0), " ")
            Assert.Contains(Path.Combine(_AppDir, "solidcuta.exe") & " -d" & _Dir & " -s" & Path.Combine(_Dir, "C5.env") & " P100", strCmd)
        Finally
            guard.Stop()
            If dt IsNot Nothing AndAlso dt.Rows.Count = 1 Then Process.GetProcessById(CInt(dt.Rows(0)(0))).Kill()
        End Try
    End Sub

    <Fact>
    Public Sub SapExchangeFiltersTheRecordsOfTheCsvAndStartsTheSapProgram()
        SetStA("SapFilter", "OrderNumber = '$(1)'")
        SetStA("SapPrgCall", Path.Combine(_Dir, "args.sh"))
        SetStA("SapPrgArgs", "/f $(Temp)/CamInfo.xml /order $(1) /name $(Name)")
        SetStA("SapCsvEn", 65001)
        Dim strTmpCam As String = EvteVik.EvteVik.TmpDirCam()
        Directory.CreateDirectory(strTmpCam)
        File.WriteAllText(Path.Combine(strTmpCam, "sap1.csv"), "K1;A-8;x")
        File.WriteAllText(Path.Combine(strTmpCam, "sap1.rdy"), "")
        _Asm.GetType("Camman.clsSap").GetMethod("SapFilter").Invoke(Nothing, New Object() {_Ug, _Frm})
        ' The pair went to the backup folder; the grid shows the record of the order, which the program gets.
        Assert.False(File.Exists(Path.Combine(strTmpCam, "sap1.rdy")))
        Assert.True(File.Exists(Path.Combine(EvteVik.EvteVik.TmpDir(), "CAMMANBACKUP", "sap1.csv")))
        Assert.Equal({"P200"}, _Ug.Rows.Cast(Of UltraGridRow).Where(Function(r) Not r.IsFilteredOut).Select(Function(r) CStr(r.Cells("Filename").Value)))
        Assert.True(PumpUntil(Function() File.Exists(Path.Combine(_Dir, "args.txt")), 10000))
        Assert.Equal(String.Format("/f {0} /order A-8 /name Cover", Path.Combine(EvteVik.EvteVik.TmpDir(), "CamInfo.xml")), File.ReadAllText(Path.Combine(_Dir, "args.txt")).Trim)
    End Sub
End Class
