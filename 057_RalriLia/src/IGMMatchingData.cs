/*
 * Declares a COM matching-data interface that receives curve, point and virtual-vertex group data.
 * Each kind is a SAFEARRAY of its group interface, passed by ref.
 */
using System;
using System.Runtime.InteropServices;

namespace RalriLia
{
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [Guid("A3DD66D9-3793-11D7-806B-0050BAEEF105")]
    public interface IGMMatchingData
    {
        /// <summary>
        /// Each array's element type is declared through SafeArrayUserDefinedSubType, and its
        /// elements are marshaled as IDispatch.
        /// </summary>
        [DispId(4)]
        void SetMCurveGroupData(
            [In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IGMMatchingCurveGroupData))]
            ref Array newVal);

        [DispId(5)]
        void SetMPointGroupData(
            [In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IGMMatchingPointGroupData))]
            ref Array newVal);

        [DispId(6)]
        void SetMVirtualVerticesGroupData(
            [In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IGMMatchingVirtualVerticesGroupData))]
            ref Array newVal);
    }
}
