// Stand-in for Infragistics.Win.UltraWinToolbars.UltraToolbarsDockArea (Infragistics, not served by any registry), written from the project's calls.
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinToolbars
{
    /// <summary>One edge of the form; the manager puts the strips of that edge in it.</summary>
    public class UltraToolbarsDockArea : Panel
    {
        private DockedPosition dockedPosition;
        private UltraToolbarsManager manager;

        public UltraToolbarsDockArea() { Dock = DockStyle.Top; }

        public DockedPosition DockedPosition
        {
            get { return dockedPosition; }
            set
            {
                dockedPosition = value;
                Dock = value == DockedPosition.Bottom ? DockStyle.Bottom
                     : value == DockedPosition.Left ? DockStyle.Left
                     : value == DockedPosition.Right ? DockStyle.Right : DockStyle.Top;
            }
        }

        public UltraToolbarsManager ToolbarsManager
        {
            get { return manager; }
            set
            {
                if (manager != null) manager.dockAreas.Remove(this);
                manager = value;
                if (manager != null && !manager.dockAreas.Contains(this)) manager.dockAreas.Add(this);
            }
        }
    }
}
