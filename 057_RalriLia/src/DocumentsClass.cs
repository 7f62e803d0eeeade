/*
 * Exposes a COM document collection to .NET code. Every member is extern, so each call is
 * forwarded by the runtime to the COM object registered under the class GUID, and there is no
 * managed body to change. Add, AddDrawing and Open each hand back a Document interface.
 * GetEnumerator lets foreach walk the collection, and the ComSourceInterfaces attribute lets
 * handlers attach to the collection's events.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
namespace RalriLia
{
	[Guid("91D219D6-0F56-11D3-BD73-00500400405B")]
	[ComSourceInterfaces("RalriLia._IDocumentsEvents\0\0")]
	[ClassInterface(ClassInterfaceType.None)]
	[ComImport]
	public class DocumentsClass : IDocuments, Documents, _IDocumentsEvents_Event, System.Collections.IEnumerable
	{
		/// <summary>
		/// DispId -4 is the standard new-enum id. The custom marshaler wraps the returned
		/// IEnumVARIANT as an IEnumerator.
		/// </summary>
		[DispId(-4)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
		public virtual extern System.Collections.IEnumerator GetEnumerator();

		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[DispId(3)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern Document Add();

		[DispId(6)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void Close();

		[DispId(7)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern Document Open(
			[MarshalAs(UnmanagedType.BStr)] [In] string filename,
			[MarshalAs(UnmanagedType.Struct)] [Optional] [In] object filepwd
		);

		[DispId(8)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		public virtual extern void Clear();

		[DispId(11)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[return: MarshalAs(UnmanagedType.Interface)]
		public virtual extern Document AddDrawing();

		[DispId(12)]
		[MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
		[TypeLibFunc(64)]
		public virtual extern void CleanUp();
	}
}
