/*
 * Declares a COM interface that reads the CornerRelDer flag through an out parameter, while
 * SetCornerRelDer takes no value, so this interface has no call that clears the flag.
 */
namespace RalriLia
{
    using System;
    using System.Runtime;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("2E5B7F22-43E0-4C51-BA6A-98E0CAA30D53")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FOleAutomation)]
    [ComImport]
    public interface ISMResPartData
    {
        [DispId(6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void IsCornerRelDer(out bool cornerrel_der);
        [DispId(7), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetCornerRelDer();
    }
}
