/*
 * Reads and changes a tag class through COM. Each read-only property is paired with a separate
 * setter method: KeyWord with SetKeyword, Visibility with SetVisibility and description with
 * SetDescription. An integer type code is also exposed.
 */
namespace JALBETRA.hyperMILL.API
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("54AF5C34-8A8D-40D7-A1D6-E19E8C3F39D8"), TypeLibType((System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable))]
    public interface ITagClass
    {
        [DispId(1)]
        string KeyWord { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetKeyword([In, MarshalAs(UnmanagedType.BStr)] string KeyWord);
        /// <summary>
        /// The bool crosses COM as a VARIANT_BOOL, the default for bool in COM interop interfaces.
        /// </summary>
        [DispId(3)]
        bool Visibility { [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        /// <summary>
        /// Visibility is only changed through this method, since the property above has no setter.
        /// </summary>
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetVisibility([In] bool Visibility);
        [DispId(5)]
        int IsATypeOf { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(5)] get; }
        [DispId(6)]
        string description { [return: MarshalAs(UnmanagedType.BStr)] [DispId(6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        [DispId(7), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetDescription([In, MarshalAs(UnmanagedType.BStr)] string KeyWord);
    }
}
