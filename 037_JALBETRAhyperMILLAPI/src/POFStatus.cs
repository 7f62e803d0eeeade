/*
 * States numbered 0 to 4, so a default-initialised value reads as kIsUpToDate.
 */
using System;
using System.Runtime.InteropServices;

namespace JALBETRA.hyperMILL.API
{
    [Guid("5023218E-DA78-491F-837F-EAA04DDBFDB2")]
    public enum POFStatus
    {
        kIsUpToDate,
        kUnknown,
        kShouldBeCalculated,
        kNeedsCalculation,
        kCurrentlyCalculating
    }
}
