/*
 * Sends a BSTR plus a set of values to a native list object over COM, either by enumerator or by
 * SAFEARRAY.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Collections;

namespace RalriLia {
    [Guid("A1A69FBD-6EE9-45AE-837C-1A4B817F5ADE"), ClassInterface(ClassInterfaceType.None)]
    [ComImport]
    public class TDRawMaterialListClass : ITDRawMaterialList, TDRawMaterialList {

        /// <summary>
        /// EnumeratorToEnumVariantMarshaler hands the native side an IEnumVARIANT built over pVal,
        /// so it pulls values from the managed enumerator rather than receiving a copied array.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        public virtual extern void SetData([In, MarshalAs(UnmanagedType.BStr)] string bVal, [In, MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")] IEnumerator pVal);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(8)]
        public virtual extern void setData_SA([In, MarshalAs(UnmanagedType.BStr)] string bVal, [In] ref Array prpName, [In] ref Array pVal);
    }
}
