// Stand-in for the Gnostice documents library (Gnostice.Documents, Gnostice.Graphics and the WinForms
// DocumentViewer): only the members 017's pane calls. The viewer renders no document format: it takes the
// file and shows its name. The licence key is never accepted (ActivateLicense always refuses), so the viewer
// marks the view as unlicensed.
using System;
using System.Drawing;
using System.IO;
using System.Windows.Forms;

namespace Gnostice.Documents
{
    public static class Framework
    {
        /// <summary>No key is ever accepted here.</summary>
        public static bool IsLicensed => false;

        public static bool ActivateLicense(string key) => IsLicensed;
    }

    public enum PageSize { Letter, A4 }

    public class Margins { public float Bottom, Footer, Header, Left, Right, Top; }

    public class PageSettings
    {
        public float Height, Width;
        public Margins Margin;
        public Gnostice.Graphics.Orientation Orientation;
        public PageSize PageSize;
    }

    public class TXTFormatterSettings
    {
        public Font Font;
        public PageSettings PageSettings;
    }

    public class FormatterSettings { public TXTFormatterSettings TXT; }
}

namespace Gnostice.Graphics
{
    public enum Orientation { Portrait, Landscape }
    public enum CompositingMode { SourceOver, SourceCopy }
    public enum CompositingQuality { Default }
    public enum InterpolationMode { Default, HighQualityBicubic }
    public enum PixelOffsetMode { Default }
    public enum SmoothingMode { Default, HighQuality }
    public enum ResolutionMode { Screen }
    public enum TextRenderingHint { SystemDefault, AntiAliasGridFit }
    public enum MeasurementUnit { Inch }

    public class ImageRenderingSettings
    {
        public CompositingMode CompositingMode;
        public CompositingQuality CompositingQuality;
        public InterpolationMode InterpolationMode;
        public PixelOffsetMode PixelOffsetMode;
    }

    public class LineArtRenderingSettings { public SmoothingMode SmoothingMode; }

    public class ResolutionSettings
    {
        public float DpiX, DpiY;
        public ResolutionMode ResolutionMode;
    }

    public class TextRenderingSettings
    {
        public int TextContrast;
        public TextRenderingHint TextRenderingHint;
    }

    public class RenderingSettings
    {
        public ImageRenderingSettings Image;
        public LineArtRenderingSettings LineArt;
        public ResolutionSettings Resolution;
        public TextRenderingSettings Text;
    }
}

namespace Gnostice.Documents.Controls.WinForms
{
    public enum ScrollBarVisibility { Show, Hide }
    public enum Visibility { Show, Hide }
    public enum RotationAngle { Rotate0 }
    public enum ZoomMode { ActualSize = 0, FitPage = 1, FitWidth = 2, ZoomPercent = 4 }

    public class ScrollBarSettings
    {
        public int LargeChange, SmallChange, Value;
        public ScrollBarVisibility Visibility;
    }

    public class NavigationPane
    {
        public object ActivePage;
        public Point Location;
        public string Name;
        public int TabIndex, WidthPercentage;
        public Visibility Visibility;
        public bool Visible;
    }

    public class Preferences
    {
        public FormatterSettings FormatterSettings;
        public bool KeyNavigation;
        public Gnostice.Graphics.RenderingSettings RenderingSettings;
        public Gnostice.Graphics.MeasurementUnit Units;
    }

    public class ZoomSettings
    {
        public ZoomMode ZoomMode;
        public double ZoomPercent;
    }

    public class DocumentViewer : Control
    {
        public int BorderWidth, CurrentPage;
        public ScrollBarSettings HScrollBar { get; } = new ScrollBarSettings();
        public ScrollBarSettings VScrollBar { get; } = new ScrollBarSettings();
        public NavigationPane NavigationPane { get; } = new NavigationPane();
        public object PageLayout;
        public RotationAngle PageRotation;
        public Preferences Preferences { get; } = new Preferences();
        public ZoomSettings Zoom { get; } = new ZoomSettings();

        /// <summary>The file of the loaded document; null when none is loaded.</summary>
        public string DocumentFile { get; private set; }
        public bool IsDocumentLoaded => DocumentFile != null;

        /// <summary>
        /// The password is ignored here, while the Gnostice viewer uses it to open
        /// password-protected documents.
        /// </summary>
        public void LoadDocument(string fileName, string password)
        {
            if (!File.Exists(fileName)) throw new FileNotFoundException("Document not found", fileName);
            DocumentFile = fileName;
            Invalidate();
        }

        public void CloseDocument()
        {
            DocumentFile = null;
            Invalidate();
        }

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            if (DocumentFile == null) return;
            string text = Path.GetFileName(DocumentFile) + (Framework.IsLicensed ? "" : Environment.NewLine + "(unlicensed)");
            TextRenderer.DrawText(e.Graphics, text, Font, ClientRectangle, ForeColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter);
        }
    }
}
