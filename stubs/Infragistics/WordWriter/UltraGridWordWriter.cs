// Stand-in for Infragistics.Win.UltraWinGrid.WordWriter (not served by any registry), written from the project's calls:
// writes the grid as it is shown as a table in a .docx document through DocumentFormat.OpenXml.
using System.ComponentModel;
using System.Linq;
using DocumentFormat.OpenXml;
using DocumentFormat.OpenXml.Packaging;
using DocumentFormat.OpenXml.Wordprocessing;

namespace Infragistics.Win.UltraWinGrid.WordWriter
{
    public class UltraGridWordWriter : Component
    {
        public UltraGridWordWriter(IContainer container) { container.Add(this); }

        /// <summary>One table: the captions as its (repeated) header row, then one row per shown grid row.</summary>
        public void Export(UltraGrid grid, string fileName)
        {
            GridTable table = new GridTable(grid);
            BorderType[] borders = { new TopBorder(), new LeftBorder(), new BottomBorder(), new RightBorder(), new InsideHorizontalBorder(), new InsideVerticalBorder() };
            foreach (BorderType b in borders) { b.Val = BorderValues.Single; b.Size = 4; }
            Table t = new Table(new TableProperties(new TableBorders(borders)),
                new TableGrid(table.Columns.Select(c => new GridColumn { Width = (c.Width * 15).ToString() })));
            TableRow head = new TableRow(new TableRowProperties(new TableHeader()));
            for (int c = 0; c < table.Columns.Count; c++) head.Append(Cell(table.Caption(c), true));
            t.Append(head);
            for (int r = 0; r < table.Rows.Count; r++)
            {
                TableRow row = new TableRow();
                for (int c = 0; c < table.Columns.Count; c++) row.Append(Cell(table.Text(r, c), false));
                t.Append(row);
            }
            using (WordprocessingDocument doc = WordprocessingDocument.Create(fileName, WordprocessingDocumentType.Document))
                doc.AddMainDocumentPart().Document = new Document(new Body(t, new Paragraph()));
        }

        private static TableCell Cell(string text, bool bold)
        {
            Run run = new Run(new Text(text ?? "") { Space = SpaceProcessingModeValues.Preserve });
            if (bold) run.PrependChild(new RunProperties(new Bold()));
            return new TableCell(new Paragraph(run));
        }
    }
}
