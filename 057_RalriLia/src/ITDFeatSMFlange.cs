/*
 * Declares a dual COM interface for a native feature object. It has Is...Der/Set...Der flag pairs
 * and relief and distance setters named like those of ITDFeatSMExtrFlange, plus flange corner
 * relief members. It has no array properties: every member passes bools, interface pointers or
 * nothing. Early-bound calls bind by declaration position and late-bound ones by DispId.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, TypeLibType((short) 0x1040), Guid("170328F1-4528-11D5-AA02-00105A6E42BC")]
    public interface ITDFeatSMFlange
    {
        /// <summary>
        /// The out bool is written by the native side. DispIds here differ from those of same-named
        /// members on ITDFeatSMExtrFlange (3 here, 2 there), so the two interfaces cannot be used
        /// in place of each other.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        void IsBendRadiusDer(out bool derrive_rad);
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall)]
        void SetBendradiusDer();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        void IsBendRelDer(out bool bendrel_der);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        void IsBendrelOn(out bool bendRelEnable);
        [DispId(7), MethodImpl(MethodImplOptions.InternalCall)]
        void SetBendRelDer();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(9)]
        void SetBendRelData([In] bool bendRelEnable, [MarshalAs(UnmanagedType.Interface), In] SMBendRelData pbendRelData);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(11)]
        void SetCornerReldata([In] bool corenerrelenable, [MarshalAs(UnmanagedType.Interface), In] SMCornerRelData pcornerReldata);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(12)]
        void IsCornerRelDer(out bool cornerrel_der);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(13)]
        void IsCornerRelOn(out bool cornerrelenable);
        [DispId(14), MethodImpl(MethodImplOptions.InternalCall)]
        void SetCornerRelDer();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x10)]
        void IsAllowanceDer(out bool allowance_der);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x11)]
        void SetAllowanceDer();
        [DispId(0x12), MethodImpl(MethodImplOptions.InternalCall)]
        void IsThresholdRadiusDer(out bool derrive_thresholdrad);
        [DispId(20), MethodImpl(MethodImplOptions.InternalCall)]
        void SetThresholdRadiusDer();
        /// <summary>
        /// This pairs with SetVirtualInterTypeDer below, which takes no value and so can only
        /// change state the object holds.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x1f)]
        void IsVirtualInterTypeDer(out bool vrtIntr_der);
        [DispId(0x20), MethodImpl(MethodImplOptions.InternalCall)]
        void SetVirtualInterTypeDer();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x21)]
        void IsBendAlignTypeDer(out bool aligntype_der);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x22)]
        void SetBendAlignTypeDer();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x23)]
        void SetD1D2([In, MarshalAs(UnmanagedType.Interface)] ILength dist1, [In, MarshalAs(UnmanagedType.Interface)] ILength dist2);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x24)]
        void SetD1W([In, MarshalAs(UnmanagedType.Interface)] ILength dist1, [In, MarshalAs(UnmanagedType.Interface)] ILength pWidth);
        [DispId(0x25), MethodImpl(MethodImplOptions.InternalCall)]
        void SetD2W([MarshalAs(UnmanagedType.Interface), In] ILength dist2, [MarshalAs(UnmanagedType.Interface), In] ILength pWidth);
        /// <summary>
        /// Takes no arguments, so it acts only on state the object already holds.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x2e)]
        void SetKW();
        /// <summary>
        /// Unlike the other queries, this one lacks the Is prefix, but it still returns its flag
        /// through an out bool.
        /// </summary>
        [DispId(0x2f), MethodImpl(MethodImplOptions.InternalCall)]
        void FlangeCornerRelDer(out bool fngcornerrelder);
        [DispId(0x30), MethodImpl(MethodImplOptions.InternalCall)]
        void SetFlangeCornerRelDer();
        /// <summary>
        /// The enable flag and the relief data go in together, and SMFlangeCornerRelData is
        /// marshaled as a COM interface pointer.
        /// </summary>
        [DispId(0x33), MethodImpl(MethodImplOptions.InternalCall)]
        void SetFlangeCornerRelData([In] bool fngcornerrelenab, [In, MarshalAs(UnmanagedType.Interface)] SMFlangeCornerRelData pFlangeCornerRelData);
    }
}
