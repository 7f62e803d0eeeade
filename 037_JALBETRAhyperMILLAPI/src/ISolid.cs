/*
 * Gives .NET code access to a solid body held by the host through a COM dual interface. It covers
 * identity, colour, layer, visibility, matrix transform, erase and clone, plus solid-only queries
 * for closedness, shells, faces and volume. No member has a managed body: each call goes through
 * the runtime callable wrapper, by vtable slot or, when late-bound, by its DispId.
 */
namespace JALBETRA.hyperMILL.API
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// A ComImport interface does not take its base's vtable slots in .NET, so the ICadEntity
    /// members are declared again here in the server's order. Reordering any member shifts every
    /// later slot.
    /// </summary>
    [ComImport, TypeLibType((System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)), Guid("FF38DFE0-FD2E-478D-A2E6-98D01CC1C093")]
    public interface ISolid : ICadEntity
    {
        [DispId(1)]
        int IsATypeOf { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)] get; }
        [DispId(2)]
        string DisplayId { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(3)]
        string Name { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(3)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(4)]
        void GetColour(out double r, out double g, out double b);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(5)]
        void SetColour([In] double r, [In] double g, [In] double b);
        [DispId(6)]
        string Layer { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(7)]
        void SetLayer([In, MarshalAs(UnmanagedType.BStr)] string Name);
        [DispId(8)]
        bool Visibility { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(8)] get; }
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(9)]
        void SetVisibility([In] bool show_hide);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(10)]
        void Transform([In, MarshalAs(UnmanagedType.LPArray, SizeConst=0x10)] double[] matrix);
        [DispId(11), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Erase();
        /// <summary>
        /// The clone is typed only as ICadEntity. Casting it to ISolid performs a QueryInterface
        /// and throws InvalidCastException if the object does not support that interface.
        /// </summary>
        [DispId(12)]
        ICadEntity Clone { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(12)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(13)]
        bool IsValid { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(13)] get; }
        /// <summary>
        /// The DispIds jump from 13 to 20 here. Late-bound IDispatch calls use these numbers, not
        /// declaration position.
        /// </summary>
        [DispId(20)]
        bool IsClosed { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(20)] get; }
        [DispId(0x15)]
        bool IsMultiShelled { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x15)] get; }
        /// <summary>
        /// The SAFEARRAY of IDispatch pointers is marshalled into a managed IFace array.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x16)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)]
        IFace[] GetAllFaces();
        [DispId(0x17)]
        double Volume { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x17)] get; }
    }
}
