/*
 * Declares the COM interface for a symbol definition: unloading and reloading it, reading and
 * setting its file path, making it current, turning it into an external reference and flagging it
 * modified.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("7F9805E8-2C37-11D6-9AB8-000102538866"), TypeLibType((short) 0x1040)]
    public interface ITDSymbolDef : IObject
    {
        [DispId(3)]
        IObject Clone([In, MarshalAs(UnmanagedType.Interface)] Document pDoc);
        [SpecialName, DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_SmartId([In] int trick = 0);
        [DispId(10)]
        void Unload();
        [DispId(11)]
        void Reload();
        /// <summary>
        /// Method form of a property getter (SpecialName), in which alwaysAbsolute is passed as the
        /// property's index argument.
        /// </summary>
        [DispId(13), SpecialName]
        string get_SymbolFilePath([In] bool alwaysAbsolute);
        [DispId(15)]
        void SetCurrent();
        [DispId(0x16)]
        void MakeXRef([In, MarshalAs(UnmanagedType.BStr)] string bFileName);
        [DispId(0x18)]
        void SetPathName([In, MarshalAs(UnmanagedType.BStr)] string pPath);
        [DispId(0x19)]
        void SetModified();
    }
}
