// Stand-in for Infragistics.Win.UltraWinGrid (not served by any registry), written from the project's calls:
// bands (one per list: the bound table and each relation below it), columns and their headers.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Windows.Forms;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinGrid
{
    public class BandHeader : HeaderBase
    {
        public override string Caption { get; set; }
        public override Appearance Appearance { get; set; } = new Appearance();
    }

    public class UltraGridBand : SubObjectBase
    {
        private UltraGridOverride _override;
        private bool _hidden, _colHeadersVisible = true;

        internal UltraGridBand(UltraGridLayout layout, string key)
        {
            Layout = layout;
            Key = key;
            Columns = new ColumnsCollection(this);
            SortedColumns = new SortedColumnsCollection(this);
            ColumnFilters = new ColumnFiltersCollection(this);
        }

        /// <summary>Path of the list below the grid's data source, e.g. "Orders.OrdersItems".</summary>
        internal string DataPath;
        internal PropertyDescriptor RelationDescriptor;
        internal bool IsBound;

        public string Key { get; internal set; }
        public UltraGridLayout Layout { get; }
        public int Index { get { return Layout.Bands.IndexOf(this); } }
        public UltraGridBand ParentBand { get; internal set; }
        public ColumnsCollection Columns { get; }
        public SortedColumnsCollection SortedColumns { get; }
        public ColumnFiltersCollection ColumnFilters { get; }
        public BandHeader Header { get; } = new BandHeader();
        public RowLayoutsCollection RowLayouts { get; } = new RowLayoutsCollection();
        public UltraGridOverride Override
        {
            get { if (_override == null) { _override = new UltraGridOverride(); _override.Changed = Layout.OnChanged; } return _override; }
        }
        internal UltraGridOverride OverrideIfSet { get { return _override; } }

        public bool Hidden { get { return _hidden; } set { _hidden = value; Layout.OnChanged(); } }
        public bool ColHeadersVisible { get { return _colHeadersVisible; } set { _colHeadersVisible = value; Layout.OnChanged(); } }
        public bool HeaderVisible { get; set; }
        public bool GroupHeadersVisible { get; set; }
        public RowLayoutStyle RowLayoutStyle { get; set; }
        public LabelPosition RowLayoutLabelPosition { get; set; }
        public RowLayoutLabelStyle RowLayoutLabelStyle { get; set; }
        public int RowSelectorWidthResolved { get { return Layout.Grid != null ? Layout.Grid.RowSelectorWidth : 0; } }
        public int GetExtent(BandOrigin origin) { return Layout.Grid != null ? Layout.Grid.BandExtent(origin) : 0; }

        /// <summary>Adds a new row to this band's list and makes it the active row.</summary>
        public UltraGridRow AddNew() { return Layout.Grid?.AddNewRow(this); }

        /// <summary>The first column shown (by visible position).</summary>
        public UltraGridColumn GetFirstVisibleCol(ColScrollRegion colScrollRegion, bool includeHiddenInGroupBy, bool includeHiddenColumns)
        {
            // The three arguments are ignored in this stub, so hidden columns are always skipped
            // and scroll regions play no part, unlike Infragistics, which takes them into account.
            UltraGridColumn first = null;
            foreach (UltraGridColumn c in Columns)
                if (!c.Hidden && (first == null || c.Header.VisiblePosition < first.Header.VisiblePosition)) first = c;
            return first;
        }

        internal void ResetColumnSettings() { foreach (UltraGridColumn c in Columns) c.ResetSettings(); }

        // resolved override values: band first, then layout
        internal T Resolve<T>(Func<UltraGridOverride, T> get, T defaultValue)
        {
            if (_override != null) { T v = get(_override); if (!EqualityComparer<T>.Default.Equals(v, default(T))) return v; }
            T l = get(Layout.Override);
            return EqualityComparer<T>.Default.Equals(l, default(T)) ? defaultValue : l;
        }
        internal bool AllowUpdateResolved { get { return Resolve(o => o.AllowUpdate, DefaultableBoolean.True) != DefaultableBoolean.False; } }
        internal bool AllowDeleteResolved { get { return Resolve(o => o.AllowDelete, DefaultableBoolean.True) != DefaultableBoolean.False; } }
        internal bool AllowAddNewResolved { get { AllowAddNew a = Resolve(o => o.AllowAddNew, AllowAddNew.No); return a != AllowAddNew.No; } }
    }

    public class BandsCollection : IEnumerable
    {
        private readonly UltraGridLayout _layout;
        private readonly List<UltraGridBand> _items = new List<UltraGridBand>();
        internal BandsCollection(UltraGridLayout layout) { _layout = layout; }
        public int Count { get { return _items.Count; } }
        public UltraGridBand this[int index] { get { return _items[index]; } }
        public UltraGridBand this[string key]
        {
            get
            {
                UltraGridBand b = _items.Find(x => string.Equals(x.Key, key, StringComparison.OrdinalIgnoreCase));
                if (b == null) throw new ArgumentException("Key not found: " + key);
                return b;
            }
        }
        public bool Exists(string key) { return _items.Exists(x => string.Equals(x.Key, key, StringComparison.OrdinalIgnoreCase)); }
        public int IndexOf(UltraGridBand band) { return _items.IndexOf(band); }
        public IEnumerator GetEnumerator() { return new BandEnumerator(_items); }
        internal List<UltraGridBand> List { get { return _items; } }
        internal UltraGridBand GetOrAddPending(string key)
        {
            UltraGridBand b = _items.Find(x => string.Equals(x.Key, key, StringComparison.OrdinalIgnoreCase));
            if (b == null) { b = new UltraGridBand(_layout, key); _items.Add(b); }
            return b;
        }
    }

    public class ColumnHeader : HeaderBase
    {
        private string _caption;
        private int _visiblePosition = -1;
        private Appearance _appearance;
        internal ColumnHeader(UltraGridColumn column) { Column = column; }
        public UltraGridColumn Column { get; }
        public UltraGridBand Band { get { return Column.Band; } }
        public override string Caption
        {
            get { return _caption ?? Column.DefaultCaption; }
            set { _caption = value; Column.Sync(); }
        }
        internal bool CaptionIsSet { get { return _caption != null; } }
        public int VisiblePosition
        {
            get { return _visiblePosition >= 0 ? _visiblePosition : Column.Index; }
            set { _visiblePosition = value; Column.Sync(); }
        }
        public void SetVisiblePosition(int position, bool preventMovingOnDisplay) { if (preventMovingOnDisplay) _visiblePosition = position; else VisiblePosition = position; }
        public override Appearance Appearance
        {
            get { if (_appearance == null) { _appearance = new Appearance(); _appearance.SubObjectChanged += (s, e) => Column.Sync(); } return _appearance; }
            set { _appearance = value; Column.Sync(); }
        }
        public bool HasAppearance { get { return _appearance != null; } }
        internal Appearance AppearanceIfSet { get { return _appearance; } }
        public int Height { get { return Column.Band.Layout.Grid != null ? Column.Band.Layout.Grid.ColumnHeaderHeight : 0; } }
        public bool Selected { get; set; }
    }

    /// <summary>Position and span of a column in a row layout; kept, not drawn.</summary>
    public class RowLayoutColumnInfo : SubObjectBase
    {
        public LabelPosition LabelPosition { get; set; }
        public int LabelSpan { get; set; }
        public int OriginX { get; set; }
        public int OriginY { get; set; }
        public int SpanX { get; set; }
        public int SpanY { get; set; }
        public Size ActualCellSize { get; set; }
        public Size ActualLabelSize { get; set; }
        public Size PreferredCellSize { get; set; }
        public Size PreferredLabelSize { get; set; }
        public void Initialize(int originX, int originY, int spanX, int spanY) { OriginX = originX; OriginY = originY; SpanX = spanX; SpanY = spanY; }
        internal Rectangle CachedItemRect { get { return new Rectangle(OriginX, OriginY, ActualCellSize.Width, ActualCellSize.Height); } }
    }

    public class RowLayout : SubObjectBase
    {
        public RowLayout(string key) { Key = key; }
        public string Key { get; }
        public RowLayoutStyle RowLayoutStyle { get; set; }
        public LabelPosition RowLayoutLabelPosition { get; set; }
        public RowLayoutLabelStyle RowLayoutLabelStyle { get; set; }
        public RowLayoutColumnInfosCollection ColumnInfos { get; } = new RowLayoutColumnInfosCollection();
        /// <summary>
        /// Apply does nothing in this stub, unlike Infragistics, where it puts the stored row
        /// layout's settings and column infos onto the band.
        /// </summary>
        public void Apply() { }
    }

    public class RowLayoutColumnInfosCollection
    {
        private readonly Dictionary<string, RowLayoutColumnInfo> _items = new Dictionary<string, RowLayoutColumnInfo>(StringComparer.OrdinalIgnoreCase);
        public RowLayoutColumnInfo this[string key] { get { RowLayoutColumnInfo i; if (!_items.TryGetValue(key, out i)) _items[key] = i = new RowLayoutColumnInfo(); return i; } }
    }

    public class RowLayoutsCollection : IEnumerable
    {
        private readonly List<RowLayout> _items = new List<RowLayout>();
        public int Count { get { return _items.Count; } }
        public RowLayout Add(string key) { RowLayout r = new RowLayout(key); _items.Add(r); return r; }
        public bool Exists(string key) { return _items.Exists(r => r.Key == key); }
        public RowLayout this[int index] { get { return _items[index]; } }
        public RowLayout this[string key] { get { return _items.Find(r => r.Key == key); } }
        public IEnumerator GetEnumerator() { return _items.GetEnumerator(); }
    }

    public class UltraGridColumn : SubObjectBase
    {
        private bool _hidden;
        private int _width;
        private string _format, _maskInput;
        private ColumnStyle _style;
        private Activation _cellActivation;
        private object _valueList;
        private Appearance _cellAppearance;
        private DefaultableBoolean _cellMultiLine;
        private EmbeddableEditorBase _editor;
        private SortIndicator _sortIndicator;
        private int _maxLength;

        internal UltraGridColumn(UltraGridBand band, string key, Type dataType, bool isBound)
        {
            Band = band; Key = key; DataType = dataType ?? typeof(string); IsBound = isBound;
            Header = new ColumnHeader(this);
        }

        internal bool IsBound;
        internal PropertyDescriptor Descriptor;
        internal string DataCaption;

        public string Key { get; internal set; }
        public UltraGridBand Band { get; }
        public UltraGridLayout Layout { get { return Band.Layout; } }
        public int Index { get { return Band.Columns.IndexOf(this); } }
        public Type DataType { get; set; }
        public ColumnHeader Header { get; }
        internal string DefaultCaption { get { return DataCaption ?? Key; } }
        public RowLayoutColumnInfo RowLayoutColumnInfo { get; } = new RowLayoutColumnInfo();

        public bool Hidden { get { return _hidden; } set { _hidden = value; Sync(); } }
        public int Width { get { return _width > 0 ? _width : Band.Layout.Grid?.DgvColumnWidth(this) ?? 100; } set { _width = value; Sync(); } }
        internal int WidthIfSet { get { return _width; } }
        public string Format { get { return _format; } set { _format = value; Sync(); } }
        public void ResetFormat() { Format = null; }
        public ColumnStyle Style { get { return _style; } set { _style = value; Sync(true); } }
        public Activation CellActivation { get { return _cellActivation; } set { _cellActivation = value; Sync(); } }
        // the same list set again (reloaded while its drop-down opens) keeps the cell being edited
        public object ValueList { get { return _valueList; } set { bool same = ReferenceEquals(_valueList, value); _valueList = value; Sync(!same); } }
        public IValueList ValueListResolved { get { return _valueList as IValueList; } }
        public Appearance CellAppearance
        {
            get { if (_cellAppearance == null) { _cellAppearance = new Appearance(); _cellAppearance.SubObjectChanged += (s, e) => Sync(); } return _cellAppearance; }
            set { _cellAppearance = value; Sync(); }
        }
        public bool HasCellAppearance { get { return _cellAppearance != null; } }
        internal Appearance CellAppearanceIfSet { get { return _cellAppearance; } }
        public DefaultableBoolean CellMultiLine { get { return _cellMultiLine; } set { _cellMultiLine = value; Sync(); } }
        public EmbeddableEditorBase Editor { get { return _editor; } set { _editor = value; Sync(true); } }
        public Component EditorComponent { get; set; }
        public IComparer SortComparer { get; set; }
        public SortIndicator SortIndicator
        {
            get { return _sortIndicator; }
            set
            {
                _sortIndicator = value;
                List<UltraGridColumn> sorted = Band.SortedColumns.List;
                if (value == SortIndicator.Ascending || value == SortIndicator.Descending) { if (!sorted.Contains(this)) sorted.Add(this); }
                else sorted.Remove(this);
                Band.Layout.Grid?.ApplySort(Band);
            }
        }
        internal void SetSortIndicatorQuiet(SortIndicator value) { _sortIndicator = value; }
        public string MaskInput { get { return _maskInput; } set { _maskInput = value; } }
        public void ResetMaskInput() { _maskInput = null; }
        public Infragistics.Win.UltraWinMaskedEdit.MaskMode MaskDataMode { get; set; }
        public Infragistics.Win.UltraWinMaskedEdit.MaskMode MaskDisplayMode { get; set; }
        public void ResetMaskDataMode() { MaskDataMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.Raw; }
        public void ResetMaskDisplayMode() { MaskDisplayMode = Infragistics.Win.UltraWinMaskedEdit.MaskMode.Raw; }
        public int MaxLength { get { return _maxLength; } set { _maxLength = value; Sync(); } }
        public CharacterCasing CharacterCasing { get; set; }
        public FilterOperatorDropDownItems FilterOperatorDropDownItems { get; set; }
        public FilterOperandStyle FilterOperandStyle { get; set; }
        public FilterOperatorDefaultValue FilterOperatorDefaultValue { get; set; }
        public ExcludeFromColumnChooser ExcludeFromColumnChooser { get; set; }
        public Nullable Nullable { get; set; }
        public object MinValue { get; set; }
        public object MaxValue { get; set; }
        public bool VertScrollBar { get; set; }
        public AutoCompleteMode AutoCompleteMode { get; set; }
        public bool LockedWidth { get; set; }
        public bool AllowRowFiltering { get; set; } = true;
        public Size CellSizeResolved { get { return new Size(Width, Band.Layout.Grid?.RowHeight ?? 20); } }
        public bool IsVisibleInLayout { get { return !Hidden && !Band.Hidden; } }

        /// <summary>The next/previous visible column by visible position.</summary>
        public UltraGridColumn GetRelatedVisibleColumn(VisibleRelation relation)
        {
            List<UltraGridColumn> visible = new List<UltraGridColumn>();
            foreach (UltraGridColumn c in Band.Columns) if (!c.Hidden) visible.Add(c);
            visible.Sort((a, b) => a.Header.VisiblePosition.CompareTo(b.Header.VisiblePosition));
            if (visible.Count == 0) return null;
            int i = visible.IndexOf(this);
            switch (relation)
            {
                case VisibleRelation.First: return visible[0];
                case VisibleRelation.Last: return visible[visible.Count - 1];
                case VisibleRelation.Next: return i >= 0 && i + 1 < visible.Count ? visible[i + 1] : null;
                default: return i > 0 ? visible[i - 1] : null;
            }
        }

        internal void ResetSettings()
        {
            _hidden = false; _width = 0; _format = null; _style = ColumnStyle.Default; _cellActivation = Activation.AllowEdit;
            _valueList = null; _cellAppearance = null; _editor = null; _sortIndicator = SortIndicator.Default;
        }

        internal void Sync() { Sync(false); }
        internal void Sync(bool rebuild) { Band.Layout.Grid?.SyncColumn(this, rebuild); }

        /// <summary>The kind of editing the column gets from its style, value list, editor and data type.</summary>
        internal ColumnStyle StyleResolved
        {
            get
            {
                if (_style != ColumnStyle.Default) return _style;
                if (_editor is CheckEditor) return ColumnStyle.CheckBox;
                if (_editor is EmbeddableImageRenderer) return ColumnStyle.Image;
                if (_valueList != null) return ColumnStyle.DropDownValidate;
                if (DataType == typeof(bool)) return ColumnStyle.CheckBox;
                if (typeof(Image).IsAssignableFrom(DataType)) return ColumnStyle.Image;
                return ColumnStyle.Edit;
            }
        }
    }

    public class ColumnsCollection : IEnumerable
    {
        private readonly UltraGridBand _band;
        private readonly List<UltraGridColumn> _items = new List<UltraGridColumn>();
        internal ColumnsCollection(UltraGridBand band) { _band = band; }
        public int Count { get { return _items.Count; } }
        public UltraGridColumn this[int index] { get { return _items[index]; } }
        public UltraGridColumn this[string key]
        {
            get
            {
                UltraGridColumn c = Find(key);
                if (c == null) throw new ArgumentException("Key not found: " + key, "key");
                return c;
            }
        }
        internal UltraGridColumn Find(string key) { return _items.Find(x => string.Equals(x.Key, key, StringComparison.OrdinalIgnoreCase)); }
        public bool Exists(string key) { return Find(key) != null; }
        public int IndexOf(UltraGridColumn column) { return _items.IndexOf(column); }
        public int IndexOf(string key) { return _items.FindIndex(x => string.Equals(x.Key, key, StringComparison.OrdinalIgnoreCase)); }
        public IEnumerator GetEnumerator() { return new ColumnEnumerator(_items); }
        internal List<UltraGridColumn> List { get { return _items; } }

        /// <summary>Adds an unbound column whose cell values the grid keeps itself.</summary>
        public UltraGridColumn Add(string key) { return Add(key, key); }
        public UltraGridColumn Add(string key, string caption)
        {
            UltraGridColumn c = new UltraGridColumn(_band, key, typeof(string), false);
            c.Header.Caption = caption;
            _items.Add(c);
            _band.Layout.Grid?.SyncColumn(c, true);
            return c;
        }
        public void Remove(UltraGridColumn column) { _items.Remove(column); _band.Layout.Grid?.RemoveDgvColumn(column); }
        internal UltraGridColumn GetOrAddPending(string key)
        {
            UltraGridColumn c = Find(key);
            if (c == null) { c = new UltraGridColumn(_band, key, typeof(string), true); _items.Add(c); }
            return c;
        }
    }

    public class SortedColumnsCollection : IEnumerable
    {
        private readonly UltraGridBand _band;
        private readonly List<UltraGridColumn> _items = new List<UltraGridColumn>();
        internal SortedColumnsCollection(UltraGridBand band) { _band = band; }
        public int Count { get { return _items.Count; } }
        public UltraGridColumn this[int index] { get { return _items[index]; } }
        public UltraGridColumn this[string key] { get { return _items.Find(c => string.Equals(c.Key, key, StringComparison.OrdinalIgnoreCase)); } }
        public int Add(UltraGridColumn column, bool descending) { return Add(column, descending, false); }
        public int Add(string key, bool descending) { return Add(_band.Columns[key], descending, false); }
        public int Add(UltraGridColumn column, bool descending, bool groupBy)
        {
            // groupBy is ignored in this stub, so the column is only sorted, unlike Infragistics,
            // where true also groups the band's rows by that column.
            if (!_items.Contains(column)) _items.Add(column);
            column.SetSortIndicatorQuiet(descending ? SortIndicator.Descending : SortIndicator.Ascending);
            _band.Layout.Grid?.ApplySort(_band);
            return _items.IndexOf(column);
        }
        public void Remove(UltraGridColumn column) { _items.Remove(column); column.SetSortIndicatorQuiet(SortIndicator.None); _band.Layout.Grid?.ApplySort(_band); }
        public void Clear()
        {
            foreach (UltraGridColumn c in _items) c.SetSortIndicatorQuiet(SortIndicator.None);
            _items.Clear();
            _band.Layout.Grid?.ApplySort(_band);
        }
        /// <summary>
        /// regroup is ignored in this stub, so the call only has the grid re-sort the band.
        /// </summary>
        public void RefreshSort(bool regroup) { _band.Layout.Grid?.ApplySort(_band); }
        public bool Exists(string key) { return this[key] != null; }
        internal List<UltraGridColumn> List { get { return _items; } }
        public IEnumerator GetEnumerator() { return _items.GetEnumerator(); }
    }
}
