// Stand-in for Infragistics.Win.UltraWinDock.UltraDockManager (Infragistics, not served by any registry), written from the project's calls.
// The manager keeps areas, groups and control panes as a model and shows the open ones on the host:
// each area is a docked WindowDockingArea with a Splitter, groups are split with splitters or shown as
// tabs, and each control pane sits in a DockableWindow under a caption bar with a close button.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;

namespace Infragistics.Win.UltraWinDock
{
    public class UltraDockManager : Component, ISupportInitialize
    {
        // Set by callers through reflection to silence the warning about non-STA threads.
#pragma warning disable 0414
        private bool STAThreadWarningSuspended;
#pragma warning restore 0414

        private readonly List<Control> shown = new List<Control>();
        private Control host;
        private bool initializing, dirty;
        private int updateCount;
        private EventHandler fillShare;

        public UltraDockManager()
        {
            ControlPanes = new DockableControlPanesCollection(this);
            DockAreas = new DockAreasCollection(this);
            DefaultPaneSettings = new DockablePaneSettings();
            DefaultGroupSettings = new DockableGroupSettings();
            ShowCloseButton = true;
        }

        public UltraDockManager(IContainer container) : this()
        {
            if (container != null) container.Add(this);
        }

        public event InitializePaneEventHandler InitializePane;
        public event PaneHiddenEventHandler PaneHidden;
        public event PaneDisplayedEventHandler PaneDisplayed;
        public event CancelablePaneButtonEventHandler BeforePaneButtonClick;

        public DockableControlPanesCollection ControlPanes { get; private set; }
        public DockAreasCollection DockAreas { get; private set; }
        public DockablePaneSettings DefaultPaneSettings { get; private set; }
        public DockableGroupSettings DefaultGroupSettings { get; private set; }
        /// <summary>
        /// DragWindowStyle is stored only: panes cannot be dragged to another edge or floated in
        /// this stub. In Infragistics the user drags panes, and this style sets how the drag is
        /// shown.
        /// </summary>
        public DragWindowStyle DragWindowStyle { get; set; }
        /// <summary>
        /// Of these flags only ShowCloseButton is read. The stub draws no pin, maximize, minimize
        /// or menu buttons and no floating windows, unlike Infragistics, which shows them as these
        /// flags and the pane settings allow.
        /// </summary>
        public bool CompressUnpinnedTabs { get; set; }
        public bool ShowCloseButton { get; set; }
        public bool ShowDisabledButtons { get; set; }
        public bool ShowFloatingWindows { get; set; }
        public bool ShowPinButton { get; set; }
        public DockAreaLayoutStyle LayoutStyle { get; set; }
        /// <summary>
        /// ImageTransparentColor and WindowStyle are stored only, and captions use system colours
        /// on plain WinForms controls, unlike Infragistics, which draws the panes in the chosen
        /// style.
        /// </summary>
        public Color ImageTransparentColor { get; set; }
        public WindowStyle WindowStyle { get; set; }
        public DockableControlPane ActivePane { get; internal set; }

        public Control HostControl
        {
            get { return host; }
            set
            {
                if (host != null) host.VisibleChanged -= HostVisibleChanged;
                host = value;
                if (host != null) host.VisibleChanged += HostVisibleChanged;
                Changed();
            }
        }

        public void BeginInit() { initializing = true; }

        public void EndInit()
        {
            initializing = false;
            foreach (var p in ControlPanes.list.ToArray()) OnInitializePane(p);
            Changed();
        }

        public void BeginUpdate() { updateCount++; }

        public void EndUpdate()
        {
            if (updateCount > 0) updateCount--;
            if (updateCount == 0 && dirty) Changed();
        }

        public void SuspendLayout() { BeginUpdate(); }
        public void ResumeLayout() { EndUpdate(); }
        public void ResumeLayout(bool performLayout) { EndUpdate(); }

        /// <summary>Takes a pane and its children into ControlPanes.</summary>
        internal void Register(DockablePaneBase pane)
        {
            var leaves = pane.Leaves().ToList();
            foreach (var leaf in leaves)
            {
                if (ControlPanes.list.Contains(leaf)) continue;
                leaf.manager = this;
                ControlPanes.list.Add(leaf);
                if (!initializing) OnInitializePane(leaf);
            }
        }

        public DockableControlPane PaneFromControl(Control control)
        {
            return ControlPanes.list.FirstOrDefault(p => p.Control == control);
        }

        public DockablePaneBase PaneFromKey(string key)
        {
            foreach (var a in DockAreas.list)
            {
                var p = a.Find(key);
                if (p != null) return p;
            }
            return ControlPanes.list.FirstOrDefault(p => string.Equals(p.Key, key, StringComparison.OrdinalIgnoreCase));
        }

        #region Events

        private void OnInitializePane(DockablePaneBase p)
        {
            if (InitializePane != null) InitializePane(this, new InitializePaneEventArgs(p, false));
        }

        internal void OnPaneHidden(DockableControlPane p)
        {
            if (ActivePane == p) ActivePane = null;
            if (PaneHidden != null) PaneHidden(this, new PaneHiddenEventArgs(p));
        }

        internal void OnPaneDisplayed(DockableControlPane p)
        {
            if (PaneDisplayed != null) PaneDisplayed(this, new PaneDisplayedEventArgs(p));
        }

        private void CloseClicked(DockableControlPane p)
        {
            var e = new CancelablePaneButtonEventArgs(p, PaneButton.Close);
            if (BeforePaneButtonClick != null) BeforePaneButtonClick(this, e);
            if (!e.Cancel) p.Close();
        }

        #endregion

        #region Showing the panes

        internal void Changed()
        {
            dirty = true;
            if (initializing || updateCount > 0 || host == null) return;
            Relayout();
        }

        private static DockStyle DockOf(DockedLocation l)
        {
            switch (l)
            {
                case DockedLocation.DockedLeft: return DockStyle.Left;
                case DockedLocation.DockedTop: return DockStyle.Top;
                case DockedLocation.DockedBottom: return DockStyle.Bottom;
                // A floating area falls to this case and is docked right, unlike Infragistics,
                // which shows it in a separate floating window.
                default: return DockStyle.Right;
            }
        }

        private static bool Sideways(DockedLocation l) { return l == DockedLocation.DockedLeft || l == DockedLocation.DockedRight; }

        /// <summary>The width of a size for an area docked left or right, else its height.</summary>
        private static int Extent(DockedLocation l, Size size) { return Sideways(l) ? size.Width : size.Height; }

        private static bool HasOpenLeaf(DockablePaneBase p)
        {
            return !p.Closed && (p is DockableControlPane ? ((DockableControlPane)p).Control != null : ((DockableGroupPane)p).Panes.list.Any(HasOpenLeaf));
        }

        /// <summary>Replaces the shown areas by new ones made from the model.</summary>
        private void Relayout()
        {
            dirty = false;
            host.SuspendLayout();
            try
            {
                foreach (var p in ControlPanes.list)
                {
                    var c = p.Control;
                    if (c != null && c.Parent is DockableWindow) c.Parent.Controls.Remove(c);
                    p.window = null;
                }
                foreach (var c in shown) { c.Parent = null; c.Dispose(); }
                shown.Clear();
                foreach (Control c in host.Controls)
                    if (c is WindowDockingArea && ((WindowDockingArea)c).Owner == this) c.Visible = false;

                var areas = DockAreas.list.Where(a => !a.Closed && a.Panes.list.Any(HasOpenLeaf)).ToList();
                // A pane's control that waits in the host stays hidden, also one of a pane closed before it was shown (frmData's placeholder panel).
                foreach (var p in ControlPanes.list) if (p.Control != null && p.Control.Parent == host) p.Control.Visible = false;
                // FillContainer: the last area fills the host, the others take their part of it in the ratio of the areas' sizes;
                // a control of the host's own that fills it (ImportFiles' files grid) keeps the room the areas leave.
                bool fillLast = LayoutStyle == DockAreaLayoutStyle.FillContainer && !host.Controls.Cast<Control>().Any(c => c.Dock == DockStyle.Fill && !(c is WindowDockingArea) && PaneFromControl(c) == null);
                var placed = new List<WindowDockingArea>();
                if (fillShare != null) host.Resize -= fillShare;
                fillShare = (s, e) =>
                {
                    int sum = areas.Sum(a => Extent(a.DockedLocation, a.Size)), room = Extent(areas.Last().DockedLocation, host.ClientSize);
                    for (int i = 0; i < placed.Count - 1; i++)
                        if (Sideways(areas[i].DockedLocation)) placed[i].Width = room * areas[i].Size.Width / sum; else placed[i].Height = room * areas[i].Size.Height / sum;
                };
                foreach (var area in areas)
                {
                    var dock = fillLast && area == areas.Last() ? DockStyle.Fill : DockOf(area.DockedLocation);
                    var wda = new WindowDockingArea { Owner = this, Dock = dock };
                    bool vertical = dock == DockStyle.Left || dock == DockStyle.Right;
                    if (vertical) wda.Width = area.Size.Width > 0 ? area.Size.Width : 250;
                    else wda.Height = area.Size.Height > 0 ? area.Size.Height : 200;
                    Fill(wda, area);
                    host.Controls.Add(wda);
                    shown.Add(wda);
                    placed.Add(wda);
                    var fills = host.Controls.Cast<Control>().Where(c => c.Dock == DockStyle.Fill).ToList();
                    host.Controls.SetChildIndex(wda, 0);
                    if (dock != DockStyle.Fill)
                    {
                        var splitter = new Splitter { Dock = dock };
                        host.Controls.Add(splitter);
                        shown.Add(splitter);
                        host.Controls.SetChildIndex(splitter, 0);
                        splitter.SplitterMoved += (s, e) =>
                        {
                            for (int i = 0; i < placed.Count; i++)
                                if (fillLast || placed[i] == wda)
                                    areas[i].Size = Sideways(areas[i].DockedLocation) ? new Size(placed[i].Width, areas[i].Size.Height) : new Size(areas[i].Size.Width, placed[i].Height);
                        };
                    }
                    foreach (var f in fills) host.Controls.SetChildIndex(f, 0);
                }
                if (fillLast && placed.Count > 1 && areas.Sum(a => Extent(a.DockedLocation, a.Size)) > 0) { host.Resize += fillShare; fillShare(null, null); }
                RaiseUndocked();
            }
            finally
            {
                host.ResumeLayout(true);
            }
        }

        /// <summary>Undocked controls (anchored buttons) stay in front of the docked areas.</summary>
        private void RaiseUndocked()
        {
            var free = host.Controls.Cast<Control>().Where(c => c.Dock == DockStyle.None).ToList();
            for (int i = free.Count - 1; i >= 0; i--) free[i].BringToFront();
        }

        /// <summary>Under Mono the windows shown first may stack above the undocked controls: they are raised again once shown.</summary>
        private void HostVisibleChanged(object sender, EventArgs e)
        {
            if (host.Visible && host.IsHandleCreated) host.BeginInvoke((MethodInvoker)delegate { if (!host.IsDisposed) RaiseUndocked(); });
        }

        /// <summary>Shows the group's open panes in the parent: one fills it, a tab group makes tabs (the chosen tab stays), else they are split.</summary>
        private void Fill(Control parent, DockableGroupPane group)
        {
            var panes = group.Panes.list.Where(HasOpenLeaf).ToList();
            var style = group.ChildPaneStyle;
            if (panes.Count == 1) { var c = PaneControl(panes[0]); c.Dock = DockStyle.Fill; parent.Controls.Add(c); return; }
            if (style == ChildPaneStyle.TabGroup)
            {
                var tabs = new TabControl { Dock = DockStyle.Fill };
                foreach (var p in panes)
                {
                    var page = new TabPage(string.IsNullOrEmpty(p.Text) ? p.Key : p.Text);
                    var c = PaneControl(p);
                    c.Dock = DockStyle.Fill;
                    page.Controls.Add(c);
                    tabs.TabPages.Add(page);
                }
                tabs.SelectedIndex = Math.Max(0, panes.IndexOf(group.selectedTab));
                tabs.SelectedIndexChanged += (s, e) => { if (tabs.SelectedIndex >= 0) group.selectedTab = panes[tabs.SelectedIndex]; };
                parent.Controls.Add(tabs);
                return;
            }
            bool sideBySide = style != ChildPaneStyle.VerticalSplit;
            var order = new List<Control>();
            for (int i = 0; i < panes.Count; i++)
            {
                var c = PaneControl(panes[i]);
                if (i == panes.Count - 1) { c.Dock = DockStyle.Fill; order.Add(c); break; }
                c.Dock = sideBySide ? DockStyle.Left : DockStyle.Top;
                var size = panes[i].Size;
                if (sideBySide) c.Width = size.Width > 0 ? size.Width : Math.Max(50, parent.Width / panes.Count);
                else c.Height = size.Height > 0 ? size.Height : Math.Max(50, parent.Height / panes.Count);
                order.Add(c);
                order.Add(new Splitter { Dock = c.Dock });
            }
            for (int i = order.Count - 1; i >= 0; i--) parent.Controls.Add(order[i]);
            // Split panes share the parent in the ratio of their sizes (a pane without one takes the mean), so the last keeps its part;
            // a moved splitter writes the new sizes back.
            EventHandler share = (s, e) =>
            {
                var sizes = panes.Select(p => sideBySide ? p.Size.Width : p.Size.Height).ToList();
                int mean = sizes.Any(x => x > 0) ? (int)sizes.Where(x => x > 0).Average() : 1;
                var weights = sizes.Select(x => x > 0 ? x : mean).ToList();
                int room = (sideBySide ? parent.Width : parent.Height) - order.OfType<Splitter>().Sum(x => sideBySide ? x.Width : x.Height);
                for (int i = 0; i < panes.Count - 1; i++)
                {
                    int part = Math.Max(0, room * weights[i] / weights.Sum());
                    if (sideBySide) order[2 * i].Width = part; else order[2 * i].Height = part;
                }
            };
            parent.Resize += share;
            share(null, null);
            foreach (var sp in order.OfType<Splitter>())
                sp.SplitterMoved += (s, e) =>
                {
                    for (int i = 0; i < panes.Count; i++)
                        panes[i].Size = sideBySide ? new Size(order[2 * i].Width, panes[i].Size.Height) : new Size(panes[i].Size.Width, order[2 * i].Height);
                };
        }

        private Control PaneControl(DockablePaneBase pane)
        {
            var g = pane as DockableGroupPane;
            if (g != null)
            {
                var panel = new Panel();
                Fill(panel, g);
                return panel;
            }
            var cp = (DockableControlPane)pane;
            var w = new DockableWindow { Owner = this };
            cp.window = w;
            w.Enter += (s, e) => ActivePane = cp; // the pane the user works in is the active one
            cp.Control.Dock = DockStyle.Fill;
            cp.Control.Visible = true;
            w.Controls.Add(cp.Control);
            var caption = new Panel { Dock = DockStyle.Top, Height = 20, BackColor = SystemColors.ActiveCaption };
            w.Caption = new Label { Text = cp.Text ?? cp.Key, Dock = DockStyle.Fill, ForeColor = SystemColors.ActiveCaptionText, TextAlign = ContentAlignment.MiddleLeft };
            caption.Controls.Add(w.Caption);
            var allowClose = cp.Settings.AllowClose != DefaultableBoolean.Default ? cp.Settings.AllowClose : DefaultPaneSettings.AllowClose;
            // Only a close button is made, so BeforePaneButtonClick is raised for Close alone,
            // unlike Infragistics, which raises it for its other caption buttons too.
            if (ShowCloseButton && allowClose != DefaultableBoolean.False)
            {
                var close = new Button { Text = "x", Dock = DockStyle.Right, Width = 20, FlatStyle = FlatStyle.Flat };
                close.Click += (s, e) => CloseClicked(cp);
                caption.Controls.Add(close);
            }
            w.Controls.Add(caption);
            return w;
        }

        #endregion

        #region Layout files

        /// <summary>
        /// The file holds the stub's own DockLayout elements. A layout saved by Infragistics'
        /// SaveAsXML is in another format, which LoadFromXML here ignores.
        /// </summary>
        public void SaveAsXML(string fileName) { Layout().Save(fileName); }
        public void SaveAsXML(Stream stream) { Layout().Save(stream); }

        private XElement Layout()
        {
            return new XElement("DockLayout", DockAreas.list.Select(Node), ControlPanes.list.Where(p => !p.IsPlaced).Select(Node));
        }

        /// <summary>A pane with its state and size: an area also with its side, a group with its style and children.</summary>
        private static XElement Node(DockablePaneBase p)
        {
            var g = p as DockableGroupPane;
            var e = new XElement(p is DockAreaPane ? "Area" : g != null ? "Group" : "Pane", new XAttribute("key", p.Key ?? ""),
                new XAttribute("closed", p.Closed), new XAttribute("width", p.Size.Width), new XAttribute("height", p.Size.Height));
            if (p is DockAreaPane) e.Add(new XAttribute("location", ((DockAreaPane)p).DockedLocation));
            if (g != null) e.Add(new XAttribute("style", g.ChildPaneStyle), g.Panes.list.Select(Node));
            else e.Add(new XAttribute("text", p.Text ?? ""));
            return e;
        }

        /// <summary>
        /// Restores the areas, groups and panes saved by SaveAsXML: a pane that does not exist yet is made and initialized,
        /// an open one is displayed. A file without sides sets open/closed states and area sizes only; other files are ignored.
        /// </summary>
        public void LoadFromXML(string fileName)
        {
            try
            {
                var root = XElement.Load(fileName);
                if (root.Name != "DockLayout") return;
                BeginUpdate();
                try
                {
                    bool tree = root.Elements("Area").Any(e => e.Attribute("location") != null);
                    if (tree) DockAreas.Clear();
                    foreach (var e in root.Elements("Area"))
                    {
                        var a = tree ? new DockAreaPane((DockedLocation)Enum.Parse(typeof(DockedLocation), (string)e.Attribute("location")), (string)e.Attribute("key"))
                                     : DockAreas.list.FirstOrDefault(x => !string.IsNullOrEmpty(x.Key) && x.Key == (string)e.Attribute("key"));
                        if (a == null) continue;
                        Restore(a, e);
                        if (tree) { DockAreas.Add(a); RestoreChildren(a, e); }
                    }
                    foreach (var e in root.Elements("Pane"))
                    {
                        var p = ControlPanes.list.FirstOrDefault(x => !string.IsNullOrEmpty(x.Key) && x.Key == (string)e.Attribute("key"));
                        if (p != null) p.Closed = (bool)e.Attribute("closed");
                    }
                }
                finally { EndUpdate(); }
            }
            catch (Exception) { }
        }

        private static void Restore(DockablePaneBase p, XElement e)
        {
            p.Closed = (bool)e.Attribute("closed");
            p.Size = new Size((int)e.Attribute("width"), (int)e.Attribute("height"));
            var g = p as DockableGroupPane;
            if (g != null && e.Attribute("style") != null) g.ChildPaneStyle = (ChildPaneStyle)Enum.Parse(typeof(ChildPaneStyle), (string)e.Attribute("style"));
        }

        private void RestoreChildren(DockableGroupPane g, XElement e)
        {
            foreach (var c in e.Elements())
            {
                string key = (string)c.Attribute("key");
                DockablePaneBase p = c.Name == "Group" ? new DockableGroupPane(key)
                    : (DockablePaneBase)ControlPanes.list.FirstOrDefault(x => x.Key == key) ?? new DockableControlPane(key, (string)c.Attribute("text"), null);
                Restore(p, c);
                g.Panes.Add(p);
                if (p is DockableGroupPane) RestoreChildren((DockableGroupPane)p, c);
            }
        }

        public void LoadFromXML(Stream stream)
        {
            string tmp = Path.GetTempFileName();
            try
            {
                using (var f = File.Create(tmp)) stream.CopyTo(f);
                LoadFromXML(tmp);
            }
            finally { File.Delete(tmp); }
        }

        #endregion
    }
}
