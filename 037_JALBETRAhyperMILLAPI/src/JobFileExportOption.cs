/*
 * Bit flags for job file export, combined with OR: joblist, tools and frames together give 7.
 * Because the enum has no [Flags] attribute, ToString prints that combination as a number.
 */
using System;
using System.Runtime.InteropServices;

namespace JALBETRA.hyperMILL.API
{
    [Guid("C8AF0F96-123C-4182-86C3-71DDCEA2A298")]
    public enum JobFileExportOption
    {
        kJExpIncludeJoblist = 1,
        kJExpIncludeTools = 2,
        kJExpIncludeFrames = 4,
        kJExpIncludeGeometry = 8,
        kJExpJobIdentAsMacro = 0x10,
        kJExpIncludeMillingAreas = 0x20,
        kJExpIncludeStocks = 0x40,
        kJExpIncludeFeatures = 0x80
    }
}
