/*
 * Wraps a COM class for label data with the same five-value shape as the balloon and custom label
 * wrappers: point of interest, position, text, intermediate points and reference system. The plain
 * and Unrel Get and Set pairs use the same order. GetReference returns an ISmartId along with a
 * flag.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.CustomMarshalers;
using System.Security.Permissions;

#pragma warning disable

namespace RalriLia;

/// <summary>
/// ComImport makes new activate the COM class with this GUID. ClassInterfaceType.None exposes it
/// only through the interfaces it lists.
/// </summary>
[Guid("63BC9F18-A0CE-41FF-8CD1-91001D52566D")]
[ClassInterface(ClassInterfaceType.None)]
[ComImport]
public class TDDimLabelClass :
    ITDDimLabel,
    TDDimLabel
{
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1)]
    public virtual extern void GetLabelData([MarshalAs(UnmanagedType.Interface)] out IPoint pPtOfInterest, [MarshalAs(UnmanagedType.Interface)] out IPoint pPosition, [MarshalAs(UnmanagedType.BStr)] out string pText, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IPoint))] out Array pMidPts, [MarshalAs(UnmanagedType.Interface)] out IMatrix pRefSys);

    /// <summary>
    /// The text is marshaled as a BSTR, and pMidPts as a SAFEARRAY of IDispatch elements typed as
    /// IPoint. [In] on the ref array keeps it from being copied back.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(2)]
    public virtual extern void SetLabelData([In][MarshalAs(UnmanagedType.Interface)] IPoint pPtOfInterest, [In][MarshalAs(UnmanagedType.Interface)] IPoint pPosition, [In][MarshalAs(UnmanagedType.BStr)] string pText, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IPoint))] ref Array pMidPts, [In][MarshalAs(UnmanagedType.Interface)] IMatrix pRefSys);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(3)]
    public virtual extern void GetLabelDataUnrel([MarshalAs(UnmanagedType.Interface)] out IPoint pPtOfInterest, [MarshalAs(UnmanagedType.Interface)] out IPoint pPosition, [MarshalAs(UnmanagedType.BStr)] out string pText, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IPoint))] out Array pMidPts, [MarshalAs(UnmanagedType.Interface)] out IMatrix pRefSys);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(4)]
    public virtual extern void SetLabelDataUnrel([In][MarshalAs(UnmanagedType.Interface)] IPoint pPtOfInterest, [In][MarshalAs(UnmanagedType.Interface)] IPoint pPosition, [In][MarshalAs(UnmanagedType.BStr)] string pText, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IPoint))] ref Array pMidPts, [In][MarshalAs(UnmanagedType.Interface)] IMatrix pRefSys);

    /// <summary>
    /// isRferenceFromModel arrives as a VARIANT_BOOL converted to bool.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(6)]
    public virtual extern void GetReference([MarshalAs(UnmanagedType.Interface)] out ISmartId pRefrence, out bool isRferenceFromModel);
}
