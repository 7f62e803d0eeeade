/*
 * Declares a COM interface extending IObject that redeclares four IObject members with new,
 * because interop interfaces do not inherit a base interface's vtable slots; calls through ITDArs
 * bind to the members declared here, in this order.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.CustomMarshalers;

    [Guid("d3442075-c991-11d3-bdd6-00500400405b"), ComImport, TypeLibType((short) 0x1040)]
    public interface ITDArs : IObject
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        new IObject Clone([In, MarshalAs(UnmanagedType.Interface)] Document pDoc);
        /// <summary>
        /// The trick argument may be omitted, in which case 0 is sent; the result is a late-bound
        /// dispatch object that must be cast before use.
        /// </summary>
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(5)]
        new object get_SmartId([In, Optional, DefaultParameterValue(0)] int trick);
        [DispId(11), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        new void IncrementUse();
        [DispId(12), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        new void DecrementUse();
    }
}
