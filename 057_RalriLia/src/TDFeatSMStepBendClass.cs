/*
 * Binds a native COM step-bend feature to .NET, and every extern call is forwarded to the COM
 * object, so no logic runs in managed code. The face list is read and written as one property, and
 * the derivation flags are queried and set through Is/Set pairs.
 */
namespace RalriLia {
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ClassInterface(ClassInterfaceType.None)]
    [Guid("F31E8C72-47AE-45DC-A2F7-8A97840AA64F")]
    [ComImport]
    public class TDFeatSMStepBendClass : ITDFeatSMStepBend, TDFeatSMStepBend {
        
        // Methods
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern Array get_stepBendFaces();
        /// <summary>
        /// The flag comes back through a ref bool, so the caller must assign the variable before
        /// the call, and the value is marshalled both in and out.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern void IsAllowanceDer(ref bool allowance_der);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(6)]
        public virtual extern void IsBendRadiusDer(ref bool rad_der);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(8)]
        public virtual extern void IsConstAngleOn(ref bool anglOn);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        public virtual extern void SetAllowanceDer();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(9)]
        public virtual extern void SetConstAngleOn(bool anglOn);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(7)]
        public virtual extern void SetBendradiusDer();
        /// <summary>
        /// This setter shares DispId 1 with get_stepBendFaces, so the two form one COM property.
        /// [In] keeps the array from being copied back to the caller.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern void set_stepBendFaces([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pVal);
    }
}
