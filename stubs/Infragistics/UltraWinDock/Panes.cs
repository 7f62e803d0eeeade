// Stand-in for the panes of Infragistics.Win.UltraWinDock (Infragistics, not served by any registry), written from the project's calls.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinDock
{
    public class DockablePaneBase
    {
        internal UltraDockManager manager;
        internal DockablePaneBase parent;
        private string text;
        private bool closed;

        public DockablePaneBase() { Settings = new DockablePaneSettings(); Key = ""; }

        public string Key { get; set; }
        public string Text
        {
            get { return text; }
            set
            {
                if (text == value) return;
                text = value;
                // A shown pane takes a new caption in place (frmData sets one on each row change), the rest when shown.
                var w = this is DockableControlPane ? ((DockableControlPane)this).window : null;
                if (w == null || w.IsDisposed) { Changed(); return; }
                w.Caption.Text = value ?? Key;
                if (w.Parent is TabPage) w.Parent.Text = string.IsNullOrEmpty(value) ? Key : value;
            }
        }
        public Size Size { get; set; }
        public DockablePaneSettings Settings { get; private set; }
        public DockablePaneBase Parent { get { return parent; } }
        internal UltraDockManager Manager { get { return manager ?? (parent == null ? null : parent.Manager); } }

        public bool Closed
        {
            get { return closed; }
            set { if (closed == value) return; closed = value; Changed(); }
        }

        /// <summary>Open and every ancestor open.</summary>
        public bool IsVisible
        {
            get
            {
                for (var p = this; p != null; p = p.parent) if (p.closed) return false;
                return Manager != null;
            }
        }

        internal void Changed() { var m = Manager; if (m != null) m.Changed(); }

        internal virtual IEnumerable<DockableControlPane> Leaves() { yield break; }
        internal virtual DockablePaneBase Find(string key) { return string.Equals(Key, key, StringComparison.OrdinalIgnoreCase) ? this : null; }

        public void ResetSize() { Size = Size.Empty; Changed(); }
    }

    public class DockableControlPane : DockablePaneBase
    {
        private Control control;
        internal DockableWindow window;

        public DockableControlPane() { }
        /// <summary>
        /// This constructor ignores every argument, so the pane starts with no key, control or
        /// place. Infragistics instead takes the pane's id and its docked and floating positions
        /// from them.
        /// </summary>
        public DockableControlPane(Guid id, Guid floatingParentId, int floatingIndex, Guid dockedParentId, int dockedIndex) { }
        public DockableControlPane(string key, string text, Control control) { Key = key; Text = text; Control = control; }

        public Control Control
        {
            get { return control; }
            set
            {
                control = value;
                if (value != null && string.IsNullOrEmpty(Key)) Key = value.Name;
                Changed();
            }
        }

        public Rectangle OriginalControlBounds { get; set; }
        public Icon MdiChildIcon { get; set; }
        /// <summary>
        /// TextTab and both tooltips are stored only: a tab shows Text or Key and no tooltip
        /// appears, unlike Infragistics, which uses them for tab text and tooltips.
        /// </summary>
        public string TextTab { get; set; }
        public string ToolTipCaption { get; set; }
        public string ToolTipTab { get; set; }
        /// <summary>
        /// Pinned is stored only, and a pane never unpins or slides out, unlike Infragistics, where
        /// an unpinned pane collapses to a tab on the edge of its area.
        /// </summary>
        public bool Pinned { get; set; } = true;

        internal override IEnumerable<DockableControlPane> Leaves() { yield return this; }

        /// <summary>Opens the pane and its parents.</summary>
        public void Show()
        {
            bool wasVisible = IsVisible && IsPlaced;
            for (DockablePaneBase p = this; p != null; p = p.parent) p.Closed = false;
            var m = Manager;
            if (m == null) return;
            if (!IsPlaced) { Dock(DockedSide.Right); return; }
            // A closed pane's control left its window: it waits in the host, as a new pane's does, so the pane's handlers find the form.
            if (control != null && control.Parent == null && m.HostControl != null) { control.Visible = false; m.HostControl.Controls.Add(control); }
            m.Changed();
            if (!wasVisible) m.OnPaneDisplayed(this);
        }

        public void Close()
        {
            bool wasVisible = IsVisible;
            Closed = true;
            if (wasVisible && Manager != null) Manager.OnPaneHidden(this);
        }

        public void Activate()
        {
            Show();
            var m = Manager;
            if (m == null) return;
            m.ActivePane = this;
            // Its tab is chosen in each tab group on its way, also when the groups are shown later (after EndUpdate).
            for (DockablePaneBase p = this; p.parent != null; p = p.parent) ((DockableGroupPane)p.parent).selectedTab = p;
            if (window != null)
            {
                var page = window.Parent as TabPage;
                if (page != null && page.Parent is TabControl) ((TabControl)page.Parent).SelectedTab = page;
            }
            if (control != null && control.CanFocus) control.Focus();
        }

        internal bool IsPlaced { get { var p = parent; while (p != null && !(p is DockAreaPane)) p = p.parent; return p != null && p.manager != null; } }

        /// <summary>Moves the pane into the first area of that side, making one when there is none.</summary>
        public void Dock(DockedSide side)
        {
            var m = Manager;
            if (m == null) return;
            var loc = side == DockedSide.Left ? DockedLocation.DockedLeft : side == DockedSide.Top ? DockedLocation.DockedTop
                    : side == DockedSide.Bottom ? DockedLocation.DockedBottom : DockedLocation.DockedRight;
            var area = m.DockAreas.list.FirstOrDefault(a => a.DockedLocation == loc);
            if (area == null) { area = new DockAreaPane(loc); m.DockAreas.Add(area); }
            area.Closed = false;
            area.Panes.Add(this);
        }
    }

    public class DockableGroupPane : DockablePaneBase
    {
        public DockableGroupPane() { Panes = new DockablePanesCollection(this); }
        public DockableGroupPane(string key) : this() { Key = key; }

        public DockablePanesCollection Panes { get; private set; }
        public ChildPaneStyle ChildPaneStyle { get; set; }
        internal DockablePaneBase selectedTab;

        internal override IEnumerable<DockableControlPane> Leaves() { return Panes.list.SelectMany(p => p.Leaves()); }
        internal override DockablePaneBase Find(string key) { return base.Find(key) ?? Panes.list.Select(p => p.Find(key)).FirstOrDefault(p => p != null); }
    }

    public class DockAreaPane : DockableGroupPane
    {
        public DockAreaPane() { }
        public DockAreaPane(DockedLocation location) { DockedLocation = location; }
        /// <summary>
        /// The id is ignored in this stub, unlike Infragistics, which gives the area that id.
        /// </summary>
        public DockAreaPane(DockedLocation location, Guid id) { DockedLocation = location; }
        public DockAreaPane(DockedLocation location, string key) { DockedLocation = location; Key = key; }

        public DockedLocation DockedLocation { get; set; }
        public Guid DockedBefore { get; set; }
        public Size UnfilledSize { get; set; }
        /// <summary>
        /// DockedBefore, UnfilledSize and FloatingLocation are not read by the stub's manager, and
        /// no area floats here. Infragistics shows a floating area in its own window at
        /// FloatingLocation.
        /// </summary>
        public Point FloatingLocation { get; set; }
    }

    public class DockablePanesCollection : IEnumerable
    {
        internal readonly List<DockablePaneBase> list = new List<DockablePaneBase>();
        private readonly DockableGroupPane owner;
        internal DockablePanesCollection(DockableGroupPane owner) { this.owner = owner; }

        public int Count { get { return list.Count; } }
        public DockablePaneBase this[int index] { get { return list[index]; } }

        /// <summary>Adds the pane, taking it out of the group that held it before.</summary>
        public void Add(DockablePaneBase pane)
        {
            var cp = pane as DockableControlPane;
            bool wasShown = cp != null && cp.IsPlaced && cp.IsVisible;
            var old = pane.parent as DockableGroupPane;
            if (old != null) old.Panes.list.Remove(pane);
            pane.parent = owner;
            list.Add(pane);
            var m = owner.Manager;
            if (m != null) { m.Register(pane); m.Changed(); }
            // A control pane that comes into an open area is displayed.
            if (m != null && cp != null && !wasShown && cp.IsPlaced && cp.IsVisible) m.OnPaneDisplayed(cp);
        }

        public void AddRange(DockablePaneBase[] panes) { foreach (var p in panes) Add(p); }
        public void Remove(DockablePaneBase pane) { list.Remove(pane); pane.parent = null; owner.Changed(); }
        public IEnumerator GetEnumerator() { return list.ToArray().GetEnumerator(); }
    }

    public class DockAreasCollection : IEnumerable
    {
        internal readonly List<DockAreaPane> list = new List<DockAreaPane>();
        private readonly UltraDockManager manager;
        internal DockAreasCollection(UltraDockManager manager) { this.manager = manager; }

        public int Count { get { return list.Count; } }
        public DockAreaPane this[int index] { get { return list[index]; } }
        public DockAreaPane this[string key] { get { return list.First(a => string.Equals(a.Key, key, StringComparison.OrdinalIgnoreCase)); } }
        public bool Exists(string key) { return list.Exists(a => string.Equals(a.Key, key, StringComparison.OrdinalIgnoreCase)); }

        public DockAreaPane Add(DockAreaPane area)
        {
            area.manager = manager;
            list.Add(area);
            manager.Register(area);
            manager.Changed();
            return area;
        }

        public DockAreaPane Add(DockedLocation location, string key) { return Add(new DockAreaPane(location, key)); }
        public void AddRange(DockAreaPane[] areas) { foreach (var a in areas) Add(a); }
        public void Clear() { foreach (var a in list) a.manager = null; list.Clear(); manager.Changed(); }
        public IEnumerator GetEnumerator() { return list.ToArray().GetEnumerator(); }
    }

    public class DockableControlPaneEnumerator : IEnumerator
    {
        private readonly IEnumerator inner;
        internal DockableControlPaneEnumerator(IEnumerator inner) { this.inner = inner; }
        public DockableControlPane Current { get { return (DockableControlPane)inner.Current; } }
        object IEnumerator.Current { get { return inner.Current; } }
        public bool MoveNext() { return inner.MoveNext(); }
        public void Reset() { inner.Reset(); }
    }

    /// <summary>Every control pane of the manager, placed or not.</summary>
    public class DockableControlPanesCollection : IEnumerable
    {
        internal readonly List<DockableControlPane> list = new List<DockableControlPane>();
        private readonly UltraDockManager manager;
        internal DockableControlPanesCollection(UltraDockManager manager) { this.manager = manager; }

        public int Count { get { return list.Count; } }
        public DockableControlPane this[int index] { get { return list[index]; } }
        public DockableControlPane this[string key] { get { return list.First(p => string.Equals(p.Key, key, StringComparison.OrdinalIgnoreCase)); } }
        public DockableControlPane this[Control control] { get { return list.FirstOrDefault(p => p.Control == control); } }
        public bool Exists(string key) { return list.Exists(p => string.Equals(p.Key, key, StringComparison.OrdinalIgnoreCase)); }

        public DockableControlPane Add(string key, Control control) { return Add(new DockableControlPane(key, key, control)); }
        public DockableControlPane Add(Control control) { return Add(new DockableControlPane(control.Name, control.Text, control)); }

        public DockableControlPane Add(DockableControlPane pane)
        {
            pane.manager = manager;
            manager.Register(pane);
            manager.Changed();
            return pane;
        }

        public void Clear()
        {
            foreach (var p in list.ToArray())
            {
                var g = p.parent as DockableGroupPane;
                if (g != null) g.Panes.list.Remove(p);
                p.parent = null;
                p.manager = null;
            }
            list.Clear();
            manager.Changed();
        }

        public DockableControlPaneEnumerator GetEnumerator() { return new DockableControlPaneEnumerator(list.ToArray().GetEnumerator()); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }
}
