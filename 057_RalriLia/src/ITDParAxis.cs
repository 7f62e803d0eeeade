/*
 * Declares a dual COM interface, extending ITDParRef, that returns its smart id and axis as
 * late-bound objects, can be applied, and reports the references that define it.
 */
using System;
using System.Runtime.InteropServices;

namespace RalriLia
{
	[ComImport, InterfaceType(ComInterfaceType.InterfaceIsDual), Guid("3B438A7E-36E4-11D4-9345-0000F87597DF"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FOleAutomation)]
	public interface ITDParAxis : ITDParRef
	{
		[DispId(2)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		object get_SmartId([In] int trick = 0);

		[DispId(5)]
		void Apply();

		[DispId(6)]
		void findCycle([In, MarshalAs(UnmanagedType.Interface)] TDHEvent pVal);

		[DispId(10)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		object get_Axis([In] int trick = 0);

		/// <summary>
		/// opt is passed by ref, so its value goes in and any change comes back, while a and b are
		/// out only.
		/// </summary>
		[DispId(11)]
		void DefiningData([MarshalAs(UnmanagedType.Interface)] out ISmartId a, [MarshalAs(UnmanagedType.Interface)] out ISmartId b, ref TD_DIRECTION_TYPE opt);
	}
}
