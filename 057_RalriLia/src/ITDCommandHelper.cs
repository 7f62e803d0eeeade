/*
 * Declares a COM interface whose three methods each take a command as a dispatch object, return a
 * late-bound dispatch object and hand back a TDCommandResource through an out parameter.
 * MakeTDCommand2 differs by also taking a BSTR command type before the command.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.CustomMarshalers;

    [Guid("9eab1471-fe77-11d4-9601-00d0b7291b16"), ComImport, TypeLibType((short) 0x1040)]
    public interface ITDCommandHelper
    {
        /// <summary>
        /// The out parameter is marked optional with a null default, and the returned object must
        /// be cast before use.
        /// </summary>
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)]
        object MakeTDCommand([In, MarshalAs(UnmanagedType.IDispatch)] object pCmd, [Optional, DefaultParameterValue(null), MarshalAs(UnmanagedType.Interface)] out TDCommandResource pCmdResource);
        /// <summary>
        /// MakeTDCommandHistory has the same shape as MakeTDCommand, at DispId 2.
        /// </summary>
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        object MakeTDCommandHistory([In, MarshalAs(UnmanagedType.IDispatch)] object pCmd, [MarshalAs(UnmanagedType.Interface), DefaultParameterValue(null), Optional] out TDCommandResource pCmdResource);
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        object MakeTDCommand2([In, MarshalAs(UnmanagedType.BStr)] string bCommandType, [In, MarshalAs(UnmanagedType.IDispatch)] object pCmd, [Optional, MarshalAs(UnmanagedType.Interface), DefaultParameterValue(null)] out TDCommandResource pCmdResource);
    }
}
