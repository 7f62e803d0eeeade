/*
 * Wraps a COM parametric-axis object that also implements ISmartId, IAxis, ITDNode and ITDParRef2,
 * so one instance serves as a handle, an axis value and a node. The members up to DefiningData
 * carry DispId attributes, while those from Clone onward carry none. Axis scaling comes in two
 * forms: SetMul and SetDiv return void, while Mul and Div return an IAxis.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;


namespace RalriLia
{
	[ComImport, ClassInterface((short)0), Guid("3B438A7F-36E4-11D4-9345-0000F87597DF")]
	public class TDParAxisClass : ITDParAxis, TDParAxis, ISmartId, IAxis, ITDNode, ITDParRef2
	{
		/// <summary>
		/// Property getter for SmartId. Its int argument, trick, defaults to 0, and the value comes
		/// back as an IDispatch object rather than a typed interface.
		/// </summary>
		[DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), SpecialName]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		public virtual extern object get_SmartId([In] int trick = 0);
		
		[DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void Apply();
		
		[DispId(6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void findCycle([In][MarshalAs(UnmanagedType.Interface)] TDHEvent pVal);
		
		[DispId(10), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), SpecialName]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		public virtual extern object get_Axis([In] int trick = 0);
		
		/// <summary>
		/// a and b are pure outputs, but opt is ref. The caller has to pass an assigned
		/// TD_DIRECTION_TYPE variable and then reads the native value from that same variable.
		/// </summary>
		[DispId(11), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void DefiningData([MarshalAs(UnmanagedType.Interface)] out ISmartId a, [MarshalAs(UnmanagedType.Interface)] out ISmartId b, ref TD_DIRECTION_TYPE opt);
		
		/// <summary>
		/// This Clone takes no arguments and returns an IAxis, unlike the Clone on TDNoteClass,
		/// which takes a Document.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IAxis Clone();
		
		/// <summary>
		/// Set defines the axis from a point and a vector, while SetTwoPoints takes a start point
		/// and an end point instead.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void Set([In][MarshalAs(UnmanagedType.Interface)] IPoint pPt, [In][MarshalAs(UnmanagedType.Interface)] IVector pVt);
		
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void SetTwoPoints([In][MarshalAs(UnmanagedType.Interface)] IPoint Start, [In][MarshalAs(UnmanagedType.Interface)] IPoint End);
		
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void SetMul([In] double multiplier);
		
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void SetDiv([In] double divisor);
		
		/// <summary>
		/// Mul and Div return an IAxis result, whereas SetMul and SetDiv return nothing. The double
		/// is passed straight through, and the managed side does no checking.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IAxis Mul([In] double multiplier);
		
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IAxis Div([In] double divisor);
		
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void Replay();
		
		/// <summary>
		/// Takes an ISmartId as the reference and returns an ITDParRef2. TDParCellClass and
		/// TDParCurveClass declare the same member.
		/// </summary>
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern ITDParRef2 MakeRelative([In][MarshalAs(UnmanagedType.Interface)] ISmartId reference);
	}
}
