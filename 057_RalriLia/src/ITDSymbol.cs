/*
 * Declares the COM interface for a symbol entity, which adds transformation reads, scaling and
 * unlinking to the shared entity calls. It is bound as a dual, dispatchable interface under its
 * GUID.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("180AF691-540A-11D5-8B34-00D0B7548D69"), TypeLibType((short) 0x1040)]
    public interface ITDSymbol : ITDEntity
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        IObject Clone([In, MarshalAs(UnmanagedType.Interface)] Document pDoc);
        /// <summary>
        /// Returns an IDispatch-marshalled object, so callers get a late-bound reference and must
        /// cast it or use dynamic to reach its members.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_SmartId([In] int trick = 0);
        [DispId(12), MethodImpl(MethodImplOptions.InternalCall)]
        void Update();
        [DispId(13), MethodImpl(MethodImplOptions.InternalCall)]
        void SetMove([In, MarshalAs(UnmanagedType.Interface)] IMatrix motion);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(14)]
        void Draw();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x18)]
        bool isDeleted();
        /// <summary>
        /// Returns an IMatrix interface pointer, and the absolute flag is passed straight to the
        /// native call.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x29)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IMatrix GetTransformation([In] bool absolute);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x2c)]
        void SetScale([In] double pVal);
        [DispId(0x2d), MethodImpl(MethodImplOptions.InternalCall)]
        void Unlink();
    }
}
