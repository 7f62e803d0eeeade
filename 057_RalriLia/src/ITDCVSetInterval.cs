/*
 * Declares a COM interface holding the inputs of a TDCV set-interval operation: a curve array, a
 * pair of doubles t0 and t1, and two items of defining data. Values are read through out
 * parameters and written back with the matching Set method.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.CustomMarshalers;

    [Guid("9bb6d994-8f9b-4586-a5a0-a6579013bc86"), TypeLibType((short) 0x1040), ComImport]
    public interface ITDCVSetInterval
    {
        /// <summary>
        /// Shares DispId 1 with set_Curves, forming one dispatch property; elements are dispatch
        /// pointers typed as ISmartId.
        /// </summary>
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1), SpecialName]
        Array get_Curves();
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)]
        void set_Curves([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pVal);
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void GetInterval(out double t0, out double t1);
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetInterval([In] double t0, [In] double t1);
        /// <summary>
        /// Both items cross as VARIANTs, so their runtime types are decided by the native object
        /// and callers must test them before casting.
        /// </summary>
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void GetDefiningData([MarshalAs(UnmanagedType.Struct)] out object dat1, [MarshalAs(UnmanagedType.Struct)] out object dat2);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(5)]
        void SetDefiningData([In, MarshalAs(UnmanagedType.Struct)] object dat1, [In, MarshalAs(UnmanagedType.Struct)] object dat2);
    }
}
