/*
 * Declares a dual COM interface, extending ITDParRef, with get_SmartId, Apply and findCycle at
 * DispIds 2, 5 and 6, plus isBounded, which returns a bool.
 */
using System;
using System.Runtime.InteropServices;

namespace RalriLia
{
	[ComImport, InterfaceType(ComInterfaceType.InterfaceIsDual), Guid("77B3D44B-46A7-11D4-9348-0000F87597DF"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FOleAutomation)]
	public interface ITDParCell : ITDParRef
	{
		[DispId(2)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		object get_SmartId([In] int trick = 0);

		[DispId(5)]
		void Apply();

		[DispId(6)]
		void findCycle([In, MarshalAs(UnmanagedType.Interface)] TDHEvent pVal);

		[DispId(10)]
		bool isBounded();
	}
}
