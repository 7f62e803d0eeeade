/*
 * A runtime-forwarded COM helper. AddGroupData returns an index and an IGMTwoDTensionGroupData
 * interface, and RemoveGroupData takes that index back. Unlike the advanced helper, no group type
 * is passed.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia
{
	[Guid("4D5EFCB4-D917-4A6C-AC87-55D394BB333D")]
	[ClassInterface(ClassInterfaceType.None)]
	[ComImport]
	public class GMTwoDTensionHelperClass : IGMTwoDTensionHelper, GMTwoDTensionHelper
	{
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(2)]
		public virtual extern void AddGroupData(out int index, [MarshalAs(UnmanagedType.Interface)] out IGMTwoDTensionGroupData pVal);

		[DispId(3)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void RemoveGroupData([In] int index);
	}
}
