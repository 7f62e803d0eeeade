namespace RalriLia
{
    using System;
    using System.Collections;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using RalriLia;

    /// <summary>
    /// Class COMAddInsClass.
    /// </summary>
    [ClassInterface((short) 0), Guid("6920f222-6245-11d4-be0a-0050040dac32")]
    [ComImport]
    public class COMAddInsClass : ICOMAddIns, COMAddIns, IEnumerable
    {
        /// <summary>
        /// Gets the enumerator.
        /// </summary>
        /// <returns>IEnumerator.</returns>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(-4)]
        [return: MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMarshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")]
        public virtual extern IEnumerator GetEnumerator();
        
        /// <summary>
        /// Updates this instance.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        public virtual extern void Update();
        
        /// <summary>
        /// Adds the specified p value.
        /// </summary>
        /// <param name="pVal">The p value.</param>
        [DispId(6), MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Add([MarshalAs(UnmanagedType.BStr), In] string pVal);
        
        /// <summary>
        /// Removes the specified index.
        /// </summary>
        /// <param name="index">The index.</param>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        public virtual extern void Remove([MarshalAs(UnmanagedType.Struct), In] object index);
    }
}
