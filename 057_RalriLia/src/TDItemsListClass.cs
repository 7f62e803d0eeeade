/*
 * Wraps a COM items-list class with two setters that both take a BStr string plus values. SetData
 * accepts any managed IEnumerator, while setData_SA takes a pair of arrays passed by reference.
 */
using System;
using System.Collections;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;


namespace RalriLia
{
	[ComImport, Guid("651E8874-8ACA-4CC9-80D7-1EB49171C959"), ClassInterface((short)0)]
	public class TDItemsListClass : ITDItemsList, TDItemsList
	{
		/// <summary>
		/// The framework's EnumeratorToEnumVariantMarshaler turns the IEnumerator into a COM
		/// IEnumVARIANT, so a managed collection's enumerator can be passed directly. The marshaler
		/// is named by its full assembly identity, so that assembly has to load when the call is
		/// made.
		/// </summary>
		[DispId(4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void SetData([In][MarshalAs(UnmanagedType.BStr)] string bVal, [In][MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")] IEnumerator pVal);
		
		/// <summary>
		/// Both arrays are passed by ref, so the native side can replace either reference the
		/// caller sees after the call.
		/// </summary>
		[DispId(8), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
		public virtual extern void setData_SA([In][MarshalAs(UnmanagedType.BStr)] string bVal, [In] ref Array prpName, [In] ref Array pVal);
	}
}
