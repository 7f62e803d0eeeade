// Stand-in for Infragistics.Win.UltraWinToolTip (Infragistics, not served by any registry), written from the project's calls.
// A Component over a WinForms ToolTip: each control gets its tooltip text and title.
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinToolTip
{
    public class UltraToolTipInfo
    {
        public UltraToolTipInfo() { Enabled = DefaultableBoolean.True; }
        public UltraToolTipInfo(string toolTipText, ToolTipImage toolTipImage, string toolTipTitle, DefaultableBoolean enabled)
        {
            ToolTipText = toolTipText; ToolTipImage = toolTipImage; ToolTipTitle = toolTipTitle; Enabled = enabled;
        }
        public string ToolTipText { get; set; }
        public string ToolTipTitle { get; set; }
        public ToolTipImage ToolTipImage { get; set; }
        public DefaultableBoolean Enabled { get; set; }
    }

    public class UltraToolTipManager : Component
    {
        private readonly System.Windows.Forms.ToolTip tip = new System.Windows.Forms.ToolTip();
        private readonly Dictionary<Control, UltraToolTipInfo> infos = new Dictionary<Control, UltraToolTipInfo>();
        private Control shownOn;

        public UltraToolTipManager() { Appearance = new Appearance(); }
        public UltraToolTipManager(IContainer container) : this() { if (container != null) container.Add(this); }

        public Appearance Appearance { get; set; }
        public Control ContainingControl { get; set; }
        public ToolTipDisplayStyle DisplayStyle { get; set; }
        public int InitialDelay { get { return tip.InitialDelay; } set { tip.InitialDelay = value; } }
        public int AutoPopDelay { get { return tip.AutoPopDelay; } set { tip.AutoPopDelay = value; } }

        public void SetUltraToolTip(Control control, UltraToolTipInfo info)
        {
            infos[control] = info;
            // Only the text goes to the hover tooltip here, while Infragistics also shows the
            // title and image.
            tip.SetToolTip(control, info == null || info.Enabled == DefaultableBoolean.False ? null : info.ToolTipText);
        }

        /// <summary>
        /// A new info is stored but not given to the WinForms tooltip, so its text shows on hover
        /// only after SetUltraToolTip is called. Infragistics applies changes to the returned info
        /// directly.
        /// </summary>
        public UltraToolTipInfo GetUltraToolTip(Control control)
        {
            UltraToolTipInfo info;
            if (!infos.TryGetValue(control, out info)) { info = new UltraToolTipInfo(); infos[control] = info; }
            return info;
        }

        /// <summary>Shows the control's tooltip now, below the cursor.</summary>
        public void ShowToolTip(Control control)
        {
            UltraToolTipInfo info;
            if (!infos.TryGetValue(control, out info) || info == null || string.IsNullOrEmpty(info.ToolTipText)) return;
            HideToolTip();
            tip.ToolTipTitle = info.ToolTipTitle ?? "";
            var p = control.PointToClient(Cursor.Position);
            tip.Show(info.ToolTipText, control, p.X + 12, p.Y + 18, tip.AutoPopDelay > 0 ? tip.AutoPopDelay : 5000);
            shownOn = control;
        }

        public void HideToolTip()
        {
            if (shownOn != null && !shownOn.IsDisposed) tip.Hide(shownOn);
            shownOn = null;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) tip.Dispose();
            base.Dispose(disposing);
        }
    }
}
