// Stand-in for Infragistics.Win (not served by any registry), written from the project's calls:
// the common enums of Infragistics.Win with the values the project names.
using System;

namespace Infragistics.Win
{
    public enum DefaultableBoolean { Default = 0, True = 1, False = 2 }
    public enum HAlign { Default = 0, Left = 1, Center = 2, Right = 3 }
    public enum VAlign { Default = 0, Top = 1, Middle = 2, Bottom = 3 }
    public enum UIElementBorderStyle { Default = 0, None = 1, Solid = 2, Inset = 3, Raised = 4, InsetSoft = 5, RaisedSoft = 6, Dotted = 7, Dashed = 8, Rounded1 = 9, Rounded1Etched = 10, Rounded4 = 11, Rounded4Thick = 12, TwoColor = 13, WindowsVista = 14 }
    public enum HeaderStyle { Default = 0, Standard = 1, WindowsXPCommand = 2, XPThemed = 3, WindowsVista = 4 }
    public enum GradientStyle { Default = 0, None = 1, Vertical = 2, Horizontal = 3, Circular = 4, Rectangular = 5, Elliptical = 6, BackwardDiagonal = 7, ForwardDiagonal = 8, VerticalBump = 9, HorizontalBump = 10, GlassTop20 = 11, GlassTop37 = 12, GlassTop50 = 13 }
    public enum GradientAlignment { Default = 0, Element = 1, Client = 2, Container = 3, Form = 4 }
    public enum TextTrimming { Default = 0, None = 1, Character = 2, Word = 3, EllipsisCharacter = 4, EllipsisWord = 5, EllipsisPath = 6 }
    public enum ImageBackgroundStyle { Default = 0, Centered = 1, Stretched = 2, Tiled = 3 }
    public enum ToolTipImage { Default = 0, None = 1, Info = 2, Warning = 3, Error = 4, Application = 5, Custom = 6 }
    public enum ToolTipDisplayStyle { Default = 0, Standard = 1, BalloonTip = 2, Office2007 = 3 }
    public enum ValueListSortStyle { None = 0, Ascending = 1, Descending = 2, AscendingByValue = 3, DescendingByValue = 4 }
    public enum DropDownListAlignment { Default = 0, Left = 1, Center = 2, Right = 3 }
    public enum ConversionDirection { EditorToOwner = 0, OwnerToEditor = 1, DisplayToEditor = 2, EditorToDisplay = 3 }
    public enum Office2007ColorScheme { Blue = 0, Black = 1, Silver = 2 }
    public enum Office2013ColorScheme { White = 0, LightGray = 1, DarkGray = 2, Custom = 3 }

    [Flags]
    public enum DrawPhase
    {
        None = 0, BeforeDrawElement = 0x1, AfterDrawElement = 0x2, BeforeDrawBackColor = 0x4, AfterDrawBackColor = 0x8,
        BeforeDrawImageBackground = 0x10, AfterDrawImageBackground = 0x20, BeforeDrawBorders = 0x40, AfterDrawBorders = 0x80,
        BeforeDrawForeground = 0x100, AfterDrawForeground = 0x200, BeforeDrawImage = 0x400, AfterDrawImage = 0x800,
        BeforeDrawChildElements = 0x1000, AfterDrawChildElements = 0x2000, BeforeDrawFocus = 0x4000, AfterDrawFocus = 0x8000
    }

    [Flags]
    public enum AppearancePropFlags : long
    {
        BackColor = 0x1, BackColor2 = 0x2, BackGradientStyle = 0x4, BorderColor = 0x8, ForeColor = 0x10,
        Image = 0x20, ImageBackground = 0x40, TextHAlign = 0x80, TextVAlign = 0x100, FontData = 0x200,
        AllRender = 0xFFFF
    }

    /// <summary>Office colour tables: the stand-in keeps the chosen scheme.</summary>
    public static class Office2007ColorTable
    {
        /// <summary>
        /// In this stub the setter only stores the scheme, while setting it in Infragistics
        /// recolours the controls drawn in the Office 2007 style.
        /// </summary>
        public static Office2007ColorScheme ColorScheme { get; set; }
    }

    public static class Office2013ColorTable
    {
        /// <summary>
        /// In this stub the setter only stores the scheme, while setting it in Infragistics
        /// recolours the controls drawn in the Office 2013 style.
        /// </summary>
        public static Office2013ColorScheme ColorScheme { get; set; }
    }

    /// <summary>Customized resource strings of Infragistics.Win.</summary>
    public static class Resources
    {
        /// <summary>
        /// This stub's customizer only keeps the strings it is given, while the Infragistics one
        /// makes the library's controls show them in place of their built-in text.
        /// </summary>
        public static readonly Infragistics.Shared.ResourceCustomizer Customizer = new Infragistics.Shared.ResourceCustomizer();
    }
}

namespace Infragistics.Win.UltraWinMaskedEdit
{
    public enum MaskMode { Raw = 0, IncludeLiterals = 1, IncludePromptChars = 2, IncludeBoth = 3, IncludeLiteralsWithPadding = 4 }
}
