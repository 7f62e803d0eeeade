Imports System.Data.Common
Imports System.IO
Imports System.Reflection
Imports ClosedXML.Excel
Imports Infragistics.Win.UltraWinToolbars

''' <summary>
''' The dialog plug-ins that read an xlsx list (059 PriteRenLp: orders to import, 060 Evvovo: records to
''' delete), run as frmData runs them on the part window of a started CAMMAN: the plug-in from its file in
''' bin/app, Main, Parent, CalledBy, then its form, here shown modeless so the test can press its buttons.
''' </summary>
Public Class XlsxListPluginsTests

    Private Shared ReadOnly AppDir As String = Path.GetFullPath(Path.Combine(AppContext.BaseDirectory, "../../../../../bin/app"))
    Private Shared ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDir, "../.."))

    Friend Shared Function PumpUntil(ByVal cond As Func(Of Boolean), ByVal ms As Integer) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew
        While Not cond() AndAlso sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return cond()
    End Function

    Friend Shared Function Sql(ByVal dc As BrariTro.BrariTroCls, ByVal strSql As String, ParamArray values() As Object) As String()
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
                Dim dt As New DataTable
                Using r As DbDataReader = cmd.ExecuteReader()
                    dt.Load(r)
                End Using
                Return dt.AsEnumerable.Select(Function(dr) String.Join("|", dr.ItemArray)).ToArray
            End Using
        End Using
    End Function

    ''' <summary>
    ''' The list a user saves from Excel: the rows given, from the sheet's first row on; with bolInline its texts stand
    ''' in the cells (t="inlineStr"), as other programs save a list, not in the shared string table.
    ''' </summary>
    Private Shared Function NewXlsx(ByVal strName As String, ByVal rows As Object()(), Optional ByVal bolInline As Boolean = False) As String
        Dim strFile As String = Path.Combine(Path.GetTempPath, strName)
        Using wb As New XLWorkbook
            Dim ws As IXLWorksheet = wb.AddWorksheet("Liste")
            For r As Integer = 0 To rows.Length - 1
                For c As Integer = 0 To rows(r).Length - 1
                    ws.Cell(r + 1, c + 1).Value = XLCellValue.FromObject(rows(r)(c))
                    ws.Cell(r + 1, c + 1).ShareString = Not bolInline
                Next
            Next
            wb.SaveAs(strFile)
        End Using
        Return strFile
    End Function

    ''' <summary>
    ''' Starts CAMMAN, lets prepare set up its database (Camman's settings, or Nothing), opens the part
    ''' window, creates the plug-in, lets settings set its own settings, shows its form with Parent set,
    ''' runs act on the form and closes everything. strPar is the plug-in command's parameter.
    ''' </summary>
    Friend Shared Sub RunOnPartWindow(ByVal strName As String, ByVal prepare As Action(Of Object), ByVal settings As Action(Of Object), ByVal act As Action(Of Form, Object), Optional ByVal strPar As String = "main")
        Dim asm As Assembly = Assembly.LoadFrom(Path.Combine(AppDir, "Camman.exe"))
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Dim tGlobal As Type = asm.GetType("Camman.clsGlobal")
        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            frm.Show()
            Assert.True(PumpUntil(Function() frm.Text.Contains(EvteVik.EvteVik.DbStd()), 60000), frm.Text)
            Dim stA As Object = tGlobal.GetField("StA").GetValue(Nothing)
            ' The settings a test changes are set back afterwards.
            Dim keys As String() = {"DcCnn", "PrimaryKeyNumStep", "PrimaryKeyNumLength"}
            Dim values As Object() = keys.Select(Function(k) stA(k)).ToArray
            Try
                prepare(stA)
                ' The plug-in reads CAMMAN's settings from its file, which CAMMAN writes on its save timer and at exit.
                stA.Save()
                tGlobal.GetMethod("DsNcDataMachineRefresh").Invoke(Nothing, Nothing)
                ' The part window opened at start shows the database it was opened on: a new one shows the prepared one.
                For Each f As Form In frm.MdiChildren.Where(Function(c) c.Name = "frmData_Prt").ToList
                    f.Close()
                Next
                Dim toolClick As MethodInfo = frm.GetType.GetMethod("UltraToolbarsManager1_ToolClick", BindingFlags.NonPublic Or BindingFlags.Instance)
                toolClick.Invoke(frm, New Object() {Nothing, New ToolClickEventArgs(New ButtonTool("ToolfrmDataPrt"), Nothing)})
                Dim child As Object = Nothing
                Assert.True(PumpUntil(Function()
                                          child = frm.MdiChildren.FirstOrDefault(Function(f) f.Name = "frmData_Prt")
                                          Return child IsNot Nothing AndAlso child.Visible
                                      End Function, 60000))

                Dim plugin As Object = Activator.CreateInstanceFrom(Path.Combine(AppDir, strName & ".dll"), strName & ".Plugin").Unwrap
                plugin.Initialize(False)
                settings(plugin.AllUserSettings)
                plugin.AllUserSettings.SaveSettings()
                plugin.Main(New Object() {strPar})
                plugin.Parent = child
                plugin.CalledBy = "frmData_Prt"
                ' A message box left open by a fault is closed after a minute.
                Using t As New Timer With {.Interval = 60000}
                    AddHandler t.Tick, Sub()
                                           For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                                               If f IsNot frm AndAlso f IsNot child Then f.Close()
                                           Next
                                       End Sub
                    t.Start()
                    Dim frmPlugin As Form = plugin.MainInterface
                    frmPlugin.Show(CType(child, Form))
                    Application.DoEvents()
                    act(frmPlugin, child)
                    frmPlugin.Close()
                End Using
                plugin.IDispose()
            Finally
                For i As Integer = 0 To keys.Length - 1
                    stA(keys(i)) = values(i)
                Next
                stA.Save()
                tGlobal.GetMethod("DsNcDataMachineRefresh").Invoke(Nothing, Nothing)
            End Try
            frm.Close()
        End Using
    End Sub

    ''' <summary>Answers the next message box with the given result (its text added to texts, if given).</summary>
    Friend Shared Function AnswerMessageBox(ByVal result As DialogResult, Optional ByVal texts As List(Of String) = Nothing) As Timer
        Dim t As New Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
                                   If f.GetType.Name <> "MessageBoxForm" Then Continue For
                                   texts?.Add(CStr(f.GetType.GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(f)))
                                   f.DialogResult = result
                               Next
                           End Sub
        t.Start()
        Return t
    End Function

    ''' <summary>
    ''' 035, 046 and 059 write their records into DATA, ELECTRODE, EXTRA and NEST: a new database strName in the temp
    ''' folder, the standard one in its split form, with the schemas given (paths from the repository's root) applied after.
    ''' </summary>
    Friend Shared Function NewSplitDb(ByVal strName As String, ParamArray schemas() As String) As BrariTro.BrariTroCls
        Dim strDb As String = Path.Combine(Path.GetTempPath, strName)
        File.WriteAllBytes(strDb, New Byte() {})
        Dim dc As New BrariTro.BrariTroCls(strName & "|MicrosoftAccess|System.Data.OleDb|Provider=Microsoft.ACE.OLEDB.12.0;Data Source=" & strDb)
        dc.Init()
        For Each strSchema As String In {"001_Camman/Template/NcData10.sql", "036_PluginExeTrumpfCamSap/Template/NcData43.sql"}.Concat(schemas)
            Sql(dc, File.ReadAllText(Path.Combine(Root, strSchema)))
        Next
        Return dc
    End Function

    ''' <summary>059's database: the split one with the machine 'Lp' whose folders are strJobs.</summary>
    Private Shared Function NewLpDb(ByVal strJobs As String) As BrariTro.BrariTroCls
        Dim dc As BrariTro.BrariTroCls = NewSplitDb("PriteRenLp.accdb")
        If Directory.Exists(strJobs) Then Directory.Delete(strJobs, True)
        Sql(dc, "INSERT INTO MACHINE (Machine, PepsDirectory, NcDirectory) VALUES ('Lp', @p0, @p0)", strJobs)
        Return dc
    End Function

    ''' <summary>059 on CAMMAN's part window of that database, OK pressed on a list of two open assembly orders.</summary>
    Private Shared Sub RunPriteRenLp(ByVal dc As BrariTro.BrariTroCls, ByVal intOpen1 As Integer, Optional ByVal bolInline As Boolean = False)
        ' Row 1 is a title, row 2 the column names.
        Dim strXlsx As String = NewXlsx("PriteRenLp.xlsx", {
            New Object() {"Auftragsbestand"},
            New Object() {"FAUF", "FAUF_Termin", "KurztextVorgang", "Arbeitsplatz", "AS_Nummer", "Kennung", "Kurztext", "Material", "offen"},
            New Object() {"F100", "2026-12-20", "Bestückung LP", "295-BEST", "4711", "p", "LP_Board_X", "M-1", intOpen1},
            New Object() {"F101", "2026-12-21", "Bestückung LP", "295-BEST", "4712", "a", "LP Control", "M-2", 3}}, bolInline)
        RunOnPartWindow("PluginDllPriteRenLp",
                        Sub(stA)
                            ' New records are numbered: 000001, 000002, ...
                            stA("DcCnn") = dc.DataCnn
                            stA("PrimaryKeyNumStep") = 1
                            stA("PrimaryKeyNumLength") = 6
                            stA.Save()
                        End Sub,
                        Sub(st)
                            st.XlsFile = strXlsx
                            st.HtmlCreate = True
                            st.HtmlDirSub = ""
                        End Sub,
                        Sub(frmPlugin, child)
                            Dim btnOk As Button = frmPlugin.Controls.Find("btn_Ok", True).OfType(Of Button).Single
                            Using AnswerMessageBox(DialogResult.No)
                                btnOk.PerformClick()
                            End Using
                        End Sub)
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub PriteRenLpImportsTheOpenAssemblyOrdersOfTheListAsRecords(ByVal bolInline As Boolean)
        Dim strJobs As String = Path.Combine(Path.GetTempPath, "PriteRenLpJobs")
        Dim dc As BrariTro.BrariTroCls = NewLpDb(strJobs)
        RunPriteRenLp(dc, 5, bolInline)

        Dim rows As String() = Sql(dc, "SELECT Filename, Name, Quantity, Text07, ElecMeasuredata, Machine FROM NCDATA ORDER BY Name")
        Assert.Equal({"000001|AS4711_SGP_Board|5|F100|M-1|Lp", "000002|AS4712_SGA_Control|3|F101|M-2|Lp"}, rows)
        ' Each new record's folder gets the order's page.
        Assert.Contains("F100", File.ReadAllText(Path.Combine(strJobs, "000001.html")))
    End Sub

    <Fact>
    Public Sub PriteRenLpUpdatesTheRecordOfAnOrderWhoseListValuesChanged()
        Dim dc As BrariTro.BrariTroCls = NewLpDb(Path.Combine(Path.GetTempPath, "PriteRenLpJobs"))
        RunPriteRenLp(dc, 5)
        RunPriteRenLp(dc, 7)

        Assert.Equal({"000001|7", "000002|3"}, Sql(dc, "SELECT Filename, Quantity FROM NCDATA ORDER BY Filename"))
    End Sub

    <Theory>
    <InlineData(False)>
    <InlineData(True)>
    Public Sub EvvovoDeletesTheRecordsTheListNames(ByVal bolInline As Boolean)
        Dim dc As BrariTro.BrariTroCls = Nothing
        Dim strBin As String = Nothing
        Dim strXlsx As String = NewXlsx("Evvovo.xlsx", {New Object() {"EVV1"}, New Object() {"EVV2*"}}, bolInline)
        RunOnPartWindow("PluginDllEvvovo",
                        Sub(stA)
                            dc = New BrariTro.BrariTroCls(stA("DcCnn"))
                            dc.Init()
                            strBin = EvteVik.EvteVik.RecycleBinDirInitialize(stA("RecycleBinDir", ""))
                            For Each strZip As String In Directory.GetFiles(strBin, "EVV*.zip")
                                File.Delete(strZip)
                            Next
                            Sql(dc, "DELETE FROM NCDATA WHERE Machine='Evv'")
                            Sql(dc, "DELETE FROM MACHINE WHERE Machine='Evv'")
                            Sql(dc, "INSERT INTO MACHINE (Machine) VALUES ('Evv')")
                            For Each strFilename As String In {"EVV1", "EVV2A", "EVV3"}
                                Sql(dc, "INSERT INTO NCDATA (Filename, Programnumber, Machine, DataType) VALUES (@p0, @p0, 'Evv', 0)", strFilename)
                            Next
                        End Sub,
                        Sub(st) st.XlsxFile = strXlsx,
                        Sub(frmPlugin, child)
                            Dim toolClick As MethodInfo = frmPlugin.GetType.GetMethod("UltraToolbarsManager1_ToolClick", BindingFlags.NonPublic Or BindingFlags.Instance)
                            Using AnswerMessageBox(DialogResult.Yes)
                                toolClick.Invoke(frmPlugin, New Object() {Nothing, New ToolClickEventArgs(New ButtonTool("ToolDeleteFromDb"), Nothing)})
                            End Using
                        End Sub)

        Assert.Equal({"EVV3"}, Sql(dc, "SELECT Filename FROM NCDATA WHERE Machine='Evv'"))
        ' Each deleted record went into the recycle bin folder as a zip.
        Assert.Equal({"EVV1", "EVV2A"}, Directory.GetFiles(strBin, "EVV*.zip").Select(Function(f) Path.GetFileName(f).Split("_"c)(0)).OrderBy(Function(f) f).ToArray)
    End Sub
End Class
