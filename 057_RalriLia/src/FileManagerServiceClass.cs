/*
 * Forwards calls through runtime-implemented extern methods to a COM file manager service. Add and
 * Remove pass entries as VARIANTs. GetList returns a VARIANT chosen by a TD_FB_ACTION value.
 * GetFileManagerByFileName combines a file name with that same action type to return an
 * IFileManagerPlugin, and GetEnumerator lets foreach walk the service.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
namespace RalriLia
{
	[Guid("8DAF105A-C25F-49C7-AEE6-E803D5433152")]
	[ClassInterface(ClassInterfaceType.None)]
	[ComImport]
	public class FileManagerServiceClass : IFileManagerService, FileManagerService, System.Collections.IEnumerable
	{
		/// <summary>
		/// DispId -4 marks the standard enumerator member. The marshaler adapts IEnumVARIANT to
		/// IEnumerator.
		/// </summary>
		[DispId(-4)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		public virtual extern System.Collections.IEnumerator GetEnumerator();

		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(5)]
		public virtual extern void Add([MarshalAs(UnmanagedType.Struct)] [In] object pVal);

		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(6)]
		public virtual extern void Remove([MarshalAs(UnmanagedType.Struct)] [In] object pVal);

		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(7)]
		[return: MarshalAs(UnmanagedType.Struct)]
		public virtual extern object GetList([In] TD_FB_ACTION iType);

		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(8)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern IFileManagerPlugin GetFileManagerByFileName([MarshalAs(UnmanagedType.BStr)] [In] string bFileName, [In] TD_FB_ACTION iType);
	}
}
