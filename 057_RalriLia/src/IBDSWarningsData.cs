/*
 * Exposes read-only warning details from a native COM object, extending IWarningsData with a
 * location point, an extra-info value and a BDS_WARNING type code.
 */
namespace RalriLia
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("271DD40C-3BFF-42A8-A34C-0CD2C9933D11"), TypeLibType((short) 0x1040)]
    public interface IBDSWarningsData : IWarningsData
    {
        [DispId(1)]
        IPoint Location { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        /// <summary>
        /// UnmanagedType.Struct on an object return marshals a VARIANT, so the managed type of
        /// MoreInfo depends on what the native side stores.
        /// </summary>
        [DispId(2)]
        object MoreInfo { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)] [return: MarshalAs(UnmanagedType.Struct)] get; }
        [DispId(10)]
        BDS_WARNING WarningType { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(10)] get; }
    }
}
