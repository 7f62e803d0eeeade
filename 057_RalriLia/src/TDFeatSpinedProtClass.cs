/*
 * Exposes the native spined protrusion feature as three array properties: curve index, ILength
 * thickness and thin-symmetric. Each property's getter and setter share one DispId. The thin flag
 * is read by IsThinOption and cleared by SetThinFalse.
 */
namespace RalriLia {
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ClassInterface(ClassInterfaceType.None)]
    [Guid("1ED48E76-A8FA-11D4-BE22-0050040DAC32")]
    [ComImport]
    public class TDFeatSpinedProtClass : ITDFeatSpinedProt, TDFeatSpinedProt {
        
        // Methods
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        public virtual extern Array get_curveIndex();
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern Array get_Thickness();
        /// <summary>
        /// ThinSymmetric uses DispId 8 here but 6 on TDFeatSpinedSlotClass, so late-bound callers
        /// must use each class's own ids.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(8)]
        public virtual extern Array get_ThinSymmetric();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        public virtual extern void IsThinOption(out bool thin);
        /// <summary>
        /// This class can only clear the thin flag, because no call here sets it to true.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern void SetThinFalse();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        public virtual extern void set_curveIndex([In] ref Array pVal);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern void set_Thickness([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))] ref Array pVal);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(8)]
        public virtual extern void set_ThinSymmetric([In] ref Array thinmiddle);
    }
}
