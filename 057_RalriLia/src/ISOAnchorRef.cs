/*
 * Declares a COM interface that sets an anchor reference in one of three ways: absolute, on a
 * face, or complex. DefiningData reads back the point, face and axes that define it.
 */
namespace RalriLia
{
    using System;
    using System.Runtime;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [TypeLibType(TypeLibTypeFlags.FOleAutomation | TypeLibTypeFlags.FDual), Guid("4B589150-A306-11D6-9719-00D0B75313F5")]
    [ComImport]
    public interface ISOAnchorRef
    {
        /// <summary>
        /// A C# caller may leave out either axis, and an omitted axis arrives as null.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)]
        void SetAbsolute([MarshalAs(UnmanagedType.Interface), In] IPoint pPoint, [Optional, In, MarshalAs(UnmanagedType.Interface)] IAxis pXAxis, [Optional, In, MarshalAs(UnmanagedType.Interface)] IAxis pZAxis);
        /// <summary>
        /// Leaving out pXAxis passes null, and leaving out reverse_normal passes false.
        /// </summary>
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetOnFace([In, MarshalAs(UnmanagedType.Interface)] IPoint pPoint, [MarshalAs(UnmanagedType.Interface), In] ISmartId pFace, [Optional, In, MarshalAs(UnmanagedType.Interface)] IAxis pXAxis, [In, Optional] bool reverse_normal);
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void DefiningData([MarshalAs(UnmanagedType.Interface)] out IPoint pPoint, [MarshalAs(UnmanagedType.Interface)] out ISmartId pFace, [MarshalAs(UnmanagedType.Interface)] out IAxis pXAxis, [MarshalAs(UnmanagedType.Interface)] out IAxis pZAxis);
        /// <summary>
        /// Unlike the other setters, every axis here is required; only reverse_normal may be left
        /// out.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(4)]
        void SetComplex([In, MarshalAs(UnmanagedType.Interface)] IPoint pPoint, [In, MarshalAs(UnmanagedType.Interface)] ISmartId pFace, [In, MarshalAs(UnmanagedType.Interface)] IAxis pXAxis, [In, MarshalAs(UnmanagedType.Interface)] IAxis pZAxis, [In, Optional] bool reverse_normal);
    }
}
