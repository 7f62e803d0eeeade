// Stand-in for Infragistics.Win.UltraWinToolbars (Infragistics, not served by any registry): enums, written from the project's calls.
namespace Infragistics.Win.UltraWinToolbars
{
    public enum ToolDisplayStyle { DefaultForToolType = 0, ImageOnlyOnToolbars = 1, TextOnlyAlways = 2, TextOnlyInMenus = 3, ImageAndText = 4, ImageOnlyOnMenus = 5, ImageOnly = 6, TextOnlyOnDemand = 7, ImageAndTextOnlyOnToolbars = 8 }
    public enum DockedPosition { Top = 0, Bottom = 1, Left = 2, Right = 3, Floating = 4 }
    public enum DropDownArrowStyle { Default = 0, None = 1, Standard = 2, Segmented = 3, ComboBox = 4 }
    public enum RibbonDisplayMode { Normal = 0, MinimizedToTabs = 1 }
    public enum FileMenuStyle { Default = 0, ApplicationMenu = 1, ApplicationMenu2010 = 2, None = 3 }
    public enum ToolbarStyle { Default = 0, Office2000 = 1, OfficeXP = 2, Office2003 = 3, VisualStudio2005 = 4, Office2007 = 5, WindowsVista = 6, Office2010 = 7, Office2013 = 8 }
    public enum RibbonCustomizationType { QuickAccessToolbar = 0, Ribbon = 1 }
    public enum RuntimeCustomizationOptions { None = 0, AllowCustomizeDialog = 1, AllowAltClickToolDragging = 2, AllowToolbarDeletion = 4, All = 7 }
}
