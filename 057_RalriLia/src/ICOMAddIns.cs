/*
 * Declares an enumerable COM collection with Update, Add and Remove; its enumerator comes from the
 * COM object and is adapted so foreach works in managed code.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;
    using System.Collections;

    [ComImport, Guid("6920F221-6245-11D4-BE0A-0050040DAC32"), TypeLibType(4160)]
    public interface ICOMAddIns : IEnumerable
    {
        /// <summary>
        /// DispId -4 is the standard COM new-enum ID; the custom marshaler wraps the returned
        /// IEnumVARIANT as an IEnumerator, and new hides IEnumerable.GetEnumerator.
        /// </summary>
        [DispId(-4), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        new IEnumerator GetEnumerator();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        void Update();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        void Add([MarshalAs(UnmanagedType.BStr), In] string pVal);
        /// <summary>
        /// Remove takes its key as a VARIANT, while Add takes a BSTR string.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        void Remove([MarshalAs(UnmanagedType.Struct), In] object index);
    }
}
