/*
 * Declares a one-method COM interface that creates a TDSymbolicReference from a BSTR tag and an
 * ISmartId entity, with the runtime dispatching the call to the native object.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.CustomMarshalers;

    [Guid("25b78d80-6c71-11d5-9630-00d0b7291b16"), ComImport, TypeLibType((short) 0x1040)]
    public interface ISymbolicReferenceCreator
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        TDSymbolicReference AddSymbolicReference([In, MarshalAs(UnmanagedType.BStr)] string symbolicReferenceTag, [In, MarshalAs(UnmanagedType.Interface)] ISmartId relatedEntity);
    }
}
