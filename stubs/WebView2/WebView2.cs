// Stand-in for Microsoft Edge WebView2 (Microsoft.Web.WebView2.WinForms and .Core): the Edge runtime it drives
// does not exist here. Only the members 022's pane calls. The control renders no page: it shows the file name of
// the page it was sent to (Source), or that it holds an HTML string; about:blank shows nothing.
using System;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Threading.Tasks;
using System.Windows.Forms;
using Microsoft.Web.WebView2.Core;

namespace Microsoft.Web.WebView2.Core
{
    public class CoreWebView2EnvironmentOptions { }

    public class CoreWebView2Environment
    {
        public string BrowserExecutableFolder { get; private set; }
        public string UserDataFolder { get; private set; }

        public static Task<CoreWebView2Environment> CreateAsync(string browserExecutableFolder, string userDataFolder, CoreWebView2EnvironmentOptions options)
        {
            Directory.CreateDirectory(userDataFolder);
            return Task.FromResult(new CoreWebView2Environment { BrowserExecutableFolder = browserExecutableFolder, UserDataFolder = userDataFolder });
        }
    }

    public class CoreWebView2Settings
    {
        public bool AreHostObjectsAllowed { get; set; } = true;
    }

    public class CoreWebView2
    {
        public CoreWebView2Environment Environment { get; internal set; }
        public CoreWebView2Settings Settings { get; } = new CoreWebView2Settings();
    }
}

namespace Microsoft.Web.WebView2.WinForms
{
    public class CoreWebView2CreationProperties { }

    public class WebView2 : Control, ISupportInitialize
    {
        private Uri _source;
        private string _html;

        public bool AllowExternalDrop { get; set; }
        public CoreWebView2CreationProperties CreationProperties { get; set; }
        public Color DefaultBackgroundColor { get => BackColor; set => BackColor = value; }
        public double ZoomFactor { get; set; } = 1;
        public CoreWebView2 CoreWebView2 { get; private set; }

        public Task EnsureCoreWebView2Async(CoreWebView2Environment environment = null)
        {
            if (CoreWebView2 == null) CoreWebView2 = new CoreWebView2 { Environment = environment };
            return Task.CompletedTask;
        }

        /// <summary>The page shown; about:blank when none.</summary>
        public Uri Source
        {
            get => _source ?? new Uri("about:blank");
            set { _source = value; _html = null; Invalidate(); }
        }

        /// <summary>The HTML string last sent by NavigateToString; null after Source is set.</summary>
        public string HtmlContent => _html;

        public void NavigateToString(string htmlContent)
        {
            _source = new Uri("about:blank");
            _html = htmlContent;
            Invalidate();
        }

        public void BeginInit() { }
        public void EndInit() { }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            string text = _html != null ? "HTML" : Source.IsFile ? Path.GetFileName(Source.LocalPath) : "";
            TextRenderer.DrawText(e.Graphics, text, Font, ClientRectangle, Color.Black, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
        }
    }
}
