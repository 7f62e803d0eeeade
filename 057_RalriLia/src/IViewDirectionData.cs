/*
 * Declares a dual COM interface whose single method, FreezeCurrent, takes an IPoint.
 */
namespace RalriLia;

using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[TypeLibType(4160)]
[Guid("5DD488FB-C5B2-47CB-A4F3-A4045FFFD3FE")]
[ComImport()]
public interface IViewDirectionData
{
    /// <summary>
    /// TypeLibFunc 64 marks the method as hidden in the type library; it stays callable through
    /// both vtable and dispatch.
    /// </summary>
    [TypeLibFunc(64)]
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(5)]
    void FreezeCurrent([In] [MarshalAs(UnmanagedType.Interface)] IPoint pPt);
}
