// Stand-in for Infragistics.Win.UltraWinListView (Infragistics, not served by any registry), written from the project's calls.
// A Control hosting a WinForms ListView; items keep their sub items by column key.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinListView
{
    public enum UltraListViewStyle { Details = 0, List = 1, Icons = 2, SmallIcon = 3, Thumbnails = 4, Tiles = 5 }
    public enum Sorting { None = 0, Ascending = 1, Descending = 2 }
    public enum ColumnAutoSizeMode { Default = 0, None = 1, Header = 2, VisibleItems = 3, AllItems = 4, VisibleItemsAndHeader = 5, AllItemsAndHeader = 6 }
    public enum AutoFitColumns { Default = 0, None = 1, ResizeAllColumns = 2 }

    public class ItemActivatedEventArgs : EventArgs
    {
        public ItemActivatedEventArgs(UltraListViewItem item) { Item = item; }
        public UltraListViewItem Item { get; private set; }
    }

    public class ItemDoubleClickEventArgs : EventArgs
    {
        public ItemDoubleClickEventArgs(UltraListViewItem item) { Item = item; }
        public UltraListViewItem Item { get; private set; }
    }

    public delegate void ItemActivatedEventHandler(object sender, ItemActivatedEventArgs e);
    public delegate void ItemDoubleClickEventHandler(object sender, ItemDoubleClickEventArgs e);

    public class UltraListViewItemUIElement : UIElement
    {
        internal UltraListViewItemUIElement(UltraListViewItem item) { Item = item; AddContext(item); }
        public UltraListViewItem Item { get; private set; }
    }

    public class UltraListViewSubItem
    {
        public object Value { get; set; }
    }

    public class UltraListViewSubItemColumn
    {
        internal UltraListViewSubItemColumn(string key) { Key = key; Text = key; }
        public string Key { get; private set; }
        public string Text { get; set; }
        public Type DataType { get; set; }
        public Sorting Sorting { get; set; }
    }

    public class UltraListViewMainColumn
    {
        public string Text { get; set; }
    }

    public class UltraListViewSubItemColumnsCollection : IEnumerable
    {
        internal readonly List<UltraListViewSubItemColumn> list = new List<UltraListViewSubItemColumn>();
        private readonly UltraListView owner;
        internal UltraListViewSubItemColumnsCollection(UltraListView owner) { this.owner = owner; }
        public int Count { get { return list.Count; } }
        public UltraListViewSubItemColumn this[int index] { get { return list[index]; } }
        public UltraListViewSubItemColumn this[string key] { get { return list.First(c => c.Key == key); } }
        public UltraListViewSubItemColumn Add(string key) { var c = new UltraListViewSubItemColumn(key); list.Add(c); owner.Refill(); return c; }
        public void Clear() { list.Clear(); owner.Refill(); }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public class UltraListViewSubItemsCollection
    {
        private readonly UltraListViewItem item;
        internal UltraListViewSubItemsCollection(UltraListViewItem item) { this.item = item; }
        public bool Exists(string key) { var lv = item.owner; return lv != null && lv.SubItemColumns.list.Exists(c => c.Key == key); }
        public UltraListViewSubItem this[int index] { get { return item.subItems[index]; } }

        /// <summary>The sub item of the column with that key.</summary>
        public UltraListViewSubItem this[string key]
        {
            get
            {
                var lv = item.owner;
                int i = lv == null ? -1 : lv.SubItemColumns.list.FindIndex(c => c.Key == key);
                if (i < 0) throw new KeyNotFoundException(key);
                while (item.subItems.Count <= i) item.subItems.Add(new UltraListViewSubItem());
                return item.subItems[i];
            }
        }
    }

    public class UltraListViewItem : Infragistics.Shared.SubObjectBase
    {
        internal UltraListView owner;
        internal readonly List<UltraListViewSubItem> subItems;
        internal ListViewItem lvi;

        public UltraListViewItem(object value, UltraListViewSubItem[] subItems)
        {
            Value = value;
            this.subItems = subItems == null ? new List<UltraListViewSubItem>() : subItems.ToList();
            SubItems = new UltraListViewSubItemsCollection(this);
            Appearance = new Appearance();
            Visible = true;
        }

        public UltraListViewItem(object value) : this(value, null) { }

        public string Key { get; set; }
        public object Value { get; set; }
        public Appearance Appearance { get; set; }
        public bool Visible { get; set; }
        public UltraListViewSubItemsCollection SubItems { get; private set; }
    }

    public class UltraListViewItemsCollection : IEnumerable
    {
        internal readonly List<UltraListViewItem> list = new List<UltraListViewItem>();
        private readonly UltraListView owner;
        internal UltraListViewItemsCollection(UltraListView owner) { this.owner = owner; }

        public int Count { get { return list.Count; } }
        public UltraListViewItem this[int index] { get { return list[index]; } }
        public UltraListViewItem this[string key] { get { return list.First(i => i.Key == key); } }
        public bool Exists(string key) { return list.Exists(i => i.Key == key); }
        public UltraListViewItem Add(UltraListViewItem item) { item.owner = owner; list.Add(item); owner.Refill(); return item; }
        public void AddRange(UltraListViewItem[] items) { foreach (var i in items) { i.owner = owner; list.Add(i); } owner.Refill(); }
        public void RemoveAt(int index) { list.RemoveAt(index); owner.Refill(); }
        public void Remove(UltraListViewItem item) { list.Remove(item); owner.Refill(); }
        public void Clear() { list.Clear(); owner.Refill(); }
        public IEnumerator GetEnumerator() { return list.ToArray().GetEnumerator(); }
    }

    public class UltraListViewSelectedItemsCollection : IEnumerable
    {
        private readonly UltraListView owner;
        internal UltraListViewSelectedItemsCollection(UltraListView owner) { this.owner = owner; }
        private IEnumerable<UltraListViewItem> Items { get { return owner.list.SelectedItems.Cast<ListViewItem>().Select(l => (UltraListViewItem)l.Tag); } }
        public int Count { get { return owner.list.SelectedItems.Count; } }
        public UltraListViewItem this[int index] { get { return Items.ElementAt(index); } }
        public void Clear() { owner.list.SelectedItems.Clear(); }
        public void Add(UltraListViewItem item) { if (item.lvi != null) item.lvi.Selected = true; }
        public bool Contains(UltraListViewItem item) { return Items.Contains(item); }
        public IEnumerator GetEnumerator() { return Items.ToArray().GetEnumerator(); }
    }

    public class UltraListViewDetailsSettings
    {
        public ColumnAutoSizeMode ColumnAutoSizeMode { get; set; }
        public AutoFitColumns AutoFitColumns { get; set; }
    }

    public class UltraListViewItemSettings
    {
        private readonly UltraListView owner;
        internal UltraListViewItemSettings(UltraListView owner) { this.owner = owner; }
        public bool HideSelection { get { return owner.list.HideSelection; } set { owner.list.HideSelection = value; } }
    }

    public class UltraListView : Control, ISupportInitialize
    {
        internal readonly ListView list = new ListView { Dock = DockStyle.Fill, FullRowSelect = true, View = System.Windows.Forms.View.Details };
        private readonly ImageList images = new ImageList();
        private int updateCount;
        private UltraListViewItem hot;

        public UltraListView()
        {
            Items = new UltraListViewItemsCollection(this);
            SelectedItems = new UltraListViewSelectedItemsCollection(this);
            SubItemColumns = new UltraListViewSubItemColumnsCollection(this);
            MainColumn = new UltraListViewMainColumn { Text = "" };
            ViewSettingsDetails = new UltraListViewDetailsSettings();
            ItemSettings = new UltraListViewItemSettings(this);
            list.SmallImageList = images;
            Controls.Add(list);
            list.MouseDown += (s, e) => OnMouseDown(e);
            list.MouseUp += (s, e) => OnMouseUp(e);
            list.KeyDown += (s, e) => OnKeyDown(e);
            list.MouseLeave += (s, e) => { if (hot != null && MouseLeaveElement != null) MouseLeaveElement(this, new UIElementEventArgs(new UltraListViewItemUIElement(hot))); hot = null; };
            list.MouseMove += (s, e) =>
            {
                OnMouseMove(e);
                var it = ItemFromPoint(e.X, e.Y, true);
                if (it == hot) return;
                if (hot != null && MouseLeaveElement != null) MouseLeaveElement(this, new UIElementEventArgs(new UltraListViewItemUIElement(hot)));
                hot = it;
                if (hot != null && MouseEnterElement != null) MouseEnterElement(this, new UIElementEventArgs(new UltraListViewItemUIElement(hot)));
            };
            list.DoubleClick += (s, e) =>
            {
                OnDoubleClick(e);
                var it = ActiveItem;
                if (it != null && ItemDoubleClick != null) ItemDoubleClick(this, new ItemDoubleClickEventArgs(it));
            };
            list.ItemSelectionChanged += (s, e) =>
            {
                if (e.IsSelected && ItemActivated != null) ItemActivated(this, new ItemActivatedEventArgs((UltraListViewItem)e.Item.Tag));
            };
        }

        public event ItemDoubleClickEventHandler ItemDoubleClick;
        public event ItemActivatedEventHandler ItemActivated;
        public event UIElementEventHandler MouseEnterElement;
        public event UIElementEventHandler MouseLeaveElement;

        public UltraListViewItemsCollection Items { get; private set; }
        public UltraListViewSelectedItemsCollection SelectedItems { get; private set; }
        public UltraListViewSubItemColumnsCollection SubItemColumns { get; private set; }
        public UltraListViewMainColumn MainColumn { get; private set; }
        public UltraListViewDetailsSettings ViewSettingsDetails { get; private set; }
        public UltraListViewItemSettings ItemSettings { get; private set; }

        public UltraListViewStyle View
        {
            // Thumbnails and Tiles are both stored as LargeIcon, so in this stub they read back as
            // Icons, unlike Infragistics, where View returns the style that was set.
            get { return list.View == System.Windows.Forms.View.Details ? UltraListViewStyle.Details : list.View == System.Windows.Forms.View.List ? UltraListViewStyle.List : list.View == System.Windows.Forms.View.LargeIcon ? UltraListViewStyle.Icons : UltraListViewStyle.SmallIcon; }
            set
            {
                list.View = value == UltraListViewStyle.Details ? System.Windows.Forms.View.Details : value == UltraListViewStyle.List ? System.Windows.Forms.View.List
                          : value == UltraListViewStyle.Icons || value == UltraListViewStyle.Thumbnails || value == UltraListViewStyle.Tiles ? System.Windows.Forms.View.LargeIcon : System.Windows.Forms.View.SmallIcon;
            }
        }

        public UltraListViewItem ActiveItem
        {
            get { var f = list.FocusedItem ?? (list.SelectedItems.Count > 0 ? list.SelectedItems[0] : null); return f == null ? null : (UltraListViewItem)f.Tag; }
            set { if (value != null && value.lvi != null) { value.lvi.Focused = true; value.lvi.Selected = true; } }
        }

        public UltraListViewItem ItemFromPoint(int x, int y, bool selectableAreaOnly)
        {
            // selectableAreaOnly is ignored in this stub, so any hit on the WinForms row counts,
            // unlike Infragistics, which can limit hits to the item's selectable area.
            var it = list.GetItemAt(x, y);
            return it == null ? null : (UltraListViewItem)it.Tag;
        }

        public UltraListViewItem ItemFromPoint(Point p) { return ItemFromPoint(p.X, p.Y, true); }

        public void BeginUpdate() { updateCount++; }
        public void EndUpdate() { if (updateCount > 0 && --updateCount == 0) Refill(); }
        public void EndUpdate(bool forceSynchronousPaint) { EndUpdate(); }
        public void BeginInit() { BeginUpdate(); }
        public void EndInit() { EndUpdate(); }

        /// <summary>Shows the items again: main column plus one column per sub item column, visible items only.</summary>
        internal void Refill()
        {
            if (updateCount > 0) return;
            list.BeginUpdate();
            try
            {
                list.Items.Clear();
                list.Columns.Clear();
                images.Images.Clear();
                list.Columns.Add(string.IsNullOrEmpty(MainColumn.Text) ? "Name" : MainColumn.Text, 200);
                foreach (var c in SubItemColumns.list) list.Columns.Add(c.Text, 120);
                foreach (var it in Items.list.Where(i => i.Visible))
                {
                    var lvi = new ListViewItem(Convert.ToString(it.Value)) { Tag = it, Name = it.Key ?? "" };
                    for (int i = 0; i < SubItemColumns.list.Count; i++)
                        lvi.SubItems.Add(i < it.subItems.Count && it.subItems[i] != null ? Convert.ToString(it.subItems[i].Value) : "");
                    if (!it.Appearance.ForeColor.IsEmpty) lvi.ForeColor = it.Appearance.ForeColor;
                    if (!it.Appearance.BackColor.IsEmpty) lvi.BackColor = it.Appearance.BackColor;
                    var img = it.Appearance.Image as Image;
                    if (img != null) { images.Images.Add(img); lvi.ImageIndex = images.Images.Count - 1; }
                    it.lvi = lvi;
                    list.Items.Add(lvi);
                }
                var path = SubItemColumns.list.FirstOrDefault(c => c.Sorting != Sorting.None);
                list.Sorting = path == null ? SortOrder.None : SortOrder.Ascending;
                if (ViewSettingsDetails.AutoFitColumns == AutoFitColumns.ResizeAllColumns) list.AutoResizeColumns(ColumnHeaderAutoResizeStyle.ColumnContent);
            }
            finally { list.EndUpdate(); }
        }
    }
}
