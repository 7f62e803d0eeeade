/*
 * Declares a dual COM interface that passes a named set of values to a COM object in two forms: as
 * an enumerator or as arrays.
 */
using System;
using System.Runtime.InteropServices;
using System.Collections;

namespace RalriLia
{
	[ComImport, Guid("5D183E1B-7E5B-46C1-B34C-2E822FE9C4C3"), InterfaceType(ComInterfaceType.InterfaceIsDual), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FOleAutomation)]
	public interface ITDItemsList
	{
		/// <summary>
		/// The custom marshaler wraps the managed IEnumerator as a COM IEnumVARIANT, so the COM
		/// side can walk it.
		/// </summary>
		[DispId(4)]
		void SetData([In, MarshalAs(UnmanagedType.BStr)] string bVal, [In, MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")] IEnumerator pVal);

		/// <summary>
		/// Both arrays go by reference, so the callee may replace either Array the caller passed.
		/// </summary>
		[DispId(8)]
		void setData_SA([In, MarshalAs(UnmanagedType.BStr)] string bVal, [In] ref Array prpName, [In] ref Array pVal);
	}
}
