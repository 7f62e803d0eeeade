// Stand-in for Infragistics.Win.SupportDialogs.RibbonCustomizationProvider (Infragistics, not served by any registry), written from the project's calls.
using System;
using System.ComponentModel;

namespace Infragistics.Win.SupportDialogs.RibbonCustomizationProvider
{
    [Flags]
    public enum StockItemModificationOption
    {
        None = 0, QuickAccessToolbarLocation = 0x1, TabMovingAndDeletion = 0x2, TabIsFirstInRibbon = 0x4, Visibility = 0x8,
        ShortcutTip = 0x10, KeyTipFormat = 0x20, InstanceProps = 0x40, IsStockItem = 0x80, Moving = 0x100, IsFirstInGroup = 0x200,
        GalleryImageSize = 0x400, GalleryColCount = 0x800, DropDownListItemVisibility = 0x1000, ChangeShortcut = 0x2000,
        RenameCommand = 0x4000, Invisible = 0x8000
    }

    /// <summary>Settings of the ribbon customization dialog, which the stand-in does not show.</summary>
    public class UltraRibbonCustomizationProvider : Component
    {
        public bool AllowRibbonCustomization { get; set; }
        public bool AllowQATCustomization { get; set; }
        public StockItemModificationOption StockItemModificationOptions { get; set; }
    }
}
