// Stand-in for the barcode enums of Infragistics.Win.DataVisualization and Infragistics.Controls.Barcodes
// (not served by any registry), and for WPF's System.Windows.Media.Stretch, which Mono lacks (XamBarcode.cs imports
// that namespace). Only the members the project and part 073 name; the numbers are the ones the settings of 026/075
// store (FillSpace 0, Alphanumeric 2, Low 0, Version_07 7, Automatic 0; Stretch as WPF numbers it).
namespace System.Windows.Media
{
    public enum Stretch { None = 0, Fill = 1, Uniform = 2, UniformToFill = 3 }
}

namespace Infragistics.Win.DataVisualization
{
    /// <summary>FillSpace: the bars fill the control; LineWidth: a bar is XDimension inches wide.</summary>
    public enum BarsFillMode { FillSpace = 0, LineWidth = 1 }
    public enum Code128CodeType { Automatic = 0, Standard = 1 }
    public enum EncodingMode { Undefined = 0, Numeric = 1, Alphanumeric = 2, Byte = 3, Kanji = 4 }
    public enum QRCodeErrorCorrectionLevel { Low = 0, Medium = 1, Quartile = 2, High = 3 }
    public enum Fnc1Mode { None = 0 }
    public enum HeaderDisplayMode { Hide = 0 }
    public enum SizeVersion
    {
        Undefined = 0, Version_01, Version_02, Version_03, Version_04, Version_05, Version_06, Version_07, Version_08,
        Version_09, Version_10, Version_11, Version_12, Version_13, Version_14, Version_15, Version_16, Version_17,
        Version_18, Version_19, Version_20, Version_21, Version_22, Version_23, Version_24, Version_25, Version_26,
        Version_27, Version_28, Version_29, Version_30, Version_31, Version_32, Version_33, Version_34, Version_35,
        Version_36, Version_37, Version_38, Version_39, Version_40
    }
}

namespace Infragistics.Controls.Barcodes
{
    // The Win.DataVisualization wrappers cast these by number, so both families keep the same values.
    public enum BarsFillMode { FillSpace = 0, LineWidth = 1 }
    public enum Code128CodeType { Automatic = 0, Standard = 1 }
    public enum EncodingMode { Undefined = 0, Numeric = 1, Alphanumeric = 2, Byte = 3, Kanji = 4 }
    public enum QRCodeErrorCorrectionLevel { Low = 0, Medium = 1, Quartile = 2, High = 3 }
    public enum Fnc1Mode { None = 0 }
    public enum HeaderDisplayMode { Hide = 0 }
    public enum SizeVersion
    {
        Undefined = 0, Version_01, Version_02, Version_03, Version_04, Version_05, Version_06, Version_07, Version_08,
        Version_09, Version_10, Version_11, Version_12, Version_13, Version_14, Version_15, Version_16, Version_17,
        Version_18, Version_19, Version_20, Version_21, Version_22, Version_23, Version_24, Version_25, Version_26,
        Version_27, Version_28, Version_29, Version_30, Version_31, Version_32, Version_33, Version_34, Version_35,
        Version_36, Version_37, Version_38, Version_39, Version_40
    }
    public enum EanUpcCodeType { Ean13 = 0 }
    public enum GS1CodeType { Omnidirectional = 0 }
    public enum CompactionMode { Unspecified = 0 }
    public enum Pdf417ErrorCorrectionLevel { Level0 = 0, Level1, Level2, Level3, Level4, Level5, Level6, Level7, Level8 }
    /// <summary>MaxiCode modes 2 (numeric postcode), 3 (alphanumeric postcode), 4.</summary>
    public enum ModeIndicator { Mode2 = 2, Mode3 = 3, Mode4 = 4 }
}
