// Stand-in for Infragistics.Win.UltraWinTree (Infragistics, not served by any registry): enums and event args, written from the project's calls.
using System;
using System.ComponentModel;

namespace Infragistics.Win.UltraWinTree
{
    /// <summary>
    /// Enum values and event-argument types for the tree control's select, activate and check
    /// events; each argument object carries either one node or a collection of selected nodes, and
    /// the cancelable ones let a handler stop the action by setting Cancel.
    /// </summary>
    public enum AllowCellEdit { Default = 0, Disallow = 1, ReadOnly = 2, Full = 3 }
    public enum SelectType { Default = 0, None = 1, Single = 2, Extended = 3, SingleAutoDrag = 4, ExtendedAutoDrag = 5 }
    public enum SelectionBehavior { Default = 0, Node = 1, FullRow = 2, SelectActiveNode = 3, SelectAll = 4 }
    public enum ViewStyle { Default = 0, Standard = 1, OutlookExpress = 2, Grid = 3, FreeForm = 4, SingleBand = 5, VisualStudio2005 = 6 }
    public enum SortType { Default = 0, None = 1, Ascending = 2, Descending = 3 }
    public enum NodeStyle { Default = 0, Standard = 1, CheckBox = 2, CheckBoxTriState = 3, OptionButton = 4, Synchronized = 5 }
    public enum ButtonDisplayStyle { Default = 0, Always = 1, Never = 2, OnMouseEnter = 3, OnCellActivate = 4 }
    public enum TabNavigation { Default = 0, NextNode = 1, NextControl = 2, SpecifiedOrder = 3 }
    public enum CellClickAction { Default = 0, ActivateCell = 1, EditCell = 2, SelectNodeOnly = 3 }
    public enum ShowEditorButtons { Default = 0, Always = 1, ActiveAndHotTracked = 2, OnCellEnter = 3, Never = 4 }

    public class NodeEventArgs : EventArgs
    {
        public NodeEventArgs(UltraTreeNode node) { TreeNode = node; }
        public UltraTreeNode TreeNode { get; private set; }
    }

    public class CancelableNodeEventArgs : CancelEventArgs
    {
        public CancelableNodeEventArgs(UltraTreeNode node) { TreeNode = node; }
        public UltraTreeNode TreeNode { get; private set; }
    }

    public class BeforeCheckEventArgs : CancelableNodeEventArgs
    {
        public BeforeCheckEventArgs(UltraTreeNode node) : base(node) { }
    }

    public class BeforeSelectEventArgs : CancelEventArgs
    {
        public BeforeSelectEventArgs(SelectedNodesCollection newSelections) { NewSelections = newSelections; }
        public SelectedNodesCollection NewSelections { get; private set; }
    }

    public class SelectEventArgs : EventArgs
    {
        public SelectEventArgs(SelectedNodesCollection newSelections) { NewSelections = newSelections; }
        public SelectedNodesCollection NewSelections { get; private set; }
    }

    public delegate void AfterNodeChangedEventHandler(object sender, NodeEventArgs e);
    public delegate void BeforeNodeChangedEventHandler(object sender, CancelableNodeEventArgs e);
    public delegate void BeforeCheckEventHandler(object sender, BeforeCheckEventArgs e);
    public delegate void BeforeNodeSelectEventHandler(object sender, BeforeSelectEventArgs e);
    public delegate void AfterNodeSelectEventHandler(object sender, SelectEventArgs e);
}
