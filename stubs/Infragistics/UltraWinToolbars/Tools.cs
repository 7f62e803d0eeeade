// Stand-in for Infragistics.Win.UltraWinToolbars tools (Infragistics, not served by any registry), written from the project's calls.
// A root tool lives in UltraToolbarsManager.Tools; each placement (menu, toolbar, ribbon group) is an
// instance that shares the root's SharedProps and state and has its own InstanceProps.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinToolbars
{
    public class ToolBase
    {
        internal UltraToolbarsManager manager;
        internal ToolBase root;
        internal List<ToolStripItem> items = new List<ToolStripItem>();
        private object owner;

        protected ToolBase(string key)
        {
            Key = key;
            root = this;
            SharedProps = new SharedProps(this);
            instanceProps = new InstanceProps(this);
        }

        private InstanceProps instanceProps;

        public string Key { get; private set; }
        public SharedProps SharedProps { get; private set; }
        public InstanceProps InstanceProps { get { return instanceProps; } }
        public object Tag { get; set; }
        public DefaultableBoolean CustomizedIsFirstInGroup { get; set; }
        public DefaultableBoolean CustomizedVisible { get; set; }
        public bool IsFirstInGroup { get { return CustomizedIsFirstInGroup == DefaultableBoolean.True; } set { CustomizedIsFirstInGroup = value ? DefaultableBoolean.True : DefaultableBoolean.False; } }
        public bool IsRootTool { get { return root == this; } }
        public object Owner { get { return owner; } }
        public UltraToolbarsManager ToolbarsManager { get { return root.manager; } }
        public bool OwnerIsToolbarsManager { get { return owner is UltraToolbarsManager; } }
        public bool OwnerIsRibbonGroup { get { return owner is RibbonGroup; } }
        public Shortcut ShortcutResolved { get { return SharedProps.CustomizedShortcut != Shortcut.None ? SharedProps.CustomizedShortcut : SharedProps.Shortcut; } }

        internal void SetOwner(object o) { owner = o; }

        /// <summary>A new placement of this root tool.</summary>
        internal ToolBase CreateInstance(object newOwner)
        {
            var t = (ToolBase)MemberwiseClone();
            t.instanceProps = new InstanceProps(t);
            t.owner = newOwner;
            t.items = new List<ToolStripItem>();
            t.Tag = null;
            t.CustomizedIsFirstInGroup = DefaultableBoolean.Default;
            return t;
        }

        internal IEnumerable<ToolBase> AllInstances()
        {
            return root.manager == null ? new[] { root } : root.manager.InstancesOf(root);
        }

        /// <summary>Brings the shown items in line with the shared and instance settings.</summary>
        internal void SyncItems()
        {
            foreach (var inst in AllInstances())
                foreach (var it in inst.items) inst.ApplyTo(it);
        }

        internal virtual void ApplyTo(ToolStripItem it)
        {
            var sp = root.SharedProps;
            bool visible = sp.Visible && InstanceProps.Visible != DefaultableBoolean.False;
            it.Available = visible;
            it.Enabled = sp.Enabled;
            if (!(it is ToolStripControlHost))
            {
                it.Text = string.IsNullOrEmpty(sp.Caption) ? Key : sp.Caption;
                it.ToolTipText = sp.ToolTipText;
                // Only the small appearance's image reaches a shown item in this stub.
                // AppearancesLarge, PressedAppearance and the other appearance settings are kept
                // but never drawn, while the library paints tools with them.
                it.Image = sp.AppearancesSmall.Appearance.Image as Image;
                bool inMenu = it.Owner is ToolStripDropDown || it is ToolStripMenuItem;
                switch (sp.DisplayStyle)
                {
                    case ToolDisplayStyle.TextOnlyAlways: it.DisplayStyle = ToolStripItemDisplayStyle.Text; break;
                    case ToolDisplayStyle.ImageOnly: it.DisplayStyle = it.Image != null ? ToolStripItemDisplayStyle.Image : ToolStripItemDisplayStyle.Text; break;
                    case ToolDisplayStyle.ImageOnlyOnToolbars: it.DisplayStyle = !inMenu && it.Image != null ? ToolStripItemDisplayStyle.Image : ToolStripItemDisplayStyle.ImageAndText; break;
                    case ToolDisplayStyle.TextOnlyInMenus: it.DisplayStyle = inMenu ? ToolStripItemDisplayStyle.Text : ToolStripItemDisplayStyle.ImageAndText; break;
                    default: it.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText; break;
                }
                var mi = it as ToolStripMenuItem;
                if (mi != null && ShortcutResolved != Shortcut.None)
                    mi.ShortcutKeyDisplayString = TypeConverterKeys((Keys)ShortcutResolved);
            }
        }

        private static string TypeConverterKeys(Keys k)
        {
            return new KeysConverter().ConvertToString(k);
        }

        /// <summary>The item that shows this placement; a click raises the manager's ToolClick.</summary>
        internal virtual ToolStripItem CreateItem(bool inMenu)
        {
            ToolStripItem it = inMenu ? (ToolStripItem)new ToolStripMenuItem() : new ToolStripButton();
            it.Click += (s, e) => OnItemClick();
            return it;
        }

        internal virtual void OnItemClick()
        {
            var m = root.manager;
            if (m != null) m.OnToolClick(new ToolClickEventArgs(this, null));
        }
    }

    public class ButtonTool : ToolBase
    {
        public ButtonTool(string key) : base(key) { }
    }

    public class LabelTool : ToolBase
    {
        public LabelTool(string key) : base(key) { }
        internal override ToolStripItem CreateItem(bool inMenu) { return new ToolStripLabel(); }
    }

    public class StateButtonTool : ToolBase
    {
        private bool isChecked;
        internal OptionSet optionSet;
        public StateButtonTool(string key) : base(key) { }

        /// <summary>
        /// In this stub, setting Checked never raises ToolClick, so it acts just like
        /// InitializeChecked. In the library, setting Checked fires ToolClick, and
        /// InitializeChecked is the quiet way to set the state. Here ToolClick comes only from a
        /// click or a shortcut key.
        /// </summary>
        public bool Checked
        {
            get { return ((StateButtonTool)root).isChecked; }
            set
            {
                var r = (StateButtonTool)root;
                if (r.isChecked == value) return;
                r.isChecked = value;
                SyncItems();
                if (value && r.optionSet != null)
                    foreach (var other in r.optionSet.Tools.list)
                        if (other != r) other.Checked = false;
            }
        }

        /// <summary>Sets the state without raising ToolClick.</summary>
        public void InitializeChecked(bool value) { Checked = value; }

        internal override void ApplyTo(ToolStripItem it)
        {
            base.ApplyTo(it);
            var b = it as ToolStripButton;
            if (b != null) b.Checked = Checked;
            var mi = it as ToolStripMenuItem;
            if (mi != null) mi.Checked = Checked;
        }

        internal override void OnItemClick()
        {
            var r = (StateButtonTool)root;
            if (!(Checked && r.optionSet != null && !r.optionSet.AllowAllUp)) Checked = !Checked;
            base.OnItemClick();
        }
    }

    public class PopupMenuTool : ToolBase
    {
        public PopupMenuTool(string key) : base(key) { Tools = new ToolsCollection(this); }

        public ToolsCollection Tools { get; private set; }
        /// <summary>
        /// Stored only in this stub and never read, so a popup always shows the plain dropdown of
        /// its strip item. The library draws the arrow style named here.
        /// </summary>
        public DropDownArrowStyle DropDownArrowStyle { get; set; }

        internal override ToolStripItem CreateItem(bool inMenu)
        {
            ToolStripDropDownItem it = inMenu ? (ToolStripDropDownItem)new ToolStripMenuItem() : new ToolStripDropDownButton();
            var m = root.manager;
            if (m != null) m.FillDropDown(it.DropDownItems, Tools);
            it.DropDownOpening += (s, e) =>
            {
                var mgr = root.manager;
                if (mgr == null) return;
                // The Cancel flag a handler sets is never read here, so the dropdown opens and is
                // refilled anyway. In the library, cancelling BeforeToolDropdown keeps the
                // dropdown closed.
                mgr.OnBeforeToolDropdown(new BeforeToolDropdownEventArgs(this));
                mgr.FillDropDown(it.DropDownItems, Tools);
            };
            return it;
        }

        internal override void OnItemClick() { }

        /// <summary>Opens this popup's menu where its first shown item is, else at the cursor.</summary>
        public void DropDown()
        {
            foreach (var it in items)
            {
                var d = it as ToolStripDropDownItem;
                if (d != null && d.Owner != null && d.Owner.Visible) { d.ShowDropDown(); return; }
            }
            if (root.manager != null) root.manager.ShowPopup(Key);
        }
    }

    public class MdiWindowListTool : ListTool
    {
        public MdiWindowListTool(string key) : base(key) { }

        /// <summary>A menu of the container form's MDI children; choosing one activates it.</summary>
        internal override ToolStripItem CreateItem(bool inMenu)
        {
            ToolStripDropDownItem it = inMenu ? (ToolStripDropDownItem)new ToolStripMenuItem() : new ToolStripDropDownButton();
            it.DropDownItems.Add(new ToolStripMenuItem("-"));
            it.DropDownOpening += (s, e) =>
            {
                it.DropDownItems.Clear();
                var f = root.manager == null ? null : root.manager.DockWithinContainer as Form;
                if (f == null || !f.IsMdiContainer) return;
                foreach (var child in f.MdiChildren)
                {
                    var c = child;
                    var ci = new ToolStripMenuItem(c.Text) { Checked = f.ActiveMdiChild == c };
                    ci.Click += (s2, e2) => c.Activate();
                    it.DropDownItems.Add(ci);
                }
            };
            return it;
        }

        internal override void OnItemClick() { }
    }

    public class TextBoxTool : ToolBase
    {
        private string text = "";
        public TextBoxTool(string key) : base(key) { }

        public string Text
        {
            get { return ((TextBoxTool)root).text; }
            set
            {
                var r = (TextBoxTool)root;
                r.text = value ?? "";
                foreach (var inst in AllInstances())
                    foreach (var it in inst.items)
                        if (it.Text != r.text) it.Text = r.text;
            }
        }

        internal override ToolStripItem CreateItem(bool inMenu)
        {
            var tb = new ToolStripTextBox { Text = Text };
            tb.TextChanged += (s, e) =>
            {
                if (((TextBoxTool)root).text == tb.Text) return;
                Text = tb.Text;
                if (root.manager != null) root.manager.OnToolValueChanged(new ToolEventArgs(this));
            };
            tb.KeyDown += (s, e) => { if (e.KeyCode == Keys.Enter) OnItemClickBase(); };
            return tb;
        }

        private void OnItemClickBase() { base.OnItemClick(); }
        internal override void OnItemClick() { }
    }

    public class ComboBoxTool : ToolBase
    {
        private int selectedIndex = -1;
        private ValueList valueList;

        public ComboBoxTool(string key) : base(key) { }

        public ValueList ValueList
        {
            get { var r = (ComboBoxTool)root; if (r.valueList == null) r.valueList = new ValueList(); return r.valueList; }
            set { ((ComboBoxTool)root).valueList = value; }
        }

        public int SelectedIndex
        {
            get { return ((ComboBoxTool)root).selectedIndex; }
            set
            {
                var r = (ComboBoxTool)root;
                if (r.selectedIndex == value) return;
                r.selectedIndex = value;
                foreach (var inst in AllInstances())
                    foreach (var it in inst.items)
                    {
                        var cb = it as ToolStripComboBox;
                        if (cb != null && cb.SelectedIndex != value && value < cb.Items.Count) cb.SelectedIndex = value;
                    }
                if (r.manager != null) r.manager.OnToolValueChanged(new ToolEventArgs(this));
            }
        }

        public object Value
        {
            get
            {
                int i = SelectedIndex;
                return i >= 0 && i < ValueList.ValueListItems.Count ? ValueList.ValueListItems[i].DataValue : null;
            }
        }

        internal override ToolStripItem CreateItem(bool inMenu)
        {
            var cb = new ToolStripComboBox { DropDownStyle = ComboBoxStyle.DropDownList };
            foreach (ValueListItem vi in ValueList.ValueListItems) cb.Items.Add(vi.DisplayText ?? Convert.ToString(vi.DataValue));
            if (SelectedIndex < cb.Items.Count) cb.SelectedIndex = SelectedIndex;
            cb.SelectedIndexChanged += (s, e) => SelectedIndex = cb.SelectedIndex;
            return cb;
        }

        internal override void OnItemClick() { }
    }

    public class ListToolItem
    {
        public ListToolItem(string key, string text) { Key = key; Text = text; }
        public string Key { get; private set; }
        public string Text { get; set; }
        public object Tag { get; set; }
        public object Value { get; set; }
        public bool Checked { get; set; }
    }

    public class ListToolItemsCollection : IEnumerable
    {
        private readonly List<ListToolItem> list = new List<ListToolItem>();
        private readonly ListTool tool;
        internal ListToolItemsCollection(ListTool tool) { this.tool = tool; }

        public int Count { get { return list.Count; } }
        public ListToolItem this[int index] { get { return list[index]; } }
        public ListToolItem this[string key] { get { return list.Find(i => i.Key == key); } }
        public bool Exists(string key) { return list.Exists(i => i.Key == key); }
        public ListToolItem Add(string key, string text) { var i = new ListToolItem(key, text); list.Add(i); tool.Changed(); return i; }
        public ListToolItem Add(string key) { return Add(key, key); }
        public ListToolItem Add(string key, string text, bool isSelected) { var i = Add(key, text); i.Checked = isSelected; return i; }
        public void Clear() { list.Clear(); tool.Changed(); }
        public void Remove(ListToolItem item) { list.Remove(item); tool.Changed(); }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public class ListTool : ToolBase
    {
        private ListToolItemsCollection listToolItems;
        public ListTool(string key) : base(key) { }

        public ListToolItemsCollection ListToolItems
        {
            get { var r = (ListTool)root; if (r.listToolItems == null) r.listToolItems = new ListToolItemsCollection(r); return r.listToolItems; }
        }

        internal void Changed() { if (manager != null) manager.Changed(); }

        /// <summary>A submenu with one entry per list item; a click raises ToolClick with that item.</summary>
        internal override ToolStripItem CreateItem(bool inMenu)
        {
            ToolStripDropDownItem it = inMenu ? (ToolStripDropDownItem)new ToolStripMenuItem() : new ToolStripDropDownButton();
            foreach (ListToolItem li in ListToolItems)
            {
                var item = li;
                var mi = new ToolStripMenuItem(li.Text) { Checked = li.Checked };
                mi.Click += (s, e) => { if (root.manager != null) root.manager.OnToolClick(new ToolClickEventArgs(this, item)); };
                it.DropDownItems.Add(mi);
            }
            return it;
        }

        internal override void OnItemClick() { }
    }

    public class AppearancesSmall
    {
        private Appearance appearance = new Appearance(), pressed = new Appearance();
        public Appearance Appearance { get { return appearance; } set { appearance = value ?? new Appearance(); } }
        public Appearance PressedAppearance { get { return pressed; } set { pressed = value ?? new Appearance(); } }
    }

    public class AppearancesLarge : AppearancesSmall { }

    public class SharedProps
    {
        private readonly ToolBase tool;
        private string caption, toolTipText;
        private bool visible = true, enabled = true;
        private ToolDisplayStyle displayStyle;

        internal SharedProps(ToolBase tool)
        {
            this.tool = tool;
            AppearancesSmall = new AppearancesSmall();
            AppearancesLarge = new AppearancesLarge();
        }

        public string Caption { get { return caption; } set { caption = value; tool.SyncItems(); } }
        public string ToolTipText { get { return toolTipText; } set { toolTipText = value; tool.SyncItems(); } }
        public bool Visible { get { return visible; } set { visible = value; tool.SyncItems(); } }
        public bool Enabled { get { return enabled; } set { enabled = value; tool.SyncItems(); } }
        public ToolDisplayStyle DisplayStyle { get { return displayStyle; } set { displayStyle = value; tool.SyncItems(); } }
        public Shortcut Shortcut { get; set; }
        public Shortcut CustomizedShortcut { get; set; }
        /// <summary>
        /// PopularCommand and Category are stored but never read by this stub. The library uses
        /// them for menus that hide rarely used tools and for the categories of its customize
        /// dialog.
        /// </summary>
        public bool PopularCommand { get; set; }
        public string Category { get; set; }
        public AppearancesSmall AppearancesSmall { get; private set; }
        public AppearancesLarge AppearancesLarge { get; private set; }
    }

    public class InstanceProps
    {
        private readonly ToolBase tool;
        private DefaultableBoolean visible;
        internal InstanceProps(ToolBase tool) { this.tool = tool; }

        public DefaultableBoolean Visible
        {
            get { return visible; }
            set { visible = value; foreach (var it in tool.items) tool.ApplyTo(it); }
        }
    }
}
