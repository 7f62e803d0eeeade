/*
 * Declares a COM dual interface through which managed code reads a file-handling plugin's
 * extension, description, ProgID and options and asks it to open, save or import a given path. The
 * runtime binds each call by its DispId and marshals strings as BSTRs.
 */
using System;
using System.Runtime.InteropServices;

namespace RalriLia
{
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [Guid("BAE8A3E0-21E6-4520-863C-009174620189")]
    public interface IFileManagerPlugin
    {
        [DispId(1)]
        string FileExtension { [return: MarshalAs(UnmanagedType.BStr)] get; }

        [DispId(2)]
        string Description { [return: MarshalAs(UnmanagedType.BStr)] get; }

        [DispId(3)]
        bool OptionsEnable { get; }

        /// <summary>
        /// Options is returned as a raw IDispatch object, so callers cast it or late-bind to use
        /// it.
        /// </summary>
        [DispId(4)]
        object Options { [return: MarshalAs(UnmanagedType.IDispatch)] get; }

        [DispId(5)]
        int Action { get; }

        [DispId(6)]
        void Open([In, MarshalAs(UnmanagedType.BStr)] string pVal);

        [DispId(7)]
        void Save([In, MarshalAs(UnmanagedType.BStr)] string pVal);

        [DispId(8)]
        void Import([In, MarshalAs(UnmanagedType.BStr)] string pVal);

        [DispId(9)]
        string ProgID { [return: MarshalAs(UnmanagedType.BStr)] get; }
    }
}
