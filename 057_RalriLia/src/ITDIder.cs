/*
 * Declares a dual COM interface, imported from an existing type library, for comparing two
 * ISmartId references and for turning one ISmartId into a typed object: entity, cell, history
 * event, parameter reference, snap point or GK object. Each method takes its ISmartId as a COM
 * interface pointer, and the conversions return their result the same way.
 */
using System;
using System.Runtime.InteropServices;

namespace RalriLia
{
	[ComImport, Guid("04EEBAB3-614C-11D4-9349-0000F87597DF"), InterfaceType(ComInterfaceType.InterfaceIsDual), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FOleAutomation)]
	public interface ITDIder
	{
		/// <summary>
		/// Equiv returns a bool from two interface pointers, and the COM implementation decides
		/// what counts as equivalent.
		/// </summary>
		[DispId(1)]
		bool Equiv([In, MarshalAs(UnmanagedType.Interface)] ISmartId si1, [In] [MarshalAs(UnmanagedType.Interface)] ISmartId si2);

		[DispId(2)]
		[return: MarshalAs(UnmanagedType.Interface)]
		ITDEntity Sid2Entity([In] [MarshalAs(UnmanagedType.Interface)] ISmartId isi);

		[DispId(3)]
		[return: MarshalAs(UnmanagedType.Interface)]
		TDCell Sid2Cell([In] [MarshalAs(UnmanagedType.Interface)] ISmartId isi);

		[DispId(4)]
		[return: MarshalAs(UnmanagedType.Interface)]
		TDHEvent Sid2HistoryEvent([In] [MarshalAs(UnmanagedType.Interface)] ISmartId isi);

		[DispId(5)]
		[return: MarshalAs(UnmanagedType.Interface)]
		ITDParRef Sid2ParamRef([In] [MarshalAs(UnmanagedType.Interface)] ISmartId isi);

		[DispId(6)]
		[return: MarshalAs(UnmanagedType.Interface)]
		TDSnapPt Sid2SnapPoint([In] [MarshalAs(UnmanagedType.Interface)] ISmartId isi);

		[DispId(7)]
		[return: MarshalAs(UnmanagedType.Interface)]
		TDGKObj Sid2GKObject([In] [MarshalAs(UnmanagedType.Interface)] ISmartId isi);
	}
}
