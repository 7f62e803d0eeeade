/*
 * Declares a dual COM interface, extending ITDParRef, with only get_SmartId, Apply and findCycle,
 * in the same layout as ITDParFeatureEdge; findCycle takes a TDHEvent pointer.
 */
using System;
using System.Runtime.InteropServices;

namespace RalriLia
{
	[ComImport, Guid("77B3D44D-46A7-11D4-9348-0000F87597DF"), InterfaceType(ComInterfaceType.InterfaceIsDual), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FOleAutomation)]
	public interface ITDParHEvent : ITDParRef
	{
		[DispId(2)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		object get_SmartId([In] int trick = 0);

		[DispId(5)]
		void Apply();

		[DispId(6)]
		void findCycle([In, MarshalAs(UnmanagedType.Interface)] TDHEvent pVal);
	}
}
