/*
 * Declares the COM interface that opens, saves, exports and closes documents. Most calls take an
 * IBaseDocument, such as one returned by OpenDocument, and pass it back as an interface pointer.
 * As with the document interface, member order fixes the vtable and the DispIds serve late
 * binding.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace JALBETRA.hyperMILL.API
{
    [Guid("7AD5EF73-EBE4-4266-A432-9A16E4EAA057")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [ComImport]

    public interface IBaseDocumentManager
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]

        void SaveDocument([In][MarshalAs(UnmanagedType.Interface)] IBaseDocument pBaseDocument);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]

        void SaveAsDocument([In][MarshalAs(UnmanagedType.BStr)] string path, [In][MarshalAs(UnmanagedType.Interface)] IBaseDocument pBaseDocument);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]

        [return: MarshalAs(UnmanagedType.Interface)]
        IBaseDocument OpenDocument([In][MarshalAs(UnmanagedType.BStr)] string path);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]

        void CloseDocument([In][MarshalAs(UnmanagedType.Interface)] IBaseDocument pBaseDocument, [In] bool saveChanges);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]

        [return: MarshalAs(UnmanagedType.Interface)]
        IBaseDocFileMerger GetFileMerger();

        /// <summary>
        /// matrix is read as 16 doubles, so the array needs at least that many. Every element of
        /// pCadEnt must be a COM object, since it crosses as a SAFEARRAY of dispatch pointers.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(6)]

        void SaveEntitiesAs([In][MarshalAs(UnmanagedType.BStr)] string fileName, [In][MarshalAs(UnmanagedType.LPArray, SizeConst = 16)] double[] matrix, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH)] ref object[] pCadEnt);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(7)]

        void SaveDocumentAsDoc([In][MarshalAs(UnmanagedType.BStr)] string path, [In][MarshalAs(UnmanagedType.Interface)] IBaseDocument pBaseDocument);
        /// <summary>
        /// width and height pass as plain 32-bit ints, and nothing on the managed side checks their
        /// range.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(8)]

        void SaveAsJpgDocument([In][MarshalAs(UnmanagedType.BStr)] string docName, [In][MarshalAs(UnmanagedType.Interface)] IBaseDocument pBaseDoc, [In] bool visible, [In] bool bWhiteBackground, [In] bool bViewAll, [In] int width, [In] int height);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(9)]

        void SaveAsShopViewerDocument([In][MarshalAs(UnmanagedType.BStr)] string path, [In][MarshalAs(UnmanagedType.Interface)] IBaseDocument pBaseDocument);

        /// <summary>
        /// bSetting crosses as a SAFEARRAY of 32-bit integers that carries its own length, while
        /// sizebool travels as a separate int. Nothing on the managed side ties the two together.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(10)]

        void SaveAsShopViewerDocumentWithParameter([In][MarshalAs(UnmanagedType.BStr)] string path, [In][MarshalAs(UnmanagedType.Interface)] IBaseDocument pBaseDocument, [In] int sizebool, [In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_I4)] int[] bSetting);

        /// <summary>
        /// The bools are positional, so bUseDefaultSize sits where SaveAsJpgDocument has
        /// bWhiteBackground, and calls cannot be copied between the two.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(11)]

        void SaveAsPdfDocument([In][MarshalAs(UnmanagedType.BStr)] string docName, [In][MarshalAs(UnmanagedType.Interface)] IBaseDocument pBaseDoc, [In] bool visible, [In] bool bUseDefaultSize, [In] int width, [In] int height);

    }
}
