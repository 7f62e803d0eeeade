/*
 * Reads and writes a native feature's make-solid data through COM interop. The getter returns one
 * SAFEARRAY of ISmartId dispatch pointers and the pSimplFaces flag. The setter takes two such
 * arrays, pOrigSrfs and pNewSrfs, by ref together with the flag, so the get and set calls differ
 * in shape.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, TypeLibType((short) 0x1040), Guid("EAEBE2B7-A6ED-410C-88A7-9F1F2A20EB17")]
    public interface ITDFeatMakeSolid
    {
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void GetMakeSolidData([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] out Array pSurfaces, out bool pSimplFaces);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [DispId(2)]
        void SetMakeSolidData([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId)), In] ref Array pOrigSrfs, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId)), In] ref Array pNewSrfs, [In] bool pSimplFaces);
    }
}
