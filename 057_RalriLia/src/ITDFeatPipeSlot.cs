/*
 * Reads and clears a native feature's thin flag through COM at DispIds 6 and 7. IsThin passes the
 * bool by ref, so it must be assigned before the call.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, TypeLibType((short) 0x1040), Guid("1ED48E6F-A8FA-11D4-BE22-0050040DAC32")]
    public interface ITDFeatPipeSlot
    {
        [DispId(6)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetThinFalse();
        [DispId(7)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void IsThin(ref bool thin);
    }
}
