/*
 * Reads and clears a thin flag through COM interop. Here the reader is named IsThinOption, and
 * SetThinFalse uses DispId 7 where ITDFeatRotProt uses 5.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [TypeLibType((short) 0x1040), ComImport, Guid("1ED48E6B-A8FA-11D4-BE22-0050040DAC32")]
    public interface ITDFeatRotSlot
    {
        [DispId(4)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void IsThinOption(out bool middle);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(7)]
        void SetThinFalse();
    }
}
