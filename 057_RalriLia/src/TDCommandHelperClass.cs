/*
 * Wraps a native COM helper whose three factory methods each take a command object and return a
 * new IDispatch object. Each can also yield a TDCommandResource through an out parameter.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia
{
    [ComImport]
    [Guid("9EAB1472-FE77-11D4-9601-00D0B7291B16")]
    [ClassInterface(ClassInterfaceType.None)]
    public class TDCommandHelperClass : ITDCommandHelper, TDCommandHelper
    {
        /// <summary>
        /// The out resource carries Optional with a null default in metadata, which lets late-bound
        /// COM callers omit it. C# callers still supply an out variable.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object MakeTDCommand([In] [MarshalAs(UnmanagedType.IDispatch)] object pCmd, [Optional] [DefaultParameterValue(null)] [MarshalAs(UnmanagedType.Interface)] out TDCommandResource pCmdResource);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object MakeTDCommandHistory([In] [MarshalAs(UnmanagedType.IDispatch)] object pCmd, [Optional] [DefaultParameterValue(null)] [MarshalAs(UnmanagedType.Interface)] out TDCommandResource pCmdResource);

        /// <summary>
        /// Differs from MakeTDCommand by a leading command-type string, which is marshaled as a
        /// BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object MakeTDCommand2([In] [MarshalAs(UnmanagedType.BStr)] string bCommandType, [In] [MarshalAs(UnmanagedType.IDispatch)] object pCmd, [Optional] [DefaultParameterValue(null)] [MarshalAs(UnmanagedType.Interface)] out TDCommandResource pCmdResource);
    }
}
