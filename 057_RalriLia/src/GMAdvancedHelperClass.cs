/*
 * A runtime-forwarded COM helper for group data. AddGroupData returns both an index and an
 * IDispatch group object. RemoveGroupData takes that index together with the group type, and the
 * Possible…Options queries and MatchingLawVectors take the group object as input. PossibleBulge
 * needs no group.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia
{
	[Guid("A3DD66E1-3793-11D7-806B-0050BAEEF105")]
	[ClassInterface(ClassInterfaceType.None)]
	[ComImport]
	public class GMAdvancedHelperClass : IGMAdvancedHelper, GMAdvancedHelper
	{
		[DispId(7)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void AddGroupData([In] TD_GM_GROUP_TYPE gtype, out int index, [MarshalAs(UnmanagedType.IDispatch)] out object pVal);

		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(8)]
		public virtual extern void RemoveGroupData([In] TD_GM_GROUP_TYPE gtype, [In] int index);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(9)]
		public virtual extern void PossiblePreservingOptions([MarshalAs(UnmanagedType.IDispatch)] [In] object group, out GM_PRESERVING_OPTION defaultOption, out Array pVal);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(10)]
		public virtual extern void PossibleMatchingOptions([MarshalAs(UnmanagedType.IDispatch)] [In] object group, out GM_MATCHING_OPTION defaultOption, out Array pVal);
		
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        [DispId(11)]
		public virtual extern Array PossibleBulge();

		[DispId(12)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IVector))]
		public virtual extern Array MatchingLawVectors([MarshalAs(UnmanagedType.IDispatch)] [In] object group);
	}
}
