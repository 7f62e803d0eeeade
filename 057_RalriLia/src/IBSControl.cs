/*
 * Describes a native COM control with one numeric parameter and two matching sides. Each side has
 * a length, a direction-type value and a direction vector. Every property can be read and written,
 * and the runtime forwards its accessors to the native object.
 */
namespace RalriLia
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("5B6E75C8-6AB5-40E6-8E1D-D28AFAE09249"), TypeLibType((short) 0x1040)]
    public interface IBSControl
    {
        /// <summary>
        /// The getter and setter share DispId 1, and late-bound property access needs them to stay
        /// the same.
        /// </summary>
        [DispId(1)]
        double Parameter { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)] [param: In] set; }
        /// <summary>
        /// The setter takes an ILength interface pointer in-only. The getter returns one as a COM
        /// interface, so the caller holds a wrapper around a native object.
        /// </summary>
        [DispId(2)]
        ILength LeftLength { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)] [return: MarshalAs(UnmanagedType.Interface)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)] [param: In, MarshalAs(UnmanagedType.Interface)] set; }
        /// <summary>
        /// The direction type and the direction vector are separate properties with their own
        /// DispIds, and nothing here ties one to the other.
        /// </summary>
        [DispId(3)]
        BS_ALIGN_DIR LeftDirectionType { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(3)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [param: In] [DispId(3)] set; }
        [DispId(4)]
        IVector LeftDirection { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(4)] [return: MarshalAs(UnmanagedType.Interface)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(4)] [param: MarshalAs(UnmanagedType.Interface), In] set; }
        /// <summary>
        /// The right side mirrors the left at DispIds 5 to 7, in the same order: length, direction
        /// type, direction vector.
        /// </summary>
        [DispId(5)]
        ILength RightLength { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(5)] [return: MarshalAs(UnmanagedType.Interface)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(5)] [param: In, MarshalAs(UnmanagedType.Interface)] set; }
        [DispId(6)]
        BS_ALIGN_DIR RightDirectionType { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [param: In] [DispId(6)] set; }
        [DispId(7)]
        IVector RightDirection { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(7)] [return: MarshalAs(UnmanagedType.Interface)] get; [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(7)] [param: MarshalAs(UnmanagedType.Interface), In] set; }
    }
}
