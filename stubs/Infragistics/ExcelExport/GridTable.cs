// Stand-in for Infragistics (not served by any registry), written from the project's calls: what the grid exporters
// write, read from the grid as it is shown (band 0's visible columns in their order, the rows not hidden or filtered out).
using System.Collections.Generic;
using System.Linq;

namespace Infragistics.Win.UltraWinGrid
{
    internal sealed class GridTable
    {
        public readonly List<UltraGridColumn> Columns = new List<UltraGridColumn>();
        public readonly List<UltraGridRow> Rows = new List<UltraGridRow>();

        public GridTable(UltraGrid grid)
        {
            if (grid.DisplayLayout.Bands.Count == 0) return;
            Columns.AddRange(grid.DisplayLayout.Bands[0].Columns.Cast<UltraGridColumn>().Where(c => !c.Hidden).OrderBy(c => c.Header.VisiblePosition));
            foreach (UltraGridRow r in grid.Rows)
                if (!r.Hidden && !r.IsFilteredOut && !r.IsUnmodifiedTemplateAddRow) Rows.Add(r);
        }

        public string Caption(int column) { return Columns[column].Header.Caption; }
        public string Text(int row, int column) { return Rows[row].Cells[Columns[column]].Text; }
    }
}
