/*
 * Wraps a COM note object that is also exposed as ISmartId and ITDEntity2, so one instance can be
 * passed wherever any of those interfaces is expected. SetData places the note using a multi-line
 * flag, BStr text, two IPoint values and an IMatrix. GetMatrix and the two point getters read
 * placement back through out parameters. Update, Draw and Regenerate take no arguments and act on
 * the native object's own state.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;


namespace RalriLia
{
	[ComImport, ClassInterface((short)0), Guid("D3442088-C991-11D3-BDD6-00500400405B")]
	public class TDNoteClass : ITDNote, TDNote, ISmartId, ITDEntity2
	{
		/// <summary>
		/// Takes the target Document and returns the copy typed only as IObject, so callers cast it
		/// to the interface they need.
		/// </summary>
		[DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IObject Clone([In][MarshalAs(UnmanagedType.Interface)] Document pDoc);
		
		/// <summary>
		/// SpecialName marks this as the getter of a SmartId property whose one int argument,
		/// trick, defaults to 0. The value comes back as an untyped IDispatch object.
		/// </summary>
		[DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), SpecialName]
		[return: MarshalAs(UnmanagedType.IDispatch)]
		public virtual extern object get_SmartId([In] int trick = 0);
		
		[DispId(12), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void Update();
		
		[DispId(13), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void SetMove([In][MarshalAs(UnmanagedType.Interface)] IMatrix motion);
		
		[DispId(14), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void Draw();
		
		[DispId(24), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern bool isDeleted();
		
		[DispId(55), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void Regenerate();
		
		/// <summary>
		/// Sets all placement data in one call. The text crosses as a COM BStr, and the two points
		/// and the matrix cross as interface pointers.
		/// </summary>
		[DispId(56), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void SetData([In] bool isMLine, [In][MarshalAs(UnmanagedType.BStr)] string txt, [In][MarshalAs(UnmanagedType.Interface)] IPoint Origin, [In][MarshalAs(UnmanagedType.Interface)] IPoint endPt, [In][MarshalAs(UnmanagedType.Interface)] IMatrix pMat);
		
		[DispId(57), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void GetMatrix([MarshalAs(UnmanagedType.Interface)] out IMatrix pRefSys);
		
		[DispId(58), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void Get2InBtwPoints([MarshalAs(UnmanagedType.Interface)] out IPoint pUpperLeft, [MarshalAs(UnmanagedType.Interface)] out IPoint pUpperRight);
		
		/// <summary>
		/// Fills four out points in the order pLL, pUL, pUR, pLR. Every call has to supply four out
		/// targets, though discards are allowed.
		/// </summary>
		[DispId(59), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void Get4CellPoints([MarshalAs(UnmanagedType.Interface)] out IPoint pLL, [MarshalAs(UnmanagedType.Interface)] out IPoint pUL, [MarshalAs(UnmanagedType.Interface)] out IPoint pUR, [MarshalAs(UnmanagedType.Interface)] out IPoint pLR);
	}
}
