/*
 * Exposes the inputs of a COM general-sweep object: boundary items, drive curves, thickness
 * lengths, thin-symmetry values and start-point data. Each get_/set_ pair shares a DispId, so COM
 * sees it as one property. Start-point data instead uses two separately numbered methods, and
 * IsThin reports through an out flag. Every call goes straight to the COM object.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// TypeLibType value 2 is TypeLibTypeFlags.FCanCreate, which marks the class as creatable.
    /// ClassInterface 0 means no class interface is generated.
    /// </summary>
    [ClassInterface((short) 0), Guid("176E1C5C-16B1-4435-B0A7-E7B4308B5C59"), ComImport, TypeLibType((short) 2)]
    public class TDSolGenSweepClass : ITDSolGenSweep, TDSolGenSweep
    {
        /// <summary>
        /// Boundaries travel as a SAFEARRAY of IDispatch elements with ISmartId as the element
        /// type, and DriveCurves uses the same marshaling.
        /// </summary>
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        public virtual extern Array get_Boundaries();
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_Boundaries([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pProf);
        /// <summary>
        /// The thin state comes back through an out bool rather than a return value.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        public virtual extern void IsThin(out bool thin);
        /// <summary>
        /// Thickness elements are typed ILength rather than ISmartId, though they use the same
        /// SAFEARRAY of IDispatch.
        /// </summary>
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))]
        public virtual extern Array get_Thickness();
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_Thickness([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))] ref Array pThickness);

        /// <summary>
        /// Unlike the other arrays here, ThinSymmetric carries no MarshalAs, so this wrapper does
        /// not declare its element type.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6)]
        public virtual extern Array get_ThinSymmetric();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6)]
        public virtual extern void set_ThinSymmetric([In] ref Array thinmiddle);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(8)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        public virtual extern Array get_DriveCurves();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(8)]
        public virtual extern void set_DriveCurves([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pCurves);
        /// <summary>
        /// Start-point data is read with an out array under DispId 9 and written with a ref array
        /// under DispId 10, not as one property pair.
        /// </summary>
        [DispId(9), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void GetStartPointData(out Array pPts);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(10)]
        public virtual extern void SetStartPointData([In] ref Array pPts);
    }
}
