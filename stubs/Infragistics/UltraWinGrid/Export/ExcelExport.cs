// Stand-in for Infragistics.Win.UltraWinGrid.ExcelExport and Infragistics.Documents.Excel (not served by any registry),
// written from the project's calls: exports the grid's shown band-0 rows and columns to an .xlsx file.
using System;
using System.ComponentModel;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Security;
using System.Text;
using Infragistics.Win.UltraWinGrid;

namespace Infragistics.Documents.Excel
{
    public enum WorkbookFormat { Excel97To2003 = 0, Excel2007 = 1, Excel2007MacroEnabled = 2, Excel2007MacroEnabledTemplate = 3, Excel2007Template = 4, StrictOpenXml = 5 }
}

namespace Infragistics.Win.UltraWinGrid.ExcelExport
{
    public class UltraGridExcelExporter : Component
    {
        public UltraGridExcelExporter() { }
        public UltraGridExcelExporter(IContainer container) { container?.Add(this); }

        public void Export(UltraGrid grid, string fileName) { Export(grid, fileName, Infragistics.Documents.Excel.WorkbookFormat.Excel2007); }

        /// <summary>Writes the visible columns (in visible order, captions as the first row) and the rows not filtered out.</summary>
        public void Export(UltraGrid grid, string fileName, Infragistics.Documents.Excel.WorkbookFormat workbookFormat)
        {
            if (workbookFormat == Infragistics.Documents.Excel.WorkbookFormat.Excel97To2003)
                throw new NotSupportedException("Only Excel 2007 (.xlsx) workbooks are written.");
            List<List<object>> table = new List<List<object>>();
            UltraGridBand band = grid.DisplayLayout.Bands.Count > 0 ? grid.DisplayLayout.Bands[0] : null;
            List<UltraGridColumn> cols = new List<UltraGridColumn>();
            if (band != null)
            {
                foreach (UltraGridColumn c in band.Columns) if (!c.Hidden) cols.Add(c);
                cols.Sort((a, b) => a.Header.VisiblePosition.CompareTo(b.Header.VisiblePosition));
                List<object> head = new List<object>();
                foreach (UltraGridColumn c in cols) head.Add(c.Header.Caption);
                table.Add(head);
                foreach (UltraGridRow r in grid.Rows)
                {
                    if (r.IsFilteredOut || r.Hidden) continue;
                    List<object> line = new List<object>();
                    foreach (UltraGridColumn c in cols)
                    {
                        UltraGridCell cell = r.Cells[c];
                        object v = cell.Value;
                        line.Add(cell.ValueListResolved != null || v is string || v is DateTime ? (object)cell.Text : v);
                    }
                    table.Add(line);
                }
            }
            WriteXlsx(fileName, band?.Key ?? "Sheet1", table);
        }

        private static void WriteXlsx(string fileName, string sheetName, List<List<object>> rows)
        {
            if (File.Exists(fileName)) File.Delete(fileName);
            using (ZipArchive zip = ZipFile.Open(fileName, ZipArchiveMode.Create))
            {
                Entry(zip, "[Content_Types].xml", "<?xml version=\"1.0\" encoding=\"UTF-8\" standalone=\"yes\"?><Types xmlns=\"http://schemas.openxmlformats.org/package/2006/content-types\"><Default Extension=\"rels\" ContentType=\"application/vnd.openxmlformats-package.relationships+xml\"/><Default Extension=\"xml\" ContentType=\"application/xml\"/><Override PartName=\"/xl/workbook.xml\" ContentType=\"application/vnd.openxmlformats-officedocument.spreadsheetml.sheet.main+xml\"/><Override PartName=\"/xl/worksheets/sheet1.xml\" ContentType=\"application/vnd.openxmlformats-officedocument.spreadsheetml.worksheet+xml\"/></Types>");
                Entry(zip, "_rels/.rels", "<?xml version=\"1.0\" encoding=\"UTF-8\" standalone=\"yes\"?><Relationships xmlns=\"http://schemas.openxmlformats.org/package/2006/relationships\"><Relationship Id=\"rId1\" Type=\"http://schemas.openxmlformats.org/officeDocument/2006/relationships/officeDocument\" Target=\"xl/workbook.xml\"/></Relationships>");
                Entry(zip, "xl/workbook.xml", "<?xml version=\"1.0\" encoding=\"UTF-8\" standalone=\"yes\"?><workbook xmlns=\"http://schemas.openxmlformats.org/spreadsheetml/2006/main\" xmlns:r=\"http://schemas.openxmlformats.org/officeDocument/2006/relationships\"><sheets><sheet name=\"" + Esc(SheetName(sheetName)) + "\" sheetId=\"1\" r:id=\"rId1\"/></sheets></workbook>");
                Entry(zip, "xl/_rels/workbook.xml.rels", "<?xml version=\"1.0\" encoding=\"UTF-8\" standalone=\"yes\"?><Relationships xmlns=\"http://schemas.openxmlformats.org/package/2006/relationships\"><Relationship Id=\"rId1\" Type=\"http://schemas.openxmlformats.org/officeDocument/2006/relationships/worksheet\" Target=\"worksheets/sheet1.xml\"/></Relationships>");
                StringBuilder sb = new StringBuilder("<?xml version=\"1.0\" encoding=\"UTF-8\" standalone=\"yes\"?><worksheet xmlns=\"http://schemas.openxmlformats.org/spreadsheetml/2006/main\"><sheetData>");
                for (int r = 0; r < rows.Count; r++)
                {
                    sb.Append("<row r=\"").Append(r + 1).Append("\">");
                    for (int c = 0; c < rows[r].Count; c++)
                    {
                        object v = rows[r][c];
                        string refName = ColumnName(c) + (r + 1);
                        if (v == null || v == DBNull.Value) continue;
                        if (v is bool b) sb.Append("<c r=\"").Append(refName).Append("\" t=\"b\"><v>").Append(b ? 1 : 0).Append("</v></c>");
                        else if (IsNumber(v)) sb.Append("<c r=\"").Append(refName).Append("\"><v>").Append(Convert.ToString(v, CultureInfo.InvariantCulture)).Append("</v></c>");
                        else sb.Append("<c r=\"").Append(refName).Append("\" t=\"inlineStr\"><is><t xml:space=\"preserve\">").Append(Esc(Convert.ToString(v, CultureInfo.CurrentCulture))).Append("</t></is></c>");
                    }
                    sb.Append("</row>");
                }
                sb.Append("</sheetData></worksheet>");
                Entry(zip, "xl/worksheets/sheet1.xml", sb.ToString());
            }
        }

        private static bool IsNumber(object v) { return v is byte || v is short || v is int || v is long || v is float || v is double || v is decimal || v is sbyte || v is ushort || v is uint || v is ulong; }
        private static string SheetName(string name)
        {
            foreach (char ch in "[]:*?/\\") name = name.Replace(ch, '_');
            if (name.Length == 0) name = "Sheet1";
            return name.Length > 31 ? name.Substring(0, 31) : name;
        }
        private static string ColumnName(int index)
        {
            string s = "";
            for (index++; index > 0; index = (index - 1) / 26) s = (char)('A' + (index - 1) % 26) + s;
            return s;
        }
        private static string Esc(string s) { return SecurityElement.Escape(s ?? ""); }
        private static void Entry(ZipArchive zip, string name, string content)
        {
            using (StreamWriter w = new StreamWriter(zip.CreateEntry(name).Open(), new UTF8Encoding(false))) w.Write(content);
        }
    }
}

namespace Infragistics.Win.UltraWinGrid.DocumentExport
{
    public enum GridExportFileFormat { PDF = 0, XPS = 1 }

    /// <summary>PDF/XPS export of the grid: not available in the stand-in.</summary>
    public class UltraGridDocumentExporter : Component
    {
        public UltraGridDocumentExporter() { }
        public UltraGridDocumentExporter(IContainer container) { container?.Add(this); }
        public void Export(UltraGrid grid, string fileName, GridExportFileFormat format)
        {
            throw new NotSupportedException("The Infragistics stand-in does not write " + format + " documents.");
        }
    }
}

namespace Infragistics.Win.UltraWinGrid.WordWriter
{
    /// <summary>Word export of the grid: not available in the stand-in.</summary>
    public class UltraGridWordWriter : Component
    {
        public UltraGridWordWriter() { }
        public UltraGridWordWriter(IContainer container) { container?.Add(this); }
        public void Export(UltraGrid grid, string fileName)
        {
            throw new NotSupportedException("The Infragistics stand-in does not write Word documents.");
        }
    }
}
