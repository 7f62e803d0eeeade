/*
 * Wraps a native COM command resource that registers and removes listeners, builds option elements
 * and checks history, all executed natively.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia
{
    [ComImport]
    [Guid("9EAB1474-FE77-11D4-9601-00D0B7291B16")]
    [ClassInterface(ClassInterfaceType.None)]
    public class TDCommandResourceClass : ITDCommandResource, TDCommandResource
    {
        /// <summary>
        /// Returns an int, the same type RemoveListener accepts as its cookie. The handler goes
        /// over as IUnknown, the source as IDispatch and both strings as BSTRs.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern int AddListener([In] [MarshalAs(UnmanagedType.IUnknown)] object pHandler, [In] [MarshalAs(UnmanagedType.BStr)] string bType, [In] [MarshalAs(UnmanagedType.IDispatch)] object pSource, [In] [MarshalAs(UnmanagedType.BStr)] string bSourceName);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern void RemoveListener([In] int cookie);

        /// <summary>
        /// inPosition is a plain int sent by value alongside the IDispatch parent.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(8)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object MakeOptionsIntEl([In] [MarshalAs(UnmanagedType.IDispatch)] object pParent, [In] int inPosition);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(10)]
        public virtual extern bool CheckHistory();
    }
}
