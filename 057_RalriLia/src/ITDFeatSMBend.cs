/*
 * Controls a native bend feature through a dual COM interface. Bend radius, threshold radius,
 * bend-rel, corner-rel and allowance each have an Is...Der query that returns a flag through an
 * out parameter and a Set...Der call with no arguments. Bend-rel and corner-rel also have on/off
 * queries and a setter that writes an enable flag together with a data object. Bend entities are
 * read as a SAFEARRAY of ISmartId dispatch pointers and set either as such an array or as a single
 * entity.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// Declaration order fixes the vtable slots used by early-bound calls, so members must not be
    /// reordered.
    /// </summary>
    [TypeLibType((short) 0x1040), ComImport, Guid("33BE57D6-2CDA-11D5-9E65-0010A4B7C7F5")]
    public interface ITDFeatSMBend
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(3)]
        void IsBendRadiusDer(out bool derrive_rad);
        [DispId(4)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void IsThresholdRadiusDer(out bool derrive_thresholdrad);
        /// <summary>
        /// The Set...Der calls take no value, so their signatures give callers no way to pass
        /// false.
        /// </summary>
        [DispId(5)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetBendradiusDer();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6)]
        void SetThresholdRadiusDer();
        [DispId(7)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void IsBendRelDer(out bool bendrel_der);
        [DispId(8)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void IsBendrelOn(out bool bendRelEnable);
        [DispId(9)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetBendRelDer();
        [DispId(10)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void IsCornerRelDer(out bool cornerrel_der);
        [DispId(11)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void IsCornerRelOn(out bool cornerrelenable);
        [DispId(12)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetCornerRelDer();
        /// <summary>
        /// The entities come back through an out SAFEARRAY typed as ISmartId dispatch pointers.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(13)]
        void GetBendEnt([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] out Array ent);
        [DispId(14)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void GetBendType(out TD_SM_BEND_TYPE ptype);
        /// <summary>
        /// Edge or fillet bends take the entity array by ref, while SetFaceBend at DispId 0x10
        /// takes a single ISmartId interface pointer.
        /// </summary>
        [DispId(15)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetEdgeorFilletBend([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId)), In] ref Array ent);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x10)]
        void SetFaceBend([MarshalAs(UnmanagedType.Interface), In] ISmartId ent);
        [DispId(0x12)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void IsAllowanceDer(out bool allowance_der);
        [DispId(0x13)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetAllowanceDer();
        /// <summary>
        /// Sends the enable flag and the SMBendRelData interface in one call, so both are set
        /// together.
        /// </summary>
        [DispId(0x15)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetBendRelData([In] bool bendRelEnable, [MarshalAs(UnmanagedType.Interface), In] SMBendRelData pbendRelData);
        /// <summary>
        /// Has the same shape as SetBendRelData, but carries an SMCornerRelData interface pointer.
        /// </summary>
        [DispId(0x17)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetCornerReldata([In] bool corenerrelenable, [MarshalAs(UnmanagedType.Interface), In] SMCornerRelData pcornerReldata);
    }
}
