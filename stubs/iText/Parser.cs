// Stand-in for iText 7's content parser (iText.Kernel.Pdf.Canvas.Parser: PdfTextExtractor, EventType,
// the render infos, the listener interfaces and LocationTextExtractionStrategy), the geometry it
// hands on (iText.Kernel.Geom: Vector, Matrix, LineSegment), page images (iText.Kernel.Pdf.Xobject,
// iText.IO.Image) and font names (iText.IO.Font). The letters and images of a page, with their
// positions, are read with PdfPig and handed to the listener: the letters of one text-showing
// operator as one chunk, as iText does.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using iText.Kernel.Geom;
using UglyToad.PdfPig.Content;

namespace iText.Kernel.Geom
{
    public partial class Rectangle
    {
        public Rectangle(Rectangle rect) : this(rect.GetX(), rect.GetY(), rect.GetWidth(), rect.GetHeight()) { }
    }

    public class Vector
    {
        private readonly float[] _values;
        public Vector(float x, float y, float z) { _values = new[] { x, y, z }; }

        public float Get(int index) { return _values[index]; }

        /// <summary>The vector times the matrix (row vector).</summary>
        public Vector Cross(Matrix m)
        {
            return new Vector(
                _values[0] * m.Get(Matrix.I11) + _values[1] * m.Get(Matrix.I21) + _values[2] * m.Get(Matrix.I31),
                _values[0] * m.Get(Matrix.I12) + _values[1] * m.Get(Matrix.I22) + _values[2] * m.Get(Matrix.I32),
                _values[0] * m.Get(Matrix.I13) + _values[1] * m.Get(Matrix.I23) + _values[2] * m.Get(Matrix.I33));
        }
    }

    /// <summary>A 3x3 transformation matrix [a b 0; c d 0; e f 1], read by the I.. indices.</summary>
    public class Matrix
    {
        public const int I11 = 0, I12 = 1, I13 = 2, I21 = 3, I22 = 4, I23 = 5, I31 = 6, I32 = 7, I33 = 8;
        private readonly float[] _values;

        public Matrix(float a, float b, float c, float d, float e, float f) { _values = new[] { a, b, 0, c, d, 0, e, f, 1 }; }

        /// <summary>A translation.</summary>
        public Matrix(float tx, float ty) : this(1, 0, 0, 1, tx, ty) { }

        public float Get(int index) { return _values[index]; }
    }

    public class LineSegment
    {
        private readonly Vector _start, _end;
        public LineSegment(Vector start, Vector end) { _start = start; _end = end; }

        public Vector GetStartPoint() { return _start; }
        public Vector GetEndPoint() { return _end; }
        public LineSegment TransformBy(Matrix m) { return new LineSegment(_start.Cross(m), _end.Cross(m)); }
    }
}

namespace iText.IO.Font
{
    public class FontNames
    {
        private readonly string _name;
        internal FontNames(string name) { _name = name; }
        public string GetFontName() { return _name; }
    }

    public class FontProgram
    {
        private readonly FontNames _names;
        internal FontProgram(string name) { _names = new FontNames(name); }
        public FontNames GetFontNames() { return _names; }
    }
}

namespace iText.Kernel.Font
{
    public partial class PdfFont
    {
        public iText.IO.Font.FontProgram GetFontProgram() { return new iText.IO.Font.FontProgram(FamilyName); }
    }
}

namespace iText.IO.Image
{
    public enum ImageType { JPEG, PNG, GIF, BMP, TIFF, WMF, PS, JPEG2000, JBIG2, RAW, NONE }

    public class ImageData
    {
        private readonly ImageType _type;
        internal ImageData(ImageType type) { _type = type; }
        public ImageType GetOriginalType() { return _type; }
    }

    public static class ImageDataFactory
    {
        /// <summary>The image of the bytes, its type known by the file signature.</summary>
        public static ImageData Create(byte[] bytes)
        {
            ImageType type = TypeOf(bytes);
            if (type == ImageType.NONE) throw new ArgumentException("Image format cannot be recognized.");
            return new ImageData(type);
        }

        internal static ImageType TypeOf(byte[] b)
        {
            bool Starts(params byte[] sig) { return b.Length >= sig.Length && sig.Select((x, i) => b[i] == x).All(x => x); }
            if (Starts(0xFF, 0xD8)) return ImageType.JPEG;
            if (Starts(0x89, 0x50, 0x4E, 0x47)) return ImageType.PNG;
            if (Starts(0x47, 0x49, 0x46)) return ImageType.GIF;
            if (Starts(0x42, 0x4D)) return ImageType.BMP;
            if (Starts(0x49, 0x49, 0x2A) || Starts(0x4D, 0x4D, 0x00, 0x2A)) return ImageType.TIFF;
            if (Starts(0x00, 0x00, 0x00, 0x0C, 0x6A, 0x50) || Starts(0xFF, 0x4F, 0xFF, 0x51)) return ImageType.JPEG2000;
            // WMF and JBIG2, which iText can recognize, give NONE here, so Create throws for them.
            return ImageType.NONE;
        }
    }
}

namespace iText.Kernel.Pdf.Xobject
{
    using iText.IO.Image;

    public class PdfImageXObject
    {
        internal readonly IPdfImage Image;
        internal PdfImageXObject(IPdfImage image) { Image = image; }

        public float GetWidth() { return Image.WidthInSamples; }
        public float GetHeight() { return Image.HeightInSamples; }

        /// <summary>Decoded: a PNG, unless the image is stored as a file format of its own (JPEG ...).</summary>
        public byte[] GetImageBytes(bool decoded)
        {
            byte[] raw = Image.RawBytes.ToArray();
            if (decoded && ImageDataFactory.TypeOf(raw) == ImageType.NONE && Image.TryGetPng(out byte[] png)) return png;
            return raw;
        }

        public string IdentifyImageFileExtension()
        {
            switch (ImageDataFactory.TypeOf(GetImageBytes(true)))
            {
                case ImageType.JPEG: return "jpg";
                case ImageType.PNG: return "png";
                case ImageType.JPEG2000: return "jp2";
                case ImageType.TIFF: return "tif";
                default: return "dat";
            }
        }
    }
}

namespace iText.Kernel.Pdf.Canvas.Parser
{
    using iText.Kernel.Pdf.Canvas.Parser.Data;
    using iText.Kernel.Pdf.Canvas.Parser.Listener;

    public enum EventType { BEGIN_TEXT, RENDER_TEXT, END_TEXT, RENDER_IMAGE, RENDER_PATH, CLIP_PATH_CHANGED }

    public static class PdfTextExtractor
    {
        /// <summary>Hands each text chunk, then each image of the page to the strategy; returns its text.</summary>
        public static string GetTextFromPage(iText.Kernel.Pdf.PdfPage page, ITextExtractionStrategy strategy)
        {
            Page content = page.Owner.Pig.GetPage(page.Number);
            var chunk = new List<Letter>();
            foreach (Letter letter in content.Letters)
            {
                if (chunk.Count > 0 && chunk[0].TextSequence != letter.TextSequence)
                {
                    strategy.EventOccurred(new TextRenderInfo(chunk), EventType.RENDER_TEXT);
                    chunk = new List<Letter>();
                }
                chunk.Add(letter);
            }
            if (chunk.Count > 0) strategy.EventOccurred(new TextRenderInfo(chunk), EventType.RENDER_TEXT);
            foreach (IPdfImage image in content.GetImages())
                strategy.EventOccurred(new ImageRenderInfo(image), EventType.RENDER_IMAGE);
            return strategy.GetResultantText();
        }
    }
}

namespace iText.Kernel.Pdf.Canvas.Parser.Data
{
    using iText.Kernel.Font;
    using iText.Kernel.Pdf.Xobject;

    public interface IEventData { }

    /// <summary>The letters of one text-showing operator, in page space.</summary>
    public class TextRenderInfo : IEventData
    {
        private readonly List<Letter> _letters;
        private readonly Letter _letter;
        internal TextRenderInfo(List<Letter> letters) { _letters = letters; _letter = letters[0]; }

        public string GetText() { return string.Concat(_letters.Select(l => l.Value)); }

        public LineSegment GetBaseline()
        {
            Letter last = _letters[_letters.Count - 1];
            return new LineSegment(new Vector((float)_letter.StartBaseLine.X, (float)_letter.StartBaseLine.Y, 1),
                                   new Vector((float)last.EndBaseLine.X, (float)last.EndBaseLine.Y, 1));
        }

        /// <summary>PdfPig's positions already include the rise.</summary>
        public float GetRise() { return 0; }

        /// <summary>
        /// A quarter of the point size, not the font's space width that iText uses: 12 pt text
        /// gives 3, so LocationTextExtractionStrategy adds a space for a gap over 1.5.
        /// </summary>
        public float GetSingleSpaceWidth() { return (float)_letter.PointSize * 0.25f; }
        public float GetFontSize() { return (float)_letter.FontSize; }
        public PdfFont GetFont() { return new PdfFont(_letter.FontName); }
    }

    public class ImageRenderInfo : IEventData
    {
        private readonly IPdfImage _image;
        internal ImageRenderInfo(IPdfImage image) { _image = image; }

        public PdfImageXObject GetImage() { return new PdfImageXObject(_image); }

        /// <summary>The image space (unit square) to page space: scaled to the bounds, moved to the lower left corner.</summary>
        public Matrix GetImageCtm()
        {
            // Built from the axis-aligned bounds, so a rotated or flipped image gets an unrotated
            // matrix, unlike the actual transformation that iText returns.
            return new Matrix((float)_image.Bounds.Width, 0, 0, (float)_image.Bounds.Height, (float)_image.Bounds.Left, (float)_image.Bounds.Bottom);
        }

        public Vector GetStartPoint() { return new Vector((float)_image.Bounds.Left, (float)_image.Bounds.Bottom, 1); }
    }
}

namespace iText.Kernel.Pdf.Canvas.Parser.Listener
{
    using iText.Kernel.Pdf.Canvas.Parser.Data;

    public interface IEventListener
    {
        void EventOccurred(IEventData data, EventType type);
        ICollection<EventType> GetSupportedEvents();
    }

    public interface ITextExtractionStrategy : IEventListener
    {
        string GetResultantText();
    }

    /// <summary>The text in reading order: lines from top to bottom, a space where a gap is wider than half a space.</summary>
    public class LocationTextExtractionStrategy : ITextExtractionStrategy
    {
        private readonly List<TextRenderInfo> _chunks = new List<TextRenderInfo>();

        public void EventOccurred(IEventData data, EventType type)
        {
            if (type == EventType.RENDER_TEXT) _chunks.Add((TextRenderInfo)data);
        }

        public ICollection<EventType> GetSupportedEvents() { return null; }

        public string GetResultantText()
        {
            var text = new StringBuilder();
            // A line holds the chunks whose start baseline y rounds to the same whole point,
            // highest first: chunks at 700.4 and 700.6 become two lines, 701 then 700. iText
            // instead groups by orientation and distance, so rotated text comes out differently.
            var lines = _chunks.GroupBy(c => Math.Round(c.GetBaseline().GetStartPoint().Get(1))).OrderByDescending(g => g.Key);
            foreach (var line in lines)
            {
                if (text.Length > 0) text.Append('\n');
                float lastEnd = float.NaN;
                foreach (TextRenderInfo chunk in line.OrderBy(c => c.GetBaseline().GetStartPoint().Get(0)))
                {
                    float start = chunk.GetBaseline().GetStartPoint().Get(0);
                    if (!float.IsNaN(lastEnd) && start - lastEnd > chunk.GetSingleSpaceWidth() / 2 && chunk.GetText() != " " && text[text.Length - 1] != ' ')
                        text.Append(' ');
                    text.Append(chunk.GetText());
                    lastEnd = chunk.GetBaseline().GetEndPoint().Get(0);
                }
            }
            return text.ToString();
        }
    }
}
