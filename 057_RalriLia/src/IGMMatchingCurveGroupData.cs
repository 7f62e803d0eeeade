/*
 * Declares a COM curve-matching group made of a matching option, From and To arrays of ISmartId
 * curves, a start id, a law type, a reversed flag and local data. From and To can be set either as
 * properties or through SetFrom and SetTo, which pass the array by ref under their own DispIds.
 */
using System;

using System.Runtime.InteropServices;

namespace RalriLia
{
    [ComImport]
    [Guid("A3DD66D7-3793-11D7-806B-0050BAEEF105")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IGMMatchingCurveGroupData
    {
        [DispId(1)]
        GM_MATCHING_OPTION Option { get; [param: In] set; }

        /// <summary>
        /// The property setter passes the SAFEARRAY by value, while SetFrom below passes it by
        /// reference under DispId 8.
        /// </summary>
        [DispId(2)]
        Array From
        {
            [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            get;
            [param: In]
            [param: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            set;
        }

        [DispId(3)]
        Array To
        {
            [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            get;
            [param: In]
            [param: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            set;
        }

        /// <summary>
        /// Start is a single ISmartId marshaled as a COM interface pointer, not as IDispatch.
        /// </summary>
        [DispId(4)]
        ISmartId Start
        {
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
            [param: In]
            [param: MarshalAs(UnmanagedType.Interface)]
            set;
        }

        [DispId(5)]
        GM_MATCHING_CURVE_LAW_TYPE Law { get; [param: In] set; }

        [DispId(6)]
        bool Reversed { get; [param: In] set; }

        /// <summary>
        /// LocalData has no setter, so its roundness and optimization type are changed through the
        /// returned IGMLocalData.
        /// </summary>
        [DispId(7)]
        IGMLocalData LocalData { [return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(8)]
        void SetFrom(
            [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            ref Array pVal);

        [DispId(9)]
        void SetTo(
            [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
            ref Array pVal);
    }
}
