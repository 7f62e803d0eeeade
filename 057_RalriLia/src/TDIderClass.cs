/*
 * Wraps a COM class, picked out by the Guid on the class, that turns ISmartId handles into typed
 * objects. Every method is extern with a body supplied by the runtime, so each call goes through
 * COM interop to the native object and the managed side keeps no state. Equiv compares two
 * handles. Each Sid2 method takes one handle and returns the entity, cell, history event,
 * parameter reference, snap point or TDGKObj interface for it.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;


namespace RalriLia
{
	/// <summary>
	/// ComImport with this Guid makes `new TDIderClass()` create the native object by that CLSID.
	/// ClassInterfaceType.None (the 0) means no class interface is generated, so callers reach the
	/// members only through ITDIder or TDIder.
	/// </summary>
	[ComImport, Guid("04EEBAB4-614C-11D4-9349-0000F87597DF"), ClassInterface((short)0)]
	public class TDIderClass : ITDIder, TDIder
	{
		/// <summary>
		/// Takes two ISmartId handles, each marshalled as a plain COM interface pointer, and
		/// returns the native answer as a bool. A failing HRESULT from the native call surfaces as
		/// an exception rather than a return code.
		/// </summary>
		[DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern bool Equiv([In][MarshalAs(UnmanagedType.Interface)] ISmartId si1, [In][MarshalAs(UnmanagedType.Interface)] ISmartId si2);
		
		/// <summary>
		/// DispId values 1 to 7 in this class fix the dispatch IDs that late-bound callers use, so
		/// they have to stay matched to the native type library.
		/// </summary>
		[DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern ITDEntity Sid2Entity([In][MarshalAs(UnmanagedType.Interface)] ISmartId isi);
		
		[DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDCell Sid2Cell([In][MarshalAs(UnmanagedType.Interface)] ISmartId isi);
		
		[DispId(4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDHEvent Sid2HistoryEvent([In][MarshalAs(UnmanagedType.Interface)] ISmartId isi);
		
		[DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern ITDParRef Sid2ParamRef([In][MarshalAs(UnmanagedType.Interface)] ISmartId isi);
		
		[DispId(6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDSnapPt Sid2SnapPoint([In][MarshalAs(UnmanagedType.Interface)] ISmartId isi);
		
		[DispId(7), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDGKObj Sid2GKObject([In][MarshalAs(UnmanagedType.Interface)] ISmartId isi);
	}
}
