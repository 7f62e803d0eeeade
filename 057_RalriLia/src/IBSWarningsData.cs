/*
 * Has the same shape as IBDSWarningsData under its own GUID, exposing a location, extra info and a
 * BS_WARNING type code read-only.
 */
namespace RalriLia
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("FAD265AC-9F9B-4E61-9D5C-E5DC103DB6E9"), TypeLibType((short) 0x1040)]
    public interface IBSWarningsData : IWarningsData
    {
        [DispId(1)]
        IPoint Location { [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [DispId(2)]
        object MoreInfo { [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.Struct)] get; }
        /// <summary>
        /// DispId 10 leaves a gap after MoreInfo at 2, and it must match the native type library or
        /// late-bound reads fail.
        /// </summary>
        [DispId(10)]
        BS_WARNING WarningType { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(10)] get; }
    }
}
