/*
 * Declares a read-only COM interface exposing five data objects of a capping operation, such as
 * precision, shape-control and capping data. Each getter returns a late-bound dispatch object that
 * callers must cast or call through IDispatch.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.CustomMarshalers;

    [Guid("67cb1200-ae25-11d7-80f7-0050baeef105"), ComImport, TypeLibType((short) 0x1040)]
    public interface ITDCapping
    {
        /// <summary>
        /// Every getter here takes an optional trick argument that defaults to 0 when omitted.
        /// </summary>
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [DispId(2), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        object get_PrecisionData([In, Optional, DefaultParameterValue(0)] int trick);
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(3)]
        object get_ShapeControlData([In, Optional, DefaultParameterValue(0)] int trick);
        /// <summary>
        /// TypeLibFunc 0x40 marks this getter as hidden in the type library, so it stays callable
        /// but is not listed by type-library browsers.
        /// </summary>
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, TypeLibFunc((short) 0x40)]
        object get_ShapeControlDataEx([In, Optional, DefaultParameterValue(0)] int trick);
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [SpecialName, DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        object get_CappingGenericShapeData([In, Optional, DefaultParameterValue(0)] int trick);
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [DispId(6), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        object get_CappingData([In, Optional, DefaultParameterValue(0)] int trick);
    }
}
