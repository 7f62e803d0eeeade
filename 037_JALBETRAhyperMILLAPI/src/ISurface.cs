/*
 * Gives .NET access to a surface entity of the host through a COM dual interface that carries only
 * the ICadEntity members. These are type code, display id, name, colour, layer, visibility,
 * transform, erase, clone and validity. Every call goes through the runtime callable wrapper, by
 * vtable slot or by the DispId on the member.
 */
namespace JALBETRA.hyperMILL.API
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// The ICadEntity members are repeated because a ComImport interface does not take its base's
    /// vtable slots in .NET. Their order must match the server's vtable, so moving one shifts every
    /// later slot.
    /// </summary>
    [ComImport, Guid("44D5EE15-6CCB-48A0-85A1-D2A335E27A72"), TypeLibType((System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable))]
    public interface ISurface : ICadEntity
    {
        [DispId(1)]
        int IsATypeOf { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)] get; }
        [DispId(2)]
        string DisplayId { [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(3)]
        string Name { [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        /// <summary>
        /// Colour is returned as three doubles through out parameters, mirrored by the three inputs
        /// of SetColour.
        /// </summary>
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void GetColour(out double r, out double g, out double b);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(5)]
        void SetColour([In] double r, [In] double g, [In] double b);
        [DispId(6)]
        string Layer { [DispId(6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(7)]
        void SetLayer([In, MarshalAs(UnmanagedType.BStr)] string Name);
        [DispId(8)]
        bool Visibility { [DispId(8), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(9)]
        void SetVisibility([In] bool show_hide);
        /// <summary>
        /// The matrix is marshalled as a fixed array of 16 (0x10) doubles.
        /// </summary>
        [DispId(10), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Transform([In, MarshalAs(UnmanagedType.LPArray, SizeConst=0x10)] double[] matrix);
        [DispId(11), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Erase();
        /// <summary>
        /// Casting the returned ICadEntity to ISurface performs a QueryInterface and throws
        /// InvalidCastException if the object does not support it.
        /// </summary>
        [DispId(12)]
        ICadEntity Clone { [DispId(12), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(13)]
        bool IsValid { [DispId(13), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
    }
}
