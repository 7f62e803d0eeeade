/*
 * Wraps a COM class for end-fill data. SetData and GetData exchange a SAFEARRAY of ISmartId
 * references, a description string and a reference system in matching order. GetDescriptionData
 * returns the description's fields as separate out values. No state is kept on the managed side.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.CustomMarshalers;
using System.Security.Permissions;

#pragma warning disable

namespace RalriLia;

[ClassInterface(ClassInterfaceType.None)]
[Guid("88D76B76-2575-41B8-A7F4-6BE6F98E5473")]
[ComImport]
public class TDDimEndFillClass :
    ITDDimEndFill,
    TDDimEndFill
{
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1)]
    public virtual extern void SetData([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pRefs, [In][MarshalAs(UnmanagedType.BStr)] string pDescription, [In][MarshalAs(UnmanagedType.Interface)] IMatrix pRefSys);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(2)]
    public virtual extern void GetData([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] out Array pRefs, [MarshalAs(UnmanagedType.BStr)] out string pDescription, [MarshalAs(UnmanagedType.Interface)] out IMatrix pRefSys);

    /// <summary>
    /// Returns nineteen values: three bools marshaled as VARIANT_BOOL, five BSTR strings and eleven
    /// doubles. The _up and _dw names come in pairs for weld, suppl, width, thickness and mirror.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(3)]
    public virtual extern void GetDescriptionData(out bool double_mode, [MarshalAs(UnmanagedType.BStr)] out string std, [MarshalAs(UnmanagedType.BStr)] out string weld_up, [MarshalAs(UnmanagedType.BStr)] out string weld_dw, [MarshalAs(UnmanagedType.BStr)] out string suppl_up, [MarshalAs(UnmanagedType.BStr)] out string suppl_dw, out double width_up, out double width_dw, out double thickness_up, out double thickness_dw, out bool mirror_up, out bool mirror_dw, out double f_a, out double f_z, out double f_z2, out double f_amp, out double size, out double Angle, out double Slant);
}
