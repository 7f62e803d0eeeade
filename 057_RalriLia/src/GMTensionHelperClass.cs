/*
 * A runtime-forwarded COM tension helper. Curves are a SAFEARRAY of ISmartId dispatch pointers.
 * Zones are two arrays read and written together, and the tension object is an array. Boundary
 * continuity is two integers, and options are an array. Each property getter shares one DispId
 * with its setter, while the zone pair and the continuity pair use separate ids.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia
{
	[ClassInterface(ClassInterfaceType.None)]
	[ComImport]
	[Guid("FF84EB4A-43F6-45CF-9461-2B12EBC0D9D0")]
	public class GMTensionHelperClass : IGMTensionHelper, GMTensionHelper
	{
		[DispId(1)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
		public virtual extern Array get_Curves();

		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(1)]
		public virtual extern void set_Curves([In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pVal);

		[DispId(3)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void GetZones(out Array zonetype, out Array zonestend);

		[DispId(4)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void PutZones([In] ref Array zonetype, [In] ref Array zonestend);

		[DispId(5)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern Array get_TensionObj();

		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(5)]
		public virtual extern void set_TensionObj([In] ref Array pVal);

		[DispId(6)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void GetBoundaryContinuityConditions(out int ContAtStart, out int ContAtEnd);

		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(7)]
		public virtual extern void PutBoundaryContinuityConditions([In] int ContAtStart, [In] int ContAtEnd);

		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(13)]
		public virtual extern Array get_Options();

		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(13)]
		public virtual extern void set_Options([In] ref Array Options);
	}
}
