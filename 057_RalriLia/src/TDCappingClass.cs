/*
 * Exposes a COM coclass, identified by the GUID on the class, through which .NET code reaches
 * capping data held by a native object. Constructing it with new asks COM to create that object,
 * and every method body runs on the native side. The five IDispatch getters hand out related data
 * objects under fixed dispatch IDs. The five get_/set_ pairs move groups of data in and out as
 * SAFEARRAYs of IDispatch pointers. No state lives in the managed class, so reads and writes only
 * reflect the native object.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia
{
    [ComImport]
    [Guid("844B7680-B121-11D7-80F9-0050BAEEF105")]
    [ClassInterface(ClassInterfaceType.None)]
    public class TDCappingClass : ITDCapping, TDCapping, IGMApproxData, IGMPrecisionData, IGMShapeControlData, ICappingGenericShapeData, ICappingData
    {
        /// <summary>
        /// Returns an IDispatch-marshaled object, so callers receive a plain object and must cast
        /// it to the interface they need. The int argument named trick defaults to 0 when omitted.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object get_PrecisionData([In] int trick = 0);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object get_ShapeControlData([In] int trick = 0);

        /// <summary>
        /// Marked hidden in the type library, so object browsers do not list it, yet it stays
        /// callable like its visible neighbour under DISPID 3.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(4)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object get_ShapeControlDataEx([In] int trick = 0);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object get_CappingGenericShapeData([In] int trick = 0);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(6)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object get_CappingData([In] int trick = 0);

        /// <summary>
        /// Each element of the returned array is marshaled as a VT_DISPATCH pointer typed by
        /// ICappingGroupData. Unlike the getters above, this getter and its paired setter carry no
        /// DispId attribute.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ICappingGroupData))]
        public virtual extern Array get_BoundaryGroupData();

        /// <summary>
        /// The array is passed by ref but marked [In], so marshaling copies it toward the native
        /// side only.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        public virtual extern void set_BoundaryGroupData([In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ICappingGroupData))] ref Array pVal);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ICappingGroupData))]
        public virtual extern Array get_InternalCvGroupData();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        public virtual extern void set_InternalCvGroupData([In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ICappingGroupData))] ref Array pVal);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ICappingGroupData))]
        public virtual extern Array get_InternalPtGroupData();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        public virtual extern void set_InternalPtGroupData([In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ICappingGroupData))] ref Array pVal);

        /// <summary>
        /// The virtual-vertex and smoothing groups use their own element interfaces, so arrays
        /// built for the boundary or internal groups do not match this element type.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ICappingVirtualVerticesGroupData))]
        public virtual extern Array get_VirtualVerticesGroupData();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        public virtual extern void set_VirtualVerticesGroupData([In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ICappingVirtualVerticesGroupData))] ref Array pVal);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ICappingSmoothingPointGroupData))]
        public virtual extern Array get_SmoothingGroupData();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        public virtual extern void set_SmoothingGroupData([In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ICappingSmoothingPointGroupData))] ref Array pVal);
    }
}
