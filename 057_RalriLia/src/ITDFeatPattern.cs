/*
 * Configures a native pattern feature through a dual COM interface. It covers suppressed copy
 * indexes, a bidirectional flag, the definition of the second direction, counts and spacing for
 * each direction, and the curves and surfaces each direction uses. Each direction has three
 * placement setters with different argument pairs: count and dimension, dimension and step, or
 * count and step. Array properties cross as SAFEARRAYs, and each call is forwarded by COM interop
 * to the native object.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("1ED48E89-A8FA-11D4-BE22-0050040DAC32"), TypeLibType((short) 0x1040)]
    public interface ITDFeatPattern
    {
        /// <summary>
        /// Unlike the other array properties here, SuppCopiesIndexes has no MarshalAs, so its
        /// SAFEARRAY element type follows the interop default for System.Array rather than an
        /// ISmartId dispatch subtype.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x11)]
        Array get_SuppCopiesIndexes();
        /// <summary>
        /// This setter shares DispId 0x11 with the getter, making the two a property get/put pair.
        /// It passes the array by ref.
        /// </summary>
        [DispId(0x11)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void set_SuppCopiesIndexes([In] ref Array index);
        [DispId(0x12), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void IsBiDirectional(out bool bidir);
        [DispId(0x13)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetBiDirectionalFalse();
        /// <summary>
        /// Defines the second direction in one call with seven arguments: type, placement mode,
        /// axis, direction vector, copy count, step and dimension. Every argument is marshaled on
        /// each call, and the signature does not choose which ones apply for a given ptyp or mode.
        /// </summary>
        [DispId(20)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetSecDirectionDatas([In] TD_PATTDIR_TYPE ptyp, [In] TD_PATTPLACE_MODE mode, [MarshalAs(UnmanagedType.Interface), In] IAxis pAxis, [MarshalAs(UnmanagedType.Interface), In] IVector pDir, [In] int nCopy, [MarshalAs(UnmanagedType.Interface), In] ILength pStep, [In, MarshalAs(UnmanagedType.Interface)] ILength pDim);
        /// <summary>
        /// Fit takes a copy count and a dimension, Filled takes a dimension and a step, and Fixed
        /// takes a copy count and a step.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x15)]
        void SetFirstFit([In] int nCopies, [MarshalAs(UnmanagedType.Interface), In] ILength pDim);
        [DispId(0x16)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetFirstFilled([In, MarshalAs(UnmanagedType.Interface)] ILength pDim, [In, MarshalAs(UnmanagedType.Interface)] ILength pStep);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x17)]
        void SetFirstFixed([In] int nCopies, [MarshalAs(UnmanagedType.Interface), In] ILength pStep);
        /// <summary>
        /// These second-direction setters have the same signatures as the first-direction ones but
        /// use DispIds 0x18 to 0x1a, so late-bound callers must not reuse the first-direction ids.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(0x18)]
        void SetSecondFit([In] int nCopies, [MarshalAs(UnmanagedType.Interface), In] ILength pDim);
        [DispId(0x19)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetSecondFilled([MarshalAs(UnmanagedType.Interface), In] ILength pDim, [MarshalAs(UnmanagedType.Interface), In] ILength pStep);
        [DispId(0x1a)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetSecondFixed([In] int nCopies, [MarshalAs(UnmanagedType.Interface), In] ILength pStep);
        /// <summary>
        /// Each curve and surface property is a get/put pair on one DispId (0x1b, 0x1f, 0x20,
        /// 0x24). Getters return a SAFEARRAY of ISmartId dispatch pointers, and setters take the
        /// array by ref.
        /// </summary>
        [DispId(0x1b), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)][return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        Array get_FirstCurves();
        [DispId(0x1b), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void set_FirstCurves([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId)), In] ref Array pCurves);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x1f)][return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        Array get_FirstSurfaces();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x1f)]
        void set_FirstSurfaces([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId)), In] ref Array pSurfs);
        [DispId(0x20)][return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))][MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        Array get_SecondCurves();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x20)]
        void set_SecondCurves([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId)), In] ref Array pCurves);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)][return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))][DispId(0x24)]
        Array get_SecondSurfaces();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x24)]
        void set_SecondSurfaces([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId)), In] ref Array pSurfs);
    }
}
