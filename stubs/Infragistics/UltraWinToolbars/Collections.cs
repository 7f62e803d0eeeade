// Stand-in for the Infragistics.Win.UltraWinToolbars collections, toolbars and ribbon (Infragistics, not served by any registry), written from the project's calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>Keyed list base of the toolbar collections.</summary>
    public abstract class KeyedList<T> : IEnumerable where T : class
    {
        internal readonly List<T> list = new List<T>();
        internal abstract string KeyOf(T item);
        internal virtual void OnChanged() { }

        public int Count { get { return list.Count; } }
        public T this[int index] { get { return list[index]; } }
        public T this[string key]
        {
            get
            {
                int i = IndexOf(key);
                if (i < 0) throw new KeyNotFoundException("Key not found: " + key);
                return list[i];
            }
        }
        public bool Exists(string key) { return IndexOf(key) >= 0; }
        public int IndexOf(string key) { return list.FindIndex(t => string.Equals(KeyOf(t), key, StringComparison.OrdinalIgnoreCase)); }
        public int IndexOf(T item) { return list.IndexOf(item); }
        public void Remove(T item) { list.Remove(item); OnChanged(); }
        public void RemoveAt(int index) { list.RemoveAt(index); OnChanged(); }
        public void Clear() { list.Clear(); OnChanged(); }
        public IEnumerator GetEnumerator() { return list.ToArray().GetEnumerator(); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    public class RootToolsCollection : KeyedList<ToolBase>
    {
        private readonly UltraToolbarsManager manager;
        internal RootToolsCollection(UltraToolbarsManager manager) { this.manager = manager; }
        internal override string KeyOf(ToolBase item) { return item.Key; }
        internal override void OnChanged() { manager.Changed(); }

        /// <summary>Adds the root tool and returns its index.</summary>
        public int Add(ToolBase tool)
        {
            if (tool == null) throw new ArgumentNullException("tool");
            if (Exists(tool.Key)) throw new ArgumentException("A tool with this key exists: " + tool.Key);
            tool.manager = manager;
            tool.SetOwner(manager);
            list.Add(tool);
            OnChanged();
            return list.Count - 1;
        }

        public void AddRange(ToolBase[] tools) { foreach (var t in tools) Add(t); }
        public new ToolEnumerator GetEnumerator() { return new ToolEnumerator(list.ToArray().GetEnumerator()); }
    }

    public class ToolEnumerator : IEnumerator
    {
        private readonly IEnumerator inner;
        internal ToolEnumerator(IEnumerator inner) { this.inner = inner; }
        public ToolBase Current { get { return (ToolBase)inner.Current; } }
        object IEnumerator.Current { get { return inner.Current; } }
        public bool MoveNext() { return inner.MoveNext(); }
        public void Reset() { inner.Reset(); }
    }

    /// <summary>The placements of a popup menu, toolbar, ribbon group or menu area.</summary>
    public class ToolsCollection : KeyedList<ToolBase>
    {
        private readonly object owner;
        internal ToolsCollection(object owner) { this.owner = owner; }
        internal override string KeyOf(ToolBase item) { return item.Key; }

        internal UltraToolbarsManager Manager
        {
            get
            {
                var t = owner as ToolBase;
                if (t != null) return t.ToolbarsManager;
                var h = owner as IToolsOwner;
                return h == null ? null : h.Manager;
            }
        }

        internal override void OnChanged() { var m = Manager; if (m != null) m.Changed(); }

        public ToolBase AddTool(string key)
        {
            var m = Manager;
            if (m == null) throw new InvalidOperationException("The owner is not in a toolbars manager.");
            var inst = m.Tools[key].CreateInstance(owner);
            list.Add(inst);
            OnChanged();
            return inst;
        }

        public void AddToolRange(string[] keys) { foreach (var k in keys) AddTool(k); }

        public ToolBase InsertTool(int index, string key)
        {
            var inst = AddTool(key);
            list.Remove(inst);
            list.Insert(Math.Min(index, list.Count), inst);
            return inst;
        }
    }

    internal interface IToolsOwner { UltraToolbarsManager Manager { get; } }

    public class UltraToolbar : IToolsOwner
    {
        internal UltraToolbarsManager manager;
        private bool visible = true, isMainMenuBar;
        private string text;
        private DockedPosition dockedPosition;

        public UltraToolbar(string key) { Key = key; Tools = new ToolsCollection(this); }

        UltraToolbarsManager IToolsOwner.Manager { get { return manager; } }
        private void Changed() { if (manager != null) manager.Changed(); }

        public string Key { get; private set; }
        public ToolsCollection Tools { get; private set; }
        public string Text { get { return text; } set { text = value; Changed(); } }
        public bool Visible { get { return visible; } set { if (visible == value) return; visible = value; Changed(); } }
        public bool IsMainMenuBar { get { return isMainMenuBar; } set { if (isMainMenuBar == value) return; isMainMenuBar = value; Changed(); } }
        public DockedPosition DockedPosition { get { return dockedPosition; } set { dockedPosition = value; Changed(); } }
        /// <summary>
        /// Unlike DockedPosition, setting DockedColumn or DockedRow here does not notify the
        /// manager, while the Infragistics toolbar moves as soon as they are set.
        /// </summary>
        public int DockedColumn { get; set; }
        public int DockedRow { get; set; }
        public void Reposition() { Changed(); }
        /// <summary>Docks the toolbar at that side in that row.</summary>
        public void Reposition(DockedPosition dockedPosition, int dockedRow, bool insertRow) { this.dockedPosition = dockedPosition; DockedRow = dockedRow; Changed(); }
    }

    public class ToolbarsCollection : KeyedList<UltraToolbar>
    {
        private readonly UltraToolbarsManager manager;
        internal ToolbarsCollection(UltraToolbarsManager manager) { this.manager = manager; }
        public new ToolbarEnumerator GetEnumerator() { return new ToolbarEnumerator(list.ToArray().GetEnumerator()); }

        public class ToolbarEnumerator : IEnumerator
        {
            private readonly IEnumerator inner;
            internal ToolbarEnumerator(IEnumerator inner) { this.inner = inner; }
            public UltraToolbar Current { get { return (UltraToolbar)inner.Current; } }
            object IEnumerator.Current { get { return inner.Current; } }
            public bool MoveNext() { return inner.MoveNext(); }
            public void Reset() { inner.Reset(); }
        }
        internal override string KeyOf(UltraToolbar item) { return item.Key; }
        internal override void OnChanged() { manager.Changed(); }

        public UltraToolbar AddToolbar(string key)
        {
            if (Exists(key)) throw new ArgumentException("A toolbar with this key exists: " + key);
            var tb = new UltraToolbar(key) { manager = manager };
            list.Add(tb);
            OnChanged();
            return tb;
        }

        internal void AddLoaded(UltraToolbar tb) { tb.manager = manager; list.Add(tb); }
    }

    public class RibbonGroup : IToolsOwner
    {
        internal RibbonTab tab;
        private string caption;
        private bool visible = true;

        public RibbonGroup(string key) { Key = key; Tools = new ToolsCollection(this); }
        UltraToolbarsManager IToolsOwner.Manager { get { return tab == null ? null : tab.Manager; } }

        public string Key { get; private set; }
        public ToolsCollection Tools { get; private set; }
        public string Caption { get { return caption; } set { caption = value; if (tab != null && tab.Manager != null) tab.Manager.Changed(); } }
        public bool Visible { get { return visible; } set { visible = value; if (tab != null && tab.Manager != null) tab.Manager.Changed(); } }
        public int MergeOrder { get; set; }
        public Ribbon Ribbon { get { return tab == null ? null : tab.ribbon; } }
    }

    public class RibbonGroupsCollection : KeyedList<RibbonGroup>
    {
        private readonly RibbonTab tab;
        internal RibbonGroupsCollection(RibbonTab tab) { this.tab = tab; }
        internal override string KeyOf(RibbonGroup item) { return item.Key; }
        internal override void OnChanged() { if (tab.Manager != null) tab.Manager.Changed(); }

        public RibbonGroup Add(string key)
        {
            var g = new RibbonGroup(key) { tab = tab };
            list.Add(g);
            OnChanged();
            return g;
        }
    }

    public class RibbonTab
    {
        internal Ribbon ribbon;
        private string caption;
        private bool visible = true;

        public RibbonTab(string key) { Key = key; Groups = new RibbonGroupsCollection(this); }
        internal UltraToolbarsManager Manager { get { return ribbon == null ? null : ribbon.manager; } }

        public string Key { get; private set; }
        public RibbonGroupsCollection Groups { get; private set; }
        public string Caption { get { return caption; } set { caption = value; if (Manager != null) Manager.Changed(); } }
        public bool Visible { get { return visible; } set { visible = value; if (Manager != null) Manager.Changed(); } }
        public bool IsStockItem { get; set; }
        public int MergeOrder { get; set; }
        /// <summary>
        /// BringIntoView does nothing here, while the Infragistics ribbon brings the tab into view.
        /// </summary>
        public void BringIntoView() { }
    }

    public class RibbonTabsCollection : KeyedList<RibbonTab>
    {
        private readonly Ribbon ribbon;
        internal RibbonTabsCollection(Ribbon ribbon) { this.ribbon = ribbon; }
        internal override string KeyOf(RibbonTab item) { return item.Key; }
        internal override void OnChanged() { ribbon.manager.Changed(); }

        public RibbonTab Add(string key)
        {
            var t = new RibbonTab(key) { ribbon = ribbon };
            list.Add(t);
            OnChanged();
            return t;
        }
    }

    /// <summary>A tool area of the ribbon (quick access toolbar, application menu areas).</summary>
    public class ToolArea : IToolsOwner
    {
        internal readonly Ribbon ribbon;
        private bool visible = true;
        internal ToolArea(Ribbon ribbon) { this.ribbon = ribbon; Tools = new ToolsCollection(this); }
        UltraToolbarsManager IToolsOwner.Manager { get { return ribbon.manager; } }
        public ToolsCollection Tools { get; private set; }
        public bool Visible { get { return visible; } set { visible = value; ribbon.manager.Changed(); } }
    }

    public class QuickAccessToolbar : ToolArea { internal QuickAccessToolbar(Ribbon r) : base(r) { } }
    public class ApplicationMenuArea : ToolArea { internal ApplicationMenuArea(Ribbon r) : base(r) { } }
    public class ApplicationMenuFooterToolbar : ToolArea { internal ApplicationMenuFooterToolbar(Ribbon r) : base(r) { } }

    public class ApplicationMenu
    {
        internal ApplicationMenu(Ribbon r)
        {
            ToolAreaLeft = new ApplicationMenuArea(r);
            ToolAreaRight = new ApplicationMenuArea(r);
            FooterToolbar = new ApplicationMenuFooterToolbar(r);
        }
        public ApplicationMenuArea ToolAreaLeft { get; private set; }
        public ApplicationMenuArea ToolAreaRight { get; private set; }
        public ApplicationMenuFooterToolbar FooterToolbar { get; private set; }
    }

    /// <summary>The ribbon; the stand-in shows its tabs as menus of the main menu strip.</summary>
    public class Ribbon
    {
        internal readonly UltraToolbarsManager manager;
        private bool visible;

        internal Ribbon(UltraToolbarsManager manager)
        {
            this.manager = manager;
            Tabs = new RibbonTabsCollection(this);
            QuickAccessToolbar = new QuickAccessToolbar(this);
            ApplicationMenu = new ApplicationMenu(this);
        }

        public RibbonTabsCollection Tabs { get; private set; }
        public QuickAccessToolbar QuickAccessToolbar { get; private set; }
        public ApplicationMenu ApplicationMenu { get; private set; }
        public bool Visible { get { return visible; } set { if (visible == value) return; visible = value; manager.Changed(); } }
        public FileMenuStyle FileMenuStyle { get; set; }
        public RibbonDisplayMode DisplayMode { get; set; }
        public RibbonTab SelectedTab { get; set; }
        public Image ApplicationMenuButtonImage { get; set; }
        public bool FileMenuButtonCaptionVisible { get; set; }
        public Infragistics.Win.SupportDialogs.RibbonCustomizationProvider.UltraRibbonCustomizationProvider RibbonCustomizationProvider { get; set; }

        /// <summary>No customization dialog in the stand-in: the layout stays as it is.</summary>
        public void ShowRibbonCustomizationDialog(RibbonCustomizationType type) { }
    }

    public class ToolbarSettings
    {
        public DefaultableBoolean AllowCustomize { get; set; }
    }
}
