// Stand-in for Infragistics.Win.UltraWinTabs (Infragistics, not served by any registry): enums, written from the project's calls.
namespace Infragistics.Win.UltraWinTabs
{
    public enum TabStyle { Default = 0, Flat = 1, Wizard = 2, PropertyPage = 3, StateButtons = 4, VisualStudio = 5, Office2003 = 6, VisualStudio2005 = 7, Excel = 8, Office2007Ribbon = 9 }
    public enum TabOrientation { Default = 0, TopLeft = 1, TopRight = 2, BottomLeft = 3, BottomRight = 4, LeftTop = 5, LeftBottom = 6, RightTop = 7, RightBottom = 8 }
}
