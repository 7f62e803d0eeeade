// Stand-in for Infragistics.Win.ToolTip (not served by any registry), written from the project's calls:
// a tool tip shown for a control at a screen point, drawn by a WinForms ToolTip.
using System;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win
{
    public class ToolTip : IDisposable
    {
        private readonly Control _owner;
        private readonly System.Windows.Forms.ToolTip _tip = new System.Windows.Forms.ToolTip();

        public ToolTip(Control owner) { _owner = owner; }

        public string ToolTipText { get; set; }
        public string ToolTipTitle { get { return _tip.ToolTipTitle; } set { _tip.ToolTipTitle = value; } }
        public Font Font { get; set; }
        public int InitialDelay { get { return _tip.InitialDelay; } set { _tip.InitialDelay = value; } }
        public int AutoPopDelay { get { return _tip.AutoPopDelay; } set { _tip.AutoPopDelay = value; } }
        public bool IsVisible { get; private set; }

        /// <summary>Shows the text at a screen point.</summary>
        public void Show(Point screenPoint)
        {
            if (_owner == null || _owner.IsDisposed) return;
            Point p = _owner.PointToClient(screenPoint);
            _tip.Show(ToolTipText ?? "", _owner, p.X, p.Y + 20, AutoPopDelay > 0 ? AutoPopDelay : 5000);
            IsVisible = true;
        }
        public void Show() { Show(Cursor.Position); }

        public void Hide()
        {
            if (_owner != null && !_owner.IsDisposed) _tip.Hide(_owner);
            IsVisible = false;
        }

        public void Dispose() { _tip.Dispose(); }
    }
}
