// Stand-in for the designer controls of Infragistics.Win.UltraWinDock (Infragistics, not served by any registry), written from the project's calls.
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinDock
{
    /// <summary>A docked edge holding panes; the manager shows its own areas and hides the designer's.</summary>
    public class WindowDockingArea : Panel
    {
        public UltraDockManager Owner { get; set; }
    }

    /// <summary>Holds one pane's control under a caption bar.</summary>
    public class DockableWindow : Panel
    {
        public UltraDockManager Owner { get; set; }
        internal Label Caption;
    }

    /// <summary>Tab strip of unpinned panes; panes stay pinned in the stand-in, so it stays empty.</summary>
    public class UnpinnedTabArea : Control
    {
        public UltraDockManager Owner { get; set; }
    }

    public class AutoHideControl : Control
    {
        public UltraDockManager Owner { get; set; }
    }

    public class FloatingWindowContainer : Form { }
}
