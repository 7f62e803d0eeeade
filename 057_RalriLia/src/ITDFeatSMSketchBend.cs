/*
 * Declares a dual COM interface whose members query and set flags on a native object. Each Is...
 * query returns a bool through an out parameter, and each argument-free Set...Der call acts on
 * state the object holds. Two setters pass an enable flag together with relief data. Declaration
 * order fixes the early-bound slots, and DispIds fix the late-bound calls.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, TypeLibType((short) 0x1040), Guid("1C845F21-3AF9-11D5-A9FC-00105A6E42BC")]
    public interface ITDFeatSMSketchBend
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        void IsBendRadiusDer(out bool derrive_rad);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        void SetBendradiusDer();
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall)]
        void IsBendRelDer(out bool bendrel_der);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        void IsBendrelOn(out bool bendRelEnable);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        void SetBendRelDer();
        /// <summary>
        /// Both arguments go in only, and the relief data is passed as a COM interface pointer.
        /// </summary>
        [DispId(9), MethodImpl(MethodImplOptions.InternalCall)]
        void SetBendRelData([In] bool bendRelEnable, [MarshalAs(UnmanagedType.Interface), In] SMBendRelData pbendRelData);
        [DispId(11), MethodImpl(MethodImplOptions.InternalCall)]
        void SetCornerReldata([In] bool corenerrelenable, [In, MarshalAs(UnmanagedType.Interface)] SMCornerRelData pcornerReldata);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(12)]
        void IsCornerRelDer(out bool cornerrel_der);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(13)]
        void IsCornerRelOn(out bool cornerrelenable);
        [DispId(14), MethodImpl(MethodImplOptions.InternalCall)]
        void SetCornerRelDer();
        [DispId(0x10), MethodImpl(MethodImplOptions.InternalCall)]
        void IsAllowanceDer(out bool allowance_der);
        [DispId(0x11), MethodImpl(MethodImplOptions.InternalCall)]
        void SetAllowanceDer();
        /// <summary>
        /// The DispId jumps from 0x11 to 0x17 and then to 0x19. These ids are fixed by the native
        /// type and must stay as declared.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x17)]
        void IsThresholdRadiusDer(out bool derrive_thresholdrad);
        [DispId(0x19), MethodImpl(MethodImplOptions.InternalCall)]
        void SetThresholdRadiusDer();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x1a)]
        void IsBendAlignTypeDer(out bool aligntype_der);
        [DispId(0x1b), MethodImpl(MethodImplOptions.InternalCall)]
        void SetBendAlignTypeDer();
    }
}
