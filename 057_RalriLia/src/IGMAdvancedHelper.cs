/*
 * Declares a COM helper that creates and removes group data by group type and index. It also
 * reports the allowed preserving, matching and bulge options, and the matching-law vectors for a
 * group.
 */
using System;
using System.Runtime.InteropServices;

namespace RalriLia
{
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [Guid("A3DD66DE-3793-11D7-806B-0050BAEEF105")]
    public interface IGMAdvancedHelper
    {
        /// <summary>
        /// Returns both the new group's index, the same int that RemoveGroupData takes, and the
        /// group object as IDispatch.
        /// </summary>
        [DispId(7)]
        void AddGroupData(
            [In] TD_GM_GROUP_TYPE gtype,
            [Out] out int index,
            [Out, MarshalAs(UnmanagedType.IDispatch)] out object pVal
        );

        [DispId(8)]
        void RemoveGroupData(
            [In] TD_GM_GROUP_TYPE gtype,
            [In] int index
        );

        /// <summary>
        /// The default option is returned separately from an untyped SAFEARRAY of the possible
        /// options, and the group is passed as IDispatch.
        /// </summary>
        [DispId(9)]
        void PossiblePreservingOptions(
            [In, MarshalAs(UnmanagedType.IDispatch)] object group,
            [Out] out GM_PRESERVING_OPTION defaultOption,
            [Out] out Array pVal
        );

        [DispId(10)]
        void PossibleMatchingOptions(
            [In, MarshalAs(UnmanagedType.IDispatch)] object group,
            [Out] out GM_MATCHING_OPTION defaultOption,
            [Out] out Array pVal
        );

        [DispId(11)]
        Array PossibleBulge();

        /// <summary>
        /// IVector is declared as the SAFEARRAY's user-defined element type, so its elements
        /// marshal as IDispatch vector objects.
        /// </summary>
        [DispId(12)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IVector))]
        Array MatchingLawVectors(
            [In, MarshalAs(UnmanagedType.IDispatch)] object group
        );
    }
}
