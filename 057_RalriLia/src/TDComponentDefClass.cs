/*
 * Wraps a native COM component-definition object covering load state, file paths, edit status and
 * modification flags. Every call is forwarded to the native object, and the managed side has no
 * fields to cache results.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia
{
    [ComImport]
    [Guid("D344207A-C991-11D3-BDD6-00500400405B")]
    [ClassInterface(ClassInterfaceType.None)]
    public class TDComponentDefClass : ITDComponentDef, TDComponentDef, ISmartId
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IObject Clone([In] [MarshalAs(UnmanagedType.Interface)] Document pDoc);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object get_SmartId([In] int trick = 0);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(10)]
        public virtual extern void Unload();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(11)]
        public virtual extern void Reload();

        /// <summary>
        /// Both flags come back through out parameters in one call, so callers read them as a pair
        /// rather than through two getters.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(12)]
        public virtual extern void GetLoadedAndVar(out bool pLoaded, out bool pVar);

        /// <summary>
        /// Although named like a property accessor, it takes a bool argument, so callers invoke it
        /// as a method. The path returns as a BSTR converted to a .NET string.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(13)]
        [return: MarshalAs(UnmanagedType.BStr)]
        public virtual extern string get_CompFilePath([In] bool alwaysAbsolute);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(15)]
        public virtual extern void SetCurrent();

        /// <summary>
        /// Hidden in the type library. Unlike its neighbours, its bool parameter has no [In]
        /// attribute, though it is still passed by value.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [DispId(16)]
        public virtual extern void SetEditStatus(bool active);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(22)]
        public virtual extern void SetActiveLightComp([In] [MarshalAs(UnmanagedType.BStr)] string val, [In] bool recursive);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(26)]
        public virtual extern void MakeXRef([In] [MarshalAs(UnmanagedType.BStr)] string bFileName);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(28)]
        public virtual extern void SetPathName([In] [MarshalAs(UnmanagedType.BStr)] string pPath);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(29)]
        public virtual extern void SetModified();
    }
}
