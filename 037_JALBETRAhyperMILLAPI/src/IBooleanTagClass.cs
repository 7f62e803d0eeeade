/*
 * Declares a dual COM interface extending ITagClass. Its settings (keyword, visibility,
 * description and a default value) are read through get-only properties and written through
 * separate Set methods. The default value is an int, the same type IBooleanTag uses for Bool and
 * SetBool.
 */
namespace JALBETRA.hyperMILL.API
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("8024D571-BD4F-45C1-90A3-5EA8721CBB87"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IBooleanTagClass : ITagClass
    {
        [DispId(1)]
        string KeyWord { [DispId(1), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }

        [DispId(2), MethodImpl(MethodImplOptions.InternalCall)]
        void SetKeyword([In, MarshalAs(UnmanagedType.BStr)] string KeyWord);

        [DispId(3)]
        bool Visibility { [DispId(3), MethodImpl(MethodImplOptions.InternalCall)] get; }

        [DispId(4), MethodImpl(MethodImplOptions.InternalCall)]
        void SetVisibility([In] bool Visibility);

        [DispId(5)]
        int IsATypeOf { [DispId(5), MethodImpl(MethodImplOptions.InternalCall)] get; }

        [DispId(6)]
        string description { [DispId(6), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }

        /// <summary>
        /// The parameter is named KeyWord as declared; only its position and type reach the COM
        /// call.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        void SetDescription([In, MarshalAs(UnmanagedType.BStr)] string KeyWord);

        /// <summary>
        /// DispIds jump from 7 to 10 here. These ids must match the COM type library for late-bound
        /// callers, so they cannot be renumbered to run consecutively.
        /// </summary>
        [DispId(10)]
        int DefaultValue { [MethodImpl(MethodImplOptions.InternalCall), DispId(10)] get; }

        [DispId(11), MethodImpl(MethodImplOptions.InternalCall)]
        void SetDefaultValue([In] int value);
    }
}
