// Stand-in for Infragistics.Win.UltraWinToolbars.Resources (Infragistics, not served by any registry), written from the project's calls.
namespace Infragistics.Win.UltraWinToolbars
{
    public static class Resources
    {
        public static readonly Infragistics.Shared.ResourceCustomizer Customizer = new Infragistics.Shared.ResourceCustomizer();
    }

    /// <summary>The image editor of the customize dialog; the stand-in has no editor and reports no change.</summary>
    public class CustomizeDialogImageEditor : System.IDisposable
    {
        public CustomizeDialogImageEditor(System.Drawing.Image image) { Image = image; }
        public System.Drawing.Image Image { get; private set; }
        public System.Windows.Forms.IWin32Window Owner { get; set; }
        public bool IsModified { get { return false; } }
        public System.Windows.Forms.DialogResult ShowDialog() { return System.Windows.Forms.DialogResult.Cancel; }
        public void Dispose() { }
    }
}
