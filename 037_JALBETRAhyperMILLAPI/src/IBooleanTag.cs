/*
 * Declares a dual COM tag interface extending ITag. It adds a value that is read from Bool and
 * written with SetBool, both typed as int rather than bool.
 */
namespace JALBETRA.hyperMILL.API
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("4C9DB84E-0726-4619-8B46-6B9AFE486B55"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IBooleanTag : ITag
    {
        /// <summary>
        /// ComImport interfaces do not carry base-interface members into this vtable, so key,
        /// IsATypeOf and TagClass are declared here, ahead of DispIds 10 and 11, to keep the slot
        /// order.
        /// </summary>
        [DispId(1)]
        string key { [DispId(1), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(2)]
        int IsATypeOf { [DispId(2), MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(3)]
        ITagClass TagClass { [DispId(3), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(10)]
        int Bool { [DispId(10), MethodImpl(MethodImplOptions.InternalCall)] get; }

        [DispId(11), MethodImpl(MethodImplOptions.InternalCall)]
        void SetBool([In] int value);
    }
}
