/*
 * Extends ITagClass with a keyword, a visibility flag, an integer IsATypeOf value and a
 * description. The properties have getters only. Each value except IsATypeOf is changed through a
 * separate Set method, so writes go through method calls under their own DispIds.
 */
namespace JALBETRA.hyperMILL.API
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;

    [InterfaceType(ComInterfaceType.InterfaceIsDual), Guid("637BA750-AAA9-445C-AFD2-0A3C33196C48"), ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IKeywordTagClass : ITagClass
    {
        [DispId(1)]
        string KeyWord { [DispId(1)] [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }

        [DispId(2), MethodImpl(MethodImplOptions.InternalCall)]
        void SetKeyword([In, MarshalAs(UnmanagedType.BStr)] string KeyWord);

        [DispId(3)]
        bool Visibility { [DispId(3)] [MethodImpl(MethodImplOptions.InternalCall)] get; }

        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        void SetVisibility([In] bool Visibility);

        /// <summary>
        /// IsATypeOf has no matching setter in this interface, unlike the other three values.
        /// </summary>
        [DispId(5)]
        int IsATypeOf { [DispId(5)] [MethodImpl(MethodImplOptions.InternalCall)] get; }

        [DispId(6)]
        string description { [DispId(6)] [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }

        [DispId(7), MethodImpl(MethodImplOptions.InternalCall)]
        void SetDescription([In, MarshalAs(UnmanagedType.BStr)] string KeyWord);
    }
}
