Imports System.Data.Common
Imports System.IO
Imports System.Reflection
Imports ClosedXML.Excel

''' <summary>
''' The ERP import (035) as frmData_Prt runs it: the order workbook named by the plug-in's settings
''' is read through its Excel reader and each order line becomes a record of the database.
''' </summary>
Public Class ErpD4Tests

    Private Shared ReadOnly AppExe As String = Path.Combine(AppContext.BaseDirectory, "../../../../../bin/app/Camman.exe")

    Private Shared Function PumpUntil(ByVal cond As Func(Of Boolean), ByVal ms As Integer) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew
        While Not cond() AndAlso sw.ElapsedMilliseconds < ms
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
        Return cond()
    End Function

    Private Shared Sub Execute(ByVal cmd As DbCommand, ByVal ParamArray sql() As String)
        For Each strSql As String In sql
            cmd.CommandText = strSql
            cmd.ExecuteNonQuery()
        Next
    End Sub

    <Fact>
    Public Sub ImportTurnsTwoOrderLinesIntoTwoRecords()
        Dim asm As Assembly = Assembly.LoadFrom(AppExe)
        System.Data.OleDb.Sqlite.AccessFactory.Register()
        ' The order book as the ERP simulation (061) writes it: F6 holds project, name, drawing,
        ' index and article lines.
        Dim xlsFile As String = Path.Combine(Path.GetTempPath, "ErpD4Tests", "Auftragsbestand.xlsx")
        Directory.CreateDirectory(Path.GetDirectoryName(xlsFile))
        Using wb As New XLWorkbook
            Dim ws = wb.AddWorksheet("Sheet1")
            For r As Integer = 0 To 2
                Dim values() As String = If(r = 0, Enumerable.Range(1, 9).Select(Function(c) "F" & c).ToArray,
                    {"", "U1000000" & r, "KELTRA", CStr(r + 1), "CT_ERP" & r,
                     $"UKP-Laserbearbeitung{vbLf}P10{r}{vbLf}Z.-Nr.: Z10{r}{vbLf}Index: A vom 01.12.2026{vbLf}Ihre Artikel-Nr.: A10{r}", "3", "4", ""})
                For c As Integer = 1 To 9
                    ws.Cell(r + 1, c).Value = values(c - 1)
                Next
            Next
            wb.SaveAs(xlsFile)
        End Using
        Dim st As New MelneNorSettings.MelneNorSettings(Path.Combine(EvteVik.EvteVik.ComDocsAppDir(), "PluginDllErpD4.xml"))
        st.Item("XlsFile") = xlsFile
        st.Item("XlsCnnStr") = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source={0};Extended Properties=""Excel 12.0 Xml;HDR=YES"""
        st.Item("Machine") = "CT_M"
        st.Save()

        Using frm As Form = CType(Activator.CreateInstance(asm.GetType("Camman.frmMdi")), Form)
            frm.Show()
            Assert.True(PumpUntil(Function() frm.Text.Contains(EvteVik.EvteVik.DbStd()), 60000), frm.Text)
            Dim stA As Object = asm.GetType("Camman.clsGlobal").GetField("StA").GetValue(Nothing)
            Using cnn As DbConnection = DbProviderFactories.GetFactory("System.Data.OleDb").CreateConnection
                cnn.ConnectionString = New BrariTro.BrariTroCls(CStr(stA.Item("DcCnn"))).CnnStr
                cnn.Open()
                Dim cmd As DbCommand = cnn.CreateCommand
                Execute(cmd, "DELETE FROM NCDATA WHERE Filename LIKE 'CT_ERP%'", "DELETE FROM MACHINE WHERE Machine = 'CT_M'",
                        "INSERT INTO MACHINE (Machine, DirectoryType) VALUES ('CT_M', 0)")
                asm.GetType("Camman.clsGlobal").GetProperty("DsNcDataMachine").SetValue(Nothing, Nothing)
                frm.GetType.GetMethod("UltraToolbarsManager1_ToolClick", BindingFlags.NonPublic Or BindingFlags.Instance).
                    Invoke(frm, New Object() {Nothing, New Infragistics.Win.UltraWinToolbars.ToolClickEventArgs(New Infragistics.Win.UltraWinToolbars.ButtonTool("ToolfrmDataPrt"), Nothing)})
                Dim child As Form = Nothing
                Assert.True(PumpUntil(Function()
                                          child = frm.MdiChildren.FirstOrDefault(Function(f) f.Name = "frmData_Prt")
                                          Return child IsNot Nothing AndAlso child.Visible
                                      End Function, 60000))

                ' The plug-in writes a record into the tables of the split layout (DATA, ELECTRODE,
                ' EXTRA and NEST, read as NCDATA); for the run they are views of the NCDATA table.
                Dim dataCols As String = "Filename, Adresstext, Author, DataComment, CreateDate, DrawingNumber, LastEditDate, Machine, Name, OrderNumber, PartNumber, Programmer, ProgramNumber, ProjectNumber, DataType"
                Dim extraCols As String() = {"Date01", "Date02", "Integer01", "Integer02", "Integer03", "Integer04", "Text01", "Memo01"}
                Execute(cmd, "CREATE VIEW DATA AS SELECT * FROM NCDATA", "CREATE VIEW EXTRA AS SELECT * FROM NCDATA",
                        "CREATE VIEW ELECTRODE AS SELECT Filename FROM NCDATA", "CREATE VIEW NEST AS SELECT Filename FROM NCDATA",
                        $"CREATE TRIGGER DATA_INS INSTEAD OF INSERT ON DATA BEGIN INSERT INTO NCDATA ({dataCols}) VALUES (NEW.{dataCols.Replace(", ", ", NEW.")}); END",
                        $"CREATE TRIGGER EXTRA_INS INSTEAD OF INSERT ON EXTRA BEGIN UPDATE NCDATA SET {String.Join(", ", extraCols.Select(Function(c) $"{c} = NEW.{c}"))} WHERE Filename = NEW.Filename; END",
                        "CREATE TRIGGER ELECTRODE_INS INSTEAD OF INSERT ON ELECTRODE BEGIN SELECT 1; END",
                        "CREATE TRIGGER NEST_INS INSTEAD OF INSERT ON NEST BEGIN SELECT 1; END")
                Try
                    ' The import ends with its summary in a message box, which is answered here.
                    Using t As New Timer With {.Interval = 200}
                        AddHandler t.Tick, Sub()
                                               Dim box As Form = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType.Name.Contains("MessageBox"))
                                               If box IsNot Nothing Then box.DialogResult = DialogResult.OK
                                           End Sub
                        t.Start()
                        child.GetType.GetMethod("PluginDllRun", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(child, New Object() {"PluginDllErpD4_import", child.Name})
                    End Using
                Finally
                    Execute(cmd, "DROP VIEW DATA", "DROP VIEW EXTRA", "DROP VIEW ELECTRODE", "DROP VIEW NEST")
                End Try

                cmd.CommandText = "SELECT Filename, OrderNumber, Machine, DrawingNumber, Name, Integer02, Memo01 FROM NCDATA WHERE Filename LIKE 'CT_ERP%' ORDER BY Filename"
                Dim dt As New DataTable
                dt.Load(cmd.ExecuteReader)
                Assert.Equal({"CT_ERP1", "CT_ERP2"}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Filename"))).ToArray)
                Assert.Equal({"U10000001", "U10000002"}, dt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("OrderNumber"))).ToArray)
                Assert.Equal({"CT_M", "Z102", "P102", "3"}, {CStr(dt.Rows(1)("Machine")), CStr(dt.Rows(1)("DrawingNumber")), CStr(dt.Rows(1)("Name")), CStr(dt.Rows(1)("Integer02"))})
                ' EXTRA.Memo01 holds the record's ERP history: its first import.
                Assert.Contains("<F3>KELTRA</F3>", CStr(dt.Rows(0)("Memo01")))
            End Using
            frm.Close()
        End Using
    End Sub

End Class
