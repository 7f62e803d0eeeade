/*
 * Reads and clears a native feature's thin flag through COM interop at DispIds 4 and 5. IsThin
 * returns the flag through an out parameter named middle.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, TypeLibType((short) 0x1040), Guid("1ED48E73-A8FA-11D4-BE22-0050040DAC32")]
    public interface ITDFeatRotProt
    {
        [DispId(4)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void IsThin(out bool middle);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(5)]
        void SetThinFalse();
    }
}
