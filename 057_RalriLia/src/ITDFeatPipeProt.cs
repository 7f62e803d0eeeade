/*
 * Lets managed code read and clear a native feature's thin flag through COM interop. IsThin takes
 * the flag by ref, so the caller must initialise the variable before the call.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [TypeLibType((short) 0x1040), ComImport, Guid("1ED48E77-A8FA-11D4-BE22-0050040DAC32")]
    public interface ITDFeatPipeProt
    {
        [DispId(5)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetThinFalse();
        [DispId(6)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void IsThin(ref bool thin);
    }
}
