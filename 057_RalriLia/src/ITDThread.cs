/*
 * Declares a COM interface that exposes thread settings as five array-valued properties:
 * designation, invert side, hand type, standard type and depth. Each is a get_/set_ pair that
 * shares one DispId, so late-bound clients see one property per DispId.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("1345B96F-19F6-4358-A101-D57840A4588A"), TypeLibType((short) 0x1040)]
    public interface ITDThread
    {
        [SpecialName, DispId(7), MethodImpl(MethodImplOptions.InternalCall)]
        Array get_AllDesignation();
        /// <summary>
        /// Setters take the array by ref but marked [In], so it is marshalled toward the callee
        /// only.
        /// </summary>
        [DispId(7), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        void set_AllDesignation([In] ref Array pVal);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(8), SpecialName]
        Array get_AllInvertSide();
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall), DispId(8)]
        void set_AllInvertSide([In] ref Array pVal);
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(9)]
        Array get_AllHandType();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(9), SpecialName]
        void set_AllHandType([In] ref Array pVal);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(10), SpecialName]
        Array get_AllStandardType();
        [SpecialName, DispId(10), MethodImpl(MethodImplOptions.InternalCall)]
        void set_AllStandardType([In] ref Array pVal);
        /// <summary>
        /// Depth is the only property with explicit SAFEARRAY marshalling, with VT_DISPATCH
        /// elements and ILength as the user-defined subtype. The setter declares the same
        /// marshalling, so both directions use one element type.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), SpecialName, DispId(11)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))]
        Array get_AllDepth();
        [DispId(11), SpecialName, MethodImpl(MethodImplOptions.InternalCall)]
        void set_AllDepth([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))] ref Array pVal);
    }
}
