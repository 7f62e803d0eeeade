// Stand-in for the barcode implementations of Infragistics.Controls.Barcodes (not served by any registry), which
// XamBarcode.cs and the Ultra*Barcode controls of part 073 construct. The encoding is handed on to ZXing.Net; the
// symbologies ZXing cannot write (GS1 DataBar, Intelligent Mail, MaxiCode, Royal Mail) draw nothing.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Text;
using Infragistics.Controls.Barcodes.VisualData;
using Infragistics.Portable.Components.UI;
using Infragistics.Portable.Components.UI.Controls;
using Infragistics.Win.DataVisualization;
using ZXing;
using ZXing.Common;

namespace Infragistics.Controls.Barcodes
{
    /// <summary>A barcode drawn as a grid of modules (one row for a linear code).</summary>
    internal abstract class XamGridBarcode : XamBarcode
    {
        public BarsFillMode BarsFillMode { get; set; }
        public double WidthToHeightRatio { get; set; } = 3;
        public double XDimension { get; set; } = 0.25;
        /// <summary>Whether the data is written under a linear barcode.</summary>
        public bool ShowText { get; set; }

        /// <summary>The ZXing symbology, or null where ZXing has no writer for it.</summary>
        internal virtual BarcodeFormat? Format { get { return null; } }

        /// <summary>The text handed to ZXing (Data, plus a check character where asked for).</summary>
        internal virtual string EncodedData { get { return Data; } }

        internal virtual void AddHints(IDictionary<EncodeHintType, object> hints) { }

        /// <summary>The modules at one pixel each, without quiet zone; null where ZXing cannot write the symbology.</summary>
        internal BitMatrix Encode()
        {
            if (Format == null) return null;
            var hints = new Dictionary<EncodeHintType, object> { { EncodeHintType.MARGIN, 0 } };
            AddHints(hints);
            return new MultiFormatWriter().encode(EncodedData, Format.Value, 1, 1, hints);
        }

        public GridBarcodeVisualData ExportVisualData()
        {
            var data = new GridBarcodeVisualData();
            ExportVisualDataInternal(data);
            BitMatrix matrix = View.Arrange();
            if (matrix != null)
            {
                var bounds = new RectangleF((float)Viewport.Left, (float)Viewport.Top, (float)Viewport.Width, (float)Viewport.Height);
                foreach (RectangleF bar in View.LayoutBars(this, matrix, bounds, 96f))
                    data.Bars.Add(new Portable.VisualData.RectData { Left = bar.Left, Top = bar.Top, Width = bar.Width, Height = bar.Height });
            }
            return data;
        }

        public string ExportSerializedVisualData()
        {
            return ExportVisualData().Serialize();
        }
    }

    internal sealed class XamQRCodeBarcode : XamGridBarcode
    {
        public string ApplicationIndicator { get; set; } = "";
        public HeaderDisplayMode EciHeaderDisplayMode { get; set; }
        public int EciNumber { get; set; } = 3;
        /// <summary>ZXing picks the QR mode from the data; the value is kept.</summary>
        public EncodingMode EncodingMode { get; set; }
        public QRCodeErrorCorrectionLevel ErrorCorrectionLevel { get; set; } = QRCodeErrorCorrectionLevel.Medium;
        public Fnc1Mode Fnc1Mode { get; set; }
        public SizeVersion SizeVersion { get; set; }

        internal override BarcodeFormat? Format { get { return BarcodeFormat.QR_CODE; } }

        internal override void AddHints(IDictionary<EncodeHintType, object> hints)
        {
            hints[EncodeHintType.ERROR_CORRECTION] = new[] {
                ZXing.QrCode.Internal.ErrorCorrectionLevel.L, ZXing.QrCode.Internal.ErrorCorrectionLevel.M,
                ZXing.QrCode.Internal.ErrorCorrectionLevel.Q, ZXing.QrCode.Internal.ErrorCorrectionLevel.H }[(int)ErrorCorrectionLevel];
            if (SizeVersion != SizeVersion.Undefined) hints[EncodeHintType.QR_VERSION] = (int)SizeVersion;
        }

        internal override BarcodeBase CreateExternalObject() { return new UltraQRCodeBarcode(this); }
        protected override string GetDesignTimeFakeData() { return "QR Code"; }
    }

    internal sealed class XamCode128Barcode : XamGridBarcode
    {
        public XamCode128Barcode() { ShowText = true; CodeType = Code128CodeType.Standard; }
        /// <summary>ZXing chooses the code sets itself for both types.</summary>
        public Code128CodeType CodeType { get; set; }
        internal override BarcodeFormat? Format { get { return BarcodeFormat.CODE_128; } }
        internal override BarcodeBase CreateExternalObject() { return new UltraCode128Barcode(this); }
        protected override string GetDesignTimeFakeData() { return "Code 128"; }
    }

    internal sealed class XamCode39Barcode : XamGridBarcode
    {
        private const string Alphabet = "0123456789ABCDEFGHIJKLMNOPQRSTUVWXYZ-. $/+%";
        /// <summary>Full ASCII (ZXing writes it with shift pairs); without it only the 43 Code 39 characters.</summary>
        public bool Extended { get; set; }
        /// <summary>Appends the modulo-43 check character.</summary>
        public bool ShouldGenerateChecksum { get; set; }

        internal override BarcodeFormat? Format { get { return BarcodeFormat.CODE_39; } }

        internal override string EncodedData
        {
            get
            {
                if (!ShouldGenerateChecksum || Extended) return Data;
                return Data + Alphabet[Data.Sum(c => Alphabet.IndexOf(c)) % 43];
            }
        }

        protected override bool ValidateData(string data)
        {
            return base.ValidateData(data) && (Extended ? data.All(c => c < 128) : data.All(c => Alphabet.IndexOf(c) >= 0));
        }

        internal override BarcodeBase CreateExternalObject() { return new UltraCode39Barcode(this); }
        protected override string GetDesignTimeFakeData() { return "CODE 39"; }
    }

    internal sealed class XamEanUpcBarcode : XamGridBarcode
    {
        public EanUpcCodeType CodeType { get; set; }
        internal override BarcodeFormat? Format { get { return BarcodeFormat.EAN_13; } }
        internal override BarcodeBase CreateExternalObject() { return new UltraEanUpcBarcode(this); }
        protected override string GetDesignTimeFakeData() { return "123456789012"; }
    }

    internal sealed class XamInterleaved2Of5Barcode : XamGridBarcode
    {
        /// <summary>Appends the modulo-10 check digit (weights 3 and 1 from the right).</summary>
        public bool ShouldGenerateChecksum { get; set; }

        internal override BarcodeFormat? Format { get { return BarcodeFormat.ITF; } }

        internal override string EncodedData
        {
            get
            {
                if (!ShouldGenerateChecksum) return Data;
                int sum = Data.Reverse().Select((c, i) => (c - '0') * (i % 2 == 0 ? 3 : 1)).Sum();
                return Data + (char)('0' + (10 - sum % 10) % 10);
            }
        }

        protected override bool ValidateData(string data) { return base.ValidateData(data) && data.All(char.IsDigit); }
        internal override BarcodeBase CreateExternalObject() { return new UltraInterleaved2Of5Barcode(this); }
        protected override string GetDesignTimeFakeData() { return "1234567890"; }
    }

    internal sealed class XamPdf417Barcode : XamGridBarcode
    {
        public double? AspectRatio { get; set; }
        public int? Columns { get; set; }
        public int? Rows { get; set; }
        public CompactionMode EncodingMode { get; set; }
        public Pdf417ErrorCorrectionLevel ErrorCorrectionLevel { get; set; }
        /// <summary>Lets ZXing choose the error correction level from the data length.</summary>
        public bool UseMinimumErrorCorrectionLevel { get; set; }

        internal override BarcodeFormat? Format { get { return BarcodeFormat.PDF_417; } }

        internal override void AddHints(IDictionary<EncodeHintType, object> hints)
        {
            if (!UseMinimumErrorCorrectionLevel) hints[EncodeHintType.ERROR_CORRECTION] = (int)ErrorCorrectionLevel;
            if (AspectRatio.HasValue) hints[EncodeHintType.PDF417_IMAGE_ASPECT_RATIO] = (float)AspectRatio.Value;
            if (Columns.HasValue || Rows.HasValue)
                hints[EncodeHintType.PDF417_DIMENSIONS] = new ZXing.PDF417.Internal.Dimensions(
                    Columns ?? 1, Columns ?? 30, Rows ?? 3, Rows.HasValue ? Math.Max(Rows.Value, 90) : 90);
        }

        internal override BarcodeBase CreateExternalObject() { return new UltraPdf417Barcode(this); }
        protected override string GetDesignTimeFakeData() { return "PDF417"; }
    }

    internal sealed class XamGs1DataBarBarcode : XamGridBarcode
    {
        public GS1CodeType CodeType { get; set; }
        internal override BarcodeBase CreateExternalObject() { return new UltraGs1DataBarBarcode(this); }
        protected override string GetDesignTimeFakeData() { return "0112345678901231"; }
    }

    internal sealed class XamIntelligentMailBarcode : XamGridBarcode
    {
        internal override BarcodeBase CreateExternalObject() { return new UltraIntelligentMailBarcode(this); }
        protected override string GetDesignTimeFakeData() { return "00040123456200800001987654321"; }
    }

    internal sealed class XamRoyalMailBarcode : XamGridBarcode
    {
        internal override BarcodeBase CreateExternalObject() { return new UltraRoyalMailBarcode(this); }
        protected override string GetDesignTimeFakeData() { return "SN34RD1A"; }
    }

    internal sealed class XamMaxiCodeBarcode : XamBarcode
    {
        public int Country { get; set; }
        public ModeIndicator Mode { get; set; }
        public string PostalCode { get; set; }
        public int ServiceClass { get; set; }
        internal override BarcodeBase CreateExternalObject() { return new UltraMaxiCodeBarcode(this); }
        protected override string GetDesignTimeFakeData() { return "MaxiCode"; }
    }

    /// <summary>Lays out and paints a barcode into its container (the control) or into any Graphics.</summary>
    internal class XamBarcodeView
    {
        private TextBlock _errorTextBlock;

        public XamBarcodeView(XamBarcode model) { Model = model; }

        internal XamBarcode Model { get; }
        internal GDIComponentProxy Container { get; private set; }

        internal void OnInit() { _errorTextBlock = new TextBlock { Visibility = Visibility.Collapsed }; }
        internal TextBlock GetErrorTextBlock() { return _errorTextBlock; }

        // Brushes, style and scaling are read when painting, so each change only needs a repaint.
        internal void OnBrushChanged(string propertyName, object oldValue, object newValue) { ScheduleArrange(); }
        internal void PixelScalingRatioChanged() { ScheduleArrange(); }
        internal void UpdateStyle() { ScheduleArrange(); }
        internal void ScheduleArrange() { Container?.Control.Invalidate(); }
        internal void Flush() { Container?.Control.Refresh(); }

        internal void OnContainerProvided(object container)
        {
            Container = container as GDIComponentProxy;
            if (Container == null) return;
            Container.View = this;
            OnContainerResized();
        }

        internal void OnContainerResized()
        {
            Model.Viewport = new Portable.Primitives.Rect(0, 0, Container.Width, Container.Height);
        }

        /// <summary>Paints the barcode, or the error text when the data cannot be encoded, into bounds.</summary>
        internal void Render(Graphics g, Rectangle bounds)
        {
            var external = Model.ExternalObject;
            Color foreColor = external != null ? external.ForeColor : Color.Black;
            using (var back = new SolidBrush(external != null ? external.BackColor : Color.White))
                g.FillRectangle((Model.BackingBrush?.GdiBrush) ?? back, bounds);

            BitMatrix matrix = Arrange();
            var grid = Model as XamGridBarcode;

            using (Font font = external != null ? external.CreateTextFont() : new Font("Verdana", 12f, GraphicsUnit.Pixel))
            using (var fore = new SolidBrush(foreColor))
            {
                if (_errorTextBlock.Visibility == Visibility.Visible)
                {
                    g.DrawString(_errorTextBlock.Text, font, fore, bounds);
                    return;
                }
                if (matrix == null) return;

                bool text = grid.ShowText && matrix.Height == 1;
                var area = new RectangleF(bounds.X, bounds.Y, bounds.Width, bounds.Height - (text ? font.Height : 0));
                var clip = g.Clip;
                g.SetClip(bounds);
                foreach (RectangleF bar in LayoutBars(grid, matrix, area, g.DpiX))
                    g.FillRectangle((Model.BarBrush?.GdiBrush) ?? fore, bar);
                g.Clip = clip;
                if (text)
                {
                    var format = new StringFormat { Alignment = StringAlignment.Center };
                    g.DrawString(Model.Data, font, external?.FontBrush ?? fore, new RectangleF(bounds.X, area.Bottom, bounds.Width, font.Height), format);
                }
            }
        }

        /// <summary>Validates the data and encodes it; null (with the error text shown) when it cannot be drawn.</summary>
        internal BitMatrix Arrange()
        {
            Model.ArrangeBarcode();
            var grid = Model as XamGridBarcode;
            if (!Model.IsValid || grid == null) return null;
            try { return grid.Encode(); }
            catch (Exception ex) { Model.ErrorMessage(ex); return null; }
        }

        /// <summary>
        /// The rectangles of the dark modules of matrix inside area. FillSpace fits the barcode to the area as Stretch
        /// says (None as Uniform, with whole pixels per module); LineWidth makes a module XDimension inches wide.
        /// A linear barcode's height is its width divided by WidthToHeightRatio; 2D modules are square.
        /// </summary>
        internal IEnumerable<RectangleF> LayoutBars(XamGridBarcode grid, BitMatrix matrix, RectangleF area, float dpi)
        {
            int cols = matrix.Width, rows = matrix.Height;
            bool linear = rows == 1;
            float naturalHeight = linear ? (float)(cols / (grid.WidthToHeightRatio > 0 ? grid.WidthToHeightRatio : 3)) : rows;
            float moduleWidth, moduleHeight;
            if (grid.BarsFillMode == BarsFillMode.LineWidth)
            {
                moduleWidth = Math.Max(1f, (float)grid.XDimension * dpi);
                moduleHeight = moduleWidth * naturalHeight / rows;
            }
            else if (grid.Stretch == System.Windows.Media.Stretch.Fill)
            {
                moduleWidth = area.Width / cols;
                moduleHeight = area.Height / rows;
            }
            else
            {
                float scaleX = area.Width / cols, scaleY = area.Height / naturalHeight;
                float scale = grid.Stretch == System.Windows.Media.Stretch.UniformToFill ? Math.Max(scaleX, scaleY) : Math.Min(scaleX, scaleY);
                if (grid.Stretch == System.Windows.Media.Stretch.None && scale >= 1) scale = (float)Math.Floor(scale);
                moduleWidth = scale;
                moduleHeight = scale * naturalHeight / rows;
            }
            float left = area.X + (area.Width - cols * moduleWidth) / 2;
            float top = area.Y + (area.Height - rows * moduleHeight) / 2;
            for (int y = 0; y < rows; y++)
            {
                for (int x = 0; x < cols; x++)
                {
                    if (!matrix[x, y]) continue;
                    int start = x;
                    while (x + 1 < cols && matrix[x + 1, y]) x++;
                    yield return new RectangleF(left + start * moduleWidth, top + y * moduleHeight, (x - start + 1) * moduleWidth, moduleHeight);
                }
            }
        }
    }

    /// <summary>Texts of the barcodes (the maker's resource file is not in the repo).</summary>
    internal class SR
    {
        internal string GetString(string name)
        {
            switch (name)
            {
                case "ErrorMessageText": return "The data cannot be encoded in this barcode.";
                case "WarningString": return "Warning: ";
                default: return name;
            }
        }
    }

    public class ErrorMessageDisplayingEventArgs : EventArgs
    {
        public ErrorMessageDisplayingEventArgs(string errorMessage) { ErrorMessage = errorMessage; }
        public string ErrorMessage { get; }
    }

    public class DataChangedEventArgs : EventArgs
    {
        public DataChangedEventArgs(string newData) { NewData = newData; }
        public string NewData { get; }
    }
}

namespace Infragistics.Controls.Barcodes.VisualData
{
    using Infragistics.Portable.VisualData;

    /// <summary>The visual elements of a barcode, as exported.</summary>
    public class BarcodeVisualData
    {
        public RectData Viewport { get; set; }
    }

    public class GridBarcodeVisualData : BarcodeVisualData
    {
        public List<RectData> Bars { get; } = new List<RectData>();

        internal string Serialize()
        {
            return "{\"viewport\":" + (Viewport != null ? Viewport.Serialize() : "null")
                + ",\"bars\":[" + string.Join(",", Bars.Select(b => b.Serialize())) + "]}";
        }
    }
}
