/*
 * Wraps a COM error store, with every extern call forwarded by the runtime to the object under
 * this class GUID. Errors go in either as an IErrorInfo or as a bare IUnknown. They come back out
 * the same two ways, through out parameters. The other three methods take no error object, and one
 * of them takes a MANAGE_ERROR_OPT mode.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia
{
	[Guid("D8A06A96-64B1-11D3-84EB-0060B0C3520C")]
	[ClassInterface(ClassInterfaceType.None)]
	[ComImport]
	public class ErrorSystemClass : IErrorSystem, ErrorSystem
	{
		[DispId(1)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void addErrorUnkn([MarshalAs(UnmanagedType.IUnknown)] [In] object pVal);

		[DispId(2)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void clearAll();

		[DispId(3)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void prevErrorsHandled();

		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(4)]
		public virtual extern void manageAllErrors([In] MANAGE_ERROR_OPT mode);

		[DispId(5)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void getLastErrorUnkn([MarshalAs(UnmanagedType.IUnknown)] out object pVal);

		[DispId(6)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void getLastError([MarshalAs(UnmanagedType.Interface)] out IErrorInfo pVal);

		[DispId(7)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void addError([MarshalAs(UnmanagedType.Interface)] [In] IErrorInfo pVal);
	}
}
