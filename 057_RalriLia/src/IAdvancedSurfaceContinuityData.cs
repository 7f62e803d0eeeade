/*
 * Declares a COM dispatch interface that carries the settings for one continuity operation:
 * initial and target ISmartId arrays, four start and end parameters, a reversal flag, two
 * continuity modes and a bulge kind. The arrays use get_/set_ method pairs with shared DispIds,
 * while the scalar values are ordinary properties. Calls go through the vtable in declaration
 * order, so members must stay in the order shown.
 */
namespace RalriLia
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("155FB9F0-53D2-4B2B-B361-D89C2C8B6B21"), ComImport, TypeLibType(0x1040)]
    public interface IAdvancedSurfaceContinuityData
    {
        /// <summary>
        /// Arrays cross the COM boundary as SAFEARRAYs of IDispatch pointers whose elements surface
        /// as ISmartId wrappers.
        /// </summary>
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        System.Array get_InitialCurves();
        [DispId(1)]
        void set_InitialCurves([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref System.Array pVal);
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        System.Array get_TargetCurves();
        [DispId(2)]
        void set_TargetCurves([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref System.Array pVal);
        /// <summary>
        /// Start and end parameters are separate properties, and nothing in this interface ties
        /// them to each other or to the curve arrays, so callers set each one explicitly.
        /// </summary>
        [DispId(3)]
        double InitialStartParameter { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
        [DispId(4)]
        double InitialEndParameter { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
        [DispId(5)]
        double TargetStartParameter { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
        [DispId(6)]
        double TargetEndParameter { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
        [DispId(7)]
        bool Reversed { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
        /// <summary>
        /// Continuity and PreservingContinuity share the ASC_CONTINUITY type but have distinct
        /// DispIds, so they are separate properties.
        /// </summary>
        [DispId(8)]
        ASC_CONTINUITY Continuity { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
        [DispId(9)]
        ASC_CONTINUITY PreservingContinuity { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
        [DispId(10)]
        GM_BULGE_TYPE Bulge { [MethodImpl(MethodImplOptions.InternalCall)] get; [MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
    }
}
