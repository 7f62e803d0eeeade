/*
 * Declares a COM collection of file-manager plugins that can add and remove entries, list them by
 * action type, and find the IFileManagerPlugin for a file name. Because it derives from
 * IEnumerable, a foreach over it walks the COM enumerator.
 */
using System;
using System.Runtime.InteropServices;
using System.Collections;

namespace RalriLia
{
    [ComImport]
    [Guid("27648794-72FB-4536-90DA-E78B7BD17224")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IFileManagerService : IEnumerable
    {
        /// <summary>
        /// DispId -4 is the standard COM new-enumerator slot. The custom marshaler wraps the
        /// returned IEnumVARIANT as a .NET IEnumerator, and new hides the inherited IEnumerable
        /// method.
        /// </summary>
        [DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType = "System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();

        [DispId(5)]
        void Add([In, MarshalAs(UnmanagedType.Struct)] object pVal);

        [DispId(6)]
        void Remove([In, MarshalAs(UnmanagedType.Struct)] object pVal);

        /// <summary>
        /// The list comes back as a VARIANT, so its element type is known only at runtime.
        /// </summary>
        [DispId(7)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object GetList([In] TD_FB_ACTION iType);

        [DispId(8)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IFileManagerPlugin GetFileManagerByFileName([In, MarshalAs(UnmanagedType.BStr)] string bFileName, [In] TD_FB_ACTION iType);
    }
}
