/*
 * Declares a COM class for an advanced operation that implements six IGM data interfaces besides
 * ITDGMAdvanced and TDGMAdvanced. Getters with DispIds 2 to 7 each return one data group as an
 * IDispatch object. Preserving and matching group data go in through Set methods that take safe
 * arrays with a specific element interface. Symmetry planes are a get/set property of IPlane safe
 * arrays. Every body is supplied by the runtime as a COM call.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
namespace RalriLia
{
    /// <summary>
    /// With ClassInterfaceType.None, callers reach these members through the implemented
    /// interfaces, so an instance can be cast to any of the IGM data interfaces listed here.
    /// </summary>
    [Guid("A3DD66C7-3793-11D7-806B-0050BAEEF105"), ClassInterface(ClassInterfaceType.None), ComImport]
    public class TDGMAdvancedClass : ITDGMAdvanced, TDGMAdvanced, IGMCommonData, IGMPrecisionData, IGMShapeControlData, IGMPreservingData, IGMMatchingData, IGMSymmetryData
    {
        /// <summary>
        /// trick defaults to 0, so callers may omit it. The result is marshalled as an IDispatch
        /// pointer and surfaces as object, so it must be cast to an interface before use.
        /// </summary>
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [DispId(2), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual object get_GMPrecisionData([In] int trick = 0);

        [return: MarshalAs(UnmanagedType.IDispatch)]
        [DispId(3), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual object get_GMShapeControlData([In] int trick = 0);

        /// <summary>
        /// FHidden hides this accessor from type-library browsing, but it can still be called under
        /// DispId 4 with the same optional trick argument.
        /// </summary>
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [DispId(4), SpecialName, TypeLibFunc(TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual object get_GMShapeControlDataEx([In] int trick = 0);

        [return: MarshalAs(UnmanagedType.IDispatch)]
        [DispId(5), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual object get_GMPreservingData([In] int trick = 0);

        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), SpecialName, DispId(6)]
        public extern virtual object get_GMMatchingData([In] int trick = 0);

        [return: MarshalAs(UnmanagedType.IDispatch)]
        [DispId(7), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual object get_GMSymmetryData([In] int trick = 0);

        /// <summary>
        /// The curve and point preserving setters both take IGMPreservingGroupData elements. The
        /// virtual-vertex setter below uses IGMPreservingVirtualVerticesGroupData instead.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual void SetPCurveGroupData([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IGMPreservingGroupData))] ref Array newVal);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual void SetPPointGroupData([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IGMPreservingGroupData))] ref Array newVal);

        /// <summary>
        /// Each ref array is marked In, so the caller's array goes to the COM side and no changes
        /// come back.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual void SetPVirtualVerticesGroupData([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IGMPreservingVirtualVerticesGroupData))] ref Array newVal);

        /// <summary>
        /// Each matching setter declares its own element interface for its group: curves, points or
        /// virtual vertices.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual void SetMCurveGroupData([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IGMMatchingCurveGroupData))] ref Array newVal);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual void SetMPointGroupData([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IGMMatchingPointGroupData))] ref Array newVal);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual void SetMVirtualVerticesGroupData([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IGMMatchingVirtualVerticesGroupData))] ref Array newVal);
        /// <summary>
        /// This getter and set_SymmetryPlanes form one property without a DispId, read and written
        /// as safe arrays of IPlane dispatch pointers.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), SpecialName]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IPlane))]
        public extern virtual Array get_SymmetryPlanes();

        /// <summary>
        /// pVal is ref but In-only, so only the caller's array is marshalled to the COM side.
        /// </summary>
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual void set_SymmetryPlanes([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IPlane))] ref Array pVal);
    }
}
