/*
 * Two macro usages; kMacroUsageJob is 0 and therefore the default value.
 */
using System;
using System.Runtime.InteropServices;

namespace JALBETRA.hyperMILL.API
{
    [Guid("05896262-4CFE-4ACB-8DF0-E8332CC6A910")]
    public enum MacroUsage
    {
        kMacroUsageJob,
        kMacroUsageFeature
    }
}
