/*
 * Declares a COM interface that is reached only through IUnknown vtable calls, with no IDispatch,
 * and that is flagged hidden in its type library. Through it, managed code registers or
 * unregisters a server, obtains class objects as raw pointers, and runs init, command-loop and
 * exception entry points. It also requests application objects returned as IUnknown-marshaled
 * objects. The methods are declared in vtable order. The runtime uses that order to find each
 * slot, so reordering or inserting members would call the wrong native function.
 */
namespace RalriLia;

using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[ComImport()]
[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
[TypeLibType(16)]
[Guid("D379D660-3ABB-11D3-BD96-00500400405B")]
public interface ITdInitializer
{
    [MethodImpl(MethodImplOptions.InternalCall)]
    void TdAtldll_register([In] int registering);

    /// <summary>
    /// ppv comes back as a raw nint, so the runtime never wraps or releases it; the caller must
    /// turn it into an object or release it through Marshal APIs.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    void TdAtldll_getclassobject([In] ref Guid rclsid, [In] ref Guid riid, out nint ppv);

    /// <summary>
    /// PreserveSig hands back the native int as-is, so no failure code is turned into a
    /// COMException; the caller must interpret the returned value itself.
    /// </summary>
    [PreserveSig]
    [MethodImpl(MethodImplOptions.InternalCall)]
    int TdExceptionFilter([In] uint exc);

    /// <summary>
    /// With PreserveSig and a void return, the native result is discarded and no exception is
    /// raised even when the call fails.
    /// </summary>
    [PreserveSig]
    [MethodImpl(MethodImplOptions.InternalCall)]
    void TdMainCommandLoop();

    /// <summary>
    /// The ref string is marshaled as one ANSI string passed by reference, not as an array of
    /// strings, so argc is carried separately from what argv can hold.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    void TdMainInit([In] int argc, [In] [MarshalAs(UnmanagedType.LPStr)] ref string argv);

    [MethodImpl(MethodImplOptions.InternalCall)]
    void TdExceptionCleanupOrExit([In] int exc, [In] int stsize, [In] ref nint stack, [In] int entries);

    [MethodImpl(MethodImplOptions.InternalCall)]
    void CreateApplicationObject([In] int isAutomated, [In] int isExt,
        [MarshalAs(UnmanagedType.IUnknown)] out object pAppl);

    [MethodImpl(MethodImplOptions.InternalCall)]
    void CreateLightApplicationObject([In] int isAutomated, [In] int isExt,
        [MarshalAs(UnmanagedType.IUnknown)] out object pAppl);

    [MethodImpl(MethodImplOptions.InternalCall)]
    void Create2dApplicationObject([In] int isAutomated, [In] int isExt,
        [MarshalAs(UnmanagedType.IUnknown)] out object pAppl);

    /// <summary>
    /// Takes the same inputs as TdExceptionCleanupOrExit plus a managed trace text passed as a
    /// BSTR, which the marshaler allocates for the call and frees afterwards.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    void TdExceptionCleanupOrExitEx([In] int exc, [In] int stsize, [In] ref nint stack, [In] int entries,
        [In] [MarshalAs(UnmanagedType.BStr)] string dotNetTrace);
}
