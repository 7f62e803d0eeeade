/*
 * Declares an interface, flagged dual and dispatchable, through which managed code reads and sets
 * flags, an edge pair and process bend data on a native COM object. Early-bound calls go through
 * the object's vtable in declaration order, so members must not be reordered or inserted, while
 * late-bound calls use the DispIds.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, TypeLibType((short) 0x1040), Guid("88B0ABD1-6165-11D5-93E3-0001027DA835")]
    public interface ITDFeatSMClsCorner
    {
        /// <summary>
        /// The bool is passed by ref rather than out, so the caller must assign it before the call,
        /// and its value is marshaled in as well as back.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        void IsGapDer(ref bool gapDer);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        void SetGapDer();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        void GetEdges([MarshalAs(UnmanagedType.Interface)] ref ISmartId pEdge0, [MarshalAs(UnmanagedType.Interface)] ref ISmartId pEdge1);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        void SetEdges([MarshalAs(UnmanagedType.Interface)] ISmartId pEdge0, [MarshalAs(UnmanagedType.Interface)] ISmartId pEdge1);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(9)]
        void SetProcessBendData([In] bool processBendEnable, [In] TD_SM_PROCESSBEND_TYPE ptype, [In, MarshalAs(UnmanagedType.Interface)] ILength pDiameter);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(13)]
        bool IsProcessBendEnable();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(14)]
        bool IsProcessBendDer();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(15)]
        void SetProcessBendDer();
    }
}
