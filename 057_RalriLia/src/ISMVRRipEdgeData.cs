/*
 * Declares a COM interface whose IsRipGapDer reports a flag through an out parameter, while
 * SetRipGapDer takes no value, so no call here clears that flag.
 */
namespace RalriLia
{
    using System;
    using System.Runtime;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("EFEA4C64-68A3-4B7C-A517-008ADEABF5D5"), TypeLibType(TypeLibTypeFlags.FOleAutomation | TypeLibTypeFlags.FDual)]
    [ComImport]
    public interface ISMVRRipEdgeData
    {
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void IsRipGapDer(out bool derrive_gap);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6)]
        void SetRipGapDer();
    }
}
