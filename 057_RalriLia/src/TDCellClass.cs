/*
 * Wraps a native COM cell object whose members all run natively: Clone, a smart-id getter, a
 * point-based lookup and an edge query, each reached through the listed interfaces.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia
{
    [ComImport]
    [Guid("33F70F45-2651-11D4-BDF3-00500400405B")]
    [ClassInterface(ClassInterfaceType.None)]
    public class TDCellClass : ITDCell, TDCell, ISmartId
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IObject Clone([In] [MarshalAs(UnmanagedType.Interface)] Document pDoc);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object get_SmartId([In] int trick = 0);

        /// <summary>
        /// Takes an IPoint and returns another TDCell reference rather than a point.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(13)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern TDCell Original([In] [MarshalAs(UnmanagedType.Interface)] IPoint pt);

        /// <summary>
        /// Both outputs arrive as untyped Array values, so the caller must check their element
        /// types before use.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(14)]
        public virtual extern void GetEdgeInfo([In] [MarshalAs(UnmanagedType.Interface)] ISmartId pEdge, out Array pUVCurves, out Array pOrientations);
    }
}
