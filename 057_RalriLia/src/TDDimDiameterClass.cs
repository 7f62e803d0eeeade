/*
 * Wraps a COM class that sets and reads diameter data in two forms. The first pair is tied to a
 * referenced element given as an ISmartId. The Unrel pair takes an explicit center point and
 * radius instead. In both Set calls pRefSys is optional and defaults to null, while the matching
 * Get calls return it as an out value.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.CustomMarshalers;
using System.Security.Permissions;

#pragma warning disable

namespace RalriLia;

[ClassInterface(ClassInterfaceType.None)]
[Guid("2DB7B29F-19A5-4C0C-A7B0-DC458BC4B79E")]
[ComImport]
public class TDDimDiameterClass :
    ITDDimDiameter,
    TDDimDiameter
{
    /// <summary>
    /// Omitting pRefSys passes a null interface pointer to the COM method.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1)]
    public virtual extern void SetDiameterData([In][MarshalAs(UnmanagedType.Interface)] ISmartId pRef1, [In][MarshalAs(UnmanagedType.Interface)] IPoint pPosition, [In][MarshalAs(UnmanagedType.Interface)] IMatrix pRefSys = null);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(2)]
    public virtual extern void GetDiameterData([MarshalAs(UnmanagedType.Interface)] out ISmartId pRef1, [MarshalAs(UnmanagedType.Interface)] out IPoint pPosition, [MarshalAs(UnmanagedType.Interface)] out IMatrix pRefSys);

    /// <summary>
    /// dRadius is an ILength object rather than a double, so the radius travels as a COM interface.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(3)]
    public virtual extern void SetDiameterDataUnrel([In][MarshalAs(UnmanagedType.Interface)] IPoint pCenter, [In][MarshalAs(UnmanagedType.Interface)] ILength dRadius, [In][MarshalAs(UnmanagedType.Interface)] IPoint pPosition, [In][MarshalAs(UnmanagedType.Interface)] IMatrix pRefSys = null);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(4)]
    public virtual extern void GetDiameterDataUnrel([MarshalAs(UnmanagedType.Interface)] out IPoint pCenter, [MarshalAs(UnmanagedType.Interface)] out ILength dRadius, [MarshalAs(UnmanagedType.Interface)] out IPoint pPosition, [MarshalAs(UnmanagedType.Interface)] out IMatrix pRefSys);
}
