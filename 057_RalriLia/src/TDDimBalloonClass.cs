/*
 * Wraps a COM class, identified by the GUID below, whose methods exchange balloon geometry and
 * text with native code. Each call goes straight to the COM object, and no state is held on the
 * managed side. The Get and Set pairs use the same five values in the same order, so values read
 * with one can be passed back to the other. The Unrel pair repeats that shape under its own
 * dispatch IDs.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.CustomMarshalers;
using System.Security.Permissions;

#pragma warning disable

namespace RalriLia;

/// <summary>
/// Because of ComImport, constructing this class with new activates the COM class with this GUID.
/// ClassInterfaceType.None means callers reach it only through the interfaces it lists.
/// </summary>
[ClassInterface(ClassInterfaceType.None)]
[Guid("1BDDDE41-7BF8-49E7-99CB-3B7F4797E6B6")]
[ComImport]
public class TDDimBalloonClass :
    ITDDimBalloon,
    TDDimBalloon
{
    /// <summary>
    /// The out values come back as COM interface pointers and a BSTR turned into a string. pMidPts
    /// comes back as a SAFEARRAY of IDispatch elements typed as IPoint.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1)]
    public virtual extern void GetBalloonData([MarshalAs(UnmanagedType.Interface)] out IPoint pPtOfInterest, [MarshalAs(UnmanagedType.Interface)] out IPoint pPosition, [MarshalAs(UnmanagedType.BStr)] out string pText, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IPoint))] out Array pMidPts, [MarshalAs(UnmanagedType.Interface)] out IMatrix pRefSys);

    /// <summary>
    /// [In] on the ref array limits marshaling to the caller-to-COM direction, so pMidPts is not
    /// refreshed from the callee.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(2)]
    public virtual extern void SetBalloonData([In][MarshalAs(UnmanagedType.Interface)] IPoint pPtOfInterest, [In][MarshalAs(UnmanagedType.Interface)] IPoint pPosition, [In][MarshalAs(UnmanagedType.BStr)] string pText, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IPoint))] ref Array pMidPts, [In][MarshalAs(UnmanagedType.Interface)] IMatrix pRefSys);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(3)]
    public virtual extern void GetBalloonDataUnrel([MarshalAs(UnmanagedType.Interface)] out IPoint pPtOfInterest, [MarshalAs(UnmanagedType.Interface)] out IPoint pPosition, [MarshalAs(UnmanagedType.BStr)] out string pText, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IPoint))] out Array pMidPts, [MarshalAs(UnmanagedType.Interface)] out IMatrix pRefSys);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(4)]
    public virtual extern void SetBalloonDataUnrel([In][MarshalAs(UnmanagedType.Interface)] IPoint pPtOfInterest, [In][MarshalAs(UnmanagedType.Interface)] IPoint pPosition, [In][MarshalAs(UnmanagedType.BStr)] string pText, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IPoint))] ref Array pMidPts, [In][MarshalAs(UnmanagedType.Interface)] IMatrix pRefSys);

    /// <summary>
    /// stackType arrives as the enum's integer value, and balloonIds arrives as a SAFEARRAY of
    /// IDispatch elements typed as ISmartId.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(6)]
    public virtual extern void GetRelatedBalloonData(out TD_BALLOON_STACKING_TYPE stackType, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] out Array balloonIds);

    /// <summary>
    /// With no MarshalAs, the bool is marshaled as a VARIANT_BOOL, the default for COM interop
    /// methods.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(7)]
    public virtual extern void GetReference([MarshalAs(UnmanagedType.Interface)] out ISmartId pRefrence, out bool isRferenceFromModel);
}
