/*
 * Declares a COM interface with two getter-only properties, a TDHEvent pointer and a
 * CheckHistoryEnabled flag, each read from the native object by DispIds 1 and 2.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.CustomMarshalers;

    [Guid("c9f055f9-068f-11d5-9604-00d0b7291b16"), ComImport, TypeLibType((short) 0x1040)]
    public interface ITDCommandHistoryDecorated
    {
        [DispId(1)]
        TDHEvent HistoryEvent { [return: MarshalAs(UnmanagedType.Interface)] [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)] get; }
        [DispId(2)]
        bool CheckHistoryEnabled { [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
    }
}
