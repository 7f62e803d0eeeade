/*
 * Wraps a native COM component object that implements ITDEntity2 next to its own interfaces. It
 * shares with the curve wrapper the same dispatch IDs for Update, SetMove, Draw and isDeleted.
 * Clone and the smart-id getter use DISPIDs 3 and 5, as in the other wrappers here.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia
{
    [ComImport]
    [Guid("D3442078-C991-11D3-BDD6-00500400405B")]
    [ClassInterface(ClassInterfaceType.None)]
    public class TDComponentClass : ITDComponent, TDComponent, ISmartId, ITDEntity2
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
        [DispId(12)]
        public virtual extern void Update();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(13)]
        public virtual extern void SetMove([In] [MarshalAs(UnmanagedType.Interface)] IMatrix motion);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(14)]
        public virtual extern void Draw();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(24)]
        public virtual extern bool isDeleted();

        /// <summary>
        /// Returns an IMatrix interface pointer, and the absolute flag is forwarded unchanged to
        /// the native object.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(41)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IMatrix GetTransformation([In] bool absolute);

        /// <summary>
        /// bKeepMating defaults to true when a C# caller passes only the filename, and the filename
        /// goes over as a BSTR.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(43)]
        public virtual extern void Replace([In] [MarshalAs(UnmanagedType.BStr)] string filename, [In] bool bKeepMating = true);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(45)]
        public virtual extern void Unlink();
    }
}
