/*
 * Wraps a native section object over COM and carries the entity members shared with TDProfileClass
 * under the same DispIds, without any profile or constraint members.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia {
    [Guid("D3442090-C991-11D3-BDD6-00500400405B"), ClassInterface(ClassInterfaceType.None)]
    [ComImport]
    public class TDSectionClass : ITDSection, TDSection, ISmartId, ITDEntity2 {

        /// <summary>
        /// Clone takes the target Document and returns an IObject, not a TDSection, so callers cast
        /// the result.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IObject Clone([In, MarshalAs(UnmanagedType.Interface)] Document pDoc);

        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object get_SmartId([In] int trick = 0);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(12)]
        public virtual extern void Update();

        /// <summary>
        /// motion is only marshaled inward, as an IMatrix interface pointer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(13)]
        public virtual extern void SetMove([In, MarshalAs(UnmanagedType.Interface)] IMatrix motion);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(14)]
        public virtual extern void Draw();

        /// <summary>
        /// isDeleted returns its answer directly, marshaled as a COM VARIANT_BOOL by default.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(24)]
        public virtual extern bool isDeleted();
    }
}
