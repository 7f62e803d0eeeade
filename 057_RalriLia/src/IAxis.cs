/*
 * Declares an axis type implemented by a native COM object. The managed side has no method bodies:
 * the runtime forwards each call to that object, passing points, vectors and doubles, and marshals
 * any axis it returns.
 */
namespace RalriLia
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// A dual interface: early-bound calls go through the vtable in declaration order, late-bound
    /// ones by DispId, so the members stay in DispId order and changing either breaks calls.
    /// </summary>
    [ComImport, Guid("283075B1-B177-11D3-BE8E-0060B0EB1D67"), TypeLibType((short) 0x1040)]
    public interface IAxis
    {
        /// <summary>
        /// The result is marshalled as a COM interface pointer, so the caller gets a runtime
        /// wrapper around a native object rather than a managed instance.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IAxis Clone();
        /// <summary>
        /// Both arguments are in-only interface pointers, so nothing is marshalled back into them
        /// after the call returns.
        /// </summary>
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Set([In, MarshalAs(UnmanagedType.Interface)] IPoint pPt, [In, MarshalAs(UnmanagedType.Interface)] IVector pVt);
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetTwoPoints([In, MarshalAs(UnmanagedType.Interface)] IPoint Start, [In, MarshalAs(UnmanagedType.Interface)] IPoint End);
        /// <summary>
        /// SetMul and SetDiv return nothing, while Mul and Div at DispIds 8 and 9 return an IAxis.
        /// Each double is passed by value.
        /// </summary>
        [DispId(6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetMul([In] double multiplier);
        [DispId(7), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetDiv([In] double divisor);
        [DispId(8), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IAxis Mul([In] double multiplier);
        [DispId(9), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IAxis Div([In] double divisor);
    }
}
