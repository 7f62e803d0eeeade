/*
 * Declares the dual COM interface for reading and setting a native feature's extent options: thin
 * and normal flags, plus blind, through-all, from-to, through-next and up-to-face extents. COM
 * interop sends each call straight to the native object. Early-bound calls use declaration order
 * as vtable slots, so members must not be reordered or inserted.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("F0BD5304-12C1-11D5-A9E4-00105A6E42BC"), TypeLibType((short) 0x1040)]
    [ComImport]
    public interface ITDFeatLinSlot
    {
        /// <summary>
        /// These DispIds differ from the same-named members of ITDFeatLinProt (SetThinFalse is 8
        /// here and 9 there), so late-bound code must use the ids of the interface it actually
        /// holds.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(8)]
        void SetThinFalse();
        [DispId(9)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void IsThin(out bool thin);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(13)]
        void SetBlind([MarshalAs(UnmanagedType.Interface), In] ILength pHeight);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(14)]
        void SetThruAll();
        [DispId(15)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetFromTo([MarshalAs(UnmanagedType.Interface), In] ISmartId pFromFace, [MarshalAs(UnmanagedType.Interface), In] ISmartId pToFace);
        [DispId(0x10)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetThruNext();
        [DispId(0x11)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetUpToFace([MarshalAs(UnmanagedType.Interface), In] ISmartId pToFace);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x12)]
        void IsNormal(out bool nor);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x13)]
        void SetNormalTrue();
    }
}
