/*
 * Declares a dual COM interface with one member, PutAll, which takes no arguments and returns
 * nothing to managed code.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, ComConversionLoss, Guid("33BE57D4-2CDA-11D5-9E65-0010A4B7C7F5"), TypeLibType((short) 0x1040)]
    public interface ITDFeatSMRebend
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        void PutAll();
    }
}
