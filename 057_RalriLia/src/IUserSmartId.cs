/*
 * Declares a dual COM interface that links an object to an ISmartId through a read-write property.
 * It can clone itself against another ISmartId and receives TD_NOTIFICATIONS values through
 * Update.
 */
namespace RalriLia;

using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[TypeLibType(4160)]
[Guid("497A00CD-42FE-4CE3-8C58-80E4E021D1A8")]
[ComImport()]
public interface IUserSmartId
{
    [DispId(1)]
    ISmartId RelatedSmartId
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.Interface)]
        get;
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        [param: MarshalAs(UnmanagedType.Interface)]
        [param: In]
        set;
    }

    /// <summary>
    /// Returns a new IUserSmartId wrapper. The ISmartId argument supplies the related id for the
    /// result.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(2)]
    [return: MarshalAs(UnmanagedType.Interface)]
    IUserSmartId Clone([In] [MarshalAs(UnmanagedType.Interface)] ISmartId pRelSId);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(3)]
    void Update([In] TD_NOTIFICATIONS val);
}
