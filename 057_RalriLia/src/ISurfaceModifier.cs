/*
 * Declares a dual, dispatchable COM interface, called through the runtime rather than managed
 * code, whose one method takes an AdvancedSurfaceContinuityHelper and returns a TDHEvent interface
 * pointer.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.CustomMarshalers;

    [Guid("eaf1221f-6d7f-4691-be32-8812923992b4"), ComImport, TypeLibType((short) 0x1040)]
    public interface ISurfaceModifier
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        TDHEvent GetAdvancedSurfaceContinuity([In, MarshalAs(UnmanagedType.Interface)] AdvancedSurfaceContinuityHelper pVal);
    }
}
