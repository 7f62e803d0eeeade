/*
 * Declares a dual COM interface that the runtime binds to a native object by its GUID. Each call
 * goes through the runtime's COM wrapper, not managed code. Methods are bound by declaration
 * order, so reordering members changes which native slot a call reaches.
 */
namespace RalriLia
{
    using System;
    using System.Runtime;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("B7F1418E-A933-4C90-9A8B-CD56DB37C467")]
    [TypeLibType(TypeLibTypeFlags.FOleAutomation | TypeLibTypeFlags.FDual)]
    [ComImport]
    public interface ISMBendLine
    {
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6)]
        ISmartId GetBendLine();
        [DispId(9), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void GetExtensionLengths([MarshalAs(UnmanagedType.Interface)] out ILength pExtension0, [MarshalAs(UnmanagedType.Interface)] out ILength pExtension1);
        /// <summary>
        /// Takes the two lengths in the same order that GetExtensionLengths hands them back, so a
        /// read and write-back round trip lines up.
        /// </summary>
        [DispId(10), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetExtensionLengths([MarshalAs(UnmanagedType.Interface), In] ILength pExtensiont0, [In, MarshalAs(UnmanagedType.Interface)] ILength pExtensiont1);
    }
}
