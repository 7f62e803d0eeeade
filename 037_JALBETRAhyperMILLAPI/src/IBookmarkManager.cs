/*
 * Declares a dual COM interface over named libraries and named bookmarks: it lists, creates,
 * renames, removes, activates and recaptures them, and looks up an image file name. Names cross as
 * BSTRs, and the list members return SAFEARRAYs of BSTR converted to string[]. Every member is a
 * direct COM call, and a failing HRESULT surfaces as an exception.
 */
namespace JALBETRA.hyperMILL.API
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("8985C898-BAB1-4CDB-A505-4DE5937CC073"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IBookmarkManager
    {
        /// <summary>
        /// Type is an unsigned 32-bit value and is passed alongside the library name.
        /// </summary>
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall)]
        void Use_Library([In] uint Type, [In, MarshalAs(UnmanagedType.BStr)] string Name);
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_BSTR)]
        string[] GetAllLibraryNames();
        /// <summary>
        /// GetCurrentLibraryName and GetImageName hand their strings back through out BSTR
        /// parameters rather than through return values.
        /// </summary>
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall)]
        void GetCurrentLibraryName([MarshalAs(UnmanagedType.BStr)] out string fileName);
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall)]
        void RemoveLibrary([In, MarshalAs(UnmanagedType.BStr)] string Name);
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_BSTR)]
        string[] GetAllBookmarkNames();
        [DispId(6), MethodImpl(MethodImplOptions.InternalCall)]
        void DeleteAllBookmarks();
        [DispId(7), MethodImpl(MethodImplOptions.InternalCall)]
        void ActivateBookmark([In, MarshalAs(UnmanagedType.BStr)] string Name);
        [DispId(8), MethodImpl(MethodImplOptions.InternalCall)]
        void RecaptureBookmark([In, MarshalAs(UnmanagedType.BStr)] string Name, [In] int withSnapshot);
        /// <summary>
        /// withSnapshot and overWrite are int, not bool, so they cross as 32-bit integers rather
        /// than VARIANT_BOOL. RecaptureBookmark takes the same int withSnapshot.
        /// </summary>
        [DispId(9), MethodImpl(MethodImplOptions.InternalCall)]
        void CreateBookmark([In, MarshalAs(UnmanagedType.BStr)] string Name, [In] int withSnapshot, [In] int overWrite);
        [DispId(10), MethodImpl(MethodImplOptions.InternalCall)]
        void RenameBookmark([In, MarshalAs(UnmanagedType.BStr)] string oldName, [In, MarshalAs(UnmanagedType.BStr)] string newName);
        [DispId(11), MethodImpl(MethodImplOptions.InternalCall)]
        void RemoveBookmark([In, MarshalAs(UnmanagedType.BStr)] string Name);
        [DispId(12), MethodImpl(MethodImplOptions.InternalCall)]
        void GetImageName([MarshalAs(UnmanagedType.BStr)] out string fileName, [In, MarshalAs(UnmanagedType.BStr)] string Name);
    }
}
