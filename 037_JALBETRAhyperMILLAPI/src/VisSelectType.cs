/*
 * Selection bits combined with OR; kSelectAll equals kSelectHidden | kSelectVisible, so a bit test
 * for either one matches it.
 */
using System;
using System.Runtime.InteropServices;

namespace JALBETRA.hyperMILL.API
{
    [Guid("05896262-4CFE-4ACB-8DF0-E8332CC6A912")]
    public enum VisSelectType
    {
        kSelectHidden = 1,
        kSelectVisible = 2,
        kSelectAll = 3,
        kSelectUser = 4,
        kSelectVisibleShapes = 8,
        kSelectInsideOnly = 0x10,
        kSelectInsideGroups = 0x20,
        kSelectInsideSolids = 0x40
    }
}
