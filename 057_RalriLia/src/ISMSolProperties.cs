/*
 * Declares a COM interface over a set of solid properties. Most flags come back through out
 * parameters, and each setter pairs an enable flag with a data object.
 */
namespace RalriLia
{
    using System;
    using System.Runtime;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("9F7F27E6-553E-4A14-8796-6D2110E3342A"), TypeLibType(TypeLibTypeFlags.FOleAutomation | TypeLibTypeFlags.FDual)]
    [ComImport]
    public interface ISMSolProperties
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(3)]
        void IsNormalsidefaceOn(out bool NormalSideFace);
        /// <summary>
        /// Like the other setters here, this takes the enable flag first and its matching data
        /// object second, and the object crosses as a COM interface pointer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(9)]
        void SetCornerReldata([In] bool cornerrel, [MarshalAs(UnmanagedType.Interface), In] SMCornerRelData pcornerReldata);
        [DispId(10), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetBendRelData([In] bool bendrel, [In, MarshalAs(UnmanagedType.Interface)] SMBendRelData pbendRelData);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(15)]
        void IsCornerRelOn(out bool cornerrelenable);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x10)]
        void IsBendrelOn(out bool bendRelEnable);
        /// <summary>
        /// Unlike the other queries here, this one returns its flag as the call's result instead of
        /// through an out parameter.
        /// </summary>
        [DispId(0x13), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool IsProcessBendEnable();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(0x19)]
        void SetFlangeCornerRelData([In] bool fngcornerrelenab, [In, MarshalAs(UnmanagedType.Interface)] SMFlangeCornerRelData pFlangeCornerRelData);
    }
}
