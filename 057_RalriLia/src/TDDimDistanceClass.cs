/*
 * Wraps a COM class for distance data. The first pair works from two referenced elements given as
 * ISmartId. The Unrel pair takes four explicit points plus a position, a direction and a reference
 * system. Get methods return every slot through out parameters. Set methods take the direction and
 * the reference system as optional values that default to null.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.CustomMarshalers;
using System.Security.Permissions;

#pragma warning disable

namespace RalriLia;

[ClassInterface(ClassInterfaceType.None)]
[Guid("8CF848C4-C297-4635-8DBE-92408ED88DA4")]
[ComImport]
public class TDDimDistanceClass :
    ITDDimDistance,
    TDDimDistance
{
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1)]
    public virtual extern void GetDistanceData([MarshalAs(UnmanagedType.Interface)] out ISmartId pRef1, [MarshalAs(UnmanagedType.Interface)] out ISmartId pRef2, [MarshalAs(UnmanagedType.Interface)] out IPoint pPosition, [MarshalAs(UnmanagedType.Interface)] out IVector pAlongDir, [MarshalAs(UnmanagedType.Interface)] out IMatrix pRefSys);

    /// <summary>
    /// pAlongDir and pRefSys may be left out, and null interface pointers are then sent. Even with
    /// both omitted, the call still needs the two references and the position.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(2)]
    public virtual extern void SetDistanceData([In][MarshalAs(UnmanagedType.Interface)] ISmartId pRef1, [In][MarshalAs(UnmanagedType.Interface)] ISmartId pRef2, [In][MarshalAs(UnmanagedType.Interface)] IPoint pPosition, [In][MarshalAs(UnmanagedType.Interface)] IVector pAlongDir = null, [In][MarshalAs(UnmanagedType.Interface)] IMatrix pRefSys = null);

    /// <summary>
    /// Returns seven values in the same order that SetDistanceDataUnrel accepts them, so they can
    /// be passed back positionally.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(3)]
    public virtual extern void GetDistanceDataUnrel([MarshalAs(UnmanagedType.Interface)] out IPoint fstPt, [MarshalAs(UnmanagedType.Interface)] out IPoint sndPt, [MarshalAs(UnmanagedType.Interface)] out IPoint fstLineSndPt, [MarshalAs(UnmanagedType.Interface)] out IPoint sndLineSndPt, [MarshalAs(UnmanagedType.Interface)] out IPoint pPosition, [MarshalAs(UnmanagedType.Interface)] out IVector pAlongDir, [MarshalAs(UnmanagedType.Interface)] out IMatrix pRefSys);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(4)]
    public virtual extern void SetDistanceDataUnrel([In][MarshalAs(UnmanagedType.Interface)] IPoint fstPt, [In][MarshalAs(UnmanagedType.Interface)] IPoint sndPt, [In][MarshalAs(UnmanagedType.Interface)] IPoint fstLineSndPt, [In][MarshalAs(UnmanagedType.Interface)] IPoint sndLineSndPt, [In][MarshalAs(UnmanagedType.Interface)] IPoint pPosition, [In][MarshalAs(UnmanagedType.Interface)] IVector pAlongDir = null, [In][MarshalAs(UnmanagedType.Interface)] IMatrix pRefSys = null);
}
