/*
 * Dual COM interface for an array of step-bend faces and three flags. Member order must stay as
 * declared, because early-bound calls go through vtable slots.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("FA7525DF-5BCA-49F0-85B7-7DC06B4F27CD"), TypeLibType((short) 0x1040)]
    public interface ITDFeatSMStepBend
    {
        /// <summary>
        /// get_ and set_ share DispId 1 as the two halves of one property, carrying ISmartId
        /// elements as IDispatch pointers.
        /// </summary>
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        Array get_stepBendFaces();
        [DispId(1)]
        void set_stepBendFaces([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pVal);
        [DispId(3)]
        void IsAllowanceDer(ref bool allowance_der);
        [DispId(4)]
        void SetAllowanceDer();
        [DispId(6)]
        void IsBendRadiusDer(ref bool rad_der);
        [DispId(7)]
        void SetBendradiusDer();
        /// <summary>
        /// Only this flag's setter takes the new value; the other two flag setters take no
        /// argument.
        /// </summary>
        [DispId(8)]
        void IsConstAngleOn(ref bool anglOn);
        [DispId(9)]
        void SetConstAngleOn([In] bool anglOn);
    }
}
