// Stand-in for Infragistics.Win.UltraWinTree.UltraTree (Infragistics, not served by any registry), written from the project's calls.
// A TreeView whose nodes are wrapped by UltraTreeNode; a node with column cells shows its cell values in one line.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinTree
{
    /// <summary>
    /// Imitates the Infragistics tree on top of the WinForms TreeView. Each UltraTreeNode wraps one
    /// TreeNode whose Tag points back to the wrapper, and UltraTreeNode.Of maps TreeView nodes back
    /// to wrappers. Each node collection also keeps an insertion-order list and a list of hidden
    /// nodes, so that a node hidden by removing it from the TreeView can be put back in its place.
    /// Cell values and node appearance are copied into the TreeNode's text and colours. TreeView
    /// events are translated into the Infragistics-style events.
    /// </summary>
    public class TreeOverride
    {
        private Appearance nodeAppearance;
        internal UltraTreeNode node;
        public TreeOverride() { NodeAppearance = null; }

        public Appearance NodeAppearance
        {
            get { return nodeAppearance; }
            set
            {
                nodeAppearance = value ?? new Appearance();
                nodeAppearance.SubObjectChanged += (s, e) => { if (node != null) node.ApplyAppearance(); };
                if (node != null) node.ApplyAppearance();
            }
        }

        public void ResetNodeAppearance() { NodeAppearance = new Appearance(); }
        public UltraTreeColumnSet ColumnSet { get; set; }
        public SelectType SelectionType { get; set; }
        public NodeStyle NodeStyle { get; set; }
        public CellClickAction CellClickAction { get; set; }
        public DefaultableBoolean LabelEdit { get; set; }
        public ShowEditorButtons ShowEditorButtons { get; set; }
        public DefaultableBoolean UseEditor { get; set; }
    }

    public class UltraTreeNodeColumnLayoutInfo
    {
        public Size PreferredLabelSize { get; set; }
        public Size PreferredCellSize { get; set; }
    }

    public class UltraTreeNodeColumn
    {
        internal UltraTreeNodeColumn(string key, UltraTreeColumnSet set) { Key = key; ColumnSet = set; LayoutInfo = new UltraTreeNodeColumnLayoutInfo(); }
        public string Key { get; private set; }
        public string Text { get; set; }
        public AllowCellEdit AllowCellEdit { get; set; }
        public Type DataType { get; set; }
        public UltraTreeNodeColumnLayoutInfo LayoutInfo { get; private set; }
        public object Editor { get; set; }
        public SortType SortType { get; set; }
        public DefaultableBoolean CanShowExpansionIndicator { get; set; }
        public ButtonDisplayStyle ButtonDisplayStyle { get; set; }
        public UltraTreeColumnSet ColumnSet { get; private set; }
    }

    public class TreeColumnsCollection : IEnumerable
    {
        private readonly List<UltraTreeNodeColumn> list = new List<UltraTreeNodeColumn>();
        private readonly UltraTreeColumnSet set;
        internal TreeColumnsCollection(UltraTreeColumnSet set) { this.set = set; }

        public UltraTreeColumnSet ColumnSet { get { return set; } }
        public int Count { get { return list.Count; } }
        public UltraTreeNodeColumn this[int index] { get { return list[index]; } }
        public UltraTreeNodeColumn this[string key] { get { return list.First(c => string.Equals(c.Key, key, StringComparison.OrdinalIgnoreCase)); } }
        public bool Exists(string key) { return list.Exists(c => string.Equals(c.Key, key, StringComparison.OrdinalIgnoreCase)); }
        public UltraTreeNodeColumn Add(string key) { var c = new UltraTreeNodeColumn(key, set) { Text = key }; list.Add(c); return c; }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public class UltraTreeColumnSet
    {
        public UltraTreeColumnSet() { Columns = new TreeColumnsCollection(this); }
        public string Key { get; set; }
        public TreeColumnsCollection Columns { get; private set; }
        public DefaultableBoolean AllowSorting { get; set; }
        public AllowCellEdit AllowCellEdit { get; set; }
        public UIElementBorderStyle BorderStyleCell { get; set; }
    }

    public class UltraTreeColumnSetsCollection : IEnumerable
    {
        private readonly List<UltraTreeColumnSet> list = new List<UltraTreeColumnSet>();
        public int Count { get { return list.Count; } }
        public UltraTreeColumnSet this[int index] { get { return list[index]; } }
        public UltraTreeColumnSet this[string key] { get { return list.First(c => string.Equals(c.Key, key, StringComparison.OrdinalIgnoreCase)); } }
        public bool Exists(string key) { return list.Exists(c => string.Equals(c.Key, key, StringComparison.OrdinalIgnoreCase)); }
        public UltraTreeColumnSet Add(UltraTreeColumnSet set) { list.Add(set); return set; }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public class UltraTreeColumnSettings
    {
        public UltraTreeColumnSettings() { ColumnSets = new UltraTreeColumnSetsCollection(); }
        public UltraTreeColumnSetsCollection ColumnSets { get; private set; }
        public UltraTreeColumnSet RootColumnSet { get; set; }
        public TabNavigation TabNavigation { get; set; }
        public AllowCellEdit AllowCellEdit { get; set; }
    }

    public class UltraTreeNodeCell
    {
        private readonly UltraTreeNode node;
        private object value;
        private Appearance appearance = new Appearance();
        internal UltraTreeNodeCell(UltraTreeNode node, string key) { this.node = node; Key = key; }

        public string Key { get; private set; }
        public object Value { get { return value; } set { this.value = value; node.UpdateText(); } }
        public string Text { get { return value == null ? "" : Convert.ToString(value); } }
        public AllowCellEdit AllowEdit { get; set; }
        public Appearance Appearance { get { return appearance; } set { appearance = value ?? new Appearance(); } }
        public void Activate() { node.Selected = true; }
        /// <summary>
        /// Empty in this stub, so no editor opens, whereas Infragistics puts the cell into edit
        /// mode.
        /// </summary>
        public void BeginEdit() { }
    }

    public class TreeNodeCellsCollection : IEnumerable
    {
        private readonly List<UltraTreeNodeCell> list = new List<UltraTreeNodeCell>();
        private readonly UltraTreeNode node;
        internal TreeNodeCellsCollection(UltraTreeNode node) { this.node = node; }

        public int Count { get { return list.Count; } }
        public UltraTreeNodeCell this[int index] { get { return list[index]; } }

        /// <summary>The cell of the column key, made on first use.</summary>
        public UltraTreeNodeCell this[string key]
        {
            get
            {
                var c = list.FirstOrDefault(x => string.Equals(x.Key, key, StringComparison.OrdinalIgnoreCase));
                if (c == null) { c = new UltraTreeNodeCell(node, key); list.Add(c); }
                return c;
            }
        }

        public UltraTreeNodeCell this[UltraTreeNodeColumn column] { get { return this[column.Key]; } }

        /// <summary>Whether the node has a cell for that column key (a column of its set, or a cell already given a value).</summary>
        public bool Exists(string key)
        {
            if (list.Exists(x => string.Equals(x.Key, key, StringComparison.OrdinalIgnoreCase))) return true;
            var set = node.Override.ColumnSet ?? (node.Control == null ? null : node.Control.Override.ColumnSet);
            return set != null && set.Columns.Exists(key);
        }
        internal IEnumerable<UltraTreeNodeCell> All { get { return list; } }
        public IEnumerator GetEnumerator() { return list.GetEnumerator(); }
    }

    public class UltraTreeNode : Infragistics.Shared.SubObjectBase
    {
        internal TreeNodesCollection owner;
        internal bool hidden;
        internal readonly TreeNode tn;
        private string text;

        public UltraTreeNode() : this(null, null) { }
        public UltraTreeNode(string key) : this(key, null) { }

        public UltraTreeNode(string key, string text)
        {
            tn = new TreeNode { Tag = this, Name = key ?? "" };
            Nodes = new TreeNodesCollection(tn.Nodes, this);
            Override = new TreeOverride { node = this };
            Cells = new TreeNodeCellsCollection(this);
            Text = text;
        }

        internal static UltraTreeNode Of(TreeNode n) { return n == null ? null : n.Tag as UltraTreeNode; }

        public string Key { get { return tn.Name; } set { tn.Name = value ?? ""; } }
        public string Text { get { return text; } set { text = value; UpdateText(); } }
        public TreeNodesCollection Nodes { get; private set; }
        public TreeOverride Override { get; private set; }
        public TreeNodeCellsCollection Cells { get; private set; }
        public bool HasNodes { get { return tn.Nodes.Count > 0; } }
        public UltraTreeNode Parent { get { return Of(tn.Parent); } }
        public int Index { get { return tn.Index; } }
        public int Level { get { return tn.Level; } }
        /// <summary>A hidden node leaves the TreeView but stays in its Nodes collection, and comes back at its place.</summary>
        public bool Visible
        {
            get { return owner != null ? !hidden : tn.TreeView != null; }
            set { if (owner != null && value == hidden) owner.SetHidden(this, !value); }
        }
        public bool Expanded { get { return tn.IsExpanded; } set { if (value) tn.Expand(); else tn.Collapse(); } }
        public UltraTree Control { get { return tn.TreeView as UltraTree; } }

        public CheckState CheckedState
        {
            // Only Checked or Unchecked is kept here, since TreeNode.Checked is a bool;
            // Infragistics also keeps an Indeterminate state for tri-state check boxes.
            get { return tn.Checked ? CheckState.Checked : CheckState.Unchecked; }
            // a tree whose nodes are given a tick shows check boxes: the user ticks them with a click or the space key
            set { if (Control != null) Control.CheckBoxes = true; tn.Checked = value == CheckState.Checked; }
        }

        public bool Selected
        {
            get { var t = Control; return t != null && t.SelectedNodes.Contains(this); }
            set
            {
                var t = Control;
                if (t == null) return;
                if (value) { if (!t.SelectedNodes.Contains(this)) t.SelectedNodes.list.Add(this); if (t.SelectedNode != tn) t.SelectedNode = tn; }
                else t.SelectedNodes.list.Remove(this);
            }
        }

        public void SetCellValue(UltraTreeNodeColumn column, object value) { Cells[column.Key].Value = value; }
        public void SetCellValue(string columnKey, object value) { Cells[columnKey].Value = value; }
        public void ExpandAll() { tn.ExpandAll(); }
        public void CollapseAll() { tn.Collapse(false); }
        public void Remove() { if (owner != null) owner.Remove(this); else tn.Remove(); }

        public UltraTreeNode Clone()
        {
            var n = new UltraTreeNode(Key, text) { Tag = Tag };
            foreach (var c in Cells.All) n.Cells[c.Key].Value = c.Value;
            foreach (UltraTreeNode child in Nodes) n.Nodes.Add(child.Clone());
            return n;
        }

        /// <summary>The node shows its text, else its cell values in one line.</summary>
        internal void UpdateText()
        {
            string s = text;
            // Cell values are joined into the one node label here, whereas Infragistics shows each
            // cell in its own column.
            if (string.IsNullOrEmpty(s))
                s = string.Join(" | ", Cells.All.Where(c => c.Value != null && !(c.Value is bool) && c.Text.Length > 0).Select(c => c.Text));
            tn.Text = s ?? "";
        }

        internal void ApplyAppearance()
        {
            var a = Override.NodeAppearance;
            tn.BackColor = a.BackColor;
            tn.ForeColor = a.ForeColor;
        }
    }

    public class NodeEnumerator : IEnumerator
    {
        private readonly IEnumerator inner;
        internal NodeEnumerator(IEnumerator inner) { this.inner = inner; }
        public UltraTreeNode Current { get { return UltraTreeNode.Of((TreeNode)inner.Current); } }
        object IEnumerator.Current { get { return Current; } }
        public bool MoveNext() { return inner.MoveNext(); }
        public void Reset() { inner.Reset(); }
    }

    public class TreeNodesCollection : IEnumerable
    {
        private readonly TreeNodeCollection nodes;
        private readonly UltraTreeNode parentNode;
        private readonly UltraTree tree;
        internal TreeNodesCollection(TreeNodeCollection nodes, UltraTreeNode parentNode, UltraTree tree = null) { this.nodes = nodes; this.parentNode = parentNode; this.tree = tree; }

        private readonly List<UltraTreeNode> hiddenNodes = new List<UltraTreeNode>();
        public int Count { get { return nodes.Count + hiddenNodes.Count; } }
        internal void SetHidden(UltraTreeNode node, bool hide)
        {
            node.hidden = hide;
            if (hide) { hiddenNodes.Add(node); nodes.Remove(node.tn); return; }
            hiddenNodes.Remove(node);
            // back before the first visible node that followed it when it was hidden
            int i = 0;
            while (i < nodes.Count && order.IndexOf(UltraTreeNode.Of(nodes[i])) < order.IndexOf(node)) i++;
            nodes.Insert(i, node.tn);
        }
        private readonly List<UltraTreeNode> order = new List<UltraTreeNode>();
        /// <summary>
        /// Indexing, Exists and IndexOf look only at nodes still in the TreeView, so hidden nodes
        /// are skipped here. Enumeration returns the hidden nodes after the shown ones. In
        /// Infragistics a hidden node keeps its place in the collection.
        /// </summary>
        public UltraTreeNode this[int index] { get { return UltraTreeNode.Of(nodes[index]); } }
        public UltraTreeNode this[string key] { get { var n = nodes[key]; if (n == null) throw new KeyNotFoundException(key); return UltraTreeNode.Of(n); } }
        public bool Exists(string key) { return nodes.ContainsKey(key); }
        /// <summary>The column set of the nodes here: the parent's, else the tree's (made on first use).</summary>
        public UltraTreeColumnSet ColumnSetResolved
        {
            get
            {
                if (parentNode != null && parentNode.Override.ColumnSet != null) return parentNode.Override.ColumnSet;
                var t = tree ?? (parentNode == null ? null : parentNode.Control);
                if (t == null) return null;
                if (t.Override.ColumnSet == null) t.Override.ColumnSet = t.ColumnSettings.RootColumnSet ?? new UltraTreeColumnSet();
                return t.Override.ColumnSet;
            }
        }

        public UltraTreeNode Add() { return Add(new UltraTreeNode()); }
        public UltraTreeNode Add(string key) { return Add(new UltraTreeNode(key, key)); }
        public UltraTreeNode Add(string key, string text) { return Add(new UltraTreeNode(key, text)); }
        public UltraTreeNode Add(UltraTreeNode node) { nodes.Add(node.tn); node.owner = this; order.Add(node); node.ApplyAppearance(); return node; }
        public void AddRange(UltraTreeNode[] items) { foreach (var n in items) Add(n); }
        public UltraTreeNode Insert(int index) { return Insert(index, new UltraTreeNode()); }
        public UltraTreeNode Insert(int index, UltraTreeNode node) { nodes.Insert(index, node.tn); node.owner = this; order.Insert(Math.Min(index, order.Count), node); return node; }
        public UltraTreeNode Insert(int index, string key, string text) { return Insert(index, new UltraTreeNode(key, text)); }
        public void Remove(UltraTreeNode node) { nodes.Remove(node.tn); hiddenNodes.Remove(node); order.Remove(node); node.owner = null; }
        public void RemoveAt(int index) { Remove(this[index]); }
        public void Clear() { nodes.Clear(); hiddenNodes.Clear(); order.Clear(); }
        public int IndexOf(UltraTreeNode node) { return nodes.IndexOf(node.tn); }
        public NodeEnumerator GetEnumerator() { return new NodeEnumerator(nodes.Cast<TreeNode>().Concat(hiddenNodes.Select(n => n.tn)).ToArray().GetEnumerator()); }
        IEnumerator IEnumerable.GetEnumerator() { return GetEnumerator(); }
    }

    public class SelectedNodesCollection : IEnumerable
    {
        internal readonly List<UltraTreeNode> list = new List<UltraTreeNode>();
        public int Count { get { return list.Count; } }
        public UltraTreeNode this[int index] { get { return list[index]; } }
        public bool Contains(UltraTreeNode node) { return list.Contains(node); }
        public void Clear() { list.Clear(); }
        public void Add(UltraTreeNode node) { if (!list.Contains(node)) list.Add(node); }
        public SelectedNodesCollection Clone() { var c = new SelectedNodesCollection(); c.list.AddRange(list); return c; }
        public void SortByPosition() { list.Sort((a, b) => Path(a).CompareTo(Path(b))); }
        private static string Path(UltraTreeNode n) { var s = ""; for (var x = n; x != null; x = x.Parent) s = x.Index.ToString("D6") + "." + s; return s; }
        public IEnumerator GetEnumerator() { return list.ToArray().GetEnumerator(); }
    }

    /// <summary>TreeView underneath; the Infragistics events are raised from the TreeView ones.</summary>
    public class UltraTree : TreeView, ISupportInitialize
    {
        public UltraTree()
        {
            Nodes = new TreeNodesCollection(base.Nodes, null, this);
            SelectedNodes = new SelectedNodesCollection();
            Override = new TreeOverride();
            ColumnSettings = new UltraTreeColumnSettings();
            Appearance = new Appearance();
            HideSelection = false;
        }

        public new event BeforeNodeSelectEventHandler BeforeSelect;
        public new event AfterNodeSelectEventHandler AfterSelect;
        public event BeforeNodeChangedEventHandler BeforeActivate;
        public event AfterNodeChangedEventHandler AfterActivate;
        public new event BeforeCheckEventHandler BeforeCheck;
        public new event AfterNodeChangedEventHandler AfterCheck;
        public event UIElementEventHandler MouseEnterElement;
        public event EventHandler SelectionDragStart;

        public new TreeNodesCollection Nodes { get; private set; }
        public SelectedNodesCollection SelectedNodes { get; private set; }
        public TreeOverride Override { get; private set; }
        public UltraTreeColumnSettings ColumnSettings { get; private set; }
        public Appearance Appearance { get; set; }
        public SelectionBehavior SelectionBehavior { get; set; }
        public bool AllowAutoDragScrolling { get; set; }
        public UltraTreeNode HotTrackingNode { get; set; }
        public ViewStyle ViewStyle { get; set; }

        public void EndUpdate(bool forceSynchronousPaint) { EndUpdate(); }

        public UltraTreeNode ActiveNode
        {
            // The active node here is the TreeView's selected node, so setting it also selects
            // that node; Infragistics keeps the active node apart from the selected nodes.
            get { return UltraTreeNode.Of(SelectedNode); }
            set { SelectedNode = value == null ? null : value.tn; }
        }

        public UltraTreeNode GetNodeByKey(string key)
        {
            var found = base.Nodes.Find(key, true);
            return found.Length == 0 ? null : UltraTreeNode.Of(found[0]);
        }

        public UltraTreeNode GetNodeFromPoint(Point p) { return UltraTreeNode.Of(GetNodeAt(p)); }
        public UltraTreeNode GetNodeFromPoint(int x, int y) { return UltraTreeNode.Of(GetNodeAt(x, y)); }

        public void BeginInit() { }
        public void EndInit() { }

        protected override void OnBeforeSelect(TreeViewCancelEventArgs e)
        {
            base.OnBeforeSelect(e);
            var n = UltraTreeNode.Of(e.Node);
            if (BeforeActivate != null) { var a = new CancelableNodeEventArgs(n); BeforeActivate(this, a); if (a.Cancel) { e.Cancel = true; return; } }
            if (BeforeSelect != null)
            {
                var sel = new SelectedNodesCollection();
                if (n != null) sel.list.Add(n);
                var a = new BeforeSelectEventArgs(sel);
                BeforeSelect(this, a);
                if (a.Cancel) e.Cancel = true;
            }
        }

        protected override void OnAfterSelect(TreeViewEventArgs e)
        {
            base.OnAfterSelect(e);
            var n = UltraTreeNode.Of(e.Node);
            // a tree that sets no selection type selects several nodes with Ctrl (trees meant to select one set Single)
            bool extend = (ModifierKeys & Keys.Control) == Keys.Control && new[] { SelectType.Default, SelectType.Extended, SelectType.ExtendedAutoDrag }.Contains(Override.SelectionType);
            if (!extend) SelectedNodes.list.Clear();
            if (n != null && !SelectedNodes.list.Contains(n)) SelectedNodes.list.Add(n);
            if (AfterActivate != null) AfterActivate(this, new NodeEventArgs(n));
            if (AfterSelect != null) AfterSelect(this, new SelectEventArgs(SelectedNodes));
        }

        protected override void OnBeforeCheck(TreeViewCancelEventArgs e)
        {
            base.OnBeforeCheck(e);
            if (BeforeCheck == null) return;
            var a = new BeforeCheckEventArgs(UltraTreeNode.Of(e.Node));
            BeforeCheck(this, a);
            e.Cancel = a.Cancel;
        }

        protected override void OnAfterCheck(TreeViewEventArgs e)
        {
            base.OnAfterCheck(e);
            if (AfterCheck != null) AfterCheck(this, new NodeEventArgs(UltraTreeNode.Of(e.Node)));
        }

        private TreeNode pressedNode;

        protected override void OnMouseDown(MouseEventArgs e)
        {
            pressedNode = GetNodeAt(e.Location);
            base.OnMouseDown(e);
        }

        protected override void OnItemDrag(ItemDragEventArgs e)
        {
            base.OnItemDrag(e);
            // the pressed node is selected at the press (Mono's TreeView selects on the release only, and
            // its ItemDrag names the node under the mouse once it has moved); a drag from a node already
            // selected keeps the whole selection
            var n = UltraTreeNode.Of(pressedNode);
            if (n != null && !n.Selected) SelectedNode = pressedNode;
            if (SelectionDragStart != null) SelectionDragStart(this, EventArgs.Empty);
        }

        protected override void OnMouseMove(MouseEventArgs e)
        {
            base.OnMouseMove(e);
            var n = GetNodeAt(e.Location);
            var hot = UltraTreeNode.Of(n);
            if (hot == HotTrackingNode) return;
            HotTrackingNode = hot;
            if (MouseEnterElement == null || n == null) return;
            var el = new UIElement { Rect = n.Bounds };
            el.AddContext(hot);
            MouseEnterElement(this, new UIElementEventArgs(el));
        }
    }
}
