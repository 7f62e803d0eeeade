/*
 * Wraps a COM mating object that holds constraints between a moving ISmartId and a reference
 * ISmartId, with all state kept in the native object. AddConstraint builds one from a constraint
 * type, an int option, two objects, two snap types and an offset, and returns an int. The other
 * per-constraint methods each take an int constraintIndex and read or write one part of that
 * constraint: moving object, reference object, type, offset length, alignment or angle.
 * AddAxialConstraint and AddLockConstraint build on an index passed as concentricConstraintIndex,
 * so that constraint has to exist before they are called.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;


namespace RalriLia
{
	/// <summary>
	/// ComImport and the Guid let `new` create the native object by CLSID. No class interface is
	/// generated, so the members are reached through ITDMating or TDMating.
	/// </summary>
	[ComImport, Guid("11802217-112E-11D5-A9E3-00105A6E42BC"), ClassInterface((short)0)]
	public class TDMatingClass : ITDMating, TDMating
	{
		/// <summary>
		/// The index array comes back through an out parameter and replaces whatever array variable
		/// the caller passed in. Its contents are set entirely by the native side.
		/// </summary>
		[DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void GetConstraints(out Array constraintIndex);
		
		/// <summary>
		/// pOffset crosses as an untyped IDispatch object, not as the ILength that SetOffsetVal
		/// takes. Any dispatch-capable object can be passed, and the native code decides how to
		/// read it.
		/// </summary>
		[DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern int AddConstraint([In] TD_MATING_CONSTRAINT_TYPE mcType, [In] int pOption, [In][MarshalAs(UnmanagedType.Interface)] ISmartId moveObj, [In][MarshalAs(UnmanagedType.Interface)] ISmartId refObj, [In] TD_SNAP_TYPE pt1, [In] TD_SNAP_TYPE pt2, [In][MarshalAs(UnmanagedType.IDispatch)] object pOffset);
		
		/// <summary>
		/// Getters in this class return through out parameters, and a failing native HRESULT, such
		/// as one for a bad index, surfaces as an exception rather than a code.
		/// </summary>
		[DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void GetMovingObj([In] int constraintIndex, [MarshalAs(UnmanagedType.Interface)] out ISmartId movObj);
		
		[DispId(4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void SetMovingObj([In] int constraintIndex, [In][MarshalAs(UnmanagedType.Interface)] ISmartId movObj);
		
		[DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void RemoveConstraint([In] int constraintIndex);
		
		[DispId(6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void GetReferenceObj([In] int constraintIndex, [MarshalAs(UnmanagedType.Interface)] out ISmartId refObj);
		
		[DispId(7), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void SetReferenceObj([In] int constraintIndex, [In][MarshalAs(UnmanagedType.Interface)] ISmartId refObj);
		
		[DispId(8), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void GetConstrTyp([In] int constraintIndex, out TD_MATING_CONSTRAINT_TYPE mcType);
		
		[DispId(9), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void SetConstrTyp([In] int constraintIndex, [In] TD_MATING_CONSTRAINT_TYPE mcType);
		
		/// <summary>
		/// Reads the offset as an ILength. SetOffsetVal below writes it back using the same
		/// interface type.
		/// </summary>
		[DispId(10), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void GetOffsetVal([In] int constraintIndex, [MarshalAs(UnmanagedType.Interface)] out ILength val);
		
		[DispId(11), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void SetOffsetVal([In] int constraintIndex, [In][MarshalAs(UnmanagedType.Interface)] ILength val);
		
		[DispId(12), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void GetAlignment([In] int constraintIndex, out bool alignment);
		
		[DispId(13), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void SetAlignment([In] int constraintIndex, [In] bool alignment);
		
	    /// <summary>
	    /// Takes the index of an existing constraint as concentricConstraintIndex, plus two IVector
	    /// directions and an IAngle. GetAxialDirectionsAlignments later reads the two alignment
	    /// flags of an axial constraint by its index.
	    /// </summary>
	    [DispId(16), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void AddAxialConstraint([In] int concentricConstraintIndex, [In][MarshalAs(UnmanagedType.Interface)] IVector moveObj, [In][MarshalAs(UnmanagedType.Interface)] IVector refObj, [In][MarshalAs(UnmanagedType.Interface)] IAngle Angle);
		
	    /// <summary>
	    /// val is ref rather than out, so the caller has to pass an assigned IAngle variable (null
	    /// is allowed). After the call, the caller reads the result from that same variable.
	    /// </summary>
	    [DispId(17), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void GetAngleVal([In] int constraintIndex, [MarshalAs(UnmanagedType.Interface)] ref IAngle val);
		
	    [DispId(18), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void SetAngleVal([In] int constraintIndex, [MarshalAs(UnmanagedType.Interface)] IAngle val);
		
	    /// <summary>
	    /// Takes only an existing constraint index and supplies no geometry of its own.
	    /// </summary>
	    [DispId(19), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void AddLockConstraint([In] int concentricConstraintIndex);
		
	    /// <summary>
	    /// Returns two separate flags through out parameters, one for the moving direction and one
	    /// for the reference direction of the constraint at axialConstraintIndex.
	    /// </summary>
	    [DispId(20), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void GetAxialDirectionsAlignments([In] int axialConstraintIndex, out bool moveAlign, out bool refAlign);
 
	}
}
