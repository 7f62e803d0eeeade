/*
 * Declares an IUnknown-only COM interface. Each of its nine methods takes no arguments and returns
 * a single value. Three return interfaces marshaled as COM interface pointers and six return TD_
 * types. Because of vtable binding, the order of the declarations has to match the native layout
 * exactly.
 */
namespace RalriLia;

using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[ComImport()]
[InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
[Guid("72904C30-EC6A-11D4-BE2D-0050040DAC32")]
public interface ITdInternal
{
    /// <summary>
    /// MarshalAs Interface wraps the returned pointer in a runtime-callable wrapper for IAxis; the
    /// same applies to the two methods below.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.Interface)]
    IAxis DummyAxis();

    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.Interface)]
    IPlane DummyPlane();

    [MethodImpl(MethodImplOptions.InternalCall)]
    [return: MarshalAs(UnmanagedType.Interface)]
    IOption DummyOption();

    /// <summary>
    /// No MarshalAs is given here, so the TD_ return types use the default marshaling rules of
    /// their own definitions.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    TD_SCAN_FILTER DummyScanFilter();

    [MethodImpl(MethodImplOptions.InternalCall)]
    TD_DATUM_POINT_ON_EDGE_TYPE DummyDatumPointOnEdgeType();

    [MethodImpl(MethodImplOptions.InternalCall)]
    TD_DATUM_POINT_ON_AXIS_TYPE DummyDatumPointOnAxisType();

    [MethodImpl(MethodImplOptions.InternalCall)]
    TD_CURSOR_TYPE DummyCursorType();

    [MethodImpl(MethodImplOptions.InternalCall)]
    TD_FILLET_LAW DummyFilletLaw();

    [MethodImpl(MethodImplOptions.InternalCall)]
    TD_CHANGE DummyEntityChange();
}
