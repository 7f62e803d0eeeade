Imports System.Data.Common
Imports System.IO
Imports System.Reflection
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinToolbars

''' <summary>
''' frmData_Prt as the View menu opens it on the standard database (demo mode): records are added,
''' copied and deleted with its tools, the grid's row filter reloads the records, and plug-in
''' feedback reaches the form; the machine window saves a row's edit when the row is left, keeps an edit whose save fails and refuses a machine name that is there. Camman.exe
''' is loaded from the app folder as in CammanStartTests.
''' </summary>
Public Class CammanDataTests

    Private Shared ReadOnly AppExe As String = Path.Combine(AppContext.BaseDirectory, "../../../../../bin/app/Camman.exe")

    Private Shared Function PumpUntil(ByVal cond As Func(Of Boolean), ByVal ms As Integer) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew
        While Not cond() AndAlso sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return cond()
    End Function

    ''' <summary>Starts CAMMAN, gives the standard database a machine (and the rows of strSql) and opens frmData_Prt.</summary>
    Private Shared Function OpenPartWindow(ByVal frm As Form, ByVal asm As Assembly, ParamArray strSql() As String) As Form
        frm.Show()
        Assert.True(PumpUntil(Function() frm.Text.Contains(EvteVik.EvteVik.DbStd()), 60000), frm.Text)
        Using cnn As DbConnection = DbProviderFactories.GetFactory("System.Data.OleDb").CreateConnection
            cnn.ConnectionString = CnnStr(asm)
            cnn.Open()
            Dim cmd As DbCommand = cnn.CreateCommand
            cmd.CommandText = "DELETE FROM NCDATA WHERE Filename LIKE 'CT%'"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "DELETE FROM MACHINE WHERE Machine LIKE 'CT_%'"
            cmd.ExecuteNonQuery()
            cmd.CommandText = "INSERT INTO MACHINE (Machine, DirectoryType) VALUES ('CT_M', 0)"
            cmd.ExecuteNonQuery()
            For Each strRow As String In strSql
                cmd.CommandText = strRow
                cmd.ExecuteNonQuery()
            Next
        End Using
        asm.GetType("Camman.clsGlobal").GetProperty("DsNcDataMachine").SetValue(Nothing, Nothing)
        Dim child As Form = OpenChild(frm, "ToolfrmDataPrt", "frmData_Prt")
        ' A window the start reopened was loaded before the machine was there.
        CObj(child).DataLoad()
        Return child
    End Function

    ''' <summary>Opens an MDI window of CAMMAN with its tool.</summary>
    Private Shared Function OpenChild(ByVal frm As Form, ByVal key As String, ByVal name As String) As Form
        ToolClick(frm, key)
        Dim child As Form = Nothing
        Assert.True(PumpUntil(Function()
                                  child = frm.MdiChildren.FirstOrDefault(Function(f) f.Name = name)
                                  Return child IsNot Nothing AndAlso child.Visible
                              End Function, 60000))
        Return child
    End Function

    ''' <summary>A Friend member (control, property) of a form of Camman.exe.</summary>
    Private Shared Function Member(ByVal obj As Object, ByVal name As String) As Object
        Return obj.GetType.GetProperty(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(obj)
    End Function

    Private Shared Sub ToolClick(ByVal frm As Form, ByVal key As String)
        frm.GetType.GetMethod("UltraToolbarsManager1_ToolClick", BindingFlags.NonPublic Or BindingFlags.Instance).
            Invoke(frm, New Object() {Nothing, New ToolClickEventArgs(New ButtonTool(key), Nothing)})
    End Sub

    ''' <summary>Runs answer on the first open form that match finds while a modal dialog is up.</summary>
    Private Shared Function OnDialog(ByVal match As Func(Of Form, Boolean), ByVal answer As Action(Of Form)) As Timer
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               Dim dlg As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(match)
                               If dlg Is Nothing Then Return
                               t.Stop()
                               answer(dlg)
                           End Sub
        t.Start()
        Return t
    End Function

    ''' <summary>The connection string of the database CAMMAN works on (the standard database).</summary>
    Private Shared Function CnnStr(ByVal asm As Assembly) As String
        Return "Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & EvteVik.EvteVik.DbStd()
    End Function

    Private Shared Function NcDataCount(ByVal child As Form, ByVal where As String) As Integer
        Using cnn As DbConnection = DbProviderFactories.GetFactory("System.Data.OleDb").CreateConnection
            cnn.ConnectionString = CStr(CObj(child).dbDc.CnnStr)
            cnn.Open()
            Dim cmd As DbCommand = cnn.CreateCommand
            cmd.CommandText = "SELECT COUNT(*) FROM NCDATA WHERE " & where
            Return CInt(cmd.ExecuteScalar)
        End Using
    End Function

    ''' <summary>Adds a record with dlgDataAdd, adds its copy under the next key and deletes the copy.</summary>
    Private Shared Function AddRow(ByVal child As Form, ByVal key As String, ByVal filename As String) As String
        Dim proposed As String = Nothing
        Using OnDialog(Function(f) f.Name = "dlgDataAdd",
                       Sub(dlg)
                           Dim tb As TextBox = CType(Member(dlg, "TextBoxFilename"), TextBox)
                           proposed = tb.Text
                           If filename IsNot Nothing Then tb.Text = filename
                           CType(Member(dlg, "ComboBoxMachine"), ComboBox).SelectedItem = "CT_M"
                           CType(Member(dlg, "OK_Button"), Button).PerformClick()
                       End Sub)
            ToolClick(child, key)
        End Using
        Return proposed
    End Function

    <Fact>
    Public Sub RowAddCopyAndDeleteFromDbChangeTheStandardDb()
        Dim asm As Assembly = Assembly.LoadFrom(AppExe)
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            Dim child As Form = OpenPartWindow(frm, asm)
            Dim grid As UltraGrid = CType(Member(child, "UltraGrid1"), UltraGrid)

            AddRow(child, "ToolRowAdd", "CT100")
            Assert.Equal(1, NcDataCount(child, "Filename = 'CT100' AND DataType = 0 AND Machine = 'CT_M'"))

            grid.ActiveRow = grid.Rows.Cast(Of UltraGridRow).First(Function(r) CStr(r.Cells("Filename").Value) = "CT100")
            Dim copyKey As String = AddRow(child, "ToolRowCopy", Nothing)
            Assert.Equal("CT101", copyKey)
            Assert.Equal(1, NcDataCount(child, "Filename = 'CT101' AND DataType = 0 AND Machine = 'CT_M'"))

            ' A key that is already there keeps the dialog open: Cancel closes it without a record.
            Using OnDialog(Function(f) f.Name = "dlgDataAdd",
                           Sub(dlg)
                               CType(Member(dlg, "TextBoxFilename"), TextBox).Text = "CT100"
                               OnDialog(Function(f) f.GetType.Name.Contains("MessageBox"), Sub(m) m.DialogResult = DialogResult.OK)
                               CType(Member(dlg, "OK_Button"), Button).PerformClick()
                               PumpUntil(Function() False, 1500)
                               Assert.True(dlg.Visible)
                               CType(Member(dlg, "Cancel_Button"), Button).PerformClick()
                           End Sub)
                ToolClick(child, "ToolRowAdd")
            End Using
            Assert.Equal(2, NcDataCount(child, "Filename LIKE 'CT%'"))

            grid.Selected.Rows.Clear()
            grid.ActiveRow = grid.Rows.Cast(Of UltraGridRow).First(Function(r) CStr(r.Cells("Filename").Value) = "CT101")
            grid.ActiveRow.Selected = True
            Using OnDialog(Function(f) f.GetType.Name.Contains("MessageBox"),
                           Sub(m) m.DialogResult = DialogResult.Yes)
                ToolClick(child, "ToolDeleteFromDb")
            End Using
            Assert.Equal(0, NcDataCount(child, "Filename = 'CT101'"))
            Assert.Equal(1, NcDataCount(child, "Filename = 'CT100'"))
            frm.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Two records added in frmData_All (Tool -> RowAdd, the names typed into dlgDataAdd) are saved with the column's default
    ''' data type 0 and show in frmData_Prt.
    ''' </summary>
    <Fact>
    Public Sub RowAddInTheAllViewSavesRecordsThatTheirTypedViewShows()
        Dim asm As Assembly = Assembly.LoadFrom(AppExe)
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            Dim prt As Form = OpenPartWindow(frm, asm)
            PrilaTixTests.ClickTool(frm, "ToolfrmDataAll")
            Dim all As Form = Nothing
            Assert.True(PumpUntil(Function()
                                      all = frm.ActiveMdiChild
                                      Return all.Name = "frmData_All" AndAlso PrilaTixTests.FindTool(frm, "ToolRowAdd") IsNot Nothing
                                  End Function, 60000))
            For Each k As Keys In {Keys.D1, Keys.D2}
                Using OnDialog(Function(f) f.Name = "dlgDataAdd" AndAlso f.Visible,
                               Sub(dlg)
                                   ' A click on the caption Filename; the name (CT1, CT2) replaces the proposed one, selected in the focused box.
                                   DataPanesTests.ClickAndType(dlg.Controls.Find("TableLayoutPanel1", False)(0).Controls(0), New Point(5, 5), Keys.C, Keys.T, k, Keys.Enter)
                               End Sub)
                    PrilaTixTests.ClickTool(frm, "ToolRowAdd")
                End Using
            Next
            Assert.Equal(2, NcDataCount(all, "Filename IN ('CT1', 'CT2') AND DataType = 0"))
            CObj(prt).DataLoad()
            Dim grid As UltraGrid = CType(Member(prt, "UltraGrid1"), UltraGrid)
            Assert.Equal(2, grid.Rows.Cast(Of UltraGridRow).Count(Function(r) CStr(r.Cells("Filename").Value).StartsWith("CT")))
            ' Not reopened by the next start of the other tests.
            all.Close()
            frm.Close()
        End Using
    End Sub

    ''' <summary>The report (dlgReport) of the selected records writes its grid as .xlsx (captions, then the rows) and as PDF.</summary>
    <Fact>
    Public Sub ReportWritesTheSelectedRecordsAsXlsxAndPdf()
        Dim asm As Assembly = Assembly.LoadFrom(AppExe)
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Dim strFn As String = Path.Combine(Path.GetTempPath(), "CAMMAN10")
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            Dim child As Form = OpenPartWindow(frm, asm)
            Dim grid As UltraGrid = CType(Member(child, "UltraGrid1"), UltraGrid)
            AddRow(child, "ToolRowAdd", "CT100")
            AddRow(child, "ToolRowAdd", "CT200")
            grid.Selected.Rows.Clear()
            grid.Rows.Cast(Of UltraGridRow).Where(Function(r) CStr(r.Cells("Filename").Value).StartsWith("CT")).ToList.ForEach(Sub(r) r.Selected = True)
            ' Each written file goes to the desktop's opener; where Mono finds none, its message is answered.
            Using OnDialog(Function(f) f.Name = "dlgReport",
                           Sub(dlg)
                               Assert.True(PumpUntil(Function() CType(Member(dlg, "UltraGrid1"), UltraGrid).Rows.Count = 2, 10000))
                               Using OnDialog(Function(f) f.GetType.Name.Contains("MessageBox"), Sub(m) m.DialogResult = DialogResult.OK)
                                   ToolClick(dlg, "ToolReportXlsx")
                               End Using
                               Using OnDialog(Function(f) f.GetType.Name.Contains("MessageBox"), Sub(m) m.DialogResult = DialogResult.OK)
                                   ToolClick(dlg, "ToolReportPdf")
                               End Using
                               dlg.Close()
                           End Sub)
                ToolClick(child, "ToolReport")
            End Using
            frm.Close()
        End Using
        Using book As New ClosedXML.Excel.XLWorkbook(strFn & ".xlsx")
            Dim ws As ClosedXML.Excel.IXLWorksheet = book.Worksheet(1)
            Dim col As Integer = ws.Row(1).CellsUsed.First(Function(c) c.GetString = "Filename").Address.ColumnNumber
            Assert.Equal({"CT100", "CT200"}, {ws.Cell(2, col).GetString, ws.Cell(3, col).GetString})
        End Using
        Assert.StartsWith("%PDF", File.ReadAllText(strFn & ".pdf"))
    End Sub

    ''' <summary>
    ''' A record whose machine is no longer in the database (renamed in the machine window) opens in frmData_Prt
    ''' with its files pane and no error box: the files' search ran on the missing machine's unset folders.
    ''' </summary>
    <Fact>
    Public Sub RecordWithoutItsMachineOpensWithoutAnErrorBox()
        Dim asm As Assembly = Assembly.LoadFrom(AppExe)
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Dim boxes As Integer = 0
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form),
              t As Timer = OnDialog(Function(f) f.GetType.Name.Contains("MessageBox"), Sub(m)
                                                                                      boxes += 1
                                                                                      m.DialogResult = DialogResult.OK
                                                                                  End Sub)
            Dim child As Form = OpenPartWindow(frm, asm, "INSERT INTO NCDATA (Filename, ProgramNumber, Machine, DataType) VALUES ('CT100', 'CT100', 'CT_R', 0)")
            Assert.True(PumpUntil(Function() child.GetType.GetField("_objCamFiles", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(child) IsNot Nothing, 20000))
            Assert.Equal(0, boxes)
            frm.Close()
        End Using
    End Sub

    ''' <summary>A key of the user to a grid, as its DataGridView gets it.</summary>
    Private Shared Sub GridKey(ByVal grid As UltraGrid, ByVal key As Keys)
        Dim dgv As DataGridView = grid.Controls.OfType(Of DataGridView).First
        GetType(DataGridView).GetMethod("ProcessDataGridViewKey", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(dgv, {New KeyEventArgs(key)})
    End Sub

    <Fact>
    Public Sub MachineCellEditIsSavedOnceWhenItsRowIsLeft()
        Dim asm As Assembly = Assembly.LoadFrom(AppExe)
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            OpenPartWindow(frm, asm)
            Using cnn As DbConnection = DbProviderFactories.GetFactory("System.Data.OleDb").CreateConnection
                cnn.ConnectionString = CnnStr(asm)
                cnn.Open()
                Dim cmd As DbCommand = cnn.CreateCommand
                cmd.CommandText = "INSERT INTO MACHINE (Machine, DirectoryType) VALUES ('CT_N', 0)"
                cmd.ExecuteNonQuery()
                Dim grid As UltraGrid = CType(OpenChild(frm, "ToolMachine", "frmMachine").Controls.Find("UltraGrid1", True)(0), UltraGrid)
                Dim updates As Integer = 0
                AddHandler grid.AfterRowUpdate, Sub(s, e) updates += 1
                ' The second row's cell is edited and Up leaves the row: the row is written then, once.
                grid.ActiveCell = grid.Rows(1).Cells("PepsFileExtension")
                grid.PerformAction(UltraGridAction.EnterEditMode)
                grid.ActiveCell.EditorResolved.Value = "ct"
                GridKey(grid, Keys.Up)
                PumpUntil(Function() False, 1000)
                Assert.Equal(1, updates)
                cmd.CommandText = "SELECT COUNT(*) FROM MACHINE WHERE PepsFileExtension = 'ct'"
                Assert.Equal(1, CInt(cmd.ExecuteScalar))
            End Using
            frm.Close()
        End Using
    End Sub

    ''' <summary>A machine cell edit whose save fails (another user deleted the machine meanwhile) stays in the grid with the error box.</summary>
    <Fact>
    Public Sub MachineEditThatFailsToSaveStaysInTheGrid()
        Dim asm As Assembly = Assembly.LoadFrom(AppExe)
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Dim boxes As New List(Of String)
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            OpenPartWindow(frm, asm, "INSERT INTO MACHINE (Machine, DirectoryType) VALUES ('CT_N', 0)")
            Dim grid As UltraGrid = CType(OpenChild(frm, "ToolMachine", "frmMachine").Controls.Find("UltraGrid1", True)(0), UltraGrid)
            Using cnn As DbConnection = DbProviderFactories.GetFactory("System.Data.OleDb").CreateConnection
                cnn.ConnectionString = CnnStr(asm)
                cnn.Open()
                Dim cmd As DbCommand = cnn.CreateCommand
                cmd.CommandText = "DELETE FROM MACHINE WHERE Machine = 'CT_N'"
                cmd.ExecuteNonQuery()
            End Using
            Using XlsxListPluginsTests.AnswerMessageBox(DialogResult.OK, boxes)
                Dim cell As Func(Of UltraGridCell) = Function() grid.Rows.Cast(Of UltraGridRow).First(Function(r) CStr(r.Cells("Machine").Value) = "CT_N").Cells("PepsFileExtension")
                grid.ActiveCell = cell()
                grid.PerformAction(UltraGridAction.EnterEditMode)
                grid.ActiveCell.EditorResolved.Value = "ct"
                GridKey(grid, Keys.Up)
                Assert.True(PumpUntil(Function() boxes.Count > 0, 10000))
                Assert.Equal("ct", cell().Text)
                frm.Close()
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub MachineWithAnExistingNameIsRefusedWithItsMessageAndCammanGoesOn()
        Dim asm As Assembly = Assembly.LoadFrom(AppExe)
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            OpenPartWindow(frm, asm)
            Dim child As Form = OpenChild(frm, "ToolMachine", "frmMachine")
            Dim grid As UltraGrid = CType(child.Controls.Find("UltraGrid1", True)(0), UltraGrid)
            Dim rows As Integer = grid.Rows.Count

            ' The user's keys (xdotool): a click on the last row's name, Down enters the add row, the name is typed into the new row,
            ' Down leaves it: refused, the new row stays with the message.
            Dim dgv As DataGridView = grid.Controls.OfType(Of DataGridView).First
            Dim rc As Rectangle = dgv.GetCellDisplayRectangle(dgv.Columns("Machine").Index, rows - 1, True)
            Dim pt As Point = dgv.PointToScreen(New Point(rc.X + rc.Width \ 2, rc.Y + rc.Height \ 2))
            Process.Start("xdotool", $"mousemove {pt.X} {pt.Y} click 1 sleep 0.5 key Down sleep 0.5 key C T underscore M Down")
            Dim row As UltraGridRow = Nothing
            Assert.True(PumpUntil(Function()
                                      row = grid.ActiveRow
                                      Return row IsNot Nothing AndAlso CType(row.ListObject, DataRowView).Row.RowError.Contains("CT_M")
                                  End Function, 10000))
            Assert.Equal({rows, rows + 1}, {row.Index, grid.Rows.Count})

            ' Escape leaves the cell, a second one cancels the new row.
            GridKey(grid, Keys.Escape)
            GridKey(grid, Keys.Escape)
            Assert.Equal(rows, grid.Rows.Count)
            Assert.True(child.Visible)
            frm.Close()
        End Using
    End Sub

    ''' <summary>The machine window opened again keeps its directory types' drop-down list (from its saved grid layout).</summary>
    <Fact>
    Public Sub MachineWindowOpenedAgainKeepsItsDropDownList()
        Dim asm As Assembly = Assembly.LoadFrom(AppExe)
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            OpenPartWindow(frm, asm)
            For i As Integer = 1 To 2
                Dim child As Form = OpenChild(frm, "ToolMachine", "frmMachine")
                Dim grid As UltraGrid = CType(child.Controls.Find("UltraGrid1", True)(0), UltraGrid)
                Assert.Equal("0 - Dateibezogen", grid.Rows.Cast(Of UltraGridRow).First(Function(r) CStr(r.Cells("Machine").Value) = "CT_M").Cells("DirectoryType").Text)
                child.Close()
            Next
            frm.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Of five records the user clicks the 2nd one's row selector and Ctrl+clicks the 5th one's, Tool -> DeleteFromDb, Yes: both
    ''' leave NCDATA with their zips in the recycle bin folder (the 5th stayed when the 2nd one's delete left it unselected).
    ''' </summary>
    <Fact>
    Public Sub DeleteFromDbMovesEverySelectedRecord()
        Dim asm As Assembly = Assembly.LoadFrom(AppExe)
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            Dim child As Form = OpenPartWindow(frm, asm, Enumerable.Range(1, 5).Select(Function(i) $"INSERT INTO NCDATA (Filename, ProgramNumber, Machine, DataType) VALUES ('CT30{i}', 'CT30{i}', 'CT_M', 0)").ToArray)
            Dim dgv As DataGridView = CType(Member(child, "UltraGrid1"), UltraGrid).Controls.OfType(Of DataGridView).First
            Assert.True(PumpUntil(Function() dgv.Rows.Count = 5, 10000))
            Dim names As String() = {1, 4}.Select(Function(i) CStr(dgv.Rows(i).Cells("Filename").Value)).ToArray
            ' The user's mouse and keys (xdotool), each action in turn (the program sees Ctrl held down before the click); a row
            ' selector's place is read when it is clicked, as the window's layout settles after the first click.
            Dim xdo = Sub(strAction As String)
                          Process.Start("xdotool", strAction).WaitForExit()
                          PumpUntil(Function() False, 300)
                      End Sub
            Dim clickRowSelector = Function(i As Integer)
                                       Dim rc As Rectangle = dgv.RectangleToScreen(dgv.GetCellDisplayRectangle(-1, i, True))
                                       Return $"mousemove {rc.X + 10} {rc.Y + rc.Height \ 2} click 1"
                                   End Function
            xdo(clickRowSelector(1))
            xdo("keydown ctrl")
            xdo(clickRowSelector(4))
            xdo("keyup ctrl")
            Using OnDialog(Function(f) f.GetType.Name.Contains("MessageBox"), Sub(m) m.DialogResult = DialogResult.Yes)
                PrilaTixTests.ClickTool(frm, "ToolDeleteFromDb")
            End Using
            Assert.Equal(3, NcDataCount(child, "Filename LIKE 'CT30%'"))
            Assert.Equal(0, NcDataCount(child, $"Filename IN ('{names(0)}', '{names(1)}')"))
            Dim bin As String = EvteVik.EvteVik.RecycleBinDirInitialize(CStr(CObj(asm.GetType("Camman.clsGlobal").GetField("StA").GetValue(Nothing)).Item("RecycleBinDir", "")))
            Assert.All(names, Sub(n) Assert.NotEmpty(Directory.GetFiles(bin, n & "*.zip")))
            frm.Close()
        End Using
    End Sub

    <Fact>
    Public Sub RowFilterOnFilenameReloadsOnlyTheMatchingRecord()
        Dim asm As Assembly = Assembly.LoadFrom(AppExe)
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            Dim child As Form = OpenPartWindow(frm, asm)
            Dim grid As UltraGrid = CType(Member(child, "UltraGrid1"), UltraGrid)
            AddRow(child, "ToolRowAdd", "CT100")
            AddRow(child, "ToolRowAdd", "CT200")
            Dim ncData As DataTable = CType(CObj(child).objDs, DataSet).Tables("NcData")
            Assert.Equal(2, ncData.Select("Filename LIKE 'CT%'").Length)

            Dim filters As ColumnFilter = grid.DisplayLayout.Bands(0).ColumnFilters("Filename")
            filters.FilterConditions.Add(FilterComparisionOperator.Equals, "CT200")
            CObj(child).FilterRowApply(True)
            Assert.Equal({"CT200"}, ncData.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Filename"))).ToArray)

            filters.FilterConditions.Clear()
            CObj(child).FilterRowApply(True)
            Assert.Equal(2, ncData.Select("Filename LIKE 'CT%'").Length)
            frm.Close()
        End Using
    End Sub

    <Fact>
    Public Sub FilterOverColumnsTextBoxTakesTheStripWidthAndReloadsOnlyTheMatchingRecord()
        Dim asm As Assembly = Assembly.LoadFrom(AppExe)
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            Dim child As Form = OpenPartWindow(frm, asm)
            AddRow(child, "ToolRowAdd", "CT100")
            AddRow(child, "ToolRowAdd", "CT200")
            Dim ncData As DataTable = CType(CObj(child).objDs, DataSet).Tables("NcData")

            ToolClick(child, "ToolFilterOverColumns")
            Dim strip As ToolStrip = CType(Member(child, "_CtlFilterOverColumns"), ToolStrip)
            strip.PerformLayout()
            Dim box As ToolStripTextBox = strip.Items.OfType(Of ToolStripTextBox).Single
            ' a click anywhere on the box reaches its text box
            Assert.True(box.Width > 100)
            Assert.Equal(box.Width, box.TextBox.Width)

            box.TextBox.Text = "CT2%"
            strip.GetType.GetMethod("FilterApplyToGrid", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(strip, Nothing)
            Assert.Equal({"CT200"}, ncData.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Filename"))).ToArray)

            box.TextBox.Text = ""
            strip.GetType.GetMethod("FilterApplyToGrid", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(strip, Nothing)
            Assert.Equal(2, ncData.Select("Filename LIKE 'CT%'").Length)
            frm.Close()
        End Using
    End Sub

    ''' <summary>
    ''' The tab the user chose in a pane group (Memo beside WebBrowser) stays when the part window moves to another
    ''' record and sets its panes' captions; the window's ribbon tabs, merged into CAMMAN's menu, go when it closes.
    ''' </summary>
    <Fact>
    Public Sub ChosenPaneTabStaysOnARowChangeAndTheMergedMenuGoesWithTheWindow()
        Dim asm As Assembly = Assembly.LoadFrom(AppExe)
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            Dim child As Form = OpenPartWindow(frm, asm)
            AddRow(child, "ToolRowAdd", "CT200")
            AddRow(child, "ToolRowAdd", "CT201")
            ToolClick(child, "ToolWebBrowser")
            ToolClick(child, "ToolMemoView")
            Dim dock As Infragistics.Win.UltraWinDock.UltraDockManager = CType(Member(child, "UltraDockManager1"), Infragistics.Win.UltraWinDock.UltraDockManager)
            Dim memoPage = Function() CType(dock.ControlPanes("TbMemo").Control.Parent.Parent, TabPage)
            CType(memoPage().Parent, TabControl).SelectedTab = memoPage()
            CObj(child).FilenameSet("CT200")
            Assert.True(PumpUntil(Function() dock.ControlPanes("CtlFiles").Text.Contains("CT200"), 10000))
            CObj(child).FilenameSet("CT201")
            Assert.True(PumpUntil(Function() dock.ControlPanes("CtlFiles").Text.Contains("CT201"), 10000))
            Assert.Same(memoPage(), CType(memoPage().Parent, TabControl).SelectedTab)

            Dim menuTabs = Function() frm.Controls.OfType(Of UltraToolbarsDockArea).SelectMany(Function(a) a.Controls.OfType(Of MenuStrip)).SelectMany(Function(m) m.Items.Cast(Of ToolStripItem)).Select(Function(i) i.Name).ToArray
            Assert.True(PumpUntil(Function() menuTabs().Contains("RibbonTabTool"), 10000))
            child.Close()
            Assert.True(PumpUntil(Function() Not menuTabs().Contains("RibbonTabTool"), 10000), String.Join(",", menuTabs()))
            Assert.Contains("RibbonTabView", menuTabs())
            frm.Close()
        End Using
    End Sub

    ''' <summary>
    ''' The report's PDF of a part window row (the data view's 96 columns) keeps the grid's column widths: the columns
    ''' past a page width go on the next pages, the last one after the first.
    ''' </summary>
    <Fact>
    Public Sub ReportPdfPutsTheColumnsPastThePageWidthOnFurtherPages()
        Dim asm As Assembly = Assembly.LoadFrom(AppExe)
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            Dim child As Form = OpenPartWindow(frm, asm)
            AddRow(child, "ToolRowAdd", "CT300")
            Dim grid As UltraGrid = CType(Member(child, "UltraGrid1"), UltraGrid)
            grid.Rows.Cast(Of UltraGridRow).First(Function(r) CStr(r.Cells("Filename").Value) = "CT300").Selected = True
            ' The written PDF goes to the desktop's opener, which Mono lacks: its message is closed.
            Using OnDialog(Function(f) f.Name = "dlgReport",
                           Sub(dlg)
                               OnDialog(Function(f) f.GetType.Name.Contains("MessageBox"), Sub(m) m.Close())
                               ToolClick(dlg, "ToolReportPdf")
                               dlg.Close()
                           End Sub)
                ToolClick(child, "ToolReport")
            End Using
            Dim columns = grid.DisplayLayout.Bands(0).Columns.Cast(Of UltraGridColumn).Where(Function(c) Not c.Hidden).OrderBy(Function(c) c.Header.VisiblePosition).ToArray
            Using doc = UglyToad.PdfPig.PdfDocument.Open(Path.Combine(Path.GetTempPath, "CAMMAN10.pdf"))
                Dim pageOf = Function(text As String) doc.GetPages().First(Function(pg) pg.Text.Contains(text)).Number
                Assert.Equal(1, pageOf(columns.First.Header.Caption))
                Assert.True(pageOf(columns.Last.Header.Caption) > 1, doc.NumberOfPages & " pages")
                Assert.Equal(1, pageOf("CT300"))
            End Using
            frm.Close()
        End Using
    End Sub

    ''' <summary>Feedback as a plug-in sends it (plug-ins' PluginEventArgs are EventArgs).</summary>
    Private Class FeedbackArgs
        Inherits EventArgs
        Implements PluginIface.PluginCtlIface.IPluginEventArgs
        Public Property Feedback As String Implements PluginIface.PluginCtlIface.IPluginEventArgs.Feedback
        Public Property Plugin As PluginIface.PluginCtlIface.IPlugin Implements PluginIface.PluginCtlIface.IPluginEventArgs.Plugin
    End Class

    <Fact>
    Public Sub PluginCtlFeedbackWebFocusStartsTheWebBrowserTimerOfFrmData()
        Dim asm As Assembly = Assembly.LoadFrom(AppExe)
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            Dim child As Form = OpenPartWindow(frm, asm)
            Dim timer As Timer = CType(Member(child, "TimerWebBrowser"), Timer)
            timer.Stop()
            Dim services As Object = Member(child, "_pluginCtlServices")
            CType(services, PluginIface.PluginCtlIface.IPluginHost).Feedback(Nothing, New FeedbackArgs With {.Feedback = "WebFocus"})
            Assert.True(timer.Enabled)
            timer.Stop()
            frm.Close()
        End Using
    End Sub

    <Fact>
    Public Sub PropertyGridToolShowsTheGridLayoutDialog()
        Dim asm As Assembly = Assembly.LoadFrom(AppExe)
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            Dim child As Form = OpenPartWindow(frm, asm)
            Dim shown As String = Nothing
            Dim rows As String() = {}
            ' An error would come as a message box: it is closed too, so the test ends either way.
            Using OnDialog(Function(f) f.GetType.Name = "dlgPropertyGrid" OrElse f.GetType.Name.Contains("MessageBox"),
                           Sub(dlg)
                               shown = dlg.GetType.Name
                               ' The grid's rows, under their categories: an empty grid has no selected item.
                               Dim gi As GridItem = If(shown = "dlgPropertyGrid", CType(Member(dlg, "GalsaRen1"), PropertyGrid).SelectedGridItem, Nothing)
                               Do While gi?.Parent IsNot Nothing : gi = gi.Parent : Loop
                               If gi IsNot Nothing Then rows = gi.GridItems.Cast(Of GridItem).SelectMany(Function(c) c.GridItems.Cast(Of GridItem)).Select(Function(r) r.Label).ToArray
                               dlg.Close()
                           End Sub)
                ToolClick(child, "ToolPropertyGrid")
            End Using
            Assert.Equal("dlgPropertyGrid", shown)
            Assert.Contains("Bands", rows)
            frm.Close()
        End Using
    End Sub

    ''' <summary>
    ''' Layout -> PropertyColumns opens the columns editor (Mono's collection form): Author is picked in its list, its Hidden row
    ''' in the property grid, and the user's keys (xdotool) to the value's box drop its list down and take True; OK. The grid
    ''' hides the column, and CAMMAN started again after File -> Close shows the part window without it.
    ''' </summary>
    <Fact>
    Public Sub PropertyColumnsEditorHidesAColumnThatStaysHiddenAfterARestart()
        Dim asm As Assembly = Assembly.LoadFrom(AppExe)
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Dim author = Function(child As Form) CType(Member(child, "UltraGrid1"), UltraGrid).DisplayLayout.Bands(0).Columns("Author")
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            Dim child As Form = OpenPartWindow(frm, asm, "INSERT INTO NCDATA (Filename, Machine, DataType) VALUES ('CT500', 'CT_M', 0)")
            Assert.False(author(child).Hidden)
            Dim shown As String = Nothing
            Using OnDialog(Function(f) f.GetType.Name = "ConcreteCollectionForm" OrElse f.GetType.Name.Contains("MessageBox"),
                           Sub(dlg)
                               shown = dlg.GetType.Name
                               Dim list As ListBox = dlg.Controls.OfType(Of ListBox).FirstOrDefault
                               If list IsNot Nothing Then
                                   list.SelectedIndex = list.FindStringExact("Author")
                                   Dim pg As PropertyGrid = dlg.Controls.OfType(Of PropertyGrid).Single
                                   Dim root As GridItem = pg.SelectedGridItem
                                   While root.Parent IsNot Nothing : root = root.Parent : End While
                                   pg.SelectedGridItem = root.GridItems.Cast(Of GridItem).SelectMany(Function(c) c.GridItems.Cast(Of GridItem)).Single(Function(g) g.Label = "Hidden")
                                   Dim box As Control = DialogPluginsTests.Descendants(pg).First(Function(c) c.GetType.Name = "PGTextBox" AndAlso c.Visible)
                                   Dim pt As Point = box.PointToScreen(New Point(5, box.Height \ 2))
                                   Process.Start("xdotool", $"mousemove {pt.X} {pt.Y} click 1 sleep 0.5 key alt+Down sleep 0.5 key Up Return")
                                   PumpUntil(Function() author(child).Hidden, 10000)
                                   dlg.Controls.OfType(Of Button).Single(Function(b) b.Text = "OK").PerformClick()
                               Else
                                   dlg.Close()
                               End If
                           End Sub)
                ToolClick(child, "ToolPropertyColumns")
            End Using
            Assert.Equal("ConcreteCollectionForm", shown)
            Assert.True(author(child).Hidden)
            ToolClick(frm, "ToolClose")
        End Using
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            frm.Show()
            Dim child As Form = Nothing
            Assert.True(PumpUntil(Function()
                                      child = frm.MdiChildren.FirstOrDefault(Function(f) f.Name = "frmData_Prt")
                                      Return child IsNot Nothing AndAlso child.Visible AndAlso CType(Member(child, "UltraGrid1"), UltraGrid).Rows.Count > 0
                                  End Function, 60000))
            Assert.True(author(child).Hidden)
            frm.Close()
        End Using
    End Sub

    ''' <summary>Config -> Settings (GalsaRen under Mono): the grid keeps its find/filter box, its rows stand inside the grid, and its filter keeps the matching rows;
    ''' after the filter the toolbar shows one drop-down arrow, the filter button's behind the box, not also the overflow's.</summary>
    <Fact>
    Public Sub SettingsDialogKeepsItsFilterBoxAndFitsTheGrid()
        Dim asm As Assembly = Assembly.LoadFrom(AppExe)
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            frm.Show()
            Assert.True(PumpUntil(Function() frm.Text.Contains(EvteVik.EvteVik.DbStd()), 60000), frm.Text)
            Dim boxWidth As Integer? = Nothing
            Dim outside As Control() = Nothing
            Dim rows As String() = Nothing
            Dim arrows As Integer = 0, splitLeft As Integer = 0
            Using OnDialog(Function(f) f.Name = "dlgSettings",
                           Sub(dlg)
                               Dim grid As PropertyGrid = CType(Member(dlg, "GalsaRen1"), PropertyGrid)
                               boxWidth = grid.Controls.OfType(Of ToolStrip).First.Items("tsText")?.Width
                               outside = grid.Controls.Cast(Of Control).SelectMany(Function(c) c.Controls.Cast(Of Control)).Where(Function(c) c.Right > c.Parent.ClientSize.Width).ToArray
                               ' "Save" and F2 (filter by DisplayName) keeps every setting whose name holds it.
                               rows = FilterRows(grid, "Save").Select(Function(r) r.Label).ToArray
                               Dim tls As ToolStrip = grid.Controls.OfType(Of ToolStrip).First
                               Dim split As ToolStripItem = tls.Items.OfType(Of ToolStripSplitButton).First
                               arrows = If(split.Visible, 1, 0) + If(tls.OverflowButton.Visible, 1, 0)
                               splitLeft = split.Bounds.Left - tls.Items("tsText").Bounds.Right
                               dlg.Close()
                           End Sub)
                ToolClick(frm, "ToolSettings")
            End Using
            Assert.True(boxWidth > 0)
            Assert.Empty(outside)
            Assert.Contains("DataSaveMode", rows)
            Assert.Contains("LayoutSave", rows)
            Assert.Equal(1, arrows)
            Assert.True(splitLeft > 0, splitLeft.ToString)
            frm.Close()
        End Using
    End Sub

    ''' <summary>The setting rows the settings grid shows after the user's filter by DisplayName (F2) on text.</summary>
    Private Shared Function FilterRows(ByVal grid As PropertyGrid, ByVal text As String) As GridItem()
        Dim tls As ToolStrip = grid.Controls.OfType(Of ToolStrip).First
        tls.Items("tsText").Text = text
        tls.Items.OfType(Of ToolStripSplitButton).First.DropDownItems("tsmiFilter0").PerformClick()
        Dim gi As GridItem = grid.SelectedGridItem
        Do While gi?.Parent IsNot Nothing
            gi = gi.Parent
        Loop
        Return If(gi?.GridItems.Cast(Of GridItem).SelectMany(Function(c) c.GridItems.Cast(Of GridItem)).ToArray, {})
    End Function

    ''' <summary>
    ''' Config -> Settings lists the primary-key settings that name a new record (059): a step typed there is saved; an interval of
    ''' 0 typed for the user-lock timer is taken without an error box.
    ''' </summary>
    <Fact>
    Public Sub SettingsDialogSavesATypedPrimaryKeyNumStep()
        Dim asm As Assembly = Assembly.LoadFrom(AppExe)
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            frm.Show()
            Assert.True(PumpUntil(Function() frm.Text.Contains(EvteVik.EvteVik.DbStd()), 60000), frm.Text)
            Using OnDialog(Function(f) f.Name = "dlgSettings", Sub(dlg) TypeSetting(dlg, "PrimaryKeyNumStep", "1"))
                ToolClick(frm, "ToolSettings")
            End Using
            Dim st As MelneNorSettings.MelneNorSettings = asm.GetType("Camman.clsGlobal").GetField("StA").GetValue(Nothing)
            Assert.Equal(1, CInt(New MelneNorSettings.MelneNorSettings(st.Path).Item("PrimaryKeyNumStep")))

            ' An interval of 0 leaves the user-lock timer off: CAMMAN takes the settings without an error box.
            Dim boxes As New List(Of String)
            Using answer As Timer = XlsxListPluginsTests.AnswerMessageBox(DialogResult.OK, boxes), settings As Timer = OnDialog(Function(f) f.Name = "dlgSettings", Sub(dlg) TypeSetting(dlg, "MdiTimerLockClearUserInterval", "0"))
                ToolClick(frm, "ToolSettings")
            End Using
            Assert.Equal(0, CInt(New MelneNorSettings.MelneNorSettings(st.Path).Item("MdiTimerLockClearUserInterval")))
            Assert.Empty(boxes)
            frm.Close()
        End Using
    End Sub

    ''' <summary>The user picks the setting's row in dlgSettings, clicks its value box, types the value and closes the dialog.</summary>
    Private Shared Sub TypeSetting(ByVal dlg As Form, ByVal strName As String, ByVal strValue As String)
        Dim grid As PropertyGrid = CType(Member(dlg, "GalsaRen1"), PropertyGrid)
        Dim row As GridItem = FilterRows(grid, strName).FirstOrDefault(Function(r) r.Label = strName)
        If row IsNot Nothing Then
            grid.SelectedGridItem = row
            Dim view As Control = grid.Controls.Cast(Of Control).SelectMany(Function(c) c.Controls.Cast(Of Control)).First(Function(c) c.GetType.Name = "PropertyGridView")
            Dim box As Control = view.Controls.Cast(Of Control).First(Function(c) c.Visible)
            Dim pt As Point = box.PointToScreen(New Point(box.Width \ 2, box.Height \ 2))
            ' Keys reach the dialog through its own loop (Return and Escape need it), and Escape closes it.
            Process.Start("xdotool", $"mousemove {pt.X} {pt.Y} click 1 sleep 0.5 key ctrl+a {strValue} Return sleep 0.5 key Escape")
        Else
            dlg.Close()
        End If
    End Sub

    ''' <summary>
    ''' Config -> LayCols with RequiredOrd ticked on DataComment only (LayCols.xml as it saves it): in frmData_Ord and then frmData_Asm
    ''' (Edit on) the user types an author into the first record, Down to the next, Save. The order is refused with DataComment
    ''' marked (the user cancels), the assembly is saved.
    ''' </summary>
    <Fact>
    Public Sub RequiredFieldOfOrdersHoldsTheOrderAndNotTheAssembly()
        Dim asm As Assembly = Assembly.LoadFrom(AppExe)
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        File.WriteAllText(EvteVik.EvteVik.GetFileLayCols(), "<LayCols><LayCol Key=""DataComment"" Name=""DataComment"" Datatype=""String (2147483647)"" Caption=""DataComment"" System=""0"" MultiLine=""1"" CharacterCasing=""0"" SortAlphaNumeric=""false"" ActivationAdd=""0"" StyleAdd=""0"" ActivationEdit=""0"" StyleEdit=""0"" ActivationImp=""0"" StyleImp=""0"" RequiredPrt=""false"" RequiredElc=""false"" RequiredAsm=""false"" RequiredOrd=""true"" RequiredPrg=""false"" RequiredSht=""false"" ModeAdd=""0"" ModeCopy=""0"" /></LayCols>")
        Dim row = Function(f As String, t As Integer) $"INSERT INTO NCDATA (Filename, ProgramNumber, Machine, DataType) VALUES ('{f}', '{f}', 'CT_M', {t})"
        Dim boxes As New List(Of String)
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            Dim prt As Form = OpenPartWindow(frm, asm, row("CT1", 1), row("CT2", 1), row("CT3", 2), row("CT4", 2))
            For Each view As String In {"Ord", "Asm"}
                Dim child As Form = OpenChild(frm, "ToolfrmData" & view, "frmData_" & view)
                Dim dgv As DataGridView = CType(Member(child, "UltraGrid1"), UltraGrid).Controls.OfType(Of DataGridView).First
                ' Edit of this window's menu, merged into CAMMAN's once it is active.
                Dim edit = Function() PrilaTixTests.FindTool(frm, "ToolEdit")
                Assert.True(PumpUntil(Function() CType(edit()?.Tag, ToolBase)?.ToolbarsManager Is Member(child, "UltraToolbarsManager1"), 10000))
                edit().PerformClick()
                Dim rc As Rectangle = dgv.GetCellDisplayRectangle(dgv.Columns("Author").Index, 0, False)
                Using OnDialog(Function(f) f.GetType.Name = "MessageBoxForm",
                               Sub(m)
                                   boxes.Add(CStr(m.GetType.GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(m)))
                                   m.DialogResult = If(boxes.Last.Contains("Error"), DialogResult.Cancel, DialogResult.Yes)
                               End Sub)
                    DataPanesTests.ClickAndType(dgv, New Point(rc.X + 5, rc.Y + rc.Height \ 2), Keys.D1, Keys.D2, Keys.Down)
                    ToolClick(child, "ToolSave")
                End Using
                ' Not reopened by the next start of the other tests.
                child.Close()
            Next
            Assert.Contains(" - DataComment = Error", boxes.First)
            Assert.Equal({1, 1}, {NcDataCount(prt, "Author = '12'"), NcDataCount(prt, "Author = '12' AND DataType = 2")})
            frm.Close()
        End Using
        File.Delete(EvteVik.EvteVik.GetFileLayCols())
    End Sub

    ''' <summary>In a newly opened frmData_Asm (Edit on) the user types an author into the first record, Tab to the next cell, Save: the
    ''' question comes (Yes) and the author is saved, without the row left first.</summary>
    <Fact>
    Public Sub FirstEditInANewWindowIsSavedWithoutLeavingItsRow()
        Dim asm As Assembly = Assembly.LoadFrom(AppExe)
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            Dim prt As Form = OpenPartWindow(frm, asm, "INSERT INTO NCDATA (Filename, ProgramNumber, Machine, DataType) VALUES ('CT1', 'CT1', 'CT_M', 2)")
            Dim child As Form = OpenChild(frm, "ToolfrmDataAsm", "frmData_Asm")
            Dim dgv As DataGridView = CType(Member(child, "UltraGrid1"), UltraGrid).Controls.OfType(Of DataGridView).First
            Dim edit = Function() PrilaTixTests.FindTool(frm, "ToolEdit")
            Assert.True(PumpUntil(Function() CType(edit()?.Tag, ToolBase)?.ToolbarsManager Is Member(child, "UltraToolbarsManager1"), 10000))
            edit().PerformClick()
            Dim rc As Rectangle = dgv.GetCellDisplayRectangle(dgv.Columns("Author").Index, 0, False)
            Using OnDialog(Function(f) f.GetType.Name = "MessageBoxForm", Sub(m) m.DialogResult = DialogResult.Yes)
                DataPanesTests.ClickAndType(dgv, New Point(rc.X + 5, rc.Y + rc.Height \ 2), Keys.D1, Keys.D2, Keys.Tab)
                ToolClick(child, "ToolSave")
            End Using
            child.Close()
            Assert.Equal(1, NcDataCount(prt, "Author = '12'"))
            frm.Close()
        End Using
    End Sub

    ''' <summary>In frmData_All (Edit on) the user types an author into an electrode, the only one of its part's family and without a
    ''' part priority, Tab, Save (Yes): it is saved with the family's first part priority step (10).</summary>
    <Fact>
    Public Sub OnlyElectrodeOfAFamilyIsSavedWithTheFirstPartPriorityStep()
        Dim asm As Assembly = Assembly.LoadFrom(AppExe)
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            Dim prt As Form = OpenPartWindow(frm, asm, "INSERT INTO NCDATA (Filename, ProgramNumber, Machine, DataType, PartNumber) VALUES ('CT1', 'CT1', 'CT_M', 0, 'CTP')",
                                             "INSERT INTO NCDATA (Filename, ProgramNumber, Machine, DataType, PartNumber, ElecFamily) VALUES ('CTE', 'CTE', 'CT_M', 5, 'CTP', 'F1')")
            Dim child As Form = OpenChild(frm, "ToolfrmDataAll", "frmData_All")
            Dim ug As UltraGrid = CType(Member(child, "UltraGrid1"), UltraGrid)
            Dim dgv As DataGridView = ug.Controls.OfType(Of DataGridView).First
            Dim edit = Function() PrilaTixTests.FindTool(frm, "ToolEdit")
            Assert.True(PumpUntil(Function() CType(edit()?.Tag, ToolBase)?.ToolbarsManager Is Member(child, "UltraToolbarsManager1"), 10000))
            edit().PerformClick()
            Dim rowE = Function() ug.Rows.Cast(Of UltraGridRow).FirstOrDefault(Function(r) "CTE".Equals(r.Cells("Filename").Value))
            Assert.True(PumpUntil(Function() rowE() IsNot Nothing, 10000))
            Dim rc As Rectangle = dgv.GetCellDisplayRectangle(dgv.Columns("Author").Index, rowE().Index, False)
            Using OnDialog(Function(f) f.GetType.Name = "MessageBoxForm", Sub(m) m.DialogResult = DialogResult.Yes)
                DataPanesTests.ClickAndType(dgv, New Point(rc.X + 5, rc.Y + rc.Height \ 2), Keys.D1, Keys.D2, Keys.Tab)
                ToolClick(child, "ToolSave")
            End Using
            child.Close()
            Assert.Equal(1, NcDataCount(prt, "Filename = 'CTE' AND Author = '12' AND ElecPriorityPart = 10"))
            frm.Close()
        End Using
    End Sub

    ''' <summary>In frmData_Prt (Edit on) the user types an author into the first record and clicks the second: the question comes
    ''' before the row is left (Yes) and the author is saved.</summary>
    <Fact>
    Public Sub LeavingAnEditedRowAsksAndSaves()
        Dim asm As Assembly = Assembly.LoadFrom(AppExe)
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            Dim row = Function(f As String) $"INSERT INTO NCDATA (Filename, ProgramNumber, Machine, DataType) VALUES ('{f}', '{f}', 'CT_M', 0)"
            Dim child As Form = OpenPartWindow(frm, asm, row("CT1"), row("CT2"))
            Dim dgv As DataGridView = CType(Member(child, "UltraGrid1"), UltraGrid).Controls.OfType(Of DataGridView).First
            Dim edit = Function() PrilaTixTests.FindTool(frm, "ToolEdit")
            Assert.True(PumpUntil(Function() CType(edit()?.Tag, ToolBase)?.ToolbarsManager Is Member(child, "UltraToolbarsManager1"), 10000))
            edit().PerformClick()
            Assert.True(PumpUntil(Function() dgv.Rows.Count = 2, 10000))
            Dim rc = Function(i As Integer) dgv.GetCellDisplayRectangle(dgv.Columns("Author").Index, i, False)
            Dim box As String = Nothing
            Using OnDialog(Function(f) f.GetType.Name = "MessageBoxForm",
                           Sub(m)
                               box = CStr(m.GetType.GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(m))
                               m.DialogResult = DialogResult.Yes
                           End Sub)
                DataPanesTests.ClickAndType(dgv, New Point(rc(0).X + 5, rc(0).Y + rc(0).Height \ 2), Keys.D1, Keys.D2)
                DataPanesTests.ClickAndType(dgv, New Point(rc(1).X + 5, rc(1).Y + rc(1).Height \ 2))
                Assert.True(PumpUntil(Function() dgv.CurrentCell.RowIndex = 1, 5000))
            End Using
            Assert.Equal("Änderungen speichern?", box)
            Assert.Equal(1, NcDataCount(child, "Author = '12'"))
            frm.Close()
        End Using
    End Sub
End Class
