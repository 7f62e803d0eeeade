/*
 * Declares five array-valued properties on a COM object. Each is split into a get_/set_ pair that
 * shares one DispId, and each passes a SAFEARRAY of IDispatch elements with a declared interface
 * type. Three arrays hold ICappingGroupData, one holds ICappingVirtualVerticesGroupData and one
 * holds ICappingSmoothingPointGroupData. Member order maps to vtable slots, so it must not change.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;

    [ComImport, TypeLibType(4160), Guid("D1576DE0-AE2C-11D7-80F7-0050BAEEF105")]
    public interface ICappingData
    {
        /// <summary>
        /// Getter and setter both declare ICappingGroupData, the same element type that the
        /// internal curve and point group arrays use.
        /// </summary>
        [SpecialName, DispId(1), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ICappingGroupData))]
        Array get_BoundaryGroupData();
        /// <summary>
        /// Declared [In] ref, so the array is marshalled inward by reference as a SAFEARRAY of
        /// ICappingGroupData dispatch pointers.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(1)]
        void set_BoundaryGroupData([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ICappingGroupData))] ref Array pVal);
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ICappingGroupData))]
        Array get_InternalCvGroupData();
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        void set_InternalCvGroupData([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ICappingGroupData))] ref Array pVal);
        [DispId(3), SpecialName, MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ICappingGroupData))]
        Array get_InternalPtGroupData();
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        void set_InternalPtGroupData([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ICappingGroupData))] ref Array pVal);
        /// <summary>
        /// Differs from the first three properties in element type,
        /// ICappingVirtualVerticesGroupData, which both getter and setter use.
        /// </summary>
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ICappingVirtualVerticesGroupData))]
        Array get_VirtualVerticesGroupData();
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(4)]
        void set_VirtualVerticesGroupData([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ICappingVirtualVerticesGroupData))] ref Array pVal);
        /// <summary>
        /// The smoothing groups use ICappingSmoothingPointGroupData on both the getter and the
        /// setter.
        /// </summary>
        [DispId(5), SpecialName, MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ICappingSmoothingPointGroupData))]
        Array get_SmoothingGroupData();
        [SpecialName, DispId(5), MethodImpl(MethodImplOptions.InternalCall)]
        void set_SmoothingGroupData([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ICappingSmoothingPointGroupData))] ref Array pVal);
    }
}
