/*
 * Exposes DriveCurves as a property get/put pair on DispId 2. Both directions marshal a SAFEARRAY
 * of ISmartId dispatch pointers. The put side passes the array by ref, so the native side gets a
 * pointer to it.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("F40619CD-7F25-4157-9285-53042AC50B11"), ComImport, TypeLibType((short) 0x1040)]
    public interface ITDFeatLipSlot
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        Array get_DriveCurves();
        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void set_DriveCurves([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId)), In] ref Array pCurves);
    }
}
