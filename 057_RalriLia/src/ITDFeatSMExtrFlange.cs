/*
 * Exposes a native COM object's feature settings to managed code through a dual interface. Paired
 * Is...Der queries report a flag through an out bool, and argument-free Set...Der calls can only
 * change state the object already holds. Other members pass ILength values, relief data objects,
 * and SAFEARRAY properties of edges and distances. Early-bound calls bind by vtable position and
 * late-bound ones by DispId, so neither the declaration order nor the ids may change.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, TypeLibType((short) 0x1040), Guid("AD134C44-9878-11D5-9A55-000102538866")]
    public interface ITDFeatSMExtrFlange
    {
        /// <summary>
        /// The native side writes this out parameter, so the caller's variable needs no prior
        /// value.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        void IsBendRadiusDer(out bool derrive_rad);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        void SetBendradiusDer();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        void IsBendRelDer(out bool bendrel_der);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        void IsBendrelOn(out bool bendRelEnable);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        void SetBendRelDer();
        [DispId(8), MethodImpl(MethodImplOptions.InternalCall)]
        void SetBendRelData([In] bool bendRelEnable, [MarshalAs(UnmanagedType.Interface), In] SMBendRelData pbendRelData);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(10)]
        void SetCornerReldata([In] bool corenerrelenable, [MarshalAs(UnmanagedType.Interface), In] SMCornerRelData pcornerReldata);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(11)]
        void IsCornerRelDer(out bool cornerrel_der);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(12)]
        void IsCornerRelOn(out bool cornerrelenable);
        [DispId(13), MethodImpl(MethodImplOptions.InternalCall)]
        void SetCornerRelDer();
        [DispId(15), MethodImpl(MethodImplOptions.InternalCall)]
        void IsAllowanceDer(out bool allowance_der);
        [DispId(0x10), MethodImpl(MethodImplOptions.InternalCall)]
        void SetAllowanceDer();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x11)]
        void IsThresholdRadiusDer(out bool derrive_thresholdrad);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x13)]
        void SetThresholdRadiusDer();
        /// <summary>
        /// This shares DispId 0x19 with set_edges, so the pair forms one COM property. The returned
        /// SAFEARRAY holds IDispatch elements marshaled as ISmartId.
        /// </summary>
        [DispId(0x19), MethodImpl(MethodImplOptions.InternalCall), SpecialName][return: MarshalAs(UnmanagedType.SafeArray, SafeArrayUserDefinedSubType=typeof(ISmartId), SafeArraySubType=VarEnum.VT_DISPATCH)]
        Array get_edges();
        /// <summary>
        /// The array goes by ref but is marked In, so it is marshaled to the native side only and
        /// changes made there are not copied back.
        /// </summary>
        [DispId(0x19), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        void set_edges([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId)), In] ref Array pEdgeIds);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x1c)]
        void IsBendAlignTypeDer(out bool aligntype_der);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x1d)]
        void SetBendAlignTypeDer();
        /// <summary>
        /// DispId 0x1a is lower than the ids of the two members above it, so ids do not follow
        /// declaration order. Both the position and the id must be kept.
        /// </summary>
        [DispId(0x1a), MethodImpl(MethodImplOptions.InternalCall)]
        void SetPlcTypeFull();
        /// <summary>
        /// SetD1D2, SetD1W and SetD2W each take two ILength objects, marshaled as interface
        /// pointers, and the choice of method decides which two values are given.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(30)]
        void SetD1D2([In, MarshalAs(UnmanagedType.Interface)] ILength dist1, [In, MarshalAs(UnmanagedType.Interface)] ILength dist2);
        [DispId(0x1f), MethodImpl(MethodImplOptions.InternalCall)]
        void SetD1W([In, MarshalAs(UnmanagedType.Interface)] ILength dist1, [In, MarshalAs(UnmanagedType.Interface)] ILength pWidth);
        [DispId(0x20), MethodImpl(MethodImplOptions.InternalCall)]
        void SetD2W([MarshalAs(UnmanagedType.Interface), In] ILength dist2, [MarshalAs(UnmanagedType.Interface), In] ILength pWidth);
        /// <summary>
        /// Unlike get_edges, this declares no MarshalAs, so the element type is not fixed by this
        /// declaration.
        /// </summary>
        [DispId(0x25), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        Array get_MitTransData();
        [DispId(0x25), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        void set_MitTransData([In] ref Array pVal);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x26)]
        void IsMitterGapDer(out bool mitGap_der);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x27)]
        void SetMitterGapDer();
        /// <summary>
        /// Unlike the out queries above, this takes ref, so the caller must initialize miterOn and
        /// the value travels both ways.
        /// </summary>
        [DispId(40), MethodImpl(MethodImplOptions.InternalCall)]
        void IsMiterOn(ref bool miterOn);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x29)]
        void SetMiterOn([In] bool miterOn);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x2a)]
        void IsFxdProfOrientOn(ref bool FxdProfOrientOn);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x2b)]
        void SetFxdProfOrientOn([In] bool FxdProfOrientOn);
        /// <summary>
        /// Returns a SAFEARRAY of IDispatch elements typed as ILength, under DispId 0x2c, which it
        /// shares with set_Distances.
        /// </summary>
        [DispId(0x2c), MethodImpl(MethodImplOptions.InternalCall), SpecialName][return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))]
        Array get_Distances();
        [DispId(0x2c), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        void set_Distances([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))] ref Array pDists);
    }
}
