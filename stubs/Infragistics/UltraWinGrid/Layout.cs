// Stand-in for Infragistics.Win.UltraWinGrid (not served by any registry), written from the project's calls:
// the display layout, its override settings, group-by box, scroll regions and the layout's XML file.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Xml.Linq;
using Infragistics.Shared;

namespace Infragistics.Win.UltraWinGrid
{
    /// <summary>Settings that apply to the whole grid (layout) or to one band; Default values fall back to the layout.</summary>
    public class UltraGridOverride : SubObjectBase
    {
        internal Action Changed;
        private void Set<T>(ref T field, T value) { field = value; Changed?.Invoke(); }
        private Appearance App(ref Appearance field)
        {
            if (field == null) { field = new Appearance(); field.SubObjectChanged += (s, e) => Changed?.Invoke(); }
            return field;
        }
        private void SetApp(ref Appearance field, Appearance value)
        {
            field = value;
            if (value != null) value.SubObjectChanged += (s, e) => Changed?.Invoke();
            Changed?.Invoke();
        }

        private Appearance _row, _rowAlt, _header, _rowSelector, _activeRow, _cell, _filterRow, _activeCell, _groupByRow, _cardArea, _templateAddRow,
            _dataErrorCell, _dataErrorRowSelector, _templateAddRowCell, _filterRowActive, _selectedRow, _addRowCell, _activeRowCell, _selectedCell;
        public Appearance RowAppearance { get { return App(ref _row); } set { SetApp(ref _row, value); } }
        public Appearance RowAlternateAppearance { get { return App(ref _rowAlt); } set { SetApp(ref _rowAlt, value); } }
        public Appearance HeaderAppearance { get { return App(ref _header); } set { SetApp(ref _header, value); } }
        public Appearance RowSelectorAppearance { get { return App(ref _rowSelector); } set { SetApp(ref _rowSelector, value); } }
        public Appearance ActiveRowAppearance { get { return App(ref _activeRow); } set { SetApp(ref _activeRow, value); } }
        public Appearance CellAppearance { get { return App(ref _cell); } set { SetApp(ref _cell, value); } }
        public Appearance FilterRowAppearance { get { return App(ref _filterRow); } set { SetApp(ref _filterRow, value); } }
        public Appearance FilterRowAppearanceActive { get { return App(ref _filterRowActive); } set { SetApp(ref _filterRowActive, value); } }
        public Appearance ActiveCellAppearance { get { return App(ref _activeCell); } set { SetApp(ref _activeCell, value); } }
        public Appearance GroupByRowAppearance { get { return App(ref _groupByRow); } set { SetApp(ref _groupByRow, value); } }
        public Appearance CardAreaAppearance { get { return App(ref _cardArea); } set { SetApp(ref _cardArea, value); } }
        public Appearance TemplateAddRowAppearance { get { return App(ref _templateAddRow); } set { SetApp(ref _templateAddRow, value); } }
        public Appearance TemplateAddRowCellAppearance { get { return App(ref _templateAddRowCell); } set { SetApp(ref _templateAddRowCell, value); } }
        public Appearance DataErrorCellAppearance { get { return App(ref _dataErrorCell); } set { SetApp(ref _dataErrorCell, value); } }
        public Appearance DataErrorRowSelectorAppearance { get { return App(ref _dataErrorRowSelector); } set { SetApp(ref _dataErrorRowSelector, value); } }
        public Appearance SelectedRowAppearance { get { return App(ref _selectedRow); } set { SetApp(ref _selectedRow, value); } }
        public Appearance SelectedCellAppearance { get { return App(ref _selectedCell); } set { SetApp(ref _selectedCell, value); } }
        public Appearance AddRowCellAppearance { get { return App(ref _addRowCell); } set { SetApp(ref _addRowCell, value); } }
        public Appearance ActiveRowCellAppearance { get { return App(ref _activeRowCell); } set { SetApp(ref _activeRowCell, value); } }
        public bool HasRowAppearance { get { return _row != null; } }
        public bool HasRowAlternateAppearance { get { return _rowAlt != null; } }
        public bool HasHeaderAppearance { get { return _header != null; } }
        public bool HasRowSelectorAppearance { get { return _rowSelector != null; } }
        public void ResetRowAlternateAppearance() { _rowAlt = null; Changed?.Invoke(); }
        internal Appearance RowAppearanceIfSet { get { return _row; } }
        internal Appearance RowAlternateAppearanceIfSet { get { return _rowAlt; } }
        internal Appearance HeaderAppearanceIfSet { get { return _header; } }
        internal Appearance CellAppearanceIfSet { get { return _cell; } }
        internal Appearance ActiveRowAppearanceIfSet { get { return _activeRow; } }

        private DefaultableBoolean _allowUpdate, _allowDelete, _rowSelectors, _cellMultiLine, _allowRowFiltering, _selectedAppearancesEnabled, _activeAppearancesEnabled;
        private AllowAddNew _allowAddNew;
        private HeaderClickAction _headerClickAction;
        private SelectType _selectTypeRow, _selectTypeCol, _selectTypeCell;
        private CellClickAction _cellClickAction;
        private int _defaultRowHeight, _minRowHeight, _rowSelectorWidth;
        public DefaultableBoolean AllowUpdate { get { return _allowUpdate; } set { Set(ref _allowUpdate, value); } }
        public DefaultableBoolean AllowDelete { get { return _allowDelete; } set { Set(ref _allowDelete, value); } }
        public AllowAddNew AllowAddNew { get { return _allowAddNew; } set { Set(ref _allowAddNew, value); } }
        public DefaultableBoolean RowSelectors { get { return _rowSelectors; } set { Set(ref _rowSelectors, value); } }
        public HeaderClickAction HeaderClickAction { get { return _headerClickAction; } set { Set(ref _headerClickAction, value); } }
        public DefaultableBoolean CellMultiLine { get { return _cellMultiLine; } set { Set(ref _cellMultiLine, value); } }
        public DefaultableBoolean AllowRowFiltering { get { return _allowRowFiltering; } set { Set(ref _allowRowFiltering, value); } }
        public SelectType SelectTypeRow { get { return _selectTypeRow; } set { Set(ref _selectTypeRow, value); } }
        public SelectType SelectTypeCol { get { return _selectTypeCol; } set { Set(ref _selectTypeCol, value); } }
        public SelectType SelectTypeCell { get { return _selectTypeCell; } set { Set(ref _selectTypeCell, value); } }
        /// <summary>
        /// Setting this and the auto-properties below never invokes Changed, so the grid is not
        /// re-laid out when they change, unlike the setters above; in the library these settings
        /// also change how the grid is shown.
        /// </summary>
        public SelectType SelectTypeGroupByRow { get; set; }
        public CellClickAction CellClickAction { get { return _cellClickAction; } set { Set(ref _cellClickAction, value); } }
        public int DefaultRowHeight { get { return _defaultRowHeight; } set { Set(ref _defaultRowHeight, value); } }
        public int MinRowHeight { get { return _minRowHeight; } set { Set(ref _minRowHeight, value); } }
        public int RowSelectorWidth { get { return _rowSelectorWidth; } set { Set(ref _rowSelectorWidth, value); } }
        public DefaultableBoolean SelectedAppearancesEnabled { get { return _selectedAppearancesEnabled; } set { Set(ref _selectedAppearancesEnabled, value); } }
        public DefaultableBoolean ActiveAppearancesEnabled { get { return _activeAppearancesEnabled; } set { Set(ref _activeAppearancesEnabled, value); } }

        public AllowMultiCellOperation AllowMultiCellOperations { get; set; }
        public HeaderStyle HeaderStyle { get; set; }
        public AllowColSwapping AllowColSwapping { get; set; }
        public AllowColMoving AllowColMoving { get; set; }
        public AllowColSizing AllowColSizing { get; set; }
        public FilterOperatorDefaultValue FilterOperatorDefaultValue { get; set; }
        public FilterEvaluationTrigger FilterEvaluationTrigger { get; set; }
        public FilterUIType FilterUIType { get; set; }
        public FilterOperandStyle FilterOperandStyle { get; set; }
        public FilterOperatorDropDownItems FilterOperatorDropDownItems { get; set; }
        public RowFilterAction RowFilterAction { get; set; }
        public FilterClearButtonLocation FilterClearButtonLocation { get; set; }
        public FilterOperatorLocation FilterOperatorLocation { get; set; }
        public RowSelectorHeaderStyle RowSelectorHeaderStyle { get; set; }
        public Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing AllowRowLayoutCellSpanSizing { get; set; }
        public Infragistics.Win.Layout.GridBagLayoutAllowSpanSizing AllowRowLayoutLabelSpanSizing { get; set; }
        public Infragistics.Win.Layout.GridBagLayoutAllowMoving AllowRowLayoutColMoving { get; set; }
        public RowLayoutSizing AllowRowLayoutCellSizing { get; set; }
        public RowLayoutSizing AllowRowLayoutLabelSizing { get; set; }
        public UIElementBorderStyle BorderStyleRow { get; set; }
        public UIElementBorderStyle BorderStyleCell { get; set; }
        public UIElementBorderStyle BorderStyleRowSelector { get; set; }
        public int CellSpacing { get; set; }
        public int CellPadding { get; set; }
        public int RowSpacingBefore { get; set; }
        public int RowSpacingAfter { get; set; }
        public RowSizing RowSizing { get; set; }
        public SupportDataErrorInfo SupportDataErrorInfo { get; set; }
        public RowSelectorNumberStyle RowSelectorNumberStyle { get; set; }
        public ShowExpansionIndicator ExpansionIndicator { get; set; }
        public FixedHeaderIndicator FixedHeaderIndicator { get; set; }
        public FixedRowIndicator FixedRowIndicator { get; set; }
        public DefaultableBoolean FixHeadersOnRight { get; set; }
        public TipStyle TipStyleCell { get; set; }
        public ColumnSizingArea ColumnSizingArea { get; set; }
        public HeaderCheckBoxVisibility HeaderCheckBoxVisibility { get; set; }
        public string GroupByRowDescriptionMask { get; set; }
    }

    public class GroupByBox : SubObjectBase
    {
        public Appearance Appearance { get; set; } = new Appearance();
        public Appearance BandLabelAppearance { get; set; } = new Appearance();
        public Appearance PromptAppearance { get; set; } = new Appearance();
        public UIElementBorderStyle BorderStyle { get; set; }
        public bool Hidden { get; set; }
        public GroupByBoxStyle Style { get; set; }
        public string Prompt { get; set; }
    }

    public class RowSelectorImageInfo
    {
        public Image ActiveRowImage { get; set; }
        public Image ActiveAndDataChangedImage { get; set; }
        public Image DataChangedImage { get; set; }
    }

    public class ScrollBarLook
    {
        public int HorizontalScrollBarHeightResolved { get { return System.Windows.Forms.SystemInformation.HorizontalScrollBarHeight; } }
    }

    /// <summary>The vertical scrolling of the rows.</summary>
    public class RowScrollRegion
    {
        private readonly UltraGridBase _grid;
        internal RowScrollRegion(UltraGridBase grid) { _grid = grid; }
        public void Scroll(RowScrollAction action) { _grid.ScrollRows(action); }
        public void ScrollRowIntoView(UltraGridRow row) { _grid.ScrollRowIntoView(row); }
        public VisibleRowsCollection VisibleRows { get { return new VisibleRowsCollection(_grid.VisibleRowsOnScreen()); } }
    }

    public class VisibleRow { internal VisibleRow(UltraGridRow row) { Row = row; } public UltraGridRow Row { get; } }

    public class VisibleRowsCollection : IEnumerable
    {
        private readonly List<VisibleRow> _rows = new List<VisibleRow>();
        internal VisibleRowsCollection(IEnumerable<UltraGridRow> rows) { foreach (UltraGridRow r in rows) _rows.Add(new VisibleRow(r)); }
        public int Count { get { return _rows.Count; } }
        public VisibleRow this[int index] { get { return _rows[index]; } }
        public object[] All { get { return _rows.ToArray(); } }
        public IEnumerator GetEnumerator() { return _rows.GetEnumerator(); }
    }

    /// <summary>The horizontal scrolling of the columns.</summary>
    public class ColScrollRegion
    {
        private readonly UltraGridBase _grid;
        internal ColScrollRegion(UltraGridBase grid) { _grid = grid; }
        public int Range { get { return _grid.HorizontalScrollRange; } }
        public int Position { get { return _grid.HorizontalScrollPosition; } set { _grid.HorizontalScrollPosition = value; } }
    }

    /// <summary>Layout of the grid: bands, columns, settings and appearances; saved as XML.</summary>
    public class UltraGridLayout : SubObjectBase
    {
        private UltraGridOverride _override = new UltraGridOverride();
        private DefaultableBoolean _captionVisible;
        private AutoFitStyle _autoFitStyle;
        private ViewStyle _viewStyle;
        private Appearance _appearance;

        public UltraGridLayout() { Init(); }
        public UltraGridLayout(string key) : this() { Key = key; }
        // a grid always has band 0, also before it is bound
        internal UltraGridLayout(UltraGridBase grid) { Grid = grid; Init(); Bands.List.Add(new UltraGridBand(this, "")); }

        private void Init()
        {
            Bands = new BandsCollection(this);
            _override.Changed = OnChanged;
        }

        internal void OnChanged() { Grid?.ApplyLayout(); }

        public string Key { get; set; }
        public UltraGridBase Grid { get; internal set; }
        public BandsCollection Bands { get; private set; }
        public UltraGridOverride Override { get { return _override; } }
        public ValueListsCollection ValueLists { get; } = new ValueListsCollection();
        public AppearancesCollection Appearances { get; } = new AppearancesCollection();
        public Appearance Appearance
        {
            get { if (_appearance == null) { _appearance = new Appearance(); _appearance.SubObjectChanged += (s, e) => OnChanged(); } return _appearance; }
            set { _appearance = value; OnChanged(); }
        }
        public bool HasAppearance { get { return _appearance != null; } }
        public Appearance CaptionAppearance { get; set; } = new Appearance();
        public GroupByBox GroupByBox { get; } = new GroupByBox();
        public RowSelectorImageInfo RowSelectorImages { get; } = new RowSelectorImageInfo();
        public ScrollBarLook ScrollBarLook { get; } = new ScrollBarLook();
        public RowsCollection Rows { get { return Grid != null ? Grid.Rows : new RowsCollection(null, null, () => new List<UltraGridRow>()); } }
        public ControlUIElementBase UIElement { get { return Grid?.MainUIElement; } }
        public UltraGridRow ActiveRow { get { return Grid?.ActiveRow; } set { if (Grid != null) Grid.ActiveRow = value; } }
        public UltraGridCell ActiveCell { get { return Grid?.ActiveCell; } set { if (Grid != null) Grid.ActiveCell = value; } }

        public ViewStyleBand ViewStyleBand { get; set; }
        /// <summary>
        /// The setter does not call OnChanged, unlike AutoFitStyle and CaptionVisible, so a new
        /// view style reaches the grid only when the layout is next applied; in the library the
        /// grid redraws in the new style at once.
        /// </summary>
        public ViewStyle ViewStyle { get { return _viewStyle; } set { _viewStyle = value; } }
        public int MaxColScrollRegions { get; set; }
        public int MaxRowScrollRegions { get; set; }
        public bool UseFixedHeaders { get; set; }
        public LoadStyle LoadStyle { get; set; }
        public UseScrollWindow UseScrollWindow { get; set; }
        public AutoFitStyle AutoFitStyle { get { return _autoFitStyle; } set { _autoFitStyle = value; OnChanged(); } }
        public DefaultableBoolean CaptionVisible { get { return _captionVisible; } set { _captionVisible = value; OnChanged(); } }
        public UIElementBorderStyle BorderStyle { get; set; }
        public ScrollBounds ScrollBounds { get; set; }
        public ScrollStyle ScrollStyle { get; set; }
        public Color SelectionOverlayColor { get; set; }
        public int SelectionOverlayBorderThickness { get; set; }

        /// <summary>
        /// All three overloads ignore their arguments and do the same resize, whereas the library
        /// honours sizeHiddenColumns, the rows to measure and whether headers count.
        /// </summary>
        public void PerformAutoResizeColumns(bool sizeHiddenColumns, PerformAutoSizeType autoSizeType) { Grid?.AutoResizeColumns(); }
        public void PerformAutoResizeColumns(bool sizeHiddenColumns, PerformAutoSizeType autoSizeType, bool includeHeader) { Grid?.AutoResizeColumns(); }
        public void PerformAutoResizeColumns(bool sizeHiddenColumns, PerformAutoSizeType autoSizeType, AutoResizeColumnWidthOptions options) { Grid?.AutoResizeColumns(); }

        /// <summary>Takes over the settings of another layout: override flags, view style and the column settings per band.</summary>
        public void CopyFrom(UltraGridLayout source) { CopyFrom(source, PropertyCategories.All); }
        /// <summary>
        /// The categories argument is ignored, and the copy goes through this stub's own XML, so it
        /// takes only what ToXml writes: view style, band view style, fit style, the three allow
        /// flags, value lists, column settings and filters. Appearances and all other override
        /// settings stay as they were, unlike the library, which copies every property in the
        /// chosen categories.
        /// </summary>
        public void CopyFrom(UltraGridLayout source, PropertyCategories categories)
        {
            if (source == null || ReferenceEquals(source, this)) return;
            using (MemoryStream ms = new MemoryStream())
            {
                source.SaveAsXml(ms);
                ms.Position = 0;
                LoadFromXml(ms);
            }
        }

        /// <summary>
        /// ViewStyle, ViewStyleBand, AutoFitStyle, CaptionVisible and the group-by box keep their
        /// values here, whereas the library's Reset returns the whole layout to its defaults. The
        /// old Override object is replaced, not cleared, so a reference to it kept elsewhere no
        /// longer affects this layout.
        /// </summary>
        public void Reset()
        {
            _override = new UltraGridOverride { Changed = OnChanged };
            ValueLists.Clear();
            Appearances.Clear();
            _appearance = null;
            foreach (UltraGridBand b in Bands) b.ResetColumnSettings();
            OnChanged();
        }

        // ---- saving and loading: the stand-in's own XML; a file it does not understand is ignored ----
        public void SaveAsXml(string fileName) { using (FileStream fs = File.Create(fileName)) SaveAsXml(fs); }
        public void SaveAsXml(Stream stream) { ToXml().Save(stream); }
        /// <summary>
        /// In these overloads, and in the Save and Load ones below, the categories argument is
        /// ignored and everything the stub writes is saved or read. In the library, only the chosen
        /// categories are saved or loaded.
        /// </summary>
        public void SaveAsXml(string fileName, PropertyCategories categories) { SaveAsXml(fileName); }
        public void SaveAsXml(Stream stream, PropertyCategories categories) { SaveAsXml(stream); }
        public void Save(string fileName) { SaveAsXml(fileName); }
        public void Save(Stream stream) { SaveAsXml(stream); }
        public void Save(string fileName, PropertyCategories categories) { SaveAsXml(fileName); }
        public void Save(Stream stream, PropertyCategories categories) { SaveAsXml(stream); }

        public void LoadFromXml(string fileName) { if (File.Exists(fileName)) using (FileStream fs = File.OpenRead(fileName)) LoadFromXml(fs); }
        public void LoadFromXml(Stream stream)
        {
            XDocument doc;
            try { doc = XDocument.Load(stream); } catch (Exception) { return; }
            FromXml(doc.Root);
        }
        public void LoadFromXml(string fileName, PropertyCategories categories) { LoadFromXml(fileName); }
        public void LoadFromXml(Stream stream, PropertyCategories categories) { LoadFromXml(stream); }
        public void Load(UltraGridLayout layout) { CopyFrom(layout); }
        public void Load(UltraGridLayout layout, PropertyCategories categories) { CopyFrom(layout, categories); }
        public void Load(string fileName) { LoadFromXml(fileName); }
        public void Load(Stream stream) { LoadFromXml(stream); }
        public void Load(string fileName, PropertyCategories categories) { LoadFromXml(fileName); }
        public void Load(Stream stream, PropertyCategories categories) { LoadFromXml(stream); }

        private const string RootName = "UltraGridLayoutStandIn";

        private XDocument ToXml()
        {
            XElement root = new XElement(RootName,
                new XAttribute("ViewStyle", ViewStyle), new XAttribute("ViewStyleBand", ViewStyleBand), new XAttribute("AutoFitStyle", AutoFitStyle),
                new XAttribute("AllowAddNew", Override.AllowAddNew), new XAttribute("AllowUpdate", Override.AllowUpdate), new XAttribute("AllowDelete", Override.AllowDelete));
            foreach (ValueList vl in ValueLists)
            {
                XElement ve = new XElement("ValueList", new XAttribute("Key", vl.Key ?? ""));
                foreach (ValueListItem i in vl.ValueListItems)
                    ve.Add(new XElement("Item", new XAttribute("Text", i.DisplayText), i.DataValue == null ? null : new object[] {
                        new XAttribute("Value", Convert.ToString(i.DataValue, System.Globalization.CultureInfo.InvariantCulture)), new XAttribute("Type", i.DataValue.GetType().FullName) }));
                root.Add(ve);
            }
            foreach (UltraGridBand band in Bands)
            {
                XElement b = new XElement("Band", new XAttribute("Key", band.Key ?? ""), new XAttribute("Hidden", band.Hidden));
                foreach (UltraGridColumn c in band.Columns)
                {
                    XElement ce = new XElement("Column", new XAttribute("Key", c.Key), new XAttribute("Hidden", c.Hidden),
                        new XAttribute("Width", c.Width), new XAttribute("VisiblePosition", c.Header.VisiblePosition),
                        new XAttribute("SortIndicator", c.SortIndicator));
                    if (c.Header.CaptionIsSet) ce.Add(new XAttribute("Caption", c.Header.Caption));
                    if (c.Format != null) ce.Add(new XAttribute("Format", c.Format));
                    if (c.Style != ColumnStyle.Default) ce.Add(new XAttribute("Style", c.Style));
                    ValueList cvl = c.ValueList as ValueList;
                    if (cvl?.Key != null && ValueLists.Exists(cvl.Key)) ce.Add(new XAttribute("ValueList", cvl.Key));
                    b.Add(ce);
                }
                foreach (ColumnFilter f in band.ColumnFilters)
                {
                    if (f.FilterConditions.Count == 0) continue;
                    XElement fe = new XElement("Filter", new XAttribute("Column", f.Column.Key), new XAttribute("LogicalOperator", f.LogicalOperator));
                    foreach (FilterCondition fc in f.FilterConditions)
                        fe.Add(new XElement("Condition", new XAttribute("Operator", fc.ComparisionOperator), new XAttribute("Value", Convert.ToString(fc.CompareValue, System.Globalization.CultureInfo.InvariantCulture) ?? "")));
                    b.Add(fe);
                }
                root.Add(b);
            }
            return new XDocument(root);
        }

        private void FromXml(XElement root)
        {
            if (root == null || root.Name != RootName) return;
            try
            {
                ViewStyle vs; ViewStyleBand vsb; AutoFitStyle afs;
                if (Enum.TryParse((string)root.Attribute("ViewStyle"), out vs)) ViewStyle = vs;
                if (Enum.TryParse((string)root.Attribute("ViewStyleBand"), out vsb)) ViewStyleBand = vsb;
                if (Enum.TryParse((string)root.Attribute("AutoFitStyle"), out afs)) _autoFitStyle = afs;
                AllowAddNew aan; DefaultableBoolean au, ad;
                if (Enum.TryParse((string)root.Attribute("AllowAddNew"), out aan)) Override.AllowAddNew = aan;
                if (Enum.TryParse((string)root.Attribute("AllowUpdate"), out au)) Override.AllowUpdate = au;
                if (Enum.TryParse((string)root.Attribute("AllowDelete"), out ad)) Override.AllowDelete = ad;
                foreach (XElement ve in root.Elements("ValueList"))
                {
                    string key = (string)ve.Attribute("Key");
                    ValueList vl = ValueLists.Exists(key) ? ValueLists[key] : ValueLists.Add(key);
                    vl.ValueListItems.Clear();
                    foreach (XElement ie in ve.Elements("Item"))
                    {
                        Type t = ie.Attribute("Type") == null ? null : Type.GetType((string)ie.Attribute("Type"));
                        // A value whose type cannot be found or is not IConvertible comes back as
                        // its string, so an item saved with a value of another type is reloaded as
                        // text. The library's layout files keep value types.
                        object v = t != null && typeof(IConvertible).IsAssignableFrom(t) ? Convert.ChangeType((string)ie.Attribute("Value"), t, System.Globalization.CultureInfo.InvariantCulture) : (string)ie.Attribute("Value");
                        vl.ValueListItems.Add(v, (string)ie.Attribute("Text"));
                    }
                }
                foreach (XElement b in root.Elements("Band"))
                {
                    UltraGridBand band = Bands.GetOrAddPending((string)b.Attribute("Key"));
                    band.Hidden = (bool?)b.Attribute("Hidden") ?? false;
                    foreach (XElement ce in b.Elements("Column"))
                    {
                        UltraGridColumn c = band.Columns.GetOrAddPending((string)ce.Attribute("Key"));
                        c.Hidden = (bool?)ce.Attribute("Hidden") ?? false;
                        c.Width = (int?)ce.Attribute("Width") ?? 0;
                        c.Header.VisiblePosition = (int?)ce.Attribute("VisiblePosition") ?? c.Header.VisiblePosition;
                        if (ce.Attribute("Caption") != null) c.Header.Caption = (string)ce.Attribute("Caption");
                        if (ce.Attribute("Format") != null) c.Format = (string)ce.Attribute("Format");
                        SortIndicator si;
                        if (Enum.TryParse((string)ce.Attribute("SortIndicator"), out si)) c.SortIndicator = si;
                        ColumnStyle cs;
                        if (Enum.TryParse((string)ce.Attribute("Style"), out cs)) c.Style = cs;
                        if (ce.Attribute("ValueList") != null && ValueLists.Exists((string)ce.Attribute("ValueList"))) c.ValueList = ValueLists[(string)ce.Attribute("ValueList")];
                    }
                    foreach (XElement fe in b.Elements("Filter"))
                    {
                        string key = (string)fe.Attribute("Column");
                        if (!band.Columns.Exists(key)) continue;
                        ColumnFilter f = band.ColumnFilters[key];
                        f.FilterConditions.Clear();
                        FilterLogicalOperator lo;
                        if (Enum.TryParse((string)fe.Attribute("LogicalOperator"), out lo)) f.LogicalOperator = lo;
                        foreach (XElement ke in fe.Elements("Condition"))
                        {
                            FilterComparisionOperator op;
                            if (Enum.TryParse((string)ke.Attribute("Operator"), out op))
                                f.FilterConditions.Add(op, (string)ke.Attribute("Value"));
                        }
                    }
                }
            }
            catch (Exception) { }
            Grid?.ApplyLayout();
            Grid?.ApplyFilters();
        }
    }

    [Flags]
    public enum PropertyCategories { None = 0, AppearanceCollection = 1, Bands = 2, General = 4, Groups = 8, SortedColumns = 16, ValueLists = 32, ColumnFilters = 64, Summaries = 128, All = 0xFFFF, UnboundColumns = 256 }

    public class LayoutsCollection : IEnumerable
    {
        private readonly List<UltraGridLayout> _items = new List<UltraGridLayout>();
        public int Count { get { return _items.Count; } }
        public UltraGridLayout Add(string key) { UltraGridLayout l = new UltraGridLayout(key); _items.Add(l); return l; }
        public UltraGridLayout Add(UltraGridLayout layout) { _items.Add(layout); return layout; }
        public bool Exists(string key) { return _items.Exists(l => string.Equals(l.Key, key, StringComparison.OrdinalIgnoreCase)); }
        public void Clear() { _items.Clear(); }
        public UltraGridLayout this[int index] { get { return _items[index]; } }
        public UltraGridLayout this[string key] { get { return _items.Find(l => string.Equals(l.Key, key, StringComparison.OrdinalIgnoreCase)); } }
        public IEnumerator GetEnumerator() { return _items.GetEnumerator(); }
    }

    public class GridEventManager
    {
        private readonly HashSet<GridEventIds> _disabled = new HashSet<GridEventIds>();
        public bool AllEventsEnabled { get; set; } = true;
        public void SetEnabled(GridEventIds eventId, bool enabled) { if (enabled) _disabled.Remove(eventId); else _disabled.Add(eventId); }
        public bool IsEnabled(GridEventIds eventId) { return AllEventsEnabled && !_disabled.Contains(eventId); }
        internal bool CanFire(GridEventIds? id) { return AllEventsEnabled && (id == null || !_disabled.Contains(id.Value)); }
    }

    public static class Resources
    {
        public static readonly ResourceCustomizer Customizer = new ResourceCustomizer();
    }
}
