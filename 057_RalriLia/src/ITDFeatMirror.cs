/*
 * Gets and sets up to two mirroring planes on a native feature through COM interop. The getter
 * fills both out parameters. The setter's second plane defaults to null, so a C# caller may pass
 * one plane and a null interface pointer is sent as the second.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("1ED48E8B-A8FA-11D4-BE22-0050040DAC32"), TypeLibType((short) 0x1040)]
    public interface ITDFeatMirror
    {
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void GetMirroringPlanes([MarshalAs(UnmanagedType.Interface)] out IPlane pl1, [MarshalAs(UnmanagedType.Interface)] out IPlane pl2);
        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetMirroringPlanes([MarshalAs(UnmanagedType.Interface), In] IPlane pl1, [MarshalAs(UnmanagedType.Interface), In] IPlane pl2 = null);
    }
}
