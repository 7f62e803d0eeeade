/*
 * Declares a COM interface extending IObject that redeclares Clone and get_SmartId with new, so
 * they occupy this interface's own slots, and then adds two cell queries of its own.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.CustomMarshalers;

    [Guid("33f70f44-2651-11d4-bdf3-00500400405b"), ComImport, TypeLibType((short) 0x1040)]
    public interface ITDCell : IObject
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        new IObject Clone([In, MarshalAs(UnmanagedType.Interface)] Document pDoc);
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName]
        new object get_SmartId([In, Optional, DefaultParameterValue(0)] int trick);
        /// <summary>
        /// Takes an IPoint and returns another TDCell interface pointer.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(13)]
        TDCell Original([In, MarshalAs(UnmanagedType.Interface)] IPoint pt);
        /// <summary>
        /// For an ISmartId edge, the native object fills two arrays, UV curves and orientations,
        /// which come back through out parameters.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(14)]
        void GetEdgeInfo([In, MarshalAs(UnmanagedType.Interface)] ISmartId pEdge, out Array pUVCurves, out Array pOrientations);
    }
}
