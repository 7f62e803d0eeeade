/*
 * Declares a read-only COM interface that extends IWarningsData with a location, an
 * extra-information value and a warning kind.
 */
namespace RalriLia
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [TypeLibType(0x1040), Guid("F10D4B7D-E2A5-4B45-82D4-6916B0826985"), ComImport]
    public interface IASCWarningsData : IWarningsData
    {
        [DispId(1)]
        IPoint Location { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// Struct marshalling returns a VARIANT, so the managed type of the result depends on what
        /// the server puts in it.
        /// </summary>
        [DispId(2)]
        object MoreInfo { [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Struct)] get; }
        [DispId(10)]
        ASC_WARNING WarningType { [MethodImpl(MethodImplOptions.InternalCall)] get; }
    }
}
