/*
 * Declares a COM interface for keyed command properties, where Exists tests a TD_COMMAND_PROPERTY
 * key and the read-only indexer returns that key's value.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.CustomMarshalers;

    [TypeLibType((short) 0x1040), Guid("621dabcd-d342-46a4-92cd-b55f7d109be5"), ComImport]
    public interface ITDCommandProperty
    {
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool Exists([In] TD_COMMAND_PROPERTY index);
        /// <summary>
        /// IndexerName gives the getter the metadata name get_Property, and the value crosses as a
        /// VARIANT.
        /// </summary>
        [DispId(2), IndexerName("Property")]
        object this[[In] TD_COMMAND_PROPERTY index] { [return: MarshalAs(UnmanagedType.Struct)] [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
    }
}
