// Stand-in for Infragistics.Win.UltraWinToolbars.UltraToolbarsManager (Infragistics, not served by any registry), written from the project's calls.
// The manager keeps the tools, toolbars and ribbon as a model and shows them with WinForms strips on
// its container: main menu bars and the ribbon (tabs as menus, groups split by separators) as a
// MenuStrip, the other toolbars as ToolStrips in the dock area of their edge, popups as context menus.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>
    /// This stub has only this one switch, while the library's event manager can also turn single
    /// events or groups of events on and off. Here it stops ToolClick, ToolValueChanged and
    /// BeforeToolDropdown. BeforeShortcutKeyProcessed and AfterCustomizeDialogClosed are still
    /// raised.
    /// </summary>
    public class ToolbarsEventManager
    {
        public bool AllEventsEnabled { get; set; } = true;
    }

    public class UltraToolbarsManager : Component, ISupportInitialize
    {
        private static readonly List<UltraToolbarsManager> managers = new List<UltraToolbarsManager>();

        internal readonly List<UltraToolbarsDockArea> dockAreas = new List<UltraToolbarsDockArea>();
        private readonly List<Control> shown = new List<Control>();
        private readonly Dictionary<Control, ContextMenuStrip> contextMenus = new Dictionary<Control, ContextMenuStrip>();
        private Control container;
        private Form keyForm;
        private ContextMenuStrip popup;
        private bool initializing, dirty = true, built, pending, building;
        private int updateCount;
        private UltraToolbarsManager activeChild;
        private bool activeChildSet;
        private string restorePoint;

        public UltraToolbarsManager()
        {
            Tools = new RootToolsCollection(this);
            Toolbars = new ToolbarsCollection(this);
            Ribbon = new Ribbon(this);
            ToolbarSettings = new ToolbarSettings();
            EventManager = new ToolbarsEventManager();
            OptionSets = new OptionSetsCollection(this);
            Enabled = true;
            lock (managers) managers.Add(this);
        }

        public UltraToolbarsManager(IContainer container) : this()
        {
            if (container != null) container.Add(this);
        }

        public event ToolClickEventHandler ToolClick;
        public event ToolEventHandler ToolValueChanged;
        public event BeforeToolDropdownEventHandler BeforeToolDropdown;
        public event BeforeShortcutKeyProcessedEventHandler BeforeShortcutKeyProcessed;
        public event EventHandler AfterCustomizeDialogClosed;

        public RootToolsCollection Tools { get; private set; }
        public ToolbarsCollection Toolbars { get; private set; }
        public Ribbon Ribbon { get; private set; }
        public ToolbarSettings ToolbarSettings { get; private set; }
        public ToolbarsEventManager EventManager { get; private set; }
        public OptionSetsCollection OptionSets { get; private set; }
        /// <summary>
        /// This stub stores these settings up to ShowShortcutsInToolTips but reads only
        /// MdiMergeable and Enabled among them. Style, image sizes, large-image options, the
        /// transparent colour, customisation options, the quick-customize button and the full-menus
        /// delay change nothing on screen, unlike the library.
        /// </summary>
        public int DesignerFlags { get; set; }
        public Type DockWithinContainerBaseType { get; set; }
        public bool MdiMergeable { get; set; }
        public bool Office2007UICompatibility { get; set; }
        public int ShowFullMenusDelay { get; set; }
        public Size ImageSizeSmall { get; set; }
        public Size ImageSizeLarge { get; set; }
        public bool UseLargeImagesOnMenu { get; set; }
        public bool UseLargeImagesOnToolbar { get; set; }
        public string SettingsKey { get; set; }
        public bool Enabled { get; set; }
        public RuntimeCustomizationOptions RuntimeCustomizationOptions { get; set; }
        public bool ShowQuickCustomizeButton { get; set; }
        public ToolbarStyle Style { get; set; }
        public Color ImageTransparentColor { get; set; }
        public bool ShowShortcutsInToolTips { get; set; }
        public bool HasRestorePoint { get { return restorePoint != null; } }

        public Control DockWithinContainer
        {
            get { return container; }
            set
            {
                if (container == value) return;
                if (container != null) Unhook(container);
                container = value;
                if (container != null) Hook(container);
            }
        }

        #region Container and MDI

        private void Hook(Control c)
        {
            var f = c as Form;
            var uc = c as UserControl;
            if (f != null) { f.Load += ContainerLoad; f.MdiChildActivate += MdiChildActivate; f.FormClosed += ContainerClosed; }
            else if (uc != null) uc.Load += ContainerLoad;
            else c.HandleCreated += ContainerLoad;
        }

        private void Unhook(Control c)
        {
            var f = c as Form;
            var uc = c as UserControl;
            if (f != null) { f.Load -= ContainerLoad; f.MdiChildActivate -= MdiChildActivate; f.FormClosed -= ContainerClosed; }
            else if (uc != null) uc.Load -= ContainerLoad;
            else c.HandleCreated -= ContainerLoad;
        }

        private void ContainerLoad(object sender, EventArgs e) { Rebuild(); }

        /// <summary>Mono raises no MdiChildActivate when the last MDI child closes: its merged tools leave the parent's menu.</summary>
        private void ContainerClosed(object sender, FormClosedEventArgs e) { var p = MdiParentManager; if (p != null) p.Changed(); }

        private void MdiChildActivate(object sender, EventArgs e) { activeChildSet = false; Changed(); }

        /// <summary>An MDI child's hidden ribbon is merged into its parent's ribbon: the parent's menu shows its tabs.</summary>
        private bool MergesIntoParent
        {
            get { var p = MdiParentManager; return !Ribbon.Visible && MdiMergeable && p != null && p.Ribbon.Visible; }
        }

        private static UltraToolbarsManager ManagerOf(Control c)
        {
            if (c == null) return null;
            lock (managers) return managers.FirstOrDefault(m => m.container == c);
        }

        /// <summary>The manager of the MDI parent of this manager's form.</summary>
        public UltraToolbarsManager MdiParentManager
        {
            get
            {
                var f = container as Form;
                return f == null ? null : ManagerOf(f.MdiParent);
            }
        }

        /// <summary>The manager of the active MDI child of this manager's form.</summary>
        public UltraToolbarsManager ActiveMdiChildManager
        {
            get
            {
                if (activeChildSet) return activeChild;
                var f = container as Form;
                return f == null || !f.IsMdiContainer ? null : ManagerOf(f.ActiveMdiChild);
            }
        }

        public void InternalSetActiveMdiChildManager(UltraToolbarsManager manager, bool refresh)
        {
            activeChild = manager;
            activeChildSet = true;
            if (refresh) RefreshMerge();
        }

        /// <summary>Shows the model again; WinForms merges an MDI child's menu into its parent's.</summary>
        public void RefreshMerge()
        {
            if (built) Rebuild();
        }

        #endregion

        #region Init / update

        public void BeginInit() { initializing = true; }

        public void EndInit()
        {
            initializing = false;
            Changed();
        }

        public void BeginUpdate() { updateCount++; }

        public void EndUpdate()
        {
            if (updateCount > 0) updateCount--;
            if (updateCount == 0 && dirty) Changed();
        }

        /// <summary>Marks the shown strips stale; once the container has loaded they are rebuilt soon after.</summary>
        internal void Changed()
        {
            dirty = true;
            if (initializing || updateCount > 0 || building || !built || container == null) return;
            if (!container.IsHandleCreated) { Rebuild(); return; }
            if (pending) return;
            pending = true;
            container.BeginInvoke((MethodInvoker)delegate { pending = false; if (dirty) Rebuild(); });
        }

        public void CreateRestorePoint() { restorePoint = LayoutXml().ToString(); }

        /// <summary>The stand-in has no customize dialog; the layout stays as it is.</summary>
        public void Customize()
        {
            // The event is raised at once, even when AllEventsEnabled is false. The library raises
            // it only after the user closes its customize dialog.
            if (AfterCustomizeDialogClosed != null) AfterCustomizeDialogClosed(this, EventArgs.Empty);
        }

        #endregion

        #region Events

        internal void OnToolClick(ToolClickEventArgs e)
        {
            if (!Enabled || !EventManager.AllEventsEnabled) return;
            if (ToolClick != null) ToolClick(this, e);
        }

        internal void OnToolValueChanged(ToolEventArgs e)
        {
            if (EventManager.AllEventsEnabled && ToolValueChanged != null) ToolValueChanged(this, e);
        }

        internal void OnBeforeToolDropdown(BeforeToolDropdownEventArgs e)
        {
            if (EventManager.AllEventsEnabled && BeforeToolDropdown != null) BeforeToolDropdown(this, e);
        }

        private void KeyFormKeyDown(object sender, KeyEventArgs e)
        {
            if (e.Handled || e.KeyData == Keys.None || !Enabled) return;
            var f = container == null ? null : container.FindForm();
            if (f == null || (container != f && !container.ContainsFocus)) return;
            foreach (ToolBase t in Tools)
            {
                if (t.ShortcutResolved == Shortcut.None || (Keys)t.ShortcutResolved != e.KeyData) continue;
                if (!t.SharedProps.Visible || !t.SharedProps.Enabled) continue;
                var be = new BeforeShortcutKeyProcessedEventArgs(t);
                if (BeforeShortcutKeyProcessed != null) BeforeShortcutKeyProcessed(this, be);
                if (be.Cancel) return;
                var st = t as StateButtonTool;
                if (st != null) st.Checked = !st.Checked;
                OnToolClick(new ToolClickEventArgs(t, null));
                e.Handled = true;
                e.SuppressKeyPress = true;
                return;
            }
        }

        #endregion

        #region Building the strips

        internal IEnumerable<ToolsCollection> AllToolsCollections()
        {
            foreach (ToolBase t in Tools)
            {
                var p = t as PopupMenuTool;
                if (p != null) yield return p.Tools;
            }
            foreach (UltraToolbar tb in Toolbars) yield return tb.Tools;
            foreach (RibbonTab tab in Ribbon.Tabs)
                foreach (RibbonGroup g in tab.Groups) yield return g.Tools;
            yield return Ribbon.QuickAccessToolbar.Tools;
            yield return Ribbon.ApplicationMenu.ToolAreaLeft.Tools;
            yield return Ribbon.ApplicationMenu.ToolAreaRight.Tools;
            yield return Ribbon.ApplicationMenu.FooterToolbar.Tools;
        }

        internal IEnumerable<ToolBase> InstancesOf(ToolBase root)
        {
            yield return root;
            foreach (var tc in AllToolsCollections())
                foreach (ToolBase t in tc)
                    if (t.root == root) yield return t;
        }

        /// <summary>Fills a menu with the items of the given placements (used for menus, dropdowns and context menus).</summary>
        internal void FillDropDown(ToolStripItemCollection target, ToolsCollection tools)
        {
            foreach (ToolStripItem old in target.Cast<ToolStripItem>().ToArray())
            {
                var inst = old.Tag as ToolBase;
                if (inst != null) inst.items.Remove(old);
                target.Remove(old);
                old.Dispose();
            }
            AppendTools(target, tools, true);
        }

        private void AppendTools(ToolStripItemCollection target, ToolsCollection tools, bool inMenu)
        {
            foreach (ToolBase inst in tools)
            {
                if (inst.IsFirstInGroup && target.Count > 0) target.Add(new ToolStripSeparator());
                var it = inst.CreateItem(inMenu);
                it.Tag = inst;
                inst.items.Add(it);
                inst.ApplyTo(it);
                target.Add(it);
            }
        }

        /// <summary>Replaces the shown strips by new ones made from the model.</summary>
        internal void Rebuild()
        {
            if (container == null || initializing) return;
            building = true;
            try
            {
                container.SuspendLayout();
                foreach (var c in shown) { c.Parent = null; c.Dispose(); }
                shown.Clear();
                foreach (ToolBase t in Tools) t.items.Clear();
                foreach (var tc in AllToolsCollections())
                    foreach (ToolBase t in tc) t.items.Clear();
                var child = ActiveMdiChildManager;
                if (child != null)
                    foreach (var tc in child.AllToolsCollections())
                        foreach (ToolBase t in tc) t.items.RemoveAll(i => i.IsDisposed);
                if (child != null && !child.MergesIntoParent) child = null;

                var strips = new List<KeyValuePair<DockedPosition, ToolStrip>>();
                MenuStrip menu = null;
                // The ribbon's DisplayMode, its group captions and large images play no part in
                // what this stub shows. The library draws a real ribbon, where these settings
                // matter.
                if (Ribbon.Visible)
                {
                    menu = new MenuBar();
                    var am = Ribbon.ApplicationMenu;
                    if (Ribbon.FileMenuStyle != FileMenuStyle.None && (am.ToolAreaLeft.Tools.Count + am.ToolAreaRight.Tools.Count + am.FooterToolbar.Tools.Count) > 0)
                    {
                        // The application menu becomes a plain menu with the fixed caption File.
                        // The library shows it behind its own application menu button.
                        var app = new ToolStripMenuItem("File", Ribbon.ApplicationMenuButtonImage);
                        foreach (var area in new ToolArea[] { am.ToolAreaLeft, am.ToolAreaRight, am.FooterToolbar })
                        {
                            if (area.Tools.Count == 0) continue;
                            if (app.DropDownItems.Count > 0) app.DropDownItems.Add(new ToolStripSeparator());
                            AppendTools(app.DropDownItems, area.Tools, true);
                        }
                        menu.Items.Add(app);
                    }
                    var childTabs = child == null ? new List<RibbonTab>() : child.Ribbon.Tabs.list.Where(t => t.Visible).ToList();
                    foreach (RibbonTab tab in Ribbon.Tabs.list.Concat(childTabs.Where(t => !Ribbon.Tabs.Exists(t.Key))).OrderBy(t => t.MergeOrder).ToList())
                    {
                        if (!tab.Visible) continue;
                        var ti = new ToolStripMenuItem(string.IsNullOrEmpty(tab.Caption) ? tab.Key : tab.Caption) { Name = tab.Key, MergeIndex = tab.MergeOrder };
                        var groups = tab.Groups.list.ToList();
                        if (tab.Manager == this) groups.AddRange(childTabs.Where(t => t.Key == tab.Key).SelectMany(t => t.Groups.list));
                        foreach (RibbonGroup g in groups.OrderBy(x => x.MergeOrder).ToList())
                        {
                            if (!g.Visible || g.Tools.Count == 0) continue;
                            if (ti.DropDownItems.Count > 0) ti.DropDownItems.Add(new ToolStripSeparator());
                            AppendTools(ti.DropDownItems, g.Tools, true);
                        }
                        menu.Items.Add(ti);
                    }
                    if (Ribbon.QuickAccessToolbar.Visible && Ribbon.QuickAccessToolbar.Tools.Count > 0)
                    {
                        var qat = new ToolStrip();
                        AppendTools(qat.Items, Ribbon.QuickAccessToolbar.Tools, false);
                        strips.Add(new KeyValuePair<DockedPosition, ToolStrip>(DockedPosition.Top, qat));
                    }
                }
                foreach (UltraToolbar tb in Toolbars.list.OrderBy(t => t.DockedRow).ThenBy(t => t.DockedColumn).ToList())
                {
                    if (!tb.Visible) continue;
                    if (tb.IsMainMenuBar)
                    {
                        if (menu == null) menu = new MenuBar();
                        AppendTools(menu.Items, tb.Tools, true);
                        continue;
                    }
                    // With the grip hidden, the user cannot drag these strips to another edge or
                    // float them. In the library, toolbars can be moved by the user.
                    var ts = new ToolStrip { Text = tb.Text, Name = tb.Key, GripStyle = ToolStripGripStyle.Hidden };
                    if (tb.DockedPosition == DockedPosition.Left || tb.DockedPosition == DockedPosition.Right)
                        ts.LayoutStyle = ToolStripLayoutStyle.VerticalStackWithOverflow;
                    AppendTools(ts.Items, tb.Tools, false);
                    strips.Add(new KeyValuePair<DockedPosition, ToolStrip>(tb.DockedPosition, ts));
                }
                if (menu != null)
                {
                    if (menu.Items.Count == 0) { menu.Dispose(); menu = null; }
                    else
                    {
                        menu.AllowMerge = MdiMergeable;
                        // the ribbon's tabs that a narrow window cannot show in one row go to the next
                        menu.LayoutStyle = ToolStripLayoutStyle.Flow;
                        strips.Insert(0, new KeyValuePair<DockedPosition, ToolStrip>(DockedPosition.Top, menu));
                    }
                }
                var form = container as Form;
                if (form != null) form.MainMenuStrip = menu;

                foreach (var pos in new[] { DockedPosition.Top, DockedPosition.Bottom, DockedPosition.Left, DockedPosition.Right })
                {
                    // A floating toolbar is docked at the top in this stub. The library shows it
                    // in its own floating window.
                    var these = strips.Where(s => s.Key == pos || (pos == DockedPosition.Top && s.Key == DockedPosition.Floating)).Select(s => s.Value).ToList();
                    var area = dockAreas.FirstOrDefault(a => a.DockedPosition == pos && a.Parent == container);
                    if (these.Count == 0) { if (area != null) SizeArea(area, these); continue; }
                    if (area == null)
                    {
                        area = new UltraToolbarsDockArea { DockedPosition = pos };
                        area.ToolbarsManager = this;
                        container.Controls.Add(area);
                        shown.Add(area);
                    }
                    bool vertical = pos == DockedPosition.Left || pos == DockedPosition.Right;
                    for (int i = these.Count - 1; i >= 0; i--)
                    {
                        these[i].Dock = vertical ? DockStyle.Left : DockStyle.Top;
                        area.Controls.Add(these[i]);
                        shown.Add(these[i]);
                    }
                    SizeArea(area, these);
                    if (these.Contains(menu)) { var sized = area; menu.Resize += (o, e) => SizeArea(sized, these); }
                }
                HookKeys();
                dirty = false;
                built = true;
                if (MergesIntoParent) MdiParentManager.Changed();
            }
            finally
            {
                building = false;
                container.ResumeLayout(true);
            }
        }

        /// <summary>Mono keeps a menu left in menu mode (its dropdown closed by Escape) as the keyboard capture after the
        /// menu is disposed, and the next mouse click fails on it: the menu leaves menu mode first.</summary>
        private class MenuBar : MenuStrip
        {
            protected override void Dispose(bool disposing)
            {
                if (disposing) ProcessDialogKey(Keys.Escape);
                base.Dispose(disposing);
            }
        }

        private static void SizeArea(UltraToolbarsDockArea area, List<ToolStrip> strips)
        {
            // An empty area is hidden, not sized to 0: under Mono a docked window shrunk to 0 after it was
            // shown leaves the designer's anchored controls (a dialog's OK/Cancel) hidden under their neighbours.
            area.Visible = strips.Count > 0;
            if (strips.Count == 0) return;
            if (area.DockedPosition == DockedPosition.Left || area.DockedPosition == DockedPosition.Right)
                area.Width = strips.Sum(s => s.PreferredSize.Width);
            else
                area.Height = strips.Sum(s => s.GetPreferredSize(new System.Drawing.Size(area.Width, 0)).Height);
        }

        private void HookKeys()
        {
            var f = container.FindForm();
            if (f == keyForm) return;
            if (keyForm != null) keyForm.KeyDown -= KeyFormKeyDown;
            keyForm = f;
            if (f != null) { f.KeyPreview = true; f.KeyDown += KeyFormKeyDown; }
        }

        #endregion

        #region Popups

        public void ShowPopup(string key) { ShowPopup(key, null); }

        /// <summary>Shows a popup menu tool as a context menu at the given screen point, else at the cursor.</summary>
        public void ShowPopup(string key, object location)
        {
            var p = Tools.Exists(key) ? Tools[key] as PopupMenuTool : null;
            if (p == null) return;
            // The Cancel flag a BeforeToolDropdown handler sets is not read, so the popup is shown
            // anyway. In the library, cancelling it keeps the popup closed.
            OnBeforeToolDropdown(new BeforeToolDropdownEventArgs(p));
            if (popup == null) popup = new ContextMenuStrip();
            FillDropDown(popup.Items, p.Tools);
            popup.Show(location is Point ? (Point)location : Cursor.Position);
        }

        /// <summary>Gives the control a context menu made from the popup menu tool; Nothing removes it.</summary>
        public void SetContextMenuUltra(Control control, string key)
        {
            ContextMenuStrip cms;
            if (contextMenus.TryGetValue(control, out cms))
            {
                if (control.ContextMenuStrip == cms) control.ContextMenuStrip = null;
                contextMenus.Remove(control);
                cms.Dispose();
            }
            if (string.IsNullOrEmpty(key)) return;
            cms = new ContextMenuStrip();
            cms.Items.Add(new ToolStripSeparator());
            cms.Opening += (s, e) =>
            {
                var p = Tools.Exists(key) ? Tools[key] as PopupMenuTool : null;
                if (p == null) { e.Cancel = true; return; }
                OnBeforeToolDropdown(new BeforeToolDropdownEventArgs(p));
                FillDropDown(cms.Items, p.Tools);
                // Here too a BeforeToolDropdown handler's Cancel is ignored and the context menu
                // always opens once the popup tool exists. The library would keep it closed.
                e.Cancel = false;
            };
            contextMenus[control] = cms;
            control.ContextMenuStrip = cms;
        }

        #endregion

        #region Layout files

        private static readonly string[] ToolTypes = { "ButtonTool", "StateButtonTool", "PopupMenuTool", "MdiWindowListTool", "TextBoxTool", "ComboBoxTool", "ListTool", "LabelTool" };

        private static XElement Items(string name, ToolsCollection tools)
        {
            return new XElement(name, tools.list.Select(t => new XElement("Item",
                new XAttribute("key", t.Key),
                new XAttribute("first", t.CustomizedIsFirstInGroup),
                new XAttribute("visible", t.InstanceProps.Visible))));
        }

        private XElement LayoutXml()
        {
            return new XElement("ToolbarsLayout",
                new XElement("Tools", Tools.list.Select(t => new XElement("Tool",
                    new XAttribute("type", t.GetType().Name),
                    new XAttribute("key", t.Key),
                    new XAttribute("caption", t.SharedProps.Caption ?? ""),
                    new XAttribute("display", t.SharedProps.DisplayStyle),
                    new XAttribute("shortcut", t.SharedProps.Shortcut),
                    new XAttribute("customShortcut", t.SharedProps.CustomizedShortcut),
                    new XAttribute("visible", t.SharedProps.Visible),
                    new XAttribute("checked", t is StateButtonTool && ((StateButtonTool)t).Checked),
                    t is PopupMenuTool ? Items("Tools", ((PopupMenuTool)t).Tools) : null))),
                new XElement("Toolbars", Toolbars.list.Select(tb => new XElement("Toolbar",
                    new XAttribute("key", tb.Key),
                    new XAttribute("text", tb.Text ?? ""),
                    new XAttribute("position", tb.DockedPosition),
                    new XAttribute("row", tb.DockedRow),
                    new XAttribute("column", tb.DockedColumn),
                    new XAttribute("mainMenu", tb.IsMainMenuBar),
                    new XAttribute("visible", tb.Visible),
                    Items("Tools", tb.Tools)))),
                new XElement("Ribbon",
                    new XAttribute("visible", Ribbon.Visible),
                    new XAttribute("displayMode", Ribbon.DisplayMode),
                    Ribbon.Tabs.list.Select(tab => new XElement("Tab",
                        new XAttribute("key", tab.Key),
                        new XAttribute("caption", tab.Caption ?? ""),
                        new XAttribute("visible", tab.Visible),
                        new XAttribute("mergeOrder", tab.MergeOrder),
                        tab.Groups.list.Select(g => new XElement("Group",
                            new XAttribute("key", g.Key),
                            new XAttribute("caption", g.Caption ?? ""),
                            new XAttribute("visible", g.Visible),
                            new XAttribute("mergeOrder", g.MergeOrder),
                            Items("Tools", g.Tools))))),
                    Items("QuickAccessToolbar", Ribbon.QuickAccessToolbar.Tools),
                    Items("ToolAreaLeft", Ribbon.ApplicationMenu.ToolAreaLeft.Tools),
                    Items("ToolAreaRight", Ribbon.ApplicationMenu.ToolAreaRight.Tools),
                    Items("FooterToolbar", Ribbon.ApplicationMenu.FooterToolbar.Tools)));
        }

        public void SaveAsXml(string fileName) { LayoutXml().Save(fileName); }
        public void SaveAsXml(Stream stream) { LayoutXml().Save(stream); }
        /// <summary>
        /// saveUserCustomizations is ignored and the full layout is always written. The library
        /// lets this flag decide whether user customisations are saved.
        /// </summary>
        public void SaveAsXml(string fileName, bool saveUserCustomizations) { SaveAsXml(fileName); }
        /// <summary>
        /// This stub writes the same XML as SaveAsXml and ignores the flag. The library writes a
        /// binary layout here.
        /// </summary>
        public void SaveAsBinary(Stream stream, bool saveUserCustomizations) { LayoutXml().Save(stream); }

        /// <summary>Loads a layout written by SaveAsXml. A file of another format, or an unreadable one, is ignored.</summary>
        public void LoadFromXml(string fileName)
        {
            XElement root;
            try { root = XElement.Load(fileName); }
            catch (Exception) { return; }
            if (root.Name != "ToolbarsLayout") return;
            BeginUpdate();
            try { ApplyLayout(root); }
            finally { EndUpdate(); }
        }

        private static T Attr<T>(XElement e, string name, T fallback)
        {
            var a = e.Attribute(name);
            if (a == null) return fallback;
            try
            {
                if (typeof(T).IsEnum) return (T)Enum.Parse(typeof(T), a.Value);
                return (T)Convert.ChangeType(a.Value, typeof(T), System.Globalization.CultureInfo.InvariantCulture);
            }
            catch (Exception) { return fallback; }
        }

        private void LoadItems(XElement parent, string name, ToolsCollection tools)
        {
            var e = parent == null ? null : parent.Element(name);
            if (e == null) return;
            foreach (var i in e.Elements("Item"))
            {
                string key = Attr(i, "key", "");
                if (!Tools.Exists(key)) continue;
                var inst = tools.AddTool(key);
                inst.CustomizedIsFirstInGroup = Attr(i, "first", DefaultableBoolean.Default);
                inst.InstanceProps.Visible = Attr(i, "visible", DefaultableBoolean.Default);
            }
        }

        private void ApplyLayout(XElement root)
        {
            Tools.list.Clear();
            Toolbars.list.Clear();
            Ribbon.Tabs.list.Clear();
            foreach (var area in new ToolArea[] { Ribbon.QuickAccessToolbar, Ribbon.ApplicationMenu.ToolAreaLeft, Ribbon.ApplicationMenu.ToolAreaRight, Ribbon.ApplicationMenu.FooterToolbar })
                area.Tools.list.Clear();

            var toolElements = root.Elements("Tools").Elements("Tool").ToList();
            foreach (var te in toolElements)
            {
                string type = Attr(te, "type", ""), key = Attr(te, "key", "");
                if (Array.IndexOf(ToolTypes, type) < 0 || key.Length == 0 || Tools.Exists(key)) continue;
                var t = (ToolBase)Activator.CreateInstance(typeof(ToolBase).Assembly.GetType("Infragistics.Win.UltraWinToolbars." + type), key);
                string caption = Attr(te, "caption", "");
                if (caption.Length > 0) t.SharedProps.Caption = caption;
                t.SharedProps.DisplayStyle = Attr(te, "display", ToolDisplayStyle.DefaultForToolType);
                t.SharedProps.Shortcut = Attr(te, "shortcut", Shortcut.None);
                t.SharedProps.CustomizedShortcut = Attr(te, "customShortcut", Shortcut.None);
                t.SharedProps.Visible = Attr(te, "visible", true);
                if (t is StateButtonTool) ((StateButtonTool)t).InitializeChecked(Attr(te, "checked", false));
                Tools.Add(t);
            }
            foreach (var te in toolElements)
            {
                var p = Tools.Exists(Attr(te, "key", "")) ? Tools[Attr(te, "key", "")] as PopupMenuTool : null;
                if (p != null && p.Tools.Count == 0) LoadItems(te, "Tools", p.Tools);
            }
            foreach (var be in root.Elements("Toolbars").Elements("Toolbar"))
            {
                string key = Attr(be, "key", "");
                if (key.Length == 0 || Toolbars.Exists(key)) continue;
                var tb = new UltraToolbar(key);
                Toolbars.AddLoaded(tb);
                tb.Text = Attr(be, "text", key);
                tb.DockedPosition = Attr(be, "position", DockedPosition.Top);
                tb.DockedRow = Attr(be, "row", 0);
                tb.DockedColumn = Attr(be, "column", 0);
                tb.IsMainMenuBar = Attr(be, "mainMenu", false);
                tb.Visible = Attr(be, "visible", true);
                LoadItems(be, "Tools", tb.Tools);
            }
            var re = root.Element("Ribbon");
            if (re != null)
            {
                Ribbon.Visible = Attr(re, "visible", false);
                Ribbon.DisplayMode = Attr(re, "displayMode", RibbonDisplayMode.Normal);
                foreach (var tabE in re.Elements("Tab"))
                {
                    string key = Attr(tabE, "key", "");
                    if (key.Length == 0 || Ribbon.Tabs.Exists(key)) continue;
                    var tab = Ribbon.Tabs.Add(key);
                    string caption = Attr(tabE, "caption", "");
                    if (caption.Length > 0) tab.Caption = caption;
                    tab.Visible = Attr(tabE, "visible", true);
                    tab.MergeOrder = Attr(tabE, "mergeOrder", 0);
                    foreach (var ge in tabE.Elements("Group"))
                    {
                        string gkey = Attr(ge, "key", "");
                        if (gkey.Length == 0 || tab.Groups.Exists(gkey)) continue;
                        var g = tab.Groups.Add(gkey);
                        string gcaption = Attr(ge, "caption", "");
                        if (gcaption.Length > 0) g.Caption = gcaption;
                        g.Visible = Attr(ge, "visible", true);
                        g.MergeOrder = Attr(ge, "mergeOrder", 0);
                        LoadItems(ge, "Tools", g.Tools);
                    }
                }
                LoadItems(re, "QuickAccessToolbar", Ribbon.QuickAccessToolbar.Tools);
                LoadItems(re, "ToolAreaLeft", Ribbon.ApplicationMenu.ToolAreaLeft.Tools);
                LoadItems(re, "ToolAreaRight", Ribbon.ApplicationMenu.ToolAreaRight.Tools);
                LoadItems(re, "FooterToolbar", Ribbon.ApplicationMenu.FooterToolbar.Tools);
            }
        }

        #endregion

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // A closed MDI child's merged tabs leave its parent's menu.
                var parent = MdiParentManager;
                lock (managers) managers.Remove(this);
                if (parent != null) parent.Changed();
                if (keyForm != null) keyForm.KeyDown -= KeyFormKeyDown;
                if (container != null) Unhook(container);
                if (popup != null) popup.Dispose();
                foreach (var cms in contextMenus.Values) cms.Dispose();
            }
            base.Dispose(disposing);
        }
    }
}
