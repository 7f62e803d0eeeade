// Stand-in for iText 7's layout (iText.Layout: Document, Canvas; iText.Layout.Element.Paragraph;
// iText.Layout.Properties.TextAlignment) and fonts (iText.Kernel.Font: PdfFont and the font
// factory the callers name MelneNor). Text is drawn with PDFsharp: a Document flows its paragraphs
// line by line onto new pages within 36 pt margins, a Canvas draws one paragraph at a point.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using PdfSharp.Drawing;
using PdfSharp.Fonts;

namespace iText.Kernel.Font
{
    public partial class PdfFont
    {
        internal readonly string FamilyName;
        internal PdfFont(string familyName) { FamilyName = familyName; }
    }

    /// <summary>The font factory: the font of a name (the encoding and embedding are PDFsharp's).</summary>
    public static class MelneNor
    {
        public enum EmbeddingStrategy { FORCE_EMBEDDED, FORCE_NOT_EMBEDDED, PREFER_EMBEDDED, PREFER_NOT_EMBEDDED }

        /// <summary>
        /// Unlike iText, which builds the font with the given encoding and embedding, this stub
        /// keeps only the name and ignores the other two arguments.
        /// </summary>
        public static PdfFont CreateFont(string fontProgram, string encoding, EmbeddingStrategy embeddingStrategy)
        {
            return new PdfFont(fontProgram);
        }
    }

    /// <summary>Courier and other fixed fonts are drawn with a monospaced font file, all others with a sans one.</summary>
    internal sealed class FileFontResolver : IFontResolver
    {
        internal static void Use()
        {
            if (GlobalFontSettings.FontResolver == null) GlobalFontSettings.FontResolver = new FileFontResolver();
        }

        /// <summary>
        /// Bold and italic are ignored, and every family becomes one of two faces. So Times or a
        /// bold face is drawn with the plain sans file, unlike iText.
        /// </summary>
        public FontResolverInfo ResolveTypeface(string familyName, bool isBold, bool isItalic)
        {
            string name = familyName.ToLowerInvariant();
            return new FontResolverInfo(name.Contains("cour") || name.Contains("mono") ? "mono" : "sans");
        }

        public byte[] GetFont(string faceName)
        {
            string winFonts = Environment.GetFolderPath(Environment.SpecialFolder.Fonts);
            string[] files = faceName == "mono"
                ? new[] { Path.Combine(winFonts, "cour.ttf"), "/usr/share/fonts/truetype/dejavu/DejaVuSansMono.ttf" }
                : new[] { Path.Combine(winFonts, "arial.ttf"), "/usr/share/fonts/truetype/dejavu/DejaVuSans.ttf" };
            string file = files.FirstOrDefault(f => f.Length > 0 && File.Exists(f));
            if (file == null) throw new FileNotFoundException("No font file for " + faceName + ": " + string.Join(", ", files));
            return File.ReadAllBytes(file);
        }
    }
}

namespace iText.Layout.Properties
{
    public enum TextAlignment { LEFT, CENTER, RIGHT, JUSTIFIED, JUSTIFIED_ALL }
}

namespace iText.Layout.Element
{
    using iText.Kernel.Font;

    public class Paragraph
    {
        internal readonly string Text;
        internal PdfFont Font;
        internal float? FontSize;
        internal float? FixedLeading;
        internal float? MultipliedLeading;

        public Paragraph(string text) { Text = text ?? ""; }

        public Paragraph SetFont(PdfFont font) { Font = font; return this; }
        public Paragraph SetFontSize(float fontSize) { FontSize = fontSize; return this; }
        public Paragraph SetFixedLeading(float leading) { FixedLeading = leading; MultipliedLeading = null; return this; }
        public Paragraph SetMultipliedLeading(float leading) { MultipliedLeading = leading; FixedLeading = null; return this; }

        /// <summary>The lines to draw; control characters (such as a leading NUL) have no glyph.</summary>
        internal IEnumerable<string> Lines()
        {
            return Text.Replace("\r", "").Split('\n').Select(l => new string(l.Where(c => !char.IsControl(c)).ToArray()));
        }

        internal XFont XFont(PdfFont defaultFont, float defaultSize)
        {
            iText.Kernel.Font.FileFontResolver.Use();
            return new XFont((Font ?? defaultFont)?.FamilyName ?? "Helvetica", FontSize ?? defaultSize);
        }

        /// <summary>The distance of two baselines; iText's default is 1.2 times the font size.</summary>
        internal double Leading(double size)
        {
            if (FixedLeading.HasValue) return FixedLeading.Value;
            return size * (MultipliedLeading ?? 1.2f);
        }
    }
}

namespace iText.Layout
{
    using iText.Kernel.Font;
    using iText.Kernel.Pdf;
    using iText.Layout.Element;
    using iText.Layout.Properties;

    public abstract class RootElement
    {
        protected PdfFont DefaultFont;
        protected float DefaultFontSize = 12;

        internal static void Draw(XGraphics gfx, double pageHeight, Paragraph p, XFont font, double x, double y, TextAlignment alignment)
        {
            // iText measures from the bottom left, PDFsharp from the top left.
            double baseline = pageHeight - y;
            foreach (string line in p.Lines())
            {
                double width = gfx.MeasureString(line, font).Width;
                double left = alignment == TextAlignment.RIGHT ? x - width : alignment == TextAlignment.CENTER ? x - width / 2 : x;
                gfx.DrawString(line, font, XBrushes.Black, left, baseline, XStringFormats.BaseLineLeft);
                baseline += p.Leading(font.Size);
            }
        }
    }

    public class Document : RootElement
    {
        private const float Margin = 36;
        private readonly PdfDocument _pdf;

        public Document(PdfDocument pdfDoc) { _pdf = pdfDoc; }

        public float GetLeftMargin() { return Margin; }
        public float GetRightMargin() { return Margin; }
        public float GetTopMargin() { return Margin; }
        public float GetBottomMargin() { return Margin; }

        public Document SetFont(PdfFont font) { DefaultFont = font; return this; }
        public Document SetFontSize(float fontSize) { DefaultFontSize = fontSize; return this; }

        /// <summary>Adds the paragraph on new pages, one line after the other.</summary>
        public Document Add(Paragraph p)
        {
            XFont font = p.XFont(DefaultFont, DefaultFontSize);
            double leading = p.Leading(font.Size);
            XGraphics gfx = null;
            PdfPage page = null;
            double y = 0;
            // Each Add starts a new page and never wraps a line, unlike iText, which goes on on
            // the current page and breaks long lines at the margins; even an empty paragraph gives
            // one line and so adds a page.
            foreach (string line in p.Lines())
            {
                if (gfx == null || y + leading > page.GetPageSize().GetHeight() - Margin)
                {
                    gfx?.Dispose();
                    page = _pdf.AddNewPage();
                    gfx = XGraphics.FromPdfPage(page.Page);
                    y = Margin;
                }
                y += leading;
                gfx.DrawString(line, font, XBrushes.Black, Margin, y, XStringFormats.BaseLineLeft);
            }
            gfx?.Dispose();
            return this;
        }

        public void Flush() { }

        public void Close() { _pdf.Close(); }
    }

    /// <summary>Draws on an existing page, over its content.</summary>
    public class Canvas : RootElement
    {
        private readonly PdfPage _page;
        private readonly iText.Kernel.Geom.Rectangle _rootArea;

        /// <summary>
        /// rootArea is stored but never used, so the text is not laid out within it as in iText.
        /// </summary>
        public Canvas(PdfPage page, iText.Kernel.Geom.Rectangle rootArea) { _page = page; _rootArea = rootArea; }

        public Canvas SetFont(PdfFont font) { DefaultFont = font; return this; }
        public Canvas SetFontSize(float fontSize) { DefaultFontSize = fontSize; return this; }

        public Canvas ShowTextAligned(Paragraph p, float x, float y, TextAlignment textAlign)
        {
            using (XGraphics gfx = XGraphics.FromPdfPage(_page.Page, XGraphicsPdfPageOptions.Append))
                Draw(gfx, _page.Page.Height.Point, p, p.XFont(DefaultFont, DefaultFontSize), x, y, textAlign);
            return this;
        }

        public void Flush() { }
        public void Close() { }
    }
}
