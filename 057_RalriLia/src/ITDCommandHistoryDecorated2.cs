/*
 * Declares a separate COM interface, with its own GUID, that repeats both
 * ITDCommandHistoryDecorated getters at the same DispIds and adds a third flag,
 * InsertFeatureCompliant, at DispId 3. It does not inherit, so callers cast the COM object to it.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.CustomMarshalers;

    [Guid("dd81ca40-4875-11d6-96a8-00d0b7291b16"), ComImport, TypeLibType((short) 0x1040)]
    public interface ITDCommandHistoryDecorated2
    {
        [DispId(1)]
        TDHEvent HistoryEvent { [return: MarshalAs(UnmanagedType.Interface)] [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        [DispId(2)]
        bool CheckHistoryEnabled { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)] get; }
        [DispId(3)]
        bool InsertFeatureCompliant { [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
    }
}
