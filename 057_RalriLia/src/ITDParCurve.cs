/*
 * Declares a dual COM interface, extending ITDParRef, that adds two queries to get_SmartId, Apply
 * and findCycle. GetCvOnSurfBoundData returns a surface reference with a loop index and a curve
 * index, and GetCv returns a TDGKObj.
 */
using System;
using System.Runtime.InteropServices;

namespace RalriLia
{
	[ComImport, InterfaceType(ComInterfaceType.InterfaceIsDual), Guid("77B3D44F-46A7-11D4-9348-0000F87597DF"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FOleAutomation)]
	public interface ITDParCurve : ITDParRef
	{
		[DispId(2)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		object get_SmartId([In] int trick = 0);

		[DispId(5)]
		void Apply();

		[DispId(6)]
		void findCycle([In, MarshalAs(UnmanagedType.Interface)] TDHEvent pVal);

		[DispId(10)]
		void GetCvOnSurfBoundData([MarshalAs(UnmanagedType.Interface)] out ITDParRef pSurface, out int pLoopIndex, out int pCurveIndex);

		/// <summary>
		/// forceReplay is passed in as a plain bool, and its effect is decided by the COM
		/// implementation.
		/// </summary>
		[DispId(11)]
		[return: MarshalAs(UnmanagedType.Interface)]
		TDGKObj GetCv([In] bool forceReplay);
	}
}
