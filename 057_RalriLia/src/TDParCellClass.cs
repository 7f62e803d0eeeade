/*
 * Wraps a COM parametric-cell object that also serves as ISmartId, ITDNode and ITDParRef2. Its
 * layout matches TDParCurveClass: a SmartId getter, Apply, findCycle and one type-specific query,
 * followed by Replay and MakeRelative, which have no dispatch IDs. Here the type-specific query is
 * isBounded.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;


namespace RalriLia
{
	[ComImport, Guid("77B3D44C-46A7-11D4-9348-0000F87597DF"), ClassInterface((short)0)]
	public class TDParCellClass : ITDParCell, TDParCell, ISmartId, ITDNode, ITDParRef2
	{
		[DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), SpecialName]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		public virtual extern object get_SmartId([In] int trick = 0);
		
		[DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void Apply();
		
		/// <summary>
		/// Takes a TDHEvent, the same type that TDIderClass.Sid2HistoryEvent returns, so a handle
		/// resolved there can be passed here.
		/// </summary>
		[DispId(6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void findCycle([In][MarshalAs(UnmanagedType.Interface)] TDHEvent pVal);
		
		/// <summary>
		/// Returns a bool straight from the native object. Nothing is cached, so each call crosses
		/// into COM again.
		/// </summary>
		[DispId(10), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern bool isBounded();
		
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void Replay();
		
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern ITDParRef2 MakeRelative([In][MarshalAs(UnmanagedType.Interface)] ISmartId reference);
	}
}
