/*
 * Declares a COM helper that lists the allowed bend status and continuity values for the side
 * chosen by onFirst. Each method returns a default separately from the untyped array of possible
 * values.
 */
using System;
using System.Runtime.InteropServices;

namespace RalriLia
{
    [ComImport]
    [Guid("9038AA00-FB1F-11D7-8140-0050BAEEF105")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IGMBendHelper
    {
        [DispId(4)]
        void PossibleStatus(
            [In] bool onFirst,
            [Out] out GMBENDTWIST_STATUS defaultOption,
            [Out] out Array pVal
        );

        [DispId(5)]
        void PossibleContinuity(
            [In] bool onFirst,
            [Out] out GMBENDTWIST_CONTINUITY defaultOption,
            [Out] out Array pVal
        );
    }
}
