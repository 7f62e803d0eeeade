Imports ClosedXML.Excel
Imports Infragistics.Win.UltraWinGrid
Imports Infragistics.Win.UltraWinGrid.ExcelExport

Public Class UltraGridExportTests

    ''' <summary>
    ''' The Excel export writes the grid as shown: the column captions as the first row, then the rows with
    ''' their values (numbers stay numbers), read back from the .xlsx file.
    ''' </summary>
    <Fact>
    Public Sub ExcelExport_WritesCaptionsAndRows()
        Dim t As New DataTable("Parts")
        t.Columns.Add("Name", GetType(String)).Caption = "Part name"
        t.Columns.Add("Qty", GetType(Integer))
        t.Rows.Add("A", 1)
        t.Rows.Add("B", 2)
        t.Rows.Add("C", 3)
        Dim strFn As String = IO.Path.Combine(IO.Path.GetTempPath(), "UltraGridExportTests.xlsx")

        Using frm As New Form, ug As New UltraGrid, exporter As New UltraGridExcelExporter(New ComponentModel.Container)
            frm.Controls.Add(ug)
            frm.Show()
            ug.DataSource = t
            exporter.Export(ug, strFn, Infragistics.Documents.Excel.WorkbookFormat.StrictOpenXml)
            frm.Close()
        End Using

        Using book As New XLWorkbook(strFn)
            Dim ws As IXLWorksheet = book.Worksheet(1)
            Assert.Equal("Part name", ws.Cell(1, 1).GetString())
            Assert.Equal("Qty", ws.Cell(1, 2).GetString())
            Assert.Equal(4, ws.LastRowUsed().RowNumber())
            Assert.Equal("B", ws.Cell(3, 1).GetString())
            Assert.Equal(3.0, ws.Cell(4, 2).GetDouble())
        End Using
        IO.File.Delete(strFn)
    End Sub

End Class
