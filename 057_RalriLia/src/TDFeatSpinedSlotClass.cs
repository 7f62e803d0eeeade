/*
 * Exposes the native spined slot feature with the same three array properties as
 * TDFeatSpinedProtClass: curve index, ILength thickness and thin-symmetric. Each pairs a getter
 * and a setter on one DispId. The thin flag is read by IsThin and cleared by SetThinFalse.
 */
namespace RalriLia {
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ClassInterface(ClassInterfaceType.None)]
    [Guid("1ED48E6E-A8FA-11D4-BE22-0050040DAC32")]
    [ComImport]
    public class TDFeatSpinedSlotClass : ITDFeatSpinedSlot, TDFeatSpinedSlot {
        
        // Methods
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        public virtual extern Array get_curveIndex();
        /// <summary>
        /// Thickness elements are marshalled as ILength dispatch objects, while the curveIndex and
        /// ThinSymmetric arrays carry no declared element type.
        /// </summary>
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern Array get_Thickness();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(6)]
        public virtual extern Array get_ThinSymmetric();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        public virtual extern void IsThin(out bool thin);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern void SetThinFalse();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        public virtual extern void set_curveIndex([In] ref Array pVal);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern void set_Thickness([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))] ref Array pVal);
        /// <summary>
        /// [In] on the ref array means the thin-symmetric values are sent to COM and are not copied
        /// back.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(6)]
        public virtual extern void set_ThinSymmetric([In] ref Array thinmiddle);
    }
}
