/*
 * Declares COM local settings: read-only tolerance data and achieved precision, plus a settable
 * roundness value and its optimization type.
 */
using System;
using System.Runtime.InteropServices;

namespace RalriLia
{
    [ComImport]
    [Guid("A3DD66D2-3793-11D7-806B-0050BAEEF105")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IGMLocalData
    {
        [DispId(1)]
        IGMToleranceData ToleranceData { [return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(2)]
        double Roundness { get; [param: In] set; }

        [DispId(3)]
        GM_ROUNDNESS_OPTIMIZATION_TYPE  OptimizationType { get; [param: In] set; }

        /// <summary>
        /// AchievedPrecision has the same IGMToleranceData type as ToleranceData, and neither one
        /// has a setter.
        /// </summary>
        [DispId(4)]
        IGMToleranceData AchievedPrecision { [return: MarshalAs(UnmanagedType.Interface)] get; }
    }
}
