// Stand-in for Infragistics.Win.UltraWinGrid.ExcelExport (not served by any registry), written from the project's calls:
// writes the grid as it is shown to an .xlsx workbook through ClosedXML.
using System;
using System.ComponentModel;
using ClosedXML.Excel;
using Infragistics.Documents.Excel;

namespace Infragistics.Win.UltraWinGrid.ExcelExport
{
    public class UltraGridExcelExporter : Component
    {
        public UltraGridExcelExporter(IContainer container) { container.Add(this); }

        /// <summary>The captions in the first row, then one row per shown grid row. Numbers, dates and yes/no keep
        /// their type; a cell with a value list, and any other value, takes the text the grid shows.</summary>
        public void Export(UltraGrid grid, string fileName, WorkbookFormat workbookFormat)
        {
            GridTable table = new GridTable(grid);
            using (XLWorkbook book = new XLWorkbook())
            {
                IXLWorksheet sheet = book.AddWorksheet("Sheet1");
                for (int c = 0; c < table.Columns.Count; c++)
                {
                    sheet.Cell(1, c + 1).Value = table.Caption(c);
                    sheet.Column(c + 1).Width = table.Columns[c].Width / 7.0;
                    for (int r = 0; r < table.Rows.Count; r++)
                    {
                        UltraGridCell cell = table.Rows[r].Cells[table.Columns[c]];
                        object v = cell.Value;
                        TypeCode code = v == null ? TypeCode.Empty : Type.GetTypeCode(v.GetType());
                        bool typed = cell.ValueListResolved == null && (code == TypeCode.Boolean || code >= TypeCode.SByte && code <= TypeCode.DateTime);
                        sheet.Cell(r + 2, c + 1).Value = typed ? XLCellValue.FromObject(v) : (XLCellValue)table.Text(r, c);
                    }
                }
                sheet.Row(1).Style.Font.Bold = true;
                book.SaveAs(fileName);
            }
        }
    }
}
