/*
 * Import counterpart with the same bit values, so kJImpIncludeGeometry | kJImpIncludeStocks is 8 +
 * 64 = 72.
 */
using System;
using System.Runtime.InteropServices;

namespace JALBETRA.hyperMILL.API
{
    [Guid("67994518-6911-452F-B848-C2BFECFB7A43")]
    public enum JobFileImportOption
    {
        kJImpIncludeJoblist = 1,
        kJImpIncludeTools = 2,
        kJImpIncludeFrames = 4,
        kJImpIncludeGeometry = 8,
        kJImpJobIdentAsMacro = 0x10,
        kJImpIncludeMillingAreas = 0x20,
        kJImpIncludeStocks = 0x40,
        kJImpIncludeFeatures = 0x80
    }
}
