/*
 * Declares a read-only COM interface whose seven properties are read from a native macro
 * definition object. Managed code contains no implementation, because the runtime forwards each
 * getter to the COM object and converts returned BSTRs into .NET strings.
 */
namespace JALBETRA.hyperMILL.API
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The GUID must match the interface ID the COM server exposes. The dual flags allow binding
    /// through the vtable, in declaration order, or by DispId, so neither the member order nor the
    /// ids may change.
    /// </summary>
    [ComImport, Guid("2F019C51-0D39-4DC9-9513-495ADE136254"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IMacroDefinition
    {
        [DispId(1)]
        string UUID { [MethodImpl(MethodImplOptions.InternalCall), DispId(1)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(2)]
        string Name { [DispId(2), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(3)]
        string Comment { [return: MarshalAs(UnmanagedType.BStr)] [DispId(3), MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(4)]
        string Type { [return: MarshalAs(UnmanagedType.BStr)] [DispId(4), MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(5)]
        short Usage { [MethodImpl(MethodImplOptions.InternalCall), DispId(5)] get; }
        [DispId(6)]
        string MaterialGroupName { [MethodImpl(MethodImplOptions.InternalCall), DispId(6)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(7)]
        string MachineGroupName { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] [DispId(7)] get; }
    }
}
