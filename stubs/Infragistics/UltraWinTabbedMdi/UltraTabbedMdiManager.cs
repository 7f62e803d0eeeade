// Stand-in for Infragistics.Win.UltraWinTabbedMdi (Infragistics, not served by any registry), written from the project's calls.
// A Component that shows a tab strip over the MDI area of its form, one tab per MDI child.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using System.Xml.Linq;
using Infragistics.Win.UltraWinTabs;

namespace Infragistics.Win.UltraWinTabbedMdi
{
    public enum MdiTabCloseAction { Default = 0, None = 1, ActiveTab = 2, DisplayCloseDropdownAndCloseCurrentTab = 3 }

    public static class Resources
    {
        public static readonly Infragistics.Shared.ResourceCustomizer Customizer = new Infragistics.Shared.ResourceCustomizer();
    }

    public class MdiTab
    {
        internal MdiTab(Form form) { Form = form; }
        public Form Form { get; private set; }
        public string Text { get { return Form.Text; } }
    }

    public class MdiTabEventArgs : EventArgs
    {
        public MdiTabEventArgs(MdiTab tab) { Tab = tab; }
        public MdiTab Tab { get; private set; }
    }

    public delegate void MdiTabEventHandler(object sender, MdiTabEventArgs e);

    public class MdiTabGroupSettings
    {
        public TabStyle TabStyle { get; set; }
        public TabOrientation TabOrientation { get; set; }
    }

    public class MdiTabSettings
    {
        public MdiTabCloseAction TabCloseAction { get; set; }
        public DefaultableBoolean DisplayFormIcon { get; set; }
    }

    public class UltraTabbedMdiManager : Component, ISupportInitialize
    {
        /// <summary>
        /// The strip is always a plain TabControl docked at the top. TabGroupSettings.TabStyle,
        /// TabGroupSettings.TabOrientation and TabSettings.DisplayFormIcon never reach it, whereas
        /// the Infragistics manager draws its tabs in those styles and positions.
        /// </summary>
        private readonly TabControl strip = new TabControl { Dock = DockStyle.Top, Height = 24 };
        private readonly List<MdiTab> tabs = new List<MdiTab>();
        private Form parent;
        private bool syncing;

        public UltraTabbedMdiManager()
        {
            TabSettings = new MdiTabSettings();
            TabGroupSettings = new MdiTabGroupSettings();
            strip.SelectedIndexChanged += (s, e) =>
            {
                if (syncing || strip.SelectedIndex < 0 || strip.SelectedIndex >= tabs.Count) return;
                tabs[strip.SelectedIndex].Form.Activate();
            };
            strip.MouseUp += (s, e) =>
            {
                if (e.Button != MouseButtons.Middle) return;
                for (int i = 0; i < strip.TabCount; i++)
                    if (strip.GetTabRect(i).Contains(e.Location)) { CloseTab(tabs[i]); return; }
            };
        }

        public UltraTabbedMdiManager(IContainer container) : this() { if (container != null) container.Add(this); }

        public event MdiTabEventHandler TabClosed;

        public MdiTabSettings TabSettings { get; private set; }
        public MdiTabGroupSettings TabGroupSettings { get; private set; }
        public Color ImageTransparentColor { get; set; }
        public DefaultableBoolean AllowNestedTabGroups { get; set; }
        public MdiTab ActiveTab { get { var f = parent == null ? null : parent.ActiveMdiChild; return f == null ? null : tabs.FirstOrDefault(t => t.Form == f); } }

        public Form MdiParent
        {
            get { return parent; }
            set
            {
                if (parent != null) { parent.MdiChildActivate -= Sync; parent.Controls.Remove(strip); }
                parent = value;
                if (parent == null) return;
                parent.MdiChildActivate += Sync;
                parent.Controls.Add(strip);
                var client = parent.Controls.OfType<MdiClient>().FirstOrDefault();
                if (client != null) parent.Controls.SetChildIndex(strip, parent.Controls.GetChildIndex(client) + 1);
                Sync(null, EventArgs.Empty);
            }
        }

        private void CloseTab(MdiTab tab)
        {
            // When a TabClosed handler is attached, this raises TabClosed instead of closing the
            // form and leaves the closing to the handler. The Infragistics manager raises
            // TabClosed only after the tab has closed.
            if (TabClosed != null) TabClosed(this, new MdiTabEventArgs(tab));
            else tab.Form.Close();
        }

        /// <summary>One tab per open MDI child, the active child's tab selected.</summary>
        private void Sync(object sender, EventArgs e)
        {
            if (parent == null) return;
            syncing = true;
            try
            {
                foreach (var f in parent.MdiChildren)
                    if (!tabs.Any(t => t.Form == f))
                    {
                        var tab = new MdiTab(f);
                        tabs.Add(tab);
                        f.TextChanged += (s, a) => Sync(null, EventArgs.Empty);
                        f.FormClosed += (s, a) => { tabs.Remove(tab); Sync(null, EventArgs.Empty); };
                    }
                strip.TabPages.Clear();
                foreach (var t in tabs) strip.TabPages.Add(new TabPage(t.Form.Text));
                strip.Visible = tabs.Count > 0;
                var active = ActiveTab;
                if (active != null) strip.SelectedIndex = tabs.IndexOf(active);
            }
            finally { syncing = false; }
        }

        /// <summary>
        /// Only the tab style is written here, unlike the Infragistics manager, which saves the
        /// whole tabbed MDI layout.
        /// </summary>
        public void SaveAsXml(string fileName) { new XElement("TabbedMdiLayout", new XAttribute("tabStyle", TabGroupSettings.TabStyle)).Save(fileName); }

        /// <summary>Reads a layout written by SaveAsXml; other files are ignored.</summary>
        public void LoadFromXml(string fileName)
        {
            try
            {
                var root = XElement.Load(fileName);
                if (root.Name != "TabbedMdiLayout") return;
                TabGroupSettings.TabStyle = (TabStyle)Enum.Parse(typeof(TabStyle), (string)root.Attribute("tabStyle"));
            }
            catch (Exception) { }
        }

        public void BeginInit() { }
        public void EndInit() { }

        protected override void Dispose(bool disposing)
        {
            if (disposing) { MdiParent = null; strip.Dispose(); }
            base.Dispose(disposing);
        }
    }
}
