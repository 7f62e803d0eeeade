/*
 * Declares a dual COM interface that sets or reads parameters in bulk. Each call takes an array of
 * parameter numbers and returns a parallel array of per-parameter results.
 */
namespace RalriLia;

using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[TypeLibType(4160)]
[Guid("BE2E15E0-0D40-4C80-A375-F864D24C6BFA")]
[ComImport()]
public interface IUserEntStyle
{
    /// <summary>
    /// The In attribute on the ref arrays means their contents are marshaled to the callee only;
    /// changes made by the callee are not copied back into the caller's arrays.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1)]
    void SetParameters(
        [In] ref Array numpar,
        [In] ref Array val,
        out Array hrval);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(2)]
    void GetParameters(
        [In] ref Array numpar,
        out Array val,
        out Array hrval);
}
