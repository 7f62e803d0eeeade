/*
 * Declares a dual COM interface, extending ITDParRef, whose defining data can be read and
 * rewritten. DefiningDataEx returns two references, each with a direction type, plus a measure
 * type. RedefineDataEx takes the same five values as input, so the output of one can be passed
 * straight to the other.
 */
using System;
using System.Runtime.InteropServices;

namespace RalriLia
{
	[ComImport, InterfaceType(ComInterfaceType.InterfaceIsDual), Guid("E9B81D91-2CBB-11D4-BDF5-00500400405B"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FOleAutomation)]
	public interface ITDParDim : ITDParRef
	{
		[DispId(2)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		object get_SmartId([In] int trick = 0);

		[DispId(5)]
		void Apply();

		[DispId(6)]
		void findCycle([In, MarshalAs(UnmanagedType.Interface)] TDHEvent pVal);

		/// <summary>
		/// Length and angle come back as late-bound IDispatch objects, not as ILength or IAngle
		/// interfaces.
		/// </summary>
		[DispId(11)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		object get_Length([In] int trick = 0);

		[DispId(12)]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		object get_Angle([In] int trick = 0);

		/// <summary>
		/// DefiningData returns only a TDHEvent; DefiningDataEx is the form that exposes the
		/// references and options.
		/// </summary>
		[DispId(13)]
		[return: MarshalAs(UnmanagedType.Interface)]
		TDHEvent DefiningData();

		[DispId(15)]
		void DefiningDataEx([MarshalAs(UnmanagedType.Interface)] out ISmartId pRef1, out TD_DIRECTION_TYPE dirType1, [MarshalAs(UnmanagedType.Interface)] out ISmartId pRef2, out TD_DIRECTION_TYPE dirType2, out TD_MEASURE_TYPE opt);

		[DispId(16)]
		void RedefineDataEx([In, MarshalAs(UnmanagedType.Interface)] ISmartId pRef1, [In] TD_DIRECTION_TYPE dirType1, [In, MarshalAs(UnmanagedType.Interface)] ISmartId pRef2, [In] TD_DIRECTION_TYPE dirType2, [In] TD_MEASURE_TYPE opt);
	}
}
