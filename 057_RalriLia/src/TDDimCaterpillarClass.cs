/*
 * Wraps a COM class that stores and returns TDDimCaterpillar data through thirteen positional
 * parameters. SetData takes the curves as ISmartId references, but GetData returns IPoint objects
 * in that first slot. The two calls are therefore not symmetric, and GetData output cannot be fed
 * back into SetData unchanged. The other twelve parameters follow the same order in both calls.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.CustomMarshalers;
using System.Security.Permissions;

#pragma warning disable

namespace RalriLia;

[ClassInterface(ClassInterfaceType.None)]
[Guid("D8774182-3FA1-400D-BB4A-452D9C0681C3")]
[ComImport]
[ComConversionLoss]
public class TDDimCaterpillarClass :
    ITDDimCaterpillar,
    TDDimCaterpillar
{
    /// <summary>
    /// value1, Value2 and value3 are marshaled as VARIANTs, so any value a VARIANT can hold may be
    /// passed. The enum arguments travel as their integer values, and Width, startOffs, endOffs and
    /// Slant travel as interface pointers.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1)]
    public virtual extern void SetData([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array vCurves, [In] bool invertDir, [In][MarshalAs(UnmanagedType.Interface)] IMatrix pRefSys, [In] TD_CATERPILLAR_TYPE cType, [In][MarshalAs(UnmanagedType.Interface)] ILength Width, [In] TD_SIDE_TYPE sideType, [In][MarshalAs(UnmanagedType.Interface)] ILength startOffs, [In][MarshalAs(UnmanagedType.Interface)] ILength endOffs, [In] TD_INTERMIT_ALIGN alignType, [In][MarshalAs(UnmanagedType.Struct)] object value1, [In][MarshalAs(UnmanagedType.Struct)] object Value2, [In][MarshalAs(UnmanagedType.Struct)] object value3, [In][MarshalAs(UnmanagedType.Interface)] IAngle Slant);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(2)]
    public virtual extern void GetData([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IPoint))] out Array vPoints, out bool invertDir, [MarshalAs(UnmanagedType.Interface)] out IMatrix pRefSys, out TD_CATERPILLAR_TYPE cType, [MarshalAs(UnmanagedType.Interface)] out ILength Width, out TD_SIDE_TYPE sideType, [MarshalAs(UnmanagedType.Interface)] out ILength startOffs, [MarshalAs(UnmanagedType.Interface)] out ILength endOffs, out TD_INTERMIT_ALIGN alignType, [MarshalAs(UnmanagedType.Struct)] out object value1, [MarshalAs(UnmanagedType.Struct)] out object Value2, [MarshalAs(UnmanagedType.Struct)] out object value3, [MarshalAs(UnmanagedType.Interface)] out IAngle Slant);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(3)]
    public virtual extern void SetWeldingTypeDescription([Out] nint standard, [Out] nint weldType);

    /// <summary>
    /// Both strings come back as BSTRs that are converted to managed strings.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(4)]
    public virtual extern void GetWeldingTypeDescription([MarshalAs(UnmanagedType.BStr)] out string standard, [MarshalAs(UnmanagedType.BStr)] out string weldType);
}
