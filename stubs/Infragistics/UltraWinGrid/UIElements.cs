// Stand-in for Infragistics.Win.UltraWinGrid (not served by any registry), written from the project's calls:
// the grid's UI elements, built on demand from the DataGridView's hit test.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinGrid
{
    public class UltraGridUIElement : ControlUIElementBase { }
    public class DataAreaUIElement : UIElement { }
    public class RowColRegionIntersectionUIElement : UIElement { }
    public class RowUIElement : UIElement { public UltraGridRow Row { get { return (UltraGridRow)GetContext(typeof(UltraGridRow)); } } }
    public class RowSelectorUIElement : UIElement { public UltraGridRow Row { get { return (UltraGridRow)GetContext(typeof(UltraGridRow)); } } }
    public class RowSelectorHeaderUIElement : UIElement { }
    public class RowCellAreaUIElement : UIElement { }
    public class CellUIElement : UIElement { public UltraGridCell Cell { get { return (UltraGridCell)GetContext(typeof(UltraGridCell)); } } }
    public class HeaderUIElement : UIElement { public HeaderBase Header { get { return (HeaderBase)GetContext(typeof(HeaderBase)); } } }
    public class ExpansionIndicatorUIElement : UIElement { public UltraGridRow Row { get { return (UltraGridRow)GetContext(typeof(UltraGridRow)); } } }
    public class FilterClearButtonUIElement : UIElement { public UltraGridColumn Column { get { return (UltraGridColumn)GetContext(typeof(UltraGridColumn)); } } }
    public class DataErrorIconUIElement : UIElement { }

    /// <summary>The header of a column (the stand-in's ColumnHeader derives from nothing else).</summary>
    public abstract class HeaderBase : Infragistics.Shared.SubObjectBase
    {
        public abstract string Caption { get; set; }
        public abstract Appearance Appearance { get; set; }
    }

    /// <summary>Builds the element chain under a point of the grid.</summary>
    internal static class GridElements
    {
        /// <summary>
        /// Only the element chain under pt is built, cleared and rebuilt on each call, unlike
        /// Infragistics, where the element tree covers every visible row, cell and header. No call
        /// here ever produces expansion indicator, filter clear button or data error icon elements,
        /// so hit tests in this stub never land on them, though Infragistics can return them.
        /// </summary>
        internal static UIElement Build(UltraGridBase grid, UltraGridUIElement root, Point pt)
        {
            DataGridView dgv = grid.Dgv;
            root.Rect = new Rectangle(Point.Empty, grid.ClientSize);
            root.ChildElementsList.Clear();
            DataGridView.HitTestInfo hit = dgv.HitTest(pt.X, pt.Y);
            UIElement area = root.AddChild(new DataAreaUIElement { Rect = root.Rect });
            UIElement region = area.AddChild(new RowColRegionIntersectionUIElement { Rect = root.Rect });
            switch (hit.Type)
            {
                case DataGridViewHitTestType.ColumnHeader:
                    {
                        UltraGridColumn col = grid.ColumnOfDgvIndex(hit.ColumnIndex);
                        HeaderUIElement h = region.AddChild(new HeaderUIElement { Rect = dgv.GetCellDisplayRectangle(hit.ColumnIndex, -1, false) });
                        if (col != null) { h.AddContext(col.Header); h.AddContext(col); h.AddContext(col.Band); }
                        return h.AddChild(new TextUIElement { Rect = h.Rect });
                    }
                case DataGridViewHitTestType.TopLeftHeader:
                    return region.AddChild(new RowSelectorHeaderUIElement { Rect = dgv.GetCellDisplayRectangle(-1, -1, false) });
                case DataGridViewHitTestType.RowHeader:
                case DataGridViewHitTestType.Cell:
                    {
                        UltraGridRow row = grid.RowOfDgvIndex(hit.RowIndex);
                        RowUIElement re = region.AddChild(new RowUIElement { Rect = dgv.GetRowDisplayRectangle(hit.RowIndex, false) });
                        if (row != null) { re.AddContext(row); re.AddContext(row.Band); }
                        if (hit.Type == DataGridViewHitTestType.RowHeader)
                            return re.AddChild(new RowSelectorUIElement { Rect = dgv.GetCellDisplayRectangle(-1, hit.RowIndex, false) });
                        RowCellAreaUIElement ca = re.AddChild(new RowCellAreaUIElement { Rect = re.Rect });
                        CellUIElement ce = ca.AddChild(new CellUIElement { Rect = dgv.GetCellDisplayRectangle(hit.ColumnIndex, hit.RowIndex, false) });
                        UltraGridColumn col = grid.ColumnOfDgvIndex(hit.ColumnIndex);
                        if (row != null && col != null) { ce.AddContext(row.Cells[col]); ce.AddContext(col); }
                        return ce.AddChild(new TextUIElement { Rect = ce.Rect });
                    }
                default:
                    return region;
            }
        }

        /// <summary>A cell element for drawing (draw filters).</summary>
        internal static CellUIElement ForCell(UltraGridCell cell, Rectangle bounds)
        {
            RowCellAreaUIElement ca = new RowCellAreaUIElement { Rect = bounds };
            CellUIElement ce = ca.AddChild(new CellUIElement { Rect = bounds });
            ce.AddContext(cell); ce.AddContext(cell.Column); ce.AddContext(cell.Row);
            return ce;
        }
    }
}
