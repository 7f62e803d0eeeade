/*
 * Wraps a COM class that reads and writes custom label data. Both calls use the same order: point
 * of interest, position, text, intermediate points and reference system. Each call goes directly
 * to the COM object through its dispatch ID.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.CustomMarshalers;
using System.Security.Permissions;

#pragma warning disable

namespace RalriLia;

[Guid("890AA564-6AB7-41B8-8C30-B0CD49D09BE9")]
[ClassInterface(ClassInterfaceType.None)]
[ComImport]
public class TDDimCustomLabelClass :
    ITDDimCustomLabel,
    TDDimCustomLabel
{
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1)]
    public virtual extern void GetCustomLabelData([MarshalAs(UnmanagedType.Interface)] out IPoint pPtOfInterest, [MarshalAs(UnmanagedType.Interface)] out IPoint pPosition, [MarshalAs(UnmanagedType.BStr)] out string pText, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IPoint))] out Array pMidPts, [MarshalAs(UnmanagedType.Interface)] out IMatrix pRefSys);

    /// <summary>
    /// pMidPts must hold IDispatch objects exposed as IPoint. [In] keeps the array from being
    /// marshaled back to the caller.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(2)]
    public virtual extern void SetCustomLabelData([In][MarshalAs(UnmanagedType.Interface)] IPoint pPtOfInterest, [In][MarshalAs(UnmanagedType.Interface)] IPoint pPosition, [In][MarshalAs(UnmanagedType.BStr)] string pText, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IPoint))] ref Array pMidPts, [In][MarshalAs(UnmanagedType.Interface)] IMatrix pRefSys);
}
