/*
 * Declares a second COM interface, with its own GUID, that repeats every member of
 * ITDCommandDecorated at the same DispIds 1 to 8 and adds two getters at 9 and 10. It does not
 * inherit from the first, so a caller holding one must cast the COM object to the other, and that
 * cast succeeds only if the object implements it.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.CustomMarshalers;

    [TypeLibType((short) 0x1040), Guid("84746440-0424-11d6-966f-00d0b7291b16"), ComImport]
    public interface ITDCommandDecorated2
    {
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void InternalInitData();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        void OnMoreOptions();
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void OnLessOptions();
        [DispId(4)]
        TD_CLOSEPROFILEMODE CloseProfileMode { [DispId(4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        [DispId(5)]
        bool GridEnabled { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(5)] get; }
        [DispId(6)]
        bool MoreOptionsEnabled { [DispId(6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        [DispId(7)]
        int OkCancelApplyEnabled { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(7)] get; }
        [DispId(8)]
        string ParamAreaName { [return: MarshalAs(UnmanagedType.BStr)] [DispId(8), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        /// <summary>
        /// ImplicitTermination is a getter-only flag placed after the eight shared members, so it
        /// takes DispId 9 and the next vtable slot.
        /// </summary>
        [DispId(9)]
        bool ImplicitTermination { [DispId(9), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        /// <summary>
        /// DocumentType is returned as a plain int, and its values are defined on the native side.
        /// </summary>
        [DispId(10)]
        int DocumentType { [DispId(10), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
    }
}
