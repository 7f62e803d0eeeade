// Stand-in for Infragistics.Win.UltraWinDock (Infragistics, not served by any registry): enums, event args and small types, written from the project's calls.
using System;
using System.ComponentModel;

namespace Infragistics.Win.UltraWinDock
{
    public enum DockedLocation { Floating = 0, DockedLeft = 1, DockedRight = 2, DockedTop = 3, DockedBottom = 4 }
    public enum DockedSide { Left = 0, Right = 1, Top = 2, Bottom = 3 }
    public enum ChildPaneStyle { Default = 0, HorizontalSplit = 1, VerticalSplit = 2, TabGroup = 3, SlidingGroup = 4 }
    public enum DragWindowStyle { Default = 0, Standard = 1, StandardOutsideLive = 2, OutlinePaneOnly = 3, LayeredWindow = 4, LayeredWindowWithIndicators = 5, LayeredWindowWithoutTransparency = 6, LayeredWithIndicators = 7, DockImmediately = 8 }
    public enum DockAreaLayoutStyle { Default = 0, FillContainer = 1, Horizontal = 2, Vertical = 3 }
    public enum PaneButton { Close = 0, Hide = 1, Pin = 2, Maximize = 3, Minimize = 4, Menu = 5 }
    public enum PaneDoubleClickAction { Default = 0, None = 1, ToggleDockedState = 2, ToggleMaximize = 3 }
    public enum WindowStyle { Default = 0, VisualStudio2005 = 1, Office2003 = 2, Office2007 = 3, VisualStudio2008 = 4 }
    public enum Location { Default = 0, AboveContainer = 1, BelowContainer = 2 }

    public static class Resources
    {
        public static readonly Infragistics.Shared.ResourceCustomizer Customizer = new Infragistics.Shared.ResourceCustomizer();
    }

    public class InitializePaneEventArgs : EventArgs
    {
        public InitializePaneEventArgs(DockablePaneBase pane, bool createdAutomatically) { Pane = pane; CreatedAutomatically = createdAutomatically; }
        public DockablePaneBase Pane { get; private set; }
        public bool CreatedAutomatically { get; private set; }
    }

    public class PaneHiddenEventArgs : EventArgs
    {
        public PaneHiddenEventArgs(DockableControlPane pane) { Pane = pane; }
        public DockableControlPane Pane { get; private set; }
    }

    public class PaneDisplayedEventArgs : EventArgs
    {
        public PaneDisplayedEventArgs(DockableControlPane pane) { Pane = pane; }
        public DockableControlPane Pane { get; private set; }
    }

    public class CancelablePaneButtonEventArgs : CancelEventArgs
    {
        public CancelablePaneButtonEventArgs(DockableControlPane pane, PaneButton button) { Pane = pane; Button = button; }
        public DockableControlPane Pane { get; private set; }
        public PaneButton Button { get; private set; }
    }

    public delegate void InitializePaneEventHandler(object sender, InitializePaneEventArgs e);
    public delegate void PaneHiddenEventHandler(object sender, PaneHiddenEventArgs e);
    public delegate void PaneDisplayedEventHandler(object sender, PaneDisplayedEventArgs e);
    public delegate void CancelablePaneButtonEventHandler(object sender, CancelablePaneButtonEventArgs e);

    /// <summary>
    /// The stub's manager reads only AllowClose of these settings. The other flags, the
    /// double-click action and both appearances are stored and change nothing, unlike Infragistics,
    /// which applies them to the pane.
    /// </summary>
    public class DockablePaneSettings
    {
        private Appearance captionAppearance = new Appearance(), tabAppearance = new Appearance();
        public DefaultableBoolean AllowClose { get; set; }
        public DefaultableBoolean AllowDockAsTab { get; set; }
        public DefaultableBoolean AllowDragging { get; set; }
        public DefaultableBoolean AllowFloating { get; set; }
        public DefaultableBoolean AllowMaximize { get; set; }
        public DefaultableBoolean AllowMinimize { get; set; }
        public DefaultableBoolean AllowPin { get; set; }
        public PaneDoubleClickAction DoubleClickAction { get; set; }
        public Appearance CaptionAppearance { get { return captionAppearance; } set { captionAppearance = value ?? new Appearance(); } }
        public Appearance TabAppearance { get { return tabAppearance; } set { tabAppearance = value ?? new Appearance(); } }
    }

    public class DockableGroupSettings
    {
        /// <summary>
        /// TabLocation is stored only, and the stub's tab groups keep the tab strip's default
        /// place, unlike Infragistics, which places the tabs by it.
        /// </summary>
        public Location TabLocation { get; set; }
    }
}
