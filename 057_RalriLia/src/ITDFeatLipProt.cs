/*
 * Exposes one COM property, DriveCurves, as a get/put pair that shares DispId 2. Values cross as a
 * SAFEARRAY of IDispatch pointers typed as ISmartId. The setter takes the array by ref, so the
 * native method receives a pointer to the array.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("06200945-1CF6-4C75-8E81-DFDEEE12DC05"), TypeLibType((short) 0x1040)]
    [ComImport]
    public interface ITDFeatLipProt
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        Array get_DriveCurves();
        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void set_DriveCurves([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId)), In] ref Array pCurves);
    }
}
