// Stand-in for Infragistics.Win.UltraWinGrid (not served by any registry), written from the project's calls:
// rows, cells, row collections, selection and column filters.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Globalization;
using System.Text.RegularExpressions;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinGrid
{
    /// <summary>Typed enumerator over a snapshot of a collection.</summary>
    public class ListEnumerator<T> : IEnumerator
    {
        private readonly IList<T> _items;
        private int _index = -1;
        internal ListEnumerator(IList<T> items) { _items = items; }
        public T Current { get { return _items[_index]; } }
        object IEnumerator.Current { get { return Current; } }
        public bool MoveNext() { return ++_index < _items.Count; }
        public void Reset() { _index = -1; }
    }
    public class RowEnumerator : ListEnumerator<UltraGridRow>, IEnumerable
    {
        internal RowEnumerator(IList<UltraGridRow> items) : base(items) { }
        public IEnumerator GetEnumerator() { return this; }
    }
    public class ColumnEnumerator : ListEnumerator<UltraGridColumn> { internal ColumnEnumerator(IList<UltraGridColumn> items) : base(items) { } }
    public class BandEnumerator : ListEnumerator<UltraGridBand> { internal BandEnumerator(IList<UltraGridBand> items) : base(items) { } }
    public class CellEnumerator : ListEnumerator<UltraGridCell> { internal CellEnumerator(IList<UltraGridCell> items) : base(items) { } }

    public class UltraGridRow : SubObjectBase
    {
        internal readonly UltraGridBase Grid;
        internal System.Windows.Forms.DataGridViewRow DgvRow;
        internal readonly Dictionary<UltraGridColumn, object> UnboundValues = new Dictionary<UltraGridColumn, object>();
        internal readonly Dictionary<UltraGridColumn, UltraGridCell> CellCache = new Dictionary<UltraGridColumn, UltraGridCell>();
        internal DataErrorInfo LastError;
        private Appearance _appearance, _rowSelectorAppearance;
        private bool _expanded;
        private ChildBandsCollection _childBands;

        internal UltraGridRow(UltraGridBase grid, UltraGridBand band, object listObject, UltraGridRow parentRow)
        {
            Grid = grid; Band = band; ListObject = listObject; ParentRow = parentRow;
            Cells = new CellsCollection(this);
        }

        public UltraGridBand Band { get; }
        public object ListObject { get; internal set; }
        public UltraGridRow ParentRow { get; }
        public bool HasParent() { return ParentRow != null; }
        public bool HasParent(UltraGridBand band) { return ParentRow != null && (band == null || ParentRow.Band == band); }
        public CellsCollection Cells { get; }
        public virtual bool IsDataRow { get { return true; } }
        public virtual bool IsFilterRow { get { return false; } }
        public virtual bool IsGroupByRow { get { return false; } }
        public bool IsAddRow { get { return DgvRow != null && DgvRow.IsNewRow || (ListObject is DataRowView v && v.IsNew); } }
        public bool IsUnmodifiedTemplateAddRow { get { return DgvRow != null && DgvRow.IsNewRow; } }
        public bool IsTemplateAddRow { get { return IsUnmodifiedTemplateAddRow; } }
        public bool IsAlternate { get { return Index % 2 == 1; } }
        public bool IsActiveRow { get { return ReferenceEquals(Grid?.ActiveRow, this); } }
        public bool Activated { get { return IsActiveRow; } set { if (value) Activate(); } }
        public bool DataChanged { get { return Grid != null && Grid.IsRowDirty(this); } }
        public string Description { get; set; }
        public int Height { get { return DgvRow != null ? DgvRow.Height : 20; } set { if (DgvRow != null) DgvRow.Height = value; } }
        public bool Hidden { get { return DgvRow != null && !DgvRow.Visible; } set { Grid?.SetRowHidden(this, value); } }
        public string ToolTipText { get; set; }

        /// <summary>Position of the row in its list (the data source's index).</summary>
        public int ListIndex { get { return Grid != null ? Grid.ListIndexOf(this) : -1; } }
        /// <summary>Position of the row among the rows of its collection.</summary>
        public int Index { get { return Grid != null ? Grid.IndexOf(this) : -1; } }
        public int VisibleIndex { get { return Grid != null ? Grid.VisibleIndexOf(this) : -1; } }
        public bool IsFilteredOut { get { return Grid != null && Grid.IsFilteredOut(this); } }
        public bool Selected { get { return Grid != null && Grid.IsRowSelected(this); } set { Grid?.SetRowSelected(this, value); } }

        public Appearance Appearance
        {
            get { if (_appearance == null) { _appearance = new Appearance(); _appearance.SubObjectChanged += (s, e) => Grid?.ApplyRowAppearance(this); } return _appearance; }
            set { _appearance = value; if (value != null) value.SubObjectChanged += (s, e) => Grid?.ApplyRowAppearance(this); Grid?.ApplyRowAppearance(this); }
        }
        internal Appearance AppearanceIfSet { get { return _appearance; } }
        public Appearance RowSelectorAppearance
        {
            get { if (_rowSelectorAppearance == null) { _rowSelectorAppearance = new Appearance(); _rowSelectorAppearance.SubObjectChanged += (s, e) => Grid?.ApplyRowAppearance(this); } return _rowSelectorAppearance; }
            set { _rowSelectorAppearance = value; Grid?.ApplyRowAppearance(this); }
        }
        internal Appearance RowSelectorAppearanceIfSet { get { return _rowSelectorAppearance; } }
        public DataErrorInfo DataErrorInfoResolved { get { return LastError ?? new DataErrorInfo(null, null, this, null, null); } }

        public ChildBandsCollection ChildBands { get { return _childBands ?? (_childBands = new ChildBandsCollection(this)); } }
        public bool HasChild() { return HasChild(null); }
        public bool HasChild(UltraGridBand band) { return HasChild(band, false); }
        public bool HasChild(bool excludeHidden) { return HasChild(null, excludeHidden); }
        /// <summary>
        /// The excludeHidden argument is ignored in this stub, so hidden child rows still count; in
        /// Infragistics, passing true skips child rows that are hidden.
        /// </summary>
        public bool HasChild(UltraGridBand band, bool excludeHidden)
        {
            foreach (UltraGridChildBand cb in ChildBands)
                if ((band == null || cb.Band == band) && cb.Rows.Count > 0) return true;
            return false;
        }
        public UltraGridRow GetChild(ChildRow child) { return GetChild(child, null); }
        public UltraGridRow GetChild(ChildRow child, UltraGridBand band)
        {
            foreach (UltraGridChildBand cb in ChildBands)
            {
                if (band != null && cb.Band != band) continue;
                if (cb.Rows.Count == 0) continue;
                return child == ChildRow.First ? cb.Rows[0] : cb.Rows[cb.Rows.Count - 1];
            }
            return null;
        }
        public UltraGridRow GetSibling(SiblingRow sibling) { return GetSibling(sibling, false); }
        public UltraGridRow GetSibling(SiblingRow sibling, bool spanBands) { return GetSibling(sibling, spanBands, false); }
        public UltraGridRow GetSibling(SiblingRow sibling, bool spanBands, bool excludeHidden, bool excludeFilteredOut)
        {
            UltraGridRow r = GetSibling(sibling, spanBands, excludeHidden);
            if (!excludeFilteredOut) return r;
            RowsCollection rows = ParentCollection;
            if (rows == null) return r;
            List<UltraGridRow> kept = rows.List.FindAll(x => !x.IsFilteredOut && (!excludeHidden || !x.Hidden));
            if (kept.Count == 0) return null;
            int i = kept.IndexOf(this);
            switch (sibling)
            {
                case SiblingRow.First: return kept[0];
                case SiblingRow.Last: return kept[kept.Count - 1];
                case SiblingRow.Next: return i >= 0 ? (i + 1 < kept.Count ? kept[i + 1] : null) : kept.Find(x => x.Index > Index);
                default: return i > 0 ? kept[i - 1] : (i < 0 ? kept.FindLast(x => x.Index < Index) : null);
            }
        }
        /// <summary>
        /// spanBands and excludeHidden are ignored in this stub, which only steps through the rows
        /// of this row's own collection; in Infragistics, spanBands lets the search move into
        /// sibling bands and excludeHidden skips hidden rows.
        /// </summary>
        public UltraGridRow GetSibling(SiblingRow sibling, bool spanBands, bool excludeHidden)
        {
            RowsCollection rows = ParentCollection;
            if (rows == null || rows.Count == 0) return null;
            int i = rows.IndexOf(this);
            switch (sibling)
            {
                case SiblingRow.First: return rows[0];
                case SiblingRow.Last: return rows[rows.Count - 1];
                case SiblingRow.Next: return i >= 0 && i + 1 < rows.Count ? rows[i + 1] : null;
                default: return i > 0 ? rows[i - 1] : null;
            }
        }
        public bool HasNextSibling() { return GetSibling(SiblingRow.Next) != null; }
        /// <summary>
        /// Both flags are ignored in this stub, which always calls the plain overload; in
        /// Infragistics they widen the check across bands and leave out hidden rows.
        /// </summary>
        public bool HasNextSibling(bool spanBands) { return HasNextSibling(); }
        public bool HasNextSibling(bool spanBands, bool excludeHidden) { return HasNextSibling(); }
        public bool HasPrevSibling() { return GetSibling(SiblingRow.Previous) != null; }
        internal RowsCollection ParentCollection
        {
            get
            {
                if (ParentRow == null) return Grid?.Rows;
                foreach (UltraGridChildBand cb in ParentRow.ChildBands) if (cb.Band == Band) return cb.Rows;
                return null;
            }
        }
        public UltraGridRow[] GetFilteredInNonGroupByRows() { return new UltraGridRow[] { this }; }

        /// <summary>
        /// Expanded is only a stored flag in this stub and changes nothing on screen; in
        /// Infragistics, setting it shows or hides the row's child rows.
        /// </summary>
        public bool Expanded { get { return _expanded; } set { _expanded = value; } }
        public bool IsExpanded { get { return _expanded; } }
        public void ExpandAll() { _expanded = true; }
        public void CollapseAll() { _expanded = false; }
        public void PerformAutoSize() { if (DgvRow != null && DgvRow.Index >= 0) DgvRow.DataGridView?.AutoResizeRow(DgvRow.Index); }

        public bool Activate() { return Grid != null && Grid.ActivateRow(this); }
        public void Refresh() { Refresh(RefreshRow.RefreshDisplay); }
        public void Refresh(RefreshRow action) { Grid?.RefreshRowInternal(this, action); }
        public bool Update() { return Grid == null || Grid.CommitRow(this); }
        public void CancelUpdate() { Grid?.CancelRowUpdate(this); }
        public bool Delete() { return Delete(true); }
        public bool Delete(bool displayPrompt) { return Grid != null && Grid.DeleteRows(new[] { this }, displayPrompt); }
        public object GetCellValue(UltraGridColumn column) { return Cells[column].Value; }
        public object GetCellValue(string key) { return Cells[key].Value; }
        public string GetCellText(UltraGridColumn column) { return Cells[column].Text; }

        public override bool Equals(object obj) { return ReferenceEquals(this, obj); }
        public override int GetHashCode() { return base.GetHashCode(); }
    }

    /// <summary>The row that groups rows by a value (outlook group-by); the stand-in does not group.</summary>
    public class UltraGridGroupByRow : UltraGridRow
    {
        /// <summary>
        /// Rows is always empty in this stub because nothing is grouped; in Infragistics, a
        /// group-by row's Rows holds the rows that share its value.
        /// </summary>
        internal UltraGridGroupByRow(UltraGridBase grid, UltraGridBand band, UltraGridColumn column, object value) : base(grid, band, null, null)
        { Column = column; Value = value; Rows = new RowsCollection(grid, band, () => new List<UltraGridRow>()); }
        public override bool IsDataRow { get { return false; } }
        public override bool IsGroupByRow { get { return true; } }
        public UltraGridColumn Column { get; }
        public object Value { get; }
        public RowsCollection Rows { get; }
    }

    /// <summary>The row of filter cells above the data rows.</summary>
    public class UltraGridFilterRow : UltraGridRow
    {
        internal UltraGridFilterRow(UltraGridBase grid, UltraGridBand band) : base(grid, band, null, null) { }
        public override bool IsDataRow { get { return false; } }
        public override bool IsFilterRow { get { return true; } }
        public new int Height { get; set; } = 20;
        public bool FixedHeight { get; set; }
        public void ApplyFilters() { Grid?.ApplyFilters(); }
        public new void Refresh() { Grid?.ApplyFilters(); }
    }

    public class UltraGridCell : SubObjectBase
    {
        private Appearance _appearance, _selectedAppearance, _activeAppearance;
        private Activation _activation;
        private bool _activationSet;
        private object _valueList;
        private ColumnStyle _style;
        private EditorWithText _editor;

        internal UltraGridCell(UltraGridRow row, UltraGridColumn column) { Row = row; Column = column; }

        public UltraGridRow Row { get; }
        public UltraGridColumn Column { get; }
        public UltraGridBand Band { get { return Column.Band; } }
        public bool IsDataCell { get { return Row.IsDataRow; } }
        public bool IsFilterRowCell { get { return Row.IsFilterRow; } }
        public object Value
        {
            get { return Row.Grid != null ? Row.Grid.GetCellValue(Row, Column) : null; }
            set { Row.Grid?.SetCellValue(Row, Column, value, true); }
        }
        /// <summary>
        /// storeInUndoStatck is ignored in this stub and the value is only assigned through Value;
        /// in Infragistics, passing true records the change so it can be undone.
        /// </summary>
        public void SetValue(object value, bool storeInUndoStatck) { Value = value; }
        public void SetValue(object value, bool storeInUndoStatck, bool suppressErrorMessagePrompt) { Value = value; }
        public object OriginalValue { get { return Row.Grid != null ? Row.Grid.GetOriginalValue(Row, Column) : null; } }
        public bool DataChanged { get { return !object.Equals(OriginalValue, Value); } }
        /// <summary>The value as shown: the value list's text or the formatted value.</summary>
        public string Text { get { return Row.Grid != null ? Row.Grid.GetCellText(this) : Convert.ToString(Value); } }
        public bool IsActiveCell { get { return ReferenceEquals(Row.Grid?.ActiveCell, this); } }
        public bool IsInEditMode { get { return IsActiveCell && Row.Grid.IsInEditMode; } }
        public bool Activate() { return Row.Grid != null && Row.Grid.ActivateCell(this); }
        public bool Selected { get { return Row.Grid != null && Row.Grid.IsCellSelected(this); } set { Row.Grid?.SetCellSelected(this, value); } }
        public bool Hidden { get; set; }
        public string ToolTipText { get; set; }
        public bool CanEnterEditMode { get { return ActivationResolved == Activation.AllowEdit && Row.Band.AllowUpdateResolved; } }
        internal Activation ActivationResolved { get { return _activationSet ? _activation : Column.CellActivation; } }
        public Activation Activation { get { return ActivationResolved; } set { _activation = value; _activationSet = true; Row.Grid?.ApplyCellAppearance(this); } }
        public object ValueList { get { return _valueList ?? Column.ValueList; } set { _valueList = value; } }
        public IValueList ValueListResolved { get { return ValueList as IValueList; } }
        public ColumnStyle Style { get { return _style; } set { _style = value; } }
        public ColumnStyle StyleResolved { get { return _style != ColumnStyle.Default ? _style : Column.StyleResolved; } }
        public Component EditorComponent { get; set; }
        public Component EditorComponentResolved { get { return EditorComponent ?? Column.EditorComponent; } }

        /// <summary>The editor: the grid's editing text box while this cell is edited.</summary>
        public EmbeddableEditorBase EditorResolved
        {
            get
            {
                if (Column.Editor != null && !(Column.Editor is EditorWithText)) return Column.Editor;
                if (_editor == null)
                {
                    _editor = new EditorWithText();
                    _editor.EditingControlSource = () => IsInEditMode ? Row.Grid.EditingControl : null;
                    _editor.ValueSource = () => Value;
                    _editor.DataTypeSource = () => Column.DataType;
                    _editor.ValueSink = v => Value = v;
                    _editor.ExitEditModeAction = () => Row.Grid.PerformAction(UltraGridAction.ExitEditMode);
                }
                return _editor;
            }
        }
        public string SelText { get { return EditorResolved.EditingTextBox?.SelectedText ?? ""; } set { System.Windows.Forms.TextBoxBase t = EditorResolved.EditingTextBox; if (t != null) t.SelectedText = value; } }
        public int SelStart { get { return EditorResolved.SelectionStart; } set { EditorResolved.SelectionStart = value; } }
        public int SelLength { get { return EditorResolved.SelectionLength; } set { EditorResolved.SelectionLength = value; } }
        public void SelectAll() { EditorResolved.EditingTextBox?.SelectAll(); }
        public void CancelUpdate() { Row.Grid?.CancelCellUpdate(this); }
        /// <summary>The cell's element when it is on screen, else Nothing.</summary>
        public UIElement GetUIElement(RowScrollRegion rowScrollRegion, ColScrollRegion colScrollRegion) { return Row.Grid?.CellElementOnScreen(this); }
        public UIElement GetUIElement() { return Row.Grid?.CellElementOnScreen(this); }

        public Appearance Appearance
        {
            get { if (_appearance == null) { _appearance = new Appearance(); _appearance.SubObjectChanged += (s, e) => Row.Grid?.ApplyCellAppearance(this); } return _appearance; }
            set { _appearance = value; if (value != null) value.SubObjectChanged += (s, e) => Row.Grid?.ApplyCellAppearance(this); Row.Grid?.ApplyCellAppearance(this); }
        }
        internal Appearance AppearanceIfSet { get { return _appearance; } }
        public Appearance SelectedAppearance { get { return _selectedAppearance ?? (_selectedAppearance = new Appearance()); } set { _selectedAppearance = value; } }
        public Appearance ActiveAppearance { get { return _activeAppearance ?? (_activeAppearance = new Appearance()); } set { _activeAppearance = value; } }

        /// <summary>Resolves cell, row, column and grid appearances (in that order) into the data.</summary>
        public void ResolveAppearance(ref AppearanceData appData) { ResolveAppearance(ref appData, AppearancePropFlags.AllRender); }
        /// <summary>
        /// requestedProps is ignored in this stub, which merges every appearance that is set; in
        /// Infragistics, only the properties named in the flags are resolved.
        /// </summary>
        public void ResolveAppearance(ref AppearanceData appData, AppearancePropFlags requestedProps)
        {
            if (appData == null) appData = new AppearanceData();
            _appearance?.MergeInto(appData);
            Row.AppearanceIfSet?.MergeInto(appData);
            Column.CellAppearanceIfSet?.MergeInto(appData);
            Band.OverrideIfSet?.CellAppearanceIfSet?.MergeInto(appData);
            Band.Layout.Override.CellAppearanceIfSet?.MergeInto(appData);
            Band.Layout.Override.RowAppearanceIfSet?.MergeInto(appData);
            if (appData.ForeColor.IsEmpty) appData.ForeColor = Row.Grid?.ForeColor ?? SystemColors.WindowText;
            if (appData.BackColor.IsEmpty) appData.BackColor = SystemColors.Window;
        }
    }

    public class CellsCollection : IEnumerable
    {
        private readonly UltraGridRow _row;
        internal CellsCollection(UltraGridRow row) { _row = row; }
        public int Count { get { return _row.Band.Columns.Count; } }
        public UltraGridCell this[UltraGridColumn column]
        {
            get
            {
                UltraGridCell c;
                if (!_row.CellCache.TryGetValue(column, out c)) _row.CellCache[column] = c = _row is UltraGridFilterRow ? new UltraGridFilterCell(_row, column) : new UltraGridCell(_row, column);
                return c;
            }
        }
        public UltraGridCell this[int index] { get { return this[_row.Band.Columns[index]]; } }
        public UltraGridCell this[string key] { get { return this[_row.Band.Columns[key]]; } }
        public bool Exists(string key) { return _row.Band.Columns.Exists(key); }
        public IEnumerator GetEnumerator() { return GetCellEnumerator(); }
        private CellEnumerator GetCellEnumerator()
        {
            List<UltraGridCell> cells = new List<UltraGridCell>();
            foreach (UltraGridColumn c in _row.Band.Columns) cells.Add(this[c]);
            return new CellEnumerator(cells);
        }
    }

    public class UltraGridFilterCell : UltraGridCell
    {
        internal UltraGridFilterCell(UltraGridRow row, UltraGridColumn column) : base(row, column) { }
        public void ApplyFilters() { Row.Grid?.ApplyFilters(); }
        public FilterComparisionOperator FilterOperator { get; set; }
    }

    public class UltraGridChildBand : SubObjectBase
    {
        private readonly UltraGridRow _parent;
        internal UltraGridChildBand(UltraGridRow parent, UltraGridBand band)
        {
            _parent = parent; Band = band;
            Rows = new RowsCollection(parent.Grid, band, () => parent.Grid.ChildRowsOf(parent, band));
        }
        public UltraGridBand Band { get; }
        public string Key { get { return Band.Key; } }
        public RowsCollection Rows { get; }
        public UltraGridRow ParentRow { get { return _parent; } }
    }

    public class ChildBandsCollection : IEnumerable
    {
        private readonly List<UltraGridChildBand> _items = new List<UltraGridChildBand>();
        internal ChildBandsCollection(UltraGridRow row)
        {
            foreach (UltraGridBand b in row.Band.Layout.Bands)
                if (b.ParentBand == row.Band) _items.Add(new UltraGridChildBand(row, b));
        }
        public int Count { get { return _items.Count; } }
        public UltraGridChildBand this[int index] { get { return _items[index]; } }
        public UltraGridChildBand this[string key] { get { return _items.Find(c => string.Equals(c.Key, key, StringComparison.OrdinalIgnoreCase)); } }
        public UltraGridChildBand this[UltraGridBand band] { get { return _items.Find(c => c.Band == band); } }
        public bool Exists(string key) { return this[key] != null; }
        public IEnumerator GetEnumerator() { return _items.GetEnumerator(); }
    }

    /// <summary>The rows of one band (under one parent row).</summary>
    public class RowsCollection : IEnumerable
    {
        private readonly UltraGridBase _grid;
        private readonly Func<List<UltraGridRow>> _source;
        private UltraGridFilterRow _filterRow;
        internal RowsCollection(UltraGridBase grid, UltraGridBand band, Func<List<UltraGridRow>> source) { _grid = grid; Band = band; _source = source; }

        internal List<UltraGridRow> List { get { return _source(); } }
        public UltraGridBand Band { get; }
        public int Count { get { return List.Count; } }
        public UltraGridRow this[int index] { get { return List[index]; } }
        public int IndexOf(UltraGridRow row) { return List.IndexOf(row); }
        public IEnumerator GetEnumerator() { return new RowEnumerator(List); }
        /// <summary>
        /// rowTypes and lowestLevelBand are ignored in this stub, which walks every row of the
        /// given band, or of all bands when band is null; in Infragistics, rowTypes chooses between
        /// data rows and group-by rows, and lowestLevelBand stops the walk at that band.
        /// </summary>
        public RowEnumerator GetRowEnumerator(GridRowType rowTypes, UltraGridBand band, UltraGridBand lowestLevelBand)
        {
            List<UltraGridRow> all = new List<UltraGridRow>();
            Collect(List, band, all);
            return new RowEnumerator(all);
        }
        private static void Collect(List<UltraGridRow> rows, UltraGridBand band, List<UltraGridRow> into)
        {
            foreach (UltraGridRow r in rows)
            {
                if (band == null || r.Band == band) into.Add(r);
                if (band == null || band != r.Band)
                    foreach (UltraGridChildBand cb in r.ChildBands) Collect(cb.Rows.List, band, into);
            }
        }
        public UltraGridRow[] All { get { return List.ToArray(); } }
        public UltraGridFilterRow FilterRow { get { return _filterRow ?? (_filterRow = new UltraGridFilterRow(_grid, Band)); } }
        public int FilteredInRowCount { get { int n = 0; foreach (UltraGridRow r in List) if (!r.IsFilteredOut) n++; return n; } }
        public int FilteredInNonGroupByRowCount { get { return FilteredInRowCount; } }
        public UltraGridRow[] GetFilteredInNonGroupByRows() { return List.FindAll(r => !r.IsFilteredOut).ToArray(); }
        public UltraGridRow GetRowAtVisibleIndex(int visibleIndex)
        {
            int i = 0;
            foreach (UltraGridRow r in List) { if (r.IsFilteredOut || r.Hidden) continue; if (i++ == visibleIndex) return r; }
            return null;
        }
        public UltraGridRow GetRowWithListIndex(int listIndex) { return List.Find(r => r.ListIndex == listIndex); }
        /// <summary>
        /// The recursive argument is ignored in this stub, and only the rows of this collection are
        /// marked; in Infragistics, passing true also expands or collapses the descendant rows.
        /// </summary>
        public void ExpandAll(bool recursive) { foreach (UltraGridRow r in List) r.ExpandAll(); }
        public void CollapseAll(bool recursive) { foreach (UltraGridRow r in List) r.CollapseAll(); }
        public void Refresh(RefreshRow action) { _grid?.RefreshRows(action); }
        /// <summary>
        /// The recursive argument is ignored in this stub, which refreshes every row in the grid
        /// either way.
        /// </summary>
        public void Refresh(RefreshRow action, bool recursive) { _grid?.RefreshRows(action); }
        public UltraGridRow[] GetAllNonGroupByRows() { return List.ToArray(); }
    }

    public class Selected
    {
        internal Selected(UltraGridBase grid) { Rows = new SelectedRowsCollection(grid); Cells = new SelectedCellsCollection(grid); Columns = new SelectedColsCollection(); }
        public SelectedRowsCollection Rows { get; }
        public SelectedCellsCollection Cells { get; }
        public SelectedColsCollection Columns { get; }
    }

    public class SelectedRowsCollection : IEnumerable
    {
        private readonly UltraGridBase _grid;
        internal SelectedRowsCollection(UltraGridBase grid) { _grid = grid; }
        internal List<UltraGridRow> List { get { return _grid.SelectedRowsList(); } }
        public int Count { get { return List.Count; } }
        public UltraGridRow this[int index] { get { return List[index]; } }
        public void Add(UltraGridRow row) { row.Selected = true; }
        public void AddRange(UltraGridRow[] rows) { foreach (UltraGridRow r in rows) r.Selected = true; }
        /// <summary>
        /// ensureRowsOrdered and ensureNoDuplicates are ignored in this stub; each row is simply
        /// marked as selected.
        /// </summary>
        public void AddRange(UltraGridRow[] rows, bool ensureRowsOrdered, bool ensureNoDuplicates) { AddRange(rows); }
        public void Remove(UltraGridRow row) { row.Selected = false; }
        public void Clear() { _grid.ClearSelectedRows(); }
        public int IndexOf(UltraGridRow row) { return List.IndexOf(row); }
        public bool Contains(UltraGridRow row) { return List.Contains(row); }
        public void CopyTo(UltraGridRow[] array, int index) { List.CopyTo(array, index); }
        public void CopyTo(Array array, int index) { ((ICollection)List).CopyTo(array, index); }
        /// <summary>Orders the selected rows as they are shown (Sort of the real grid); later reads keep that order.</summary>
        public void Sort() { _grid.SortSelectedRows = true; }
        public IEnumerator GetEnumerator() { return new RowEnumerator(List); }
        public UltraGridRow[] All { get { return List.ToArray(); } }
    }

    public class SelectedCellsCollection : IEnumerable
    {
        private readonly UltraGridBase _grid;
        internal SelectedCellsCollection(UltraGridBase grid) { _grid = grid; }
        internal List<UltraGridCell> List { get { return _grid.SelectedCellsList(); } }
        public int Count { get { return List.Count; } }
        public UltraGridCell this[int index] { get { return List[index]; } }
        public void Clear() { foreach (UltraGridCell c in List) c.Selected = false; }
        public IEnumerator GetEnumerator() { return List.GetEnumerator(); }
    }

    /// <summary>
    /// Nothing in this stub adds to the list, so it is always empty; in Infragistics, it holds the
    /// headers of the selected columns.
    /// </summary>
    public class SelectedColsCollection : IEnumerable
    {
        private readonly List<ColumnHeader> _items = new List<ColumnHeader>();
        public int Count { get { return _items.Count; } }
        public ColumnHeader this[int index] { get { return _items[index]; } }
        public void Clear() { _items.Clear(); }
        public IEnumerator GetEnumerator() { return _items.GetEnumerator(); }
    }

    // ---------------------------------------------------------------- filters

    public class FilterCondition : SubObjectBase
    {
        public FilterCondition() { }
        public FilterCondition(FilterComparisionOperator comparisionOperator, object compareValue) { ComparisionOperator = comparisionOperator; CompareValue = compareValue; }
        public FilterCondition(UltraGridColumn column, FilterComparisionOperator comparisionOperator, object compareValue) : this(comparisionOperator, compareValue) { Column = column; }
        public UltraGridColumn Column { get; internal set; }
        public FilterComparisionOperator ComparisionOperator { get; set; }
        public object CompareValue { get; set; }

        /// <summary>True when the value passes this condition.</summary>
        public bool MeetsCriteria(UltraGridRow row) { return Matches(row.Cells[Column].Value); }

        internal bool Matches(object value)
        {
            object cmp = CompareValue;
            bool isNull = value == null || value == DBNull.Value;
            string text = isNull ? "" : Convert.ToString(value, CultureInfo.CurrentCulture);
            string ctext = cmp == null || cmp == DBNull.Value ? "" : Convert.ToString(cmp, CultureInfo.CurrentCulture);
            StringComparison ic = StringComparison.CurrentCultureIgnoreCase;
            switch (ComparisionOperator)
            {
                case FilterComparisionOperator.Equals: return Compare(value, cmp) == 0;
                case FilterComparisionOperator.NotEquals: return Compare(value, cmp) != 0;
                case FilterComparisionOperator.LessThan: return !isNull && Compare(value, cmp) < 0;
                case FilterComparisionOperator.LessThanOrEqualTo: return !isNull && Compare(value, cmp) <= 0;
                case FilterComparisionOperator.GreaterThan: return !isNull && Compare(value, cmp) > 0;
                case FilterComparisionOperator.GreaterThanOrEqualTo: return !isNull && Compare(value, cmp) >= 0;
                case FilterComparisionOperator.Like: return LikeRegex(ctext).IsMatch(text);
                case FilterComparisionOperator.NotLike: return !LikeRegex(ctext).IsMatch(text);
                case FilterComparisionOperator.Match: return SafeRegex(ctext, text);
                case FilterComparisionOperator.DoesNotMatch: return !SafeRegex(ctext, text);
                case FilterComparisionOperator.StartsWith: return text.StartsWith(ctext, ic);
                case FilterComparisionOperator.DoesNotStartWith: return !text.StartsWith(ctext, ic);
                case FilterComparisionOperator.EndsWith: return text.EndsWith(ctext, ic);
                case FilterComparisionOperator.DoesNotEndWith: return !text.EndsWith(ctext, ic);
                case FilterComparisionOperator.Contains: return text.IndexOf(ctext, ic) >= 0;
                case FilterComparisionOperator.DoesNotContain: return text.IndexOf(ctext, ic) < 0;
                default: return true;
            }
        }

        private static bool SafeRegex(string pattern, string text)
        {
            try { return Regex.IsMatch(text, pattern, RegexOptions.IgnoreCase); } catch (ArgumentException) { return false; }
        }

        private static Regex LikeRegex(string pattern)
        {
            string rx = "^" + Regex.Escape(pattern).Replace("\\*", ".*").Replace("\\?", ".").Replace("%", ".*").Replace("_", ".") + "$";
            return new Regex(rx, RegexOptions.IgnoreCase | RegexOptions.Singleline);
        }

        internal static int Compare(object a, object b)
        {
            bool an = a == null || a == DBNull.Value, bn = b == null || b == DBNull.Value || (b is string s && s.Length == 0 && !(a is string));
            if (an && bn) return 0;
            if (an) return -1;
            if (bn) return 1;
            try
            {
                if (a is IComparable ca)
                {
                    object bc = b.GetType() == a.GetType() ? b : Convert.ChangeType(b, a.GetType(), CultureInfo.CurrentCulture);
                    return ca.CompareTo(bc);
                }
            }
            catch (Exception) { }
            return string.Compare(Convert.ToString(a), Convert.ToString(b), StringComparison.CurrentCultureIgnoreCase);
        }
    }

    public class FilterConditionsCollection : IEnumerable
    {
        private readonly ColumnFilter _filter;
        private readonly List<FilterCondition> _items = new List<FilterCondition>();
        internal FilterConditionsCollection(ColumnFilter filter) { _filter = filter; }
        public int Count { get { return _items.Count; } }
        public FilterCondition this[int index] { get { return _items[index]; } }
        public int Add(FilterComparisionOperator comparisionOperator, object compareValue) { return Add(new FilterCondition(_filter.Column, comparisionOperator, compareValue)); }
        public int Add(FilterCondition condition)
        {
            if (condition.Column == null) condition.Column = _filter.Column;
            _items.Add(condition);
            _filter.Changed();
            return _items.Count - 1;
        }
        public void Remove(FilterCondition condition) { _items.Remove(condition); _filter.Changed(); }
        public void RemoveAt(int index) { _items.RemoveAt(index); _filter.Changed(); }
        public void Clear() { _items.Clear(); _filter.Changed(); }
        public IEnumerator GetEnumerator() { return _items.GetEnumerator(); }
        internal List<FilterCondition> List { get { return _items; } }
    }

    public class ColumnFilter : SubObjectBase
    {
        private FilterLogicalOperator _logicalOperator;
        public ColumnFilter(UltraGridColumn column) { Column = column; FilterConditions = new FilterConditionsCollection(this); }
        public ColumnFilter(UltraGridColumn column, FilterLogicalOperator logicalOperator) : this(column) { _logicalOperator = logicalOperator; }
        public UltraGridColumn Column { get; }
        public FilterConditionsCollection FilterConditions { get; }
        public FilterLogicalOperator LogicalOperator { get { return _logicalOperator; } set { _logicalOperator = value; Changed(); } }
        public void ClearFilterConditions() { FilterConditions.Clear(); }
        internal void Changed() { Column.Band.Layout.Grid?.ApplyFilters(); }

        internal bool Passes(UltraGridRow row)
        {
            List<FilterCondition> conds = FilterConditions.List;
            if (conds.Count == 0) return true;
            object value = row.Cells[Column].Value;
            if (_logicalOperator == FilterLogicalOperator.Or) return conds.Exists(c => c.Matches(value));
            return conds.TrueForAll(c => c.Matches(value));
        }
    }

    public class ColumnFiltersCollection : IEnumerable
    {
        private readonly UltraGridBand _band;
        private readonly Dictionary<UltraGridColumn, ColumnFilter> _items = new Dictionary<UltraGridColumn, ColumnFilter>();
        internal ColumnFiltersCollection(UltraGridBand band) { _band = band; }
        public ColumnFilter this[UltraGridColumn column]
        {
            get { ColumnFilter f; if (!_items.TryGetValue(column, out f)) _items[column] = f = new ColumnFilter(column); return f; }
        }
        public ColumnFilter this[string key] { get { return this[_band.Columns[key]]; } }
        public ColumnFilter this[int index] { get { return this[_band.Columns[index]]; } }
        public int Count { get { return _band.Columns.Count; } }
        public void ClearAllFilters()
        {
            foreach (ColumnFilter f in _items.Values) f.FilterConditions.List.Clear();
            _band.Layout.Grid?.ApplyFilters();
        }
        public IEnumerator GetEnumerator()
        {
            List<ColumnFilter> all = new List<ColumnFilter>();
            foreach (UltraGridColumn c in _band.Columns) all.Add(this[c]);
            return all.GetEnumerator();
        }
        internal IEnumerable<ColumnFilter> Active { get { foreach (ColumnFilter f in _items.Values) if (f.FilterConditions.Count > 0 && _band.Columns.IndexOf(f.Column) >= 0) yield return f; } }
    }
}
