// Stand-in for iText 7's kernel (iText.Kernel.Pdf: PdfDocument, PdfReader, PdfWriter, PdfPage,
// ReaderProperties; iText.Kernel.Geom.Rectangle; iText.Kernel.Utils.PdfMerger; iText.IO.Source
// byte sources and output stream). A PdfDocument holds a PDFsharp document: read from the reader,
// saved to the writer when it is closed.
using System.IO;
using PdfSharp.Pdf.IO;

namespace iText.IO.Source
{
    public interface IRandomAccessSource
    {
        byte[] GetBytes();
    }

    public sealed class ArrayRandomAccessSource : IRandomAccessSource
    {
        private readonly byte[] _bytes;
        public ArrayRandomAccessSource(byte[] bytes) { _bytes = bytes; }
        public byte[] GetBytes() { return _bytes; }
    }

    public class RandomAccessSourceFactory
    {
        public IRandomAccessSource CreateSource(byte[] bytes) { return new ArrayRandomAccessSource(bytes); }
    }

    public class ByteArrayOutputStream : MemoryStream
    {
    }
}

namespace iText.Kernel.Geom
{
    /// <summary>A rectangle in points, origin bottom left.</summary>
    public partial class Rectangle
    {
        private readonly float _x, _y, _width, _height;
        public Rectangle(float x, float y, float width, float height) { _x = x; _y = y; _width = width; _height = height; }
        public float GetX() { return _x; }
        public float GetY() { return _y; }
        public float GetWidth() { return _width; }
        public float GetHeight() { return _height; }
        public float GetBottom() { return _y; }
        public float GetTop() { return _y + _height; }
    }
}

namespace iText.Kernel.Pdf
{
    public class ReaderProperties
    {
    }

    public partial class PdfReader
    {
        internal readonly byte[] Bytes;
        public PdfReader(string filename) { Bytes = File.ReadAllBytes(filename); }
        public PdfReader(iText.IO.Source.IRandomAccessSource source, ReaderProperties properties) { Bytes = source.GetBytes(); }
        public void Close() { }
    }

    public class PdfWriter
    {
        private readonly string _filename;
        private readonly Stream _stream;
        public PdfWriter(string filename) { _filename = filename; }
        public PdfWriter(Stream stream) { _stream = stream; }

        internal void Write(PdfSharp.Pdf.PdfDocument document)
        {
            if (_stream != null) document.Save(_stream, false);
            else document.Save(_filename);
        }

        public void Flush() { }
        public void Close() { }
    }

    public partial class PdfPage
    {
        internal readonly PdfSharp.Pdf.PdfPage Page;
        internal PdfPage(PdfSharp.Pdf.PdfPage page) { Page = page; }

        public iText.Kernel.Geom.Rectangle GetPageSize()
        {
            return new iText.Kernel.Geom.Rectangle(0, 0, (float)Page.Width.Point, (float)Page.Height.Point);
        }

        public void Flush() { }
    }

    public partial class PdfDocument
    {
        internal readonly PdfSharp.Pdf.PdfDocument Document;
        private readonly PdfWriter _writer;
        private bool _closed;

        /// <summary>A new document, written by the writer on Close.</summary>
        public PdfDocument(PdfWriter writer)
        {
            Document = new PdfSharp.Pdf.PdfDocument();
            _writer = writer;
        }

        /// <summary>A document to read, e.g. the source of a merge.</summary>
        public PdfDocument(PdfReader reader)
        {
            Document = PdfSharp.Pdf.IO.PdfReader.Open(new MemoryStream(reader.Bytes), PdfDocumentOpenMode.Import);
            Source = reader.Bytes;
        }

        /// <summary>A document to change (stamping): read, then written by the writer on Close.</summary>
        public PdfDocument(PdfReader reader, PdfWriter writer)
        {
            Document = PdfSharp.Pdf.IO.PdfReader.Open(new MemoryStream(reader.Bytes), PdfDocumentOpenMode.Modify);
            Source = reader.Bytes;
            _writer = writer;
        }

        public int GetNumberOfPages() { return Document.PageCount; }

        /// <summary>The page, counted from 1.</summary>
        public PdfPage GetPage(int pageNumber) { return new PdfPage(Document.Pages[pageNumber - 1]) { Owner = this, Number = pageNumber }; }

        internal PdfPage AddNewPage() { return new PdfPage(AddPage()); }

        /// <summary>A new page, or a copy of another document's page. PDFsharp sizes a new page by the region of the
        /// culture, which Mono has not for a neutral one (the programs' "en"): a specific one meanwhile.</summary>
        internal PdfSharp.Pdf.PdfPage AddPage(PdfSharp.Pdf.PdfPage from = null)
        {
            var ci = System.Threading.Thread.CurrentThread.CurrentCulture;
            if (ci.IsNeutralCulture) System.Threading.Thread.CurrentThread.CurrentCulture = System.Globalization.CultureInfo.CreateSpecificCulture(ci.Name);
            try { return from == null ? Document.AddPage() : Document.AddPage(from); }
            finally { System.Threading.Thread.CurrentThread.CurrentCulture = ci; }
        }

        public bool IsClosed() { return _closed; }

        public void Close()
        {
            if (_closed) return;
            _closed = true;
            if (_writer != null)
            {
                // A document without pages can't be saved; an empty text file gives one blank page.
                if (Document.PageCount == 0) AddPage();
                _writer.Write(Document);
            }
        }
    }
}

namespace iText.Kernel.Utils
{
    using iText.Kernel.Pdf;

    public class PdfMerger
    {
        private readonly PdfDocument _destination;
        private bool _closeSourceDocuments;

        public PdfMerger(PdfDocument destination) { _destination = destination; }

        public PdfMerger SetCloseSourceDocuments(bool closeSourceDocuments)
        {
            _closeSourceDocuments = closeSourceDocuments;
            return this;
        }

        /// <summary>Appends the pages fromPage to toPage (counted from 1) of the source.</summary>
        public PdfMerger Merge(PdfDocument from, int fromPage, int toPage)
        {
            for (int i = fromPage; i <= toPage; i++)
                _destination.AddPage(from.Document.Pages[i - 1]);
            if (_closeSourceDocuments) from.Close();
            return this;
        }
    }
}
