Imports System.Data.Common
Imports System.IO
Imports System.Reflection
Imports BrariTro
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars
Imports JalleLia
Imports SolmeFen

''' <summary>
''' Data exchange and upkeep of CAMMAN as the running program joins them: the main window from
''' Camman.exe (loaded from the app folder as in CammanStartTests), its Extras tools and the
''' ClsDataExchange the import dialogs drive. Each test works on its own copies of the standard
''' database template.
''' </summary>
Public Class CammanExchangeTests
    Implements IDisposable

    Private Shared ReadOnly _AppDir As String = Path.Combine(AppContext.BaseDirectory, "../../../../../bin/app")
    Private ReadOnly _Dir As String = Path.Combine(Path.GetTempPath(), "CammanExchangeTests_" & Guid.NewGuid.ToString("N"))
    Private ReadOnly _Asm As Assembly = Assembly.LoadFrom(Path.Combine(_AppDir, "Camman.exe"))
    Private ReadOnly _Frm As Form
    ' Record names of this run: DsFromZip unpacks into the machines' $(Temp)\Job and $(Temp)\Nc.
    Private ReadOnly _Id As String = "T" & Guid.NewGuid.ToString("N").Substring(0, 8)

    Public Sub New()
        Directory.CreateDirectory(_Dir)
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        _Frm = CType(Activator.CreateInstance(_Asm.GetType("Camman.frmMdi")), Form)
        _Frm.Show()
        Assert.True(PumpUntil(Function() _Frm.Text.Contains(EvteVik.EvteVik.DbStd()), 60000), _Frm.Text)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _Frm.Close()
        _Frm.Dispose()
        Directory.Delete(_Dir, True)
        For Each strDir As String In {"Job", "Nc"}
            strDir = Path.Combine(Path.GetTempPath(), strDir)
            If Directory.Exists(strDir) Then Array.ForEach(Directory.GetFiles(strDir, _Id & "*"), AddressOf File.Delete)
        Next
    End Sub

    Private Shared Function PumpUntil(ByVal cond As Func(Of Boolean), ByVal ms As Integer) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew
        While Not cond() AndAlso sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return cond()
    End Function

    ''' <summary>A new standard database: a copy of the template the program creates its databases from.</summary>
    Private Function NewDb(ByVal strName As String) As BrariTroCls
        Dim strDb As String = Path.Combine(_Dir, strName)
        File.Copy(Path.Combine(_AppDir, "Template/NcData10.accdb"), strDb)
        Return DcOf(strDb)
    End Function

    Private Shared Function DcOf(ByVal strDb As String) As BrariTroCls
        Dim strProvider As String = Nothing, strSource As String = Nothing, strCnnStr As String = Nothing
        BrariTroGlobal.GetDcProperties(strDb, strProvider, strSource, strCnnStr)
        Return New BrariTroCls(strSource, strProvider, strCnnStr)
    End Function

    Private Shared Function Sql(ByVal dc As BrariTroCls, ByVal strSql As String, ParamArray values() As Object) As Object
        Using cnn As DbConnection = dc.Pf.CreateConnection()
            cnn.ConnectionString = dc.CnnStr
            cnn.Open()
            Using cmd As DbCommand = cnn.CreateCommand()
                cmd.CommandText = strSql
                For i As Integer = 0 To values.Length - 1
                    Dim p As DbParameter = cmd.CreateParameter()
                    p.ParameterName = "@p" & i
                    p.Value = values(i)
                    cmd.Parameters.Add(p)
                Next
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>A machine whose job and NC files lie in two folders, and records on it.</summary>
    Private Sub AddMachineAndRecords(ByVal dc As BrariTroCls, ByVal intDirType As Integer, ByVal strJob As String, ByVal strNc As String, ParamArray strFilenames() As String)
        Sql(dc, "INSERT INTO MACHINE (Machine, DirectoryType, PepsDirectory, NcDirectory, PepsFileExtension, NcFileExtension) VALUES ('Laser', @p0, @p1, @p2, 'dat', 'nc')", intDirType, strJob, strNc)
        For Each strFilename As String In strFilenames
            Sql(dc, "INSERT INTO NCDATA (Filename, Programnumber, Machine, DataType) VALUES (@p0, @p0, 'Laser', 0)", strFilename)
        Next
    End Sub

    ''' <summary>Runs one of frmMdi's task methods the way its menu tools run them.</summary>
    Private Sub RunTask(ByVal strMethod As String, ParamArray args() As Object)
        Dim mi As MethodInfo = _Frm.GetType.GetMethod(strMethod, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance)
        Dim t As New MyTask(_Frm, MyTask.enumMyTask.mtForm, strMethod)
        t.TaskAdd(New Task(Sub() mi.Invoke(_Frm, New Object() {t}.Concat(args).ToArray)))
        t.Run(_Frm, 120000)
        Assert.Equal("", t.ErrMsg)
    End Sub

    ''' <summary>The DsNcData frmMdi.GetDsFromDb loads from dc.</summary>
    Private Function DsFromDb(ByVal dc As BrariTroCls) As DsNcData
        _Frm.GetType.GetField("_dbDc", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(_Frm, dc)
        Dim mi As MethodInfo = _Frm.GetType.GetMethod("GetDsFromDb", BindingFlags.NonPublic Or BindingFlags.Instance)
        Return Task.Run(Function() CType(mi.Invoke(_Frm, {Nothing}), DsNcData)).Result
    End Function

    Private Function CamFilesOf(ByVal dc As BrariTroCls, ByVal strFilename As String) As List(Of String)
        Dim ds As DsNcData = DsFromDb(dc)
        Dim cf As New CamFiles(New CamData("049", ds.Tables("NcData").Rows.Find(strFilename)), -1, 0)
        Return cf.dicFile.Keys.Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f).ToList
    End Function

    ''' <summary>
    ''' A record with a machine set on a machine without a job folder: CamData resolves its folders (no job folder,
    ''' the NC folder with the set, the export folder with the record's name) and shows no error box.
    ''' </summary>
    <Fact>
    Public Sub CamDataOfARecordWithAMachineSetOnAMachineWithoutJobFolderResolvesItsFolders()
        Dim strNc As String = Path.Combine(_Dir, "Nc")
        Dim dc As BrariTroCls = NewDb("M.accdb")
        Sql(dc, "INSERT INTO MACHINE (Machine, DirectoryType, PepsDirectory, NcDirectory, ExportDirectory, PepsFileExtension, NcFileExtension) VALUES ('Laser', 0, '', @p0, @p1, 'dat', 'nc')", strNc, Path.Combine(_Dir, "Exp", "$(Filename)"))
        Sql(dc, "INSERT INTO NCDATA (Filename, Programnumber, Machine, MachineSet, DataType) VALUES ('P9', 'P9', 'Laser', 'M2', 0)")
        Dim ds As DsNcData = DsFromDb(dc)
        Dim cd As CamData = Nothing
        Dim lstBoxes As New List(Of String)
        Using XlsxListPluginsTests.AnswerMessageBox(DialogResult.Cancel, lstBoxes)
            cd = New CamData("049", ds.Tables("NcData").Rows.Find("P9"))
        End Using

        Assert.Equal(Path.Combine(strNc, "M2"), cd.DirNc)
        Assert.Equal(Path.Combine(_Dir, "Exp", "P9"), cd.DirExport)
        Assert.Equal("", cd.DirJob)
        Assert.Empty(lstBoxes)
    End Sub

    <Fact>
    Public Sub DsToZipThenDsFromZipIntoEmptyDbBringsBackRecordsAndFiles()
        Dim strP1 As String = _Id & "P1", strP2 As String = _Id & "P2"
        Dim strJob As String = Directory.CreateDirectory(Path.Combine(_Dir, "Job")).FullName
        Dim strNc As String = Directory.CreateDirectory(Path.Combine(_Dir, "Nc")).FullName
        File.WriteAllText(Path.Combine(strJob, strP1 & ".dat"), "job P1")
        File.WriteAllText(Path.Combine(strNc, strP1 & ".nc"), "N10 G0 X0")
        File.WriteAllText(Path.Combine(strJob, strP2 & ".dat"), "job P2")
        Dim dcA As BrariTroCls = NewDb("A.accdb")
        AddMachineAndRecords(dcA, 0, strJob, strNc, strP1, strP2)
        Dim fld As FieldInfo = _Frm.GetType.GetField("_dbDc", BindingFlags.NonPublic Or BindingFlags.Instance)
        Dim strZip As String = Path.Combine(_Dir, "A.zip")

        fld.SetValue(_Frm, dcA)
        RunTask("DsToZip", strZip, False)
        Dim dcB As BrariTroCls = NewDb("B.accdb")
        fld.SetValue(_Frm, dcB)
        RunTask("DsFromZip", strZip, False)

        Assert.Equal(2L, CLng(Sql(dcB, "SELECT COUNT(*) FROM NCDATA WHERE Machine='Laser'")))
        Assert.Equal(1L, CLng(Sql(dcB, "SELECT COUNT(*) FROM MACHINE")))
        Assert.Equal({strP1 & ".dat", strP1 & ".nc"}, CamFilesOf(dcB, strP1))
        Assert.Equal({strP2 & ".dat"}, CamFilesOf(dcB, strP2))
    End Sub

    ''' <summary>
    ''' Two files of one program imported as dlgDataExchangeImpFiles drives ClsDataExchange: the record
    ''' is added and its job and NC files land in the record's folders of its machine.
    ''' </summary>
    <Fact>
    Public Sub ImportFilesCopiesTwoFilesIntoTheRecordsFolders()
        Dim strImp As String = Directory.CreateDirectory(Path.Combine(_Dir, "Imp")).FullName
        File.WriteAllText(Path.Combine(strImp, "P7.dat"), "job P7")
        File.WriteAllText(Path.Combine(strImp, "P7.nc"), "N10 G0 X0")
        Dim dc As BrariTroCls = NewDb("C.accdb")
        AddMachineAndRecords(dc, 1, Path.Combine(_Dir, "Job"), Path.Combine(_Dir, "Nc"))
        ' The dialog's record template, its name set to the file's.
        Dim dt As DataTable = New DsNcData().Tables("NcData").Clone()
        Dim dr As DataRow = dt.NewRow()
        dr("Filename") = "P7"
        dr("ProgramNumber") = "P7"
        dr("Machine") = "Laser"
        dr("DataType") = 0
        dt.Rows.Add(dr)
        dt.AcceptChanges()

        Dim li As IClsDataExchange = NewDataExchange(dc, "$(Temp)")
        Assert.True(li.ImportFiles("P7", dt, strImp, strImp, "", EnumCamDirType.dirJob, Nothing, Nothing), li.LogToKey("P7"))
        li.Dispose()

        Assert.Equal(1L, CLng(Sql(dc, "SELECT COUNT(*) FROM NCDATA WHERE Filename='P7'")))
        Assert.Equal("job P7", File.ReadAllText(Path.Combine(_Dir, "Job", "P7", "P7.dat")))
        Assert.Equal("N10 G0 X0", File.ReadAllText(Path.Combine(_Dir, "Nc", "P7", "P7.nc")))
    End Sub

    ''' <summary>
    ''' ImportFiles from frmData as a user runs it: the machine is chosen in the record template's Machine
    ''' drop-down, OK imports the listed files of the import folder into a record on that machine.
    ''' </summary>
    <Fact>
    Public Sub ImportFilesDialogImportsTwoFilesToTheMachineChosenInItsDropDown()
        Dim strImp As String = Directory.CreateDirectory(Path.Combine(_Dir, "Imp")).FullName
        File.WriteAllText(Path.Combine(strImp, _Id & ".dat"), "job")
        File.WriteAllText(Path.Combine(strImp, _Id & ".nc"), "N10 G0 X0")
        Using dlg As Form = ImportFilesDialog(strImp)
            CType(Member(dlg, "OK_Button"), Button).PerformClick()
        End Using

        Assert.Equal(_Id, CStr(Sql(DcOf(EvteVik.EvteVik.DbStd()), "SELECT Machine FROM NCDATA WHERE Filename = @p0", _Id)))
        Assert.Equal("job", File.ReadAllText(Path.Combine(_Dir, "Job", _Id, _Id & ".dat")))
        Assert.Equal("N10 G0 X0", File.ReadAllText(Path.Combine(_Dir, "Nc", _Id, _Id & ".nc")))
    End Sub

    ''' <summary>
    ''' The files the user chooses in ImportFiles' files grid, a click on the first one's row selector and a Ctrl+click
    ''' on the third one's, are imported, each into a record; the second is not.
    ''' </summary>
    <Fact>
    Public Sub ImportFilesDialogImportsTheFilesClickedInItsFilesGrid()
        Dim strChosen As New List(Of String)
        Using dlg As Form = ImportFilesDialog(ImpDirOfThreeFiles())
            ' The user moves the dialog onto the screen and makes it taller: the files grid takes the room.
            dlg.Bounds = New Rectangle(0, 0, dlg.Width, dlg.Height + 100)
            PumpUntil(Function() False, 500)
            Dim dgv As DataGridView = CType(Member(dlg, "UltraGrid1"), Control).Controls.OfType(Of DataGridView).First
            strChosen.AddRange({0, 2}.Select(Function(i) Path.GetFileNameWithoutExtension(CStr(dgv.Rows(i).Cells("Filename").Value))))
            XClick(dgv, dgv.GetCellDisplayRectangle(-1, 0, True), "click 1")
            XClick(dgv, dgv.GetCellDisplayRectangle(-1, 2, True), "keydown ctrl", "click 1", "keyup ctrl")
            Dim ok As Button = CType(Member(dlg, "OK_Button"), Button)
            XClick(ok, ok.ClientRectangle, "click 1")
            Assert.True(PumpUntil(Function() Not dlg.Visible, 60000))
        End Using

        Dim dc As BrariTroCls = DcOf(EvteVik.EvteVik.DbStd())
        Assert.Equal(2L, CLng(Sql(dc, "SELECT COUNT(*) FROM NCDATA WHERE Filename IN (@p0, @p1)", strChosen(0), strChosen(1))))
        Assert.Equal(2L, CLng(Sql(dc, "SELECT COUNT(*) FROM NCDATA WHERE Filename LIKE @p0", _Id & "%")))
    End Sub

    ''' <summary>
    ''' A click on the first file's row selector and Shift+Down in ImportFiles' files grid choose the first two files:
    ''' both are imported, the third is not.
    ''' </summary>
    <Fact>
    Public Sub ImportFilesDialogImportsTheRowsShiftDownSelectsInItsFilesGrid()
        Using dlg As Form = ImportFilesDialog(ImpDirOfThreeFiles())
            ' The user moves the dialog onto the screen, so low that its files grid shows a part of its first row (as in a fresh HOME).
            Dim dgv As DataGridView = CType(Member(dlg, "UltraGrid1"), Control).Controls.OfType(Of DataGridView).First
            dlg.Bounds = New Rectangle(0, 0, dlg.Width, dlg.Height - dgv.ClientSize.Height + dgv.ColumnHeadersHeight + dgv.RowTemplate.Height * 3 \ 4 + SystemInformation.HorizontalScrollBarHeight)
            PumpUntil(Function() False, 500)
            XClick(dgv, dgv.GetCellDisplayRectangle(-1, 0, True), "click 1", "key shift+Down")
            Dim ok As Button = CType(Member(dlg, "OK_Button"), Button)
            XClick(ok, ok.ClientRectangle, "click 1")
            Assert.True(PumpUntil(Function() Not dlg.Visible, 60000))
        End Using

        Dim dc As BrariTroCls = DcOf(EvteVik.EvteVik.DbStd())
        Assert.Equal(2L, CLng(Sql(dc, "SELECT COUNT(*) FROM NCDATA WHERE Filename IN (@p0, @p1)", _Id & "A", _Id & "B")))
        Assert.Equal(2L, CLng(Sql(dc, "SELECT COUNT(*) FROM NCDATA WHERE Filename LIKE @p0", _Id & "%")))
    End Sub

    ''' <summary>The import folder with three NC files, the test's record names with A, B and C.</summary>
    Private Function ImpDirOfThreeFiles() As String
        Dim strImp As String = Directory.CreateDirectory(Path.Combine(_Dir, "Imp")).FullName
        For Each strC As String In {"A", "B", "C"}
            File.WriteAllText(Path.Combine(strImp, _Id & strC & ".nc"), "N10 G0 X0")
        Next
        Return strImp
    End Function

    ''' <summary>
    ''' frmData_All's ImportFiles dialog on the import folder (setting ImpDirJob, filter *.*), its record template's
    ''' Machine chosen in the drop-down: a new machine whose job and NC folders lie in the test's folder.
    ''' </summary>
    Private Function ImportFilesDialog(ByVal strImp As String) As Form
        Dim frmData As Form = ImportFilesWindow(strImp)
        Dim dlg As Form = CType(Activator.CreateInstance(_Asm.GetType("Camman.dlgDataExchangeImpFiles"), frmData), Form)
        dlg.Owner = frmData
        dlg.Show()
        ChooseMachine(dlg)
        Return dlg
    End Function

    ''' <summary>The new machine and the import settings in the database, frmData_All open.</summary>
    Private Function ImportFilesWindow(ByVal strImp As String) As Form
        Sql(DcOf(EvteVik.EvteVik.DbStd()), "INSERT INTO MACHINE (Machine, DirectoryType, PepsDirectory, NcDirectory, PepsFileExtension, NcFileExtension) VALUES (@p0, 1, @p1, @p2, 'dat', 'nc')", _Id, Path.Combine(_Dir, "Job"), Path.Combine(_Dir, "Nc"))
        Dim stU As Object = _Asm.GetType("Camman.clsGlobal").GetField("StU").GetValue(Nothing)
        stU.Item("ImpFiles_ImpDirJob") = strImp
        stU.Item("ImpFiles_ImpFilter") = "*.*"
        ToolClick(_Frm, "ToolfrmDataAll")
        Return _Frm.MdiChildren.Single(Function(f) f.Name = "frmData_All")
    End Function

    Private Shared Sub ToolClick(ByVal frm As Form, ByVal strKey As String)
        frm.GetType.GetMethod("UltraToolbarsManager1_ToolClick", BindingFlags.NonPublic Or BindingFlags.Instance).
            Invoke(frm, New Object() {Nothing, New ToolClickEventArgs(New ButtonTool(strKey), Nothing)})
    End Sub

    ''' <summary>The new machine chosen in the drop-down of the dialog's record template.</summary>
    Private Sub ChooseMachine(ByVal dlg As Form)
        PumpUntil(Function() False, 1000)
        Dim ug As UltraGrid = CType(Member(Member(dlg, "CtlData1"), "UltraGrid1"), UltraGrid)
        ug.ActiveCell = ug.Rows(0).Cells("Machine")
        ug.PerformAction(UltraGridAction.EnterEditMode)
        Dim cb As ComboBox = ug.Controls(0).Controls.OfType(Of ComboBox).Single
        cb.DroppedDown = True
        cb.SelectedIndex = cb.FindStringExact(_Id)
        ug.PerformAction(UltraGridAction.ExitEditMode)
    End Sub

    ''' <summary>
    ''' frmData_All's ImportFiles onto a machine that came into the database after the window opened (from the machine
    ''' window or an add-in): the window reads its machines again, so the imported record shows without an error mark
    ''' and its files pane lists the imported file.
    ''' </summary>
    <Fact>
    Public Sub ImportFilesOntoAMachineNewerThanItsWindowShowsTheRecordsFile()
        ToolClick(_Frm, "ToolfrmDataAll")
        Dim frmData As Form = ImportFilesWindow(ImpDirOfThreeFiles())
        Using tmr As New Timer With {.Interval = 200}
            AddHandler tmr.Tick, Sub()
                                     Dim dlg As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Name = "dlgDataExchangeImpFiles" AndAlso f.Visible)
                                     If dlg Is Nothing Then Return
                                     tmr.Stop()
                                     ChooseMachine(dlg)
                                     CType(Member(dlg, "OK_Button"), Button).PerformClick()
                                 End Sub
            tmr.Start()
            ToolClick(frmData, "ToolImportFiles")
        End Using
        Dim grid As UltraGrid = CType(Member(frmData, "UltraGrid1"), UltraGrid)
        Dim row As UltraGridRow = grid.Rows.Cast(Of UltraGridRow).Single(Function(r) CStr(r.Cells("Filename").Value) = _Id & "A")
        Assert.False(CType(row.ListObject, DataRowView).Row.HasErrors)
        grid.ActiveRow = row
        Dim fld As FieldInfo = frmData.GetType.GetField("_objCamFiles", BindingFlags.NonPublic Or BindingFlags.Instance)
        Assert.True(PumpUntil(Function() fld.GetValue(frmData) IsNot Nothing, 20000))
        Assert.Equal({_Id & "A.nc"}, CType(fld.GetValue(frmData), CamFiles).dicFile.Keys.Select(Function(f) Path.GetFileName(f)))
    End Sub

    Private Shared Function Member(ByVal obj As Object, ByVal strName As String) As Object
        Return obj.GetType.GetProperty(strName, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(obj)
    End Function

    ''' <summary>The user's mouse and keys (xdotool on the test's display) in the middle of a part of a control, one after the other.</summary>
    Friend Shared Sub XClick(ByVal ctl As Control, ByVal rc As Rectangle, ParamArray strActions() As String)
        Dim pt As Point = ctl.PointToScreen(New Point(rc.X + rc.Width \ 2, rc.Y + rc.Height \ 2))
        For Each strAction As String In strActions.Prepend($"mousemove {pt.X} {pt.Y}")
            Process.Start("xdotool", strAction).WaitForExit()
            PumpUntil(Function() False, 300)
        Next
    End Sub

    ''' <summary>The exchange object of the import and export dialogs, from and to one database (or to dcDst).</summary>
    Private Function NewDataExchange(ByVal dc As BrariTroCls, ByVal strDstDir As String, Optional ByVal dcDst As BrariTroCls = Nothing) As IClsDataExchange
        Dim li As IClsDataExchange = CType(Activator.CreateInstance(_Asm.GetType("Camman.ClsDataExchange")), IClsDataExchange)
        li.bolNstRelDel = True
        li.DbDcSrc = dc
        li.DbDcSrcInit()
        li.DbDcDst = If(dcDst, dc)
        li.DbDcDstInit()
        li.strDstDir = strDstDir
        li.intExpRowModeD = IClsDataExchange.enumExpRowModeD.Add
        li.intExpRowModeM = IClsDataExchange.enumExpRowModeD.Add
        Return li
    End Function

    ''' <summary>
    ''' frmData's ExportToZip and ImportFromZip into an empty database: the record comes back with its
    ''' files, and the archive's NcData.xml stays out of the record's folders.
    ''' </summary>
    <Fact>
    Public Sub ExportToZipThenImportFromZipBringsBackOnlyTheRecordsFiles()
        Dim strJob As String = Directory.CreateDirectory(Path.Combine(_Dir, "Job")).FullName
        Dim strNc As String = Directory.CreateDirectory(Path.Combine(_Dir, "Nc")).FullName
        File.WriteAllText(Path.Combine(strJob, "P8.dat"), "job P8")
        File.WriteAllText(Path.Combine(strNc, "P8.nc"), "N10 G0 X0")
        Dim dcA As BrariTroCls = NewDb("A.accdb")
        AddMachineAndRecords(dcA, 0, strJob, strNc, "P8")
        Dim liExp As IClsDataExchange = NewDataExchange(dcA, Path.Combine(_Dir, "Zip"))
        liExp.strSrcDataComment = ""
        Assert.True(liExp.ExportToZip("P8", "A", Nothing, Nothing), liExp.LogToKey("P8"))
        liExp.Dispose()
        Dim dcB As BrariTroCls = NewDb("B.accdb")
        Dim liImp As IClsDataExchange = NewDataExchange(dcB, Path.Combine(_Dir, "B"))
        Assert.True(liImp.ImportFromZip(Path.Combine(_Dir, "Zip", "P8_A.zip")), liImp.LogToKey("P8"))
        liImp.Dispose()

        Assert.Equal({"P8.dat", "P8.nc"}, CamFilesOf(dcB, "P8"))
    End Sub

    ''' <summary>
    ''' frmData's ExportToDb with the primary key casing set to upper (Config - Settings): the record reaches the other
    ''' database under its upper-cased name with its own program number upper-cased.
    ''' </summary>
    <Fact>
    Public Sub ExportToDbWithUpperKeyCasingKeepsTheRecordsProgramNumber()
        Dim sta As Object = _Asm.GetType("Camman.clsGlobal").GetField("StA").GetValue(Nothing)
        sta("PrimaryKeyCharacterCasing") = CharacterCasing.Upper
        Try
            Dim dcA As BrariTroCls = NewDb("A.accdb")
            AddMachineAndRecords(dcA, 0, _Dir, _Dir)
            Sql(dcA, "INSERT INTO NCDATA (Filename, Programnumber, Machine, DataType) VALUES ('p9', 'o9', 'Laser', 0)")
            Dim dcB As BrariTroCls = NewDb("B.accdb")
            Dim li As IClsDataExchange = NewDataExchange(dcA, Path.Combine(_Dir, "B"), dcB)
            Assert.True(li.ExportToDb("p9", Nothing, Nothing), li.LogToKey("p9"))
            li.Dispose()
            Assert.Equal("O9", Sql(dcB, "SELECT Programnumber FROM NCDATA WHERE Filename = 'P9'"))
        Finally
            sta("PrimaryKeyCharacterCasing") = CharacterCasing.Normal
        End Try
    End Sub

    ''' <summary>
    ''' Extras - ImportFromDs: the row status the user picks in the dialog's settings grid (Modified, a double-click on Added)
    ''' is kept by OK (an import of nothing, confirmed) and shows again when the dialog opens next.
    ''' </summary>
    <Fact>
    Public Sub ImportFromDsKeepsTheRowStatusChosenInItsSettings()
        Dim rowStatus = Function(dlg As Form) Member(dlg, "GalsaRen1").SelectedObject.ImpDbRowStatus.ToString
        Using tmr As New Timer With {.Interval = 500}
            AddHandler tmr.Tick, Sub()
                                     For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                                         If f.GetType.Name = "MessageBoxForm" OrElse f.Name = "dlgDataExchangeImpDsMsg" Then
                                             f.DialogResult = DialogResult.OK
                                         ElseIf f.Name = "dlgDataExchangeImpDs" AndAlso f.Tag Is Nothing Then
                                             f.Tag = "picked"
                                             f.Location = Point.Empty
                                             NextGridValue(CType(Member(f, "GalsaRen1"), PropertyGrid), "ImpDbRowStatus")
                                         ElseIf f.Name = "dlgDataExchangeImpDs" AndAlso "picked".Equals(f.Tag) AndAlso rowStatus(f) = "Modified" Then
                                             f.Tag = "OK"
                                             f.BeginInvoke(New Action(AddressOf CType(Member(f, "OK_Button"), Button).PerformClick))
                                         End If
                                     Next
                                 End Sub
            tmr.Start()
            ToolClick(_Frm, "ToolImportFromDs")
        End Using
        Dim strShown As String = Nothing
        Using tmr As New Timer With {.Interval = 500}
            AddHandler tmr.Tick, Sub()
                                     Dim dlg As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Name = "dlgDataExchangeImpDs" AndAlso f.Visible AndAlso f.Tag Is Nothing)
                                     If dlg Is Nothing Then Return
                                     strShown = rowStatus(dlg)
                                     dlg.Close()
                                 End Sub
            tmr.Start()
            ToolClick(_Frm, "ToolImportFromDs")
        End Using
        Assert.Equal("Modified", strShown)
    End Sub

    ''' <summary>The user picks the property's row in a settings grid and double-clicks its value box: the next value of its list.</summary>
    Private Shared Sub NextGridValue(ByVal grid As PropertyGrid, ByVal strName As String)
        Dim gi As GridItem = grid.SelectedGridItem
        Do While gi?.Parent IsNot Nothing
            gi = gi.Parent
        Loop
        grid.SelectedGridItem = gi.GridItems.Cast(Of GridItem).SelectMany(Function(c) c.GridItems.Cast(Of GridItem)).First(Function(r) r.PropertyDescriptor?.Name = strName)
        Dim view As Control = grid.Controls.Cast(Of Control).SelectMany(Function(c) c.Controls.Cast(Of Control)).First(Function(c) c.GetType.Name = "PropertyGridView")
        Dim box As Control = view.Controls.Cast(Of Control).First(Function(c) c.Visible)
        Dim pt As Point = box.PointToScreen(New Point(box.Width \ 2, box.Height \ 2))
        Process.Start("xdotool", $"mousemove {pt.X} {pt.Y} click --repeat 2 1")
    End Sub

    ''' <summary>
    ''' Extras - LockClearAll on the standard database: after its question is answered with Yes, the
    ''' record and file locks of every user are gone.
    ''' </summary>
    <Fact>
    Public Sub ToolLockClearAllRemovesTheLockRows()
        Dim dc As BrariTroCls = DcOf(EvteVik.EvteVik.DbStd())
        Sql(dc, "INSERT INTO FILELOCK (Filename, WsId, UserId) VALUES ('P1', 'OTHERPC', 'OTHER')")
        Sql(dc, "INSERT INTO FILELOCKTASKID (Path, TaskId, WsId, UserId) VALUES ('/x/P1.dat', 1, 'OTHERPC', 'OTHER')")
        ' Answers the question and the closing message as a user would.
        Dim tmr As New Timer With {.Interval = 200}
        AddHandler tmr.Tick, Sub()
                                 For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                                     For Each b As Button In f.Controls.OfType(Of Button).ToList
                                         If b.Text.Replace("&", "") = "Yes" OrElse b.Text = "OK" Then
                                             b.PerformClick()
                                             Exit For
                                         End If
                                     Next
                                 Next
                             End Sub
        tmr.Start()
        Dim toolClick As MethodInfo = _Frm.GetType.GetMethod("UltraToolbarsManager1_ToolClick", BindingFlags.NonPublic Or BindingFlags.Instance)
        toolClick.Invoke(_Frm, New Object() {Nothing, New ToolClickEventArgs(New ButtonTool("ToolLockClearAll"), Nothing)})
        tmr.Dispose()

        Assert.Equal(0L, CLng(Sql(dc, "SELECT COUNT(*) FROM FILELOCK")))
        ' The process locks go; the licence counters ("LIC_...") of running programs stay, as the code keeps them.
        Assert.Equal(0L, CLng(Sql(dc, "SELECT COUNT(*) FROM FILELOCKTASKID WHERE NOT(Path LIKE 'LIC_%')")))
    End Sub

    ''' <summary>
    ''' The import dialogs' record grid (ctlData) is sized by its dock pane before the dialog binds
    ''' it: that resize shows no error box.
    ''' </summary>
    <Fact>
    Public Sub RecordGridResizedBeforeItIsBoundShowsNoErrorBox()
        Dim ctl As Control = CType(Activator.CreateInstance(_Asm.GetType("Camman.ctlData")), Control)
        Dim lstBoxes As New List(Of String)
        Using host As New Form, tmr As New Timer With {.Interval = 100}
            AddHandler tmr.Tick, Sub()
                                     For Each f As Form In Application.OpenForms.Cast(Of Form).Where(Function(x) x.GetType.Name = "MessageBoxForm").ToList
                                         lstBoxes.Add(f.Controls.Cast(Of Control).Select(Function(c) c.Text).FirstOrDefault)
                                         f.Close()
                                     Next
                                 End Sub
            tmr.Start()
            host.Controls.Add(ctl)
            host.Show()
            ctl.Size = New Size(400, 300)
            PumpUntil(Function() False, 300)
        End Using
        Assert.Empty(lstBoxes)
    End Sub
End Class
