/*
 * Declares a dual COM interface for reading and setting a native feature's options: a thin flag, a
 * normal flag, and how far the feature extends (a blind height, from one face to another, through
 * the next face, or up to a face). The runtime's COM interop forwards every call to the native
 * object. Early-bound calls use declaration order as vtable slots, so members must not be
 * reordered.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// TypeLibType 0x1040 sets the dual and dispatchable flags, so callers can use either vtable
    /// slots or IDispatch with the DispId values below.
    /// </summary>
    [Guid("F0BD5306-12C1-11D5-A9E4-00105A6E42BC"), TypeLibType((short) 0x1040)]
    [ComImport]
    public interface ITDFeatLinProt
    {
        [DispId(9)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetThinFalse();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(10)]
        void IsThin(out bool thin);
        [DispId(13)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetBlind([MarshalAs(UnmanagedType.Interface), In] ILength pHeight);
        [DispId(14)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetFromTo([MarshalAs(UnmanagedType.Interface), In] ISmartId pFromFace, [MarshalAs(UnmanagedType.Interface), In] ISmartId pToFace);
        [DispId(15)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetThruNext();
        [DispId(0x10)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetUpToFace([MarshalAs(UnmanagedType.Interface), In] ISmartId pToFac);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x11)]
        void IsNormal(out bool nor);
        [DispId(0x12)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetNormalTrue();
    }
}
