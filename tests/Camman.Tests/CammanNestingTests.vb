Imports System.Data.Common
Imports System.IO
Imports System.Reflection

''' <summary>
''' Nesting (frmNstCfg and its dialogs, clsNst) behind its licence gate: the main window starts in
''' demo mode, where clsNst.GetNstMode is False and ToolfrmNstCfg is hidden; the tests then create
''' and call the nesting classes directly, as frmMdi and frmNstCfg join them. Camman.exe is loaded
''' from the app folder, as in CammanStartTests.
''' </summary>
Public Class CammanNestingTests

    Private Shared ReadOnly CammanExe As String = Path.Combine(AppContext.BaseDirectory, "../../../../../bin/app/Camman.exe")
    Private Const Flags As BindingFlags = BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance Or BindingFlags.Static

    Private Shared Function PumpUntil(ByVal cond As Func(Of Boolean), ByVal ms As Integer) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew
        While Not cond() AndAlso sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return cond()
    End Function

    Private Shared Function Member(ByVal obj As Object, ByVal name As String) As Object
        Dim p As PropertyInfo = obj.GetType.GetProperty(name, Flags)
        If p IsNot Nothing Then Return p.GetValue(obj)
        Return obj.GetType.GetField(name, Flags).GetValue(obj)
    End Function

    Private Shared Function Exec(ByVal frm As Object, ByVal sql As String) As Object
        Using cnn As DbConnection = CType(frm.dbDc.Pf, DbProviderFactory).CreateConnection
            cnn.ConnectionString = CStr(frm.dbDc.CnnStr)
            cnn.Open()
            Using cmd As DbCommand = cnn.CreateCommand
                cmd.CommandText = sql
                Return cmd.ExecuteScalar
            End Using
        End Using
    End Function

    ''' <summary>
    ''' Starts frmMdi (demo mode, standard database), checks that nesting is off, and opens frmNstCfg
    ''' as frmMdi.MdiChildShow creates it.
    ''' </summary>
    Private Shared Sub WithNstCfg(ByVal body As Action(Of Assembly, Object))
        Dim asm As Assembly = Assembly.LoadFrom(CammanExe)
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        Using mdi As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            mdi.Show()
            Assert.True(PumpUntil(Function() mdi.Text.Contains(EvteVik.EvteVik.DbStd()), 60000), mdi.Text)
            Assert.False(CBool(asm.GetType("Camman.clsNst").GetMethod("GetNstMode").Invoke(Nothing, Nothing)))
            Dim nst As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmNstCfg")), Form)
            nst.Name = "frmNstCfg"
            nst.MdiParent = mdi
            nst.Show()
            Dim o As Object = nst
            ' Shown loads this workstation's NestCfg row.
            Assert.True(PumpUntil(Function() o.ObjDs.Tables("NestCfg").Rows.Count = 1, 30000))
            body(asm, o)
            nst.Close()
            mdi.Close()
        End Using
    End Sub

    <Fact>
    Public Sub OrderPartsGoIntoNewNestingConfigByOpenQuantityAndFirstPartsMaterial()
        WithNstCfg(
            Sub(asm, nst)
                For Each sql As String In {
                    "DELETE FROM NestOrd WHERE OrdFilename = 'C6_ORD'",
                    "DELETE FROM NcData WHERE Filename LIKE 'C6_%'",
                    "INSERT INTO NcData (Filename, DataType, NestStatus) VALUES ('C6_ORD', 1, 0)",
                    "INSERT INTO NcData (Filename, DataType, Machine, MaterialThickness) VALUES ('C6_P1', 0, 'C6M', 2)",
                    "INSERT INTO NcData (Filename, DataType, Machine, MaterialThickness) VALUES ('C6_P2', 0, 'C6M', 2)",
                    "INSERT INTO NcData (Filename, DataType, Machine, MaterialThickness) VALUES ('C6_P3', 0, 'C6M', 2)",
                    "INSERT INTO NestOrd (OrdFilename, OrdPrtFilename, OrdAsmFilename, OrdDataType, OrdPrtMaterial, OrdPrtCount, OrdPrtPrgCount) VALUES ('C6_ORD', 'C6_P1', '', 0, 'ST37', 10, 4)",
                    "INSERT INTO NestOrd (OrdFilename, OrdPrtFilename, OrdAsmFilename, OrdDataType, OrdPrtMaterial, OrdPrtCount, OrdPrtPrgCount) VALUES ('C6_ORD', 'C6_P2', '', 0, 'ALU', 5, 0)",
                    "INSERT INTO NestOrd (OrdFilename, OrdPrtFilename, OrdAsmFilename, OrdDataType, OrdPrtMaterial, OrdPrtCount, OrdPrtPrgCount) VALUES ('C6_ORD', 'C6_P3', '', 0, 'ST37', 3, 3)"}
                    Exec(nst, sql)
                Next

                ' TooldlgNstCfgOrdSelNew: the dialog lists the order parts still open.
                nst.NstCfgOrdSelNewShow()
                Dim dlg As Form = CType(Member(nst, "_DlgNstCfgOrdSelNew"), Form)
                Dim ug As Object = Member(dlg, "UltraGrid1")
                Dim ours As New List(Of Object)
                Assert.True(PumpUntil(Function()
                                          ours.Clear()
                                          For Each r As Object In ug.Rows
                                              If CStr(r.Cells("OrdFilename").Value) = "C6_ORD" Then ours.Add(r)
                                          Next
                                          Return ours.Count > 0
                                      End Function, 30000))
                ' The fully programmed part is not offered.
                Assert.Equal({"C6_P1", "C6_P2"}, ours.Select(Function(r) CStr(r.Cells("OrdPrtFilename").Value)).OrderBy(Function(s) s).ToArray)

                For Each r As Object In ours
                    r.Selected = True
                Next
                CType(Member(dlg, "OK_Button"), Button).PerformClick()
                ' The first part sets material, thickness and machine of the configuration; it goes
                ' in with its open quantity, the part of another material stays out.
                Assert.Equal("C6_P1", CStr(Exec(nst, "SELECT group_concat(CfgOrdPrtFilename) FROM NestCfgOrd WHERE CfgOrdFilename = 'C6_ORD'")))
                Assert.Equal(6, CInt(Exec(nst, "SELECT CfgOrdPrtCount FROM NestCfgOrd WHERE CfgOrdFilename = 'C6_ORD'")))
                Dim cfg As DataRow = nst.ObjDs.Tables("NestCfg").Rows(0)
                Assert.Equal({"ST37", "C6M", "2"}, {CStr(cfg("CfgMaterial")), CStr(cfg("CfgMachine")), CStr(cfg("CfgMaterialThickness"))})
            End Sub)
    End Sub

    <Fact>
    Public Sub PartComparisonRulesOfTheSettingNameEachFailedRule()
        WithNstCfg(
            Sub(asm, nst)
                Dim clsNst As Type = asm.GetType("Camman.clsNst")
                Dim sta As Object = asm.GetType("Camman.clsGlobal").GetField("StA").GetValue(Nothing)
                Dim old As Object = sta.Item("NstPrtComparison", "")
                sta.Item("NstPrtComparison") = "$(CfgOrdPrtMaterial) = $(Material); $(MaterialThickness) <= $(MaxThickness); $(Remark) ISNULL"
                Try
                    Dim hs As Object = clsNst.GetMethod("GetHsNstPrtComparison").Invoke(Nothing, Nothing)
                    Assert.Equal(3, CInt(hs.Count))
                    Dim dt As New DataTable
                    dt.Columns.Add("CfgOrdPrtFilename")
                    dt.Columns.Add("CfgOrdPrtMaterial")
                    dt.Columns.Add("Material")
                    dt.Columns.Add("MaterialThickness", GetType(Double))
                    dt.Columns.Add("MaxThickness", GetType(Double))
                    dt.Columns.Add("Remark")
                    Dim compare As Func(Of DataRow, String) = Function(dr) CStr(clsNst.GetMethod("GetNstPrtCompare").Invoke(Nothing, New Object() {hs, dr}))
                    Assert.Equal("", compare(dt.Rows.Add("P1", "ST37", "ST37", 2.0, 3.0, DBNull.Value)))
                    Dim msg As String = compare(dt.Rows.Add("P2", "ST37", DBNull.Value, 4.0, 3.0, "x"))
                    Assert.StartsWith(" - P2 ", msg)
                    ' A single NULL fails '=', a larger value fails '<=', a value fails ISNULL.
                    Assert.Contains("NOT(CfgOrdPrtMaterial: ST37 = Material: )", msg)
                    Assert.Contains("NOT(MaterialThickness: 4 <= MaxThickness: 3)", msg)
                    Assert.Contains("NOT(Remark ISNULL)", msg)
                Finally
                    sta.Item("NstPrtComparison") = old
                End Try
            End Sub)
    End Sub

    ''' <summary>
    ''' The programs dialog after a nesting run lists an order part whose order name holds a ";"; its
    ''' CSV export (ToolNstPrgExportCsv, TmpDir\CamPrg.csv) keeps that name as one quoted field.
    ''' </summary>
    <Fact>
    Public Sub ProgramsCsvExportQuotesAnOrderNameWithASemicolon()
        WithNstCfg(
            Sub(asm, nst)
                ' The run's nesting, parts, sheets and programs, as NstRun and LoadNstPrg leave them.
                For Each f As String In {"mNstCfg", "mCNstSht", "mCNstOrdPrt", "mCNstPrg"}
                    Dim fi As FieldInfo = nst.GetType.GetField(f, Flags)
                    fi.SetValue(nst, Activator.CreateInstance(fi.FieldType))
                Next
                nst.NstCfg.Filename = "C6_NST"
                Dim prt As Object = Activator.CreateInstance(asm.GetType("Camman.clsNstPrt"))
                prt.Ord = "Order 7; rev B" : prt.Prt = "C6_P1" : prt.Asm = "" : prt.Path = "" : prt.ValSet = 2 : prt.ValActual = 2
                nst.CNstOrdPrt.Add("Order 7; rev B_C6_P1", prt)
                Dim csv As String = Path.Combine(EvteVik.EvteVik.TmpDir, "CamPrg.csv")
                ' Boxes are closed: opening the written file fails here (no program for .csv).
                Using t As Timer = XlsxListPluginsTests.AnswerMessageBox(DialogResult.OK),
                      dlg As Form = CType(Activator.CreateInstance(asm.GetType("Camman.dlgNstCfgPrg")), Form)
                    dlg.Owner = CType(nst, Form)
                    dlg.Show()
                    Application.DoEvents()
                    dlg.GetType.GetMethod("UltraToolbarsManager1_ToolClick", Flags).Invoke(dlg, New Object() {Nothing, New Infragistics.Win.UltraWinToolbars.ToolClickEventArgs(New Infragistics.Win.UltraWinToolbars.ButtonTool("ToolNstPrgExportCsv"), Nothing)})
                    dlg.Close()
                End Using
                Assert.Contains(vbLf & """Order 7; rev B"";C6_P1;;2;2;0;", File.ReadAllText(csv))
            End Sub)
    End Sub

End Class
