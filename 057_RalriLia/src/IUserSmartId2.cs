/*
 * Declares a dual COM interface whose only method clones the object using an ObjectRemapper and an
 * IMatrix. It does not derive from IUserSmartId.
 */
namespace RalriLia;

using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[TypeLibType(4160)]
[Guid("5906A2D8-1441-45D7-A313-C9F205E2EA30")]
[ComImport()]
public interface IUserSmartId2
{
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1)]
    [return: MarshalAs(UnmanagedType.Interface)]
    IUserSmartId2 Clone([In] [MarshalAs(UnmanagedType.Interface)] ObjectRemapper pObjectRemapper,
        [In] [MarshalAs(UnmanagedType.Interface)] IMatrix pMatrix);
}
