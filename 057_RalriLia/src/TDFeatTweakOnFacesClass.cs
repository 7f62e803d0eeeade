/*
 * Wraps a COM tweak-on-faces feature whose data moves through Get/Set pairs with matching
 * parameter lists: face selections, offset settings, move transforms and change-face surfaces.
 * Each getter returns all of its values through out parameters, and its setter takes the same
 * values back in the same order. Face lists are marshalled as safe arrays of ISmartId dispatch
 * pointers. In the setters these arrays are ref but In-only. GetTweakType reports the kind of
 * tweak as a TD_TWEAK_TYPE value. The runtime supplies every body and routes each call to the COM
 * object under its DispId.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
namespace RalriLia
{
    /// <summary>
    /// ComImport plus ClassInterfaceType.None means the members are reached through
    /// ITDFeatTweakOnFaces and TDFeatTweakOnFaces, not through a generated class interface.
    /// </summary>
    [ComImport, Guid("6C02FA5E-E0D8-4A2B-B99A-ED33B61F3BB6"), ClassInterface(ClassInterfaceType.None)]
    public class TDFeatTweakOnFacesClass : ITDFeatTweakOnFaces, TDFeatTweakOnFaces
    {
        /// <summary>
        /// The COM call fills both out arrays. pFaces and pStopFaces come back in the same order
        /// that SetTweakFaces takes them.
        /// </summary>
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual void GetTweakFaces([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] out Array pFaces, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] out Array pStopFaces);
        /// <summary>
        /// This is the DispId 2 counterpart of GetTweakFaces. Because the ref arrays are marked In,
        /// changes made on the COM side are not marshalled back to the caller.
        /// </summary>
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual void SetTweakFaces([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pFaces, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pStopFaces);
        /// <summary>
        /// The tweak kind comes back through an out enum, not a return value.
        /// </summary>
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual void GetTweakType(out TD_TWEAK_TYPE typ);
        /// <summary>
        /// The offset comes back as an ILength interface pointer together with a TD_ISM_SIDE_FACES
        /// selector, mirroring the arguments of SetOffsetFaces.
        /// </summary>
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual void GetOffsetFaces([MarshalAs(UnmanagedType.Interface)] out ILength pOffsetValue, out TD_ISM_SIDE_FACES enSideFaces);
        /// <summary>
        /// pOffsetValue is marshalled as a COM interface pointer, as MarshalAs Interface directs,
        /// and the side selector is passed by value.
        /// </summary>
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual void SetOffsetFaces([In, MarshalAs(UnmanagedType.Interface)] ILength pOffsetValue, [In] TD_ISM_SIDE_FACES enSideFaces);
        /// <summary>
        /// The five outputs match SetMoveFaces one for one: two IMatrix pointers, a double scale
        /// factor, a bool copy flag and the side-face selector.
        /// </summary>
        [DispId(6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual void GetMoveFaces([MarshalAs(UnmanagedType.Interface)] out IMatrix pTransform, [MarshalAs(UnmanagedType.Interface)] out IMatrix pTransformBegin, out double dScaleFactor, out bool bCopyFlag, out TD_ISM_SIDE_FACES enSideFaces);
        [DispId(7), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual void SetMoveFaces([In, MarshalAs(UnmanagedType.Interface)] IMatrix pTransform, [In, MarshalAs(UnmanagedType.Interface)] IMatrix pTransformBegin, [In] double dScaleFactor, [In] bool bCopyFlag, [In] TD_ISM_SIDE_FACES enSideFaces);
        /// <summary>
        /// Three ISmartId safe arrays come back, in the same order that SetChangeFaces takes them.
        /// </summary>
        [DispId(8), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual void GetChangeFaces([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] out Array pTargetFaces, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] out Array pTStopFaces, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] out Array pSolSurfs);
        /// <summary>
        /// All three arrays are ref but In-only, so the caller's arrays are sent to the COM side
        /// and are not updated afterwards.
        /// </summary>
        [DispId(9), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual void SetChangeFaces([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pTargetFaces, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pTStopFaces, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pSolSurfs);
    }
}
