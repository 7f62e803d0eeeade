Imports System.IO
Imports ClosedXML.Excel

''' <summary>
''' The ERP import (035) on CAMMAN's part window of a database in the split layout it writes (DATA, ELECTRODE, EXTRA,
''' NEST): the order workbook named by the plug-in's settings is read through its Excel reader and each order line
''' becomes a record, or updates the record of its file name.
''' </summary>
Public Class ErpD4Tests

    <Fact>
    Public Sub ImportTurnsTwoOrderLinesIntoTwoRecordsAndUpdatesThemOnTheNextImport()
        Dim dc As BrariTro.BrariTroCls = XlsxListPluginsTests.NewSplitDb("ErpD4.accdb")
        XlsxListPluginsTests.Sql(dc, "INSERT INTO MACHINE (Machine, DirectoryType) VALUES ('CT_M', 0)")
        Dim xlsFile As String = Path.Combine(Path.GetTempPath, "ErpD4Tests", "Auftragsbestand.xlsx")
        Directory.CreateDirectory(Path.GetDirectoryName(xlsFile))
        ' Order and quantity of both lines; the second import brings a new quantity for the first line (its DATA and
        ' EXTRA rows are updated) and a new order for the second (a new entry of its history, DataType 1).
        For Each pass As String() In {New String() {"U10000001", "2", "U10000002", "3"}, New String() {"U10000001", "7", "U20000002", "3"}}
            ' The order book as the ERP simulation (061) writes it: F6 holds project, name, drawing, index and article lines.
            Using wb As New XLWorkbook
                Dim ws As IXLWorksheet = wb.AddWorksheet("Sheet1")
                For r As Integer = 0 To 2
                    Dim values() As String = If(r = 0, Enumerable.Range(1, 9).Select(Function(c) "F" & c).ToArray,
                        {"", pass(2 * r - 2), "KELTRA", pass(2 * r - 1), "CT_ERP" & r,
                         $"UKP-Laserbearbeitung{vbLf}P10{r}{vbLf}Z.-Nr.: Z10{r}{vbLf}Index: A vom 01.12.2026{vbLf}Ihre Artikel-Nr.: A10{r}", "3", "4", ""})
                    For c As Integer = 1 To 9
                        ws.Cell(r + 1, c).Value = values(c - 1)
                    Next
                Next
                wb.SaveAs(xlsFile)
            End Using
            ' The import starts when its form shows and ends with its summary in a message box; then it closes itself.
            Using XlsxListPluginsTests.AnswerMessageBox(DialogResult.OK)
                XlsxListPluginsTests.RunOnPartWindow("PluginDllErpD4",
                                                     Sub(stA) stA("DcCnn") = dc.DataCnn,
                                                     Sub(st)
                                                         st.XlsFile = xlsFile
                                                         st.XlsCnnStr = "Provider=Microsoft.ACE.OLEDB.12.0;Data Source={0};Extended Properties=""Excel 12.0 Xml;HDR=YES"""
                                                         st.Machine = "CT_M"
                                                     End Sub,
                                                     Sub(frmPlugin, child) Assert.True(XlsxListPluginsTests.PumpUntil(Function() frmPlugin.IsDisposed, 30000)),
                                                     "import")
            End Using
        Next

        Assert.Equal({"CT_ERP1|U10000001|CT_M|Z101|P101|0|7", "CT_ERP2|U20000002|CT_M|Z102|P102|1|3"},
                     XlsxListPluginsTests.Sql(dc, "SELECT Filename, OrderNumber, Machine, DrawingNumber, Name, Integer01, Integer02 FROM NCDATA ORDER BY Filename"))
        ' EXTRA.Memo01 holds the record's ERP history: both imports of the second line.
        Dim strMemo As String = XlsxListPluginsTests.Sql(dc, "SELECT Memo01 FROM EXTRA WHERE Filename = 'CT_ERP2'").Single
        Assert.Contains("<F3>KELTRA</F3>", strMemo)
        Assert.Contains("<F2>U10000002</F2>", strMemo)
        Assert.Contains("<F2>U20000002</F2>", strMemo)
    End Sub

End Class
