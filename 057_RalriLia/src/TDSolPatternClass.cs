/*
 * Configures a COM pattern object along two directions. For each direction there are three
 * setters, each taking two of the three values: copy count, step length and overall dimension.
 * Fixed takes count and step, Filled takes dimension and step, and Fit takes count and dimension.
 * The second direction can also be set in one call with its type, placement mode, axis, direction
 * vector and all three values, and the bidirectional state can be queried or set false. Curves and
 * surfaces for each direction are SAFEARRAY properties of ISmartId elements, and a separate array
 * holds the suppressed copy indexes.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ClassInterface((short) 0), ComImport, Guid("1ED48E64-A8FA-11D4-BE22-0050040DAC32")]
    public class TDSolPatternClass : ITDSolPattern, TDSolPattern
    {
        /// <summary>
        /// DispIds here mix hex and decimal: 0x10 is 16, 0x11 is 17, and DispId(20) equals 0x14,
        /// which sits between 0x13 and 0x15.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x10)]
        public virtual extern void SetBiDirectionalFalse();
        [DispId(0x11), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void IsBiDirectional(out bool bidir);
        /// <summary>
        /// Takes all seven second-direction values together, so nCopy, pStep and pDim all appear
        /// here, unlike the two-value Second setters below.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x13)]
        public virtual extern void SetSecondDirectionDatas([In] TD_PATTDIR_TYPE ptyp, [In] TD_PATTPLACE_MODE mode, [MarshalAs(UnmanagedType.Interface), In] IAxis pAxis, [MarshalAs(UnmanagedType.Interface), In] IVector pDir, [In] int nCopy, [MarshalAs(UnmanagedType.Interface), In] ILength pStep, [MarshalAs(UnmanagedType.Interface), In] ILength pDim);

        /// <summary>
        /// The suppressed-copies array has no MarshalAs, so this wrapper does not fix its element
        /// type. The setter passes it by reference.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(20)]
        public virtual extern Array get_SuppCopiesIndexes();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(20)]
        public virtual extern void set_SuppCopiesIndexes([In] ref Array pVal);
        /// <summary>
        /// Fixed takes count then step, e.g. SetSecondFixed(5, step) passes five copies and a step
        /// length with no dimension argument.
        /// </summary>
        [DispId(0x15), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetSecondFixed([In] int nCopies, [MarshalAs(UnmanagedType.Interface), In] ILength pStep);
        /// <summary>
        /// Filled takes dimension first, then step, so its argument order differs from Fixed, where
        /// the count comes first.
        /// </summary>
        [DispId(0x16), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetSecondFilled([In, MarshalAs(UnmanagedType.Interface)] ILength pDim, [In, MarshalAs(UnmanagedType.Interface)] ILength pStep);
        /// <summary>
        /// Fit takes count and dimension, with no step argument.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x17)]
        public virtual extern void SetSecondFit([In] int nCopies, [MarshalAs(UnmanagedType.Interface), In] ILength pDim);
        /// <summary>
        /// The First setters mirror the Second ones with the same argument order, under DispIds
        /// 0x18 to 0x1a.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x18)]
        public virtual extern void SetFirstFixed([In] int nCopies, [In, MarshalAs(UnmanagedType.Interface)] ILength pStep);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x19)]
        public virtual extern void SetFirstFilled([MarshalAs(UnmanagedType.Interface), In] ILength pDim, [MarshalAs(UnmanagedType.Interface), In] ILength pStep);
        [DispId(0x1a), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetFirstFit([In] int nCopies, [MarshalAs(UnmanagedType.Interface), In] ILength pDim);

        /// <summary>
        /// First curves and first surfaces are separate properties with DispIds 0x1c and 0x20, and
        /// each get/put pair shares its id.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x1c)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        public virtual extern Array get_FirstCurves();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x1c)]
        public virtual extern void set_FirstCurves([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pCurves);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x20)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        public virtual extern Array get_FirstSurfaces();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x20)]
        public virtual extern void set_FirstSurfaces([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pSurfs);

        /// <summary>
        /// Second curves use 0x21 and second surfaces 0x25, with the same ISmartId SAFEARRAY
        /// marshaling as the first-direction arrays.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x21)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        public virtual extern Array get_SecondCurves();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x21)]
        public virtual extern void set_SecondCurves([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pCurves);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x25)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        public virtual extern Array get_SecondSurfaces();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x25)]
        public virtual extern void set_SecondSurfaces([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pSurfs);
    }
}
