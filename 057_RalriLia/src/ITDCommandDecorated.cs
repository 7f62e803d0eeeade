/*
 * Declares a COM interface with three parameterless methods and five getter-only properties
 * describing a command: a profile-closing mode, grid and more-options flags, an OK/Cancel/Apply
 * value and a parameter area name.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.CustomMarshalers;

    [ComImport, Guid("9eab1475-fe77-11d4-9601-00d0b7291b16"), TypeLibType((short) 0x1040)]
    public interface ITDCommandDecorated
    {
        /// <summary>
        /// InternalInitData, OnMoreOptions and OnLessOptions take and return nothing, so any effect
        /// they have is on the native object's own state.
        /// </summary>
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void InternalInitData();
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void OnMoreOptions();
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void OnLessOptions();
        [DispId(4)]
        TD_CLOSEPROFILEMODE CloseProfileMode { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(4)] get; }
        [DispId(5)]
        bool GridEnabled { [DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        [DispId(6)]
        bool MoreOptionsEnabled { [DispId(6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
        /// <summary>
        /// This is returned as a plain int rather than a bool, so it can carry more than two
        /// states.
        /// </summary>
        [DispId(7)]
        int OkCancelApplyEnabled { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(7)] get; }
        /// <summary>
        /// The name crosses as a BSTR.
        /// </summary>
        [DispId(8)]
        string ParamAreaName { [return: MarshalAs(UnmanagedType.BStr)] [DispId(8), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] get; }
    }
}
