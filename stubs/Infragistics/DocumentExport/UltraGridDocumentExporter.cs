// Stand-in for Infragistics.Win.UltraWinGrid.DocumentExport (not served by any registry), written from the project's calls:
// lays the grid out as it is shown as a table on landscape A4 pages and writes them as PDF (through PDFsharp) or XPS.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Security;
using System.Text;
using PdfSharp.Drawing;
using PdfSharp.Fonts;
using PdfSharp.Pdf;

namespace Infragistics.Win.UltraWinGrid.DocumentExport
{
    public enum GridExportFileFormat { PDF, XPS }

    public class UltraGridDocumentExporter : Component
    {
        private const double PageWidth = 842, PageHeight = 595, Margin = 36, RowHeight = 14, FontSize = 8;

        private struct Box { public double X, Y, W; public string Text; public bool Header; }

        public UltraGridDocumentExporter(IContainer container) { container.Add(this); }

        /// <summary>
        /// Unlike the Infragistics exporter, this one raises no export events. It draws only each
        /// cell's shown text with gray borders and gray caption cells, without the grid's
        /// appearances, child bands or summaries.
        /// </summary>
        public void Export(UltraGrid grid, string fileName, GridExportFileFormat format)
        {
            List<List<Box>> pages = Layout(new GridTable(grid));
            if (format == GridExportFileFormat.PDF) WritePdf(pages, fileName); else WriteXps(pages, fileName);
        }

        /// <summary>Pages of cells in points: columns as wide as in the grid (at most a page wide), as many side by side
        /// as the page width takes, the next ones on the pages after it; the captions on top of each page.</summary>
        private static List<List<Box>> Layout(GridTable table)
        {
            // The page is always landscape A4 (842 by 595 points with 36-point margins), unlike
            // the Infragistics exporter, which lets the paper size and orientation be chosen. That
            // leaves 770 points of width for each block of columns.
            double room = PageWidth - 2 * Margin;
            List<double> widths = table.Columns.Select(c => Math.Min(room, c.Width * 0.75)).ToList();
            List<List<int>> blocks = new List<List<int>> { new List<int>() };
            double used = 0;
            for (int c = 0; c < widths.Count; c++)
            {
                if (used + widths[c] > room && used > 0) { blocks.Add(new List<int>()); used = 0; }
                blocks[blocks.Count - 1].Add(c);
                used += widths[c];
            }
            int perPage = (int)((PageHeight - 2 * Margin) / RowHeight) - 1;
            List<List<Box>> pages = new List<List<Box>>();
            for (int first = 0; first == 0 || first < table.Rows.Count; first += perPage)
                foreach (List<int> block in blocks)
                {
                    List<Box> page = new List<Box>();
                    pages.Add(page);
                    for (int r = first - 1; r < Math.Min(first + perPage, table.Rows.Count); r++)
                    {
                        double x = Margin, y = Margin + (r - first + 1) * RowHeight;
                        foreach (int c in block)
                        {
                            page.Add(new Box { X = x, Y = y, W = widths[c], Text = r < first ? table.Caption(c) : table.Text(r, c), Header = r < first });
                            x += widths[c];
                        }
                    }
                }
            return pages;
        }

        private static void WritePdf(List<List<Box>> pages, string fileName)
        {
            if (GlobalFontSettings.FontResolver == null) GlobalFontSettings.FontResolver = new FileFontResolver();
            XFont regular = new XFont("Sans", FontSize), bold = new XFont("Sans", FontSize, XFontStyleEx.Bold);
            using (PdfDocument doc = new PdfDocument())
            {
                foreach (List<Box> boxes in pages)
                {
                    PdfPage page = doc.AddPage();
                    page.Width = XUnit.FromPoint(PageWidth);
                    page.Height = XUnit.FromPoint(PageHeight);
                    using (XGraphics g = XGraphics.FromPdfPage(page))
                        foreach (Box b in boxes)
                        {
                            XRect rect = new XRect(b.X, b.Y, b.W, RowHeight);
                            if (b.Header) g.DrawRectangle(XBrushes.LightGray, rect);
                            g.DrawRectangle(XPens.Gray, rect);
                            XGraphicsState state = g.Save();
                            g.IntersectClip(rect);
                            g.DrawString(b.Text ?? "", b.Header ? bold : regular, XBrushes.Black, new XRect(b.X + 2, b.Y, b.W - 4, RowHeight), XStringFormats.CenterLeft);
                            g.Restore(state);
                        }
                }
                doc.Save(fileName);
            }
        }

        /// <summary>An XPS package: one fixed document, one fixed page per page, the two fonts as resources.</summary>
        private static void WriteXps(List<List<Box>> pages, string fileName)
        {
            const string ns = "xmlns=\"http://schemas.microsoft.com/xps/2005/06\"";
            const double k = 96.0 / 72.0;
            Func<double, string> n = v => (v * k).ToString("0.##", CultureInfo.InvariantCulture);
            if (File.Exists(fileName)) File.Delete(fileName);
            using (ZipArchive zip = ZipFile.Open(fileName, ZipArchiveMode.Create))
            {
                Entry(zip, "[Content_Types].xml", "<Types xmlns=\"http://schemas.openxmlformats.org/package/2006/content-types\"><Default Extension=\"rels\" ContentType=\"application/vnd.openxmlformats-package.relationships+xml\"/><Default Extension=\"fdseq\" ContentType=\"application/vnd.ms-package.xps-fixeddocumentsequence+xml\"/><Default Extension=\"fdoc\" ContentType=\"application/vnd.ms-package.xps-fixeddocument+xml\"/><Default Extension=\"fpage\" ContentType=\"application/vnd.ms-package.xps-fixedpage+xml\"/><Default Extension=\"ttf\" ContentType=\"application/vnd.ms-opentype\"/></Types>");
                Entry(zip, "_rels/.rels", "<Relationships xmlns=\"http://schemas.openxmlformats.org/package/2006/relationships\"><Relationship Id=\"R0\" Type=\"http://schemas.microsoft.com/xps/2005/06/fixedrepresentation\" Target=\"/FixedDocSeq.fdseq\"/></Relationships>");
                Entry(zip, "FixedDocSeq.fdseq", "<FixedDocumentSequence " + ns + "><DocumentReference Source=\"/Documents/1/FixedDoc.fdoc\"/></FixedDocumentSequence>");
                Entry(zip, "Documents/1/FixedDoc.fdoc", "<FixedDocument " + ns + ">" + string.Concat(pages.Select((p, i) => "<PageContent Source=\"/Documents/1/Pages/" + (i + 1) + ".fpage\"/>")) + "</FixedDocument>");
                for (int i = 0; i < pages.Count; i++)
                {
                    StringBuilder sb = new StringBuilder("<FixedPage " + ns + " Width=\"" + n(PageWidth) + "\" Height=\"" + n(PageHeight) + "\" xml:lang=\"und\">");
                    foreach (Box b in pages[i])
                    {
                        string rect = "M " + n(b.X) + "," + n(b.Y) + " H " + n(b.X + b.W) + " V " + n(b.Y + RowHeight) + " H " + n(b.X) + " Z";
                        sb.Append("<Path Data=\"" + rect + "\" Stroke=\"#FF808080\" StrokeThickness=\"1\"" + (b.Header ? " Fill=\"#FFD3D3D3\"" : "") + "/>");
                        if (string.IsNullOrEmpty(b.Text)) continue;
                        sb.Append("<Glyphs Clip=\"" + rect + "\" FontUri=\"/Resources/" + (b.Header ? "bold" : "regular") + ".ttf\" FontRenderingEmSize=\"" + n(FontSize)
                            + "\" OriginX=\"" + n(b.X + 2) + "\" OriginY=\"" + n(b.Y + RowHeight / 2 + FontSize * 0.35) + "\" Fill=\"#FF000000\" UnicodeString=\""
                            + (b.Text.StartsWith("{") ? "{}" : "") + SecurityElement.Escape(b.Text) + "\"/>");
                    }
                    Entry(zip, "Documents/1/Pages/" + (i + 1) + ".fpage", sb.Append("</FixedPage>").ToString());
                    Entry(zip, "Documents/1/Pages/_rels/" + (i + 1) + ".fpage.rels", "<Relationships xmlns=\"http://schemas.openxmlformats.org/package/2006/relationships\"><Relationship Id=\"R1\" Type=\"http://schemas.microsoft.com/xps/2005/06/required-resource\" Target=\"/Resources/regular.ttf\"/><Relationship Id=\"R2\" Type=\"http://schemas.microsoft.com/xps/2005/06/required-resource\" Target=\"/Resources/bold.ttf\"/></Relationships>");
                }
                zip.CreateEntryFromFile(FileFontResolver.FontFile(false), "Resources/regular.ttf");
                zip.CreateEntryFromFile(FileFontResolver.FontFile(true), "Resources/bold.ttf");
            }
        }

        private static void Entry(ZipArchive zip, string name, string content)
        {
            using (StreamWriter w = new StreamWriter(zip.CreateEntry(name).Open(), new UTF8Encoding(false))) w.Write(content);
        }

        /// <summary>Every font family is drawn with Arial from the Windows fonts folder, else with DejaVu Sans.</summary>
        private sealed class FileFontResolver : IFontResolver
        {
            public FontResolverInfo ResolveTypeface(string familyName, bool isBold, bool isItalic) { return new FontResolverInfo(isBold ? "bold" : "regular"); }
            public byte[] GetFont(string faceName) { return File.ReadAllBytes(FontFile(faceName == "bold")); }

            internal static string FontFile(bool bold)
            {
                string[] files = { Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Fonts), bold ? "arialbd.ttf" : "arial.ttf"),
                    bold ? "/usr/share/fonts/truetype/dejavu/DejaVuSans-Bold.ttf" : "/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf" };
                return files.FirstOrDefault(File.Exists) ?? throw new FileNotFoundException("No font for the document export: " + string.Join(", ", files));
            }
        }
    }
}
