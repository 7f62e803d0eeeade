/*
 * Exposes the joblist collection as a dual COM interface: Count gives its size and GetItem returns
 * one IJoblist for an integer argument, marshaled back as an interface pointer.
 */
namespace JALBETRA.hyperMILL.API
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;

    [InterfaceType(ComInterfaceType.InterfaceIsDual), Guid("30141A41-DA16-440F-8921-270EACE31A68"), ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IJoblists
    {
        [DispId(1)]
        int Count { [DispId(1)] [MethodImpl(MethodImplOptions.InternalCall)] get; }

        [DispId(2), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)]
        IJoblist GetItem([In] int item);
    }
}
