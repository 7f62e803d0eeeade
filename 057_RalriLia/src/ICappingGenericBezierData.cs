/*
 * Declares two read/write int properties on a COM object, UDegree and VDegree, under DispIds 1 and
 * 2, with each getter and setter routed through COM interop.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;

    [ComImport, Guid("377D07A9-9485-49D4-8A54-8CD2FB2D2279"), TypeLibType(4160)]
    public interface ICappingGenericBezierData
    {
        [DispId(1)]
        int UDegree { [MethodImpl(MethodImplOptions.InternalCall), DispId(1)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1)] [param: In] set; }
        [DispId(2)]
        int VDegree { [DispId(2), MethodImpl(MethodImplOptions.InternalCall)] get; [DispId(2), MethodImpl(MethodImplOptions.InternalCall)] [param: In] set; }
    }
}
