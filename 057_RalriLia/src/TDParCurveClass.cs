/*
 * Wraps a COM parametric-curve object that also serves as ISmartId, ITDNode and ITDParRef2.
 * Besides the shared SmartId, Apply, findCycle, Replay and MakeRelative members, it reads curve
 * data in two ways. GetCvOnSurfBoundData reports a surface reference with loop and curve indices,
 * and GetCv returns the curve as a TDGKObj.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;


namespace RalriLia
{
	[ComImport, Guid("77B3D450-46A7-11D4-9348-0000F87597DF"), ClassInterface((short)0)]
	public class TDParCurveClass : ITDParCurve, TDParCurve, ISmartId, ITDNode, ITDParRef2
	{
		[DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), SpecialName]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		public virtual extern object get_SmartId([In] int trick = 0);
		
		[DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void Apply();
		
		[DispId(6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void findCycle([In][MarshalAs(UnmanagedType.Interface)] TDHEvent pVal);
		
		/// <summary>
		/// All three values come back only through out parameters. pSurface is an ITDParRef, the
		/// same type that TDIderClass.Sid2ParamRef returns.
		/// </summary>
		[DispId(10), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void GetCvOnSurfBoundData([MarshalAs(UnmanagedType.Interface)] out ITDParRef pSurface, out int pLoopIndex, out int pCurveIndex);
		
		/// <summary>
		/// forceReplay is passed to the native side as a bool. The returned TDGKObj is the same
		/// type that TDIderClass.Sid2GKObject returns.
		/// </summary>
		[DispId(11), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern TDGKObj GetCv([In] bool forceReplay);
		
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void Replay();
		
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern ITDParRef2 MakeRelative([In][MarshalAs(UnmanagedType.Interface)] ISmartId reference);
	}
}
