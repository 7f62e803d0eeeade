/*
 * Adds read-only members to the ITag contract over a dual COM interface: a key string, an integer
 * IsATypeOf value and an ITagClass reference.
 */
namespace JALBETRA.hyperMILL.API
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;

    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("A2066DDB-A90F-43B1-8B8A-F40DBDB6E6CC"), InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IKeywordTag : ITag
    {
        [DispId(1)]
        string key { [DispId(1)] [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }

        [DispId(2)]
        int IsATypeOf { [DispId(2)] [MethodImpl(MethodImplOptions.InternalCall)] get; }

        [DispId(3)]
        ITagClass TagClass { [DispId(3)] [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
    }
}
