/*
 * Declares a COM interface, bound by its GUID, whose one query reports the IsRemoveRemnantOn flag
 * through an out parameter.
 */
namespace RalriLia
{
    using System;
    using System.Runtime;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("5135C1D1-3584-11D5-93CA-0001027DA835")]
    [TypeLibType(TypeLibTypeFlags.FOleAutomation | TypeLibTypeFlags.FDual)]
    [ComImport]
    public interface ISMBendRelData
    {
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void IsRemoveRemnantOn(out bool removermnt);
    }
}
