/*
 * Declares a dual COM interface, extending ITDParRef, that adds nothing beyond get_SmartId, Apply
 * and findCycle, at the DispIds 2, 5 and 6 its siblings use.
 */
using System;
using System.Runtime.InteropServices;

namespace RalriLia
{
	[ComImport, Guid("431FE702-5186-11D4-9349-0000F87597DF"), InterfaceType(ComInterfaceType.InterfaceIsDual), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FOleAutomation)]
	public interface ITDParFeatureEdge : ITDParRef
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
