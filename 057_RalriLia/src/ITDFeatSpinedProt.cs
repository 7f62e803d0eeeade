/*
 * Dual COM interface for thickness, a thin option and two further arrays. Thickness is typed as
 * ILength dispatch pointers, while the curve-index and thin-symmetric arrays declare no element
 * type.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("1ED48E75-A8FA-11D4-BE22-0050040DAC32"), TypeLibType((short) 0x1040)]
    public interface ITDFeatSpinedProt
    {
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))]
        Array get_Thickness();
        [DispId(2)]
        void set_Thickness([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))] ref Array pVal);
        [DispId(3)]
        void SetThinFalse();
        [DispId(4)]
        void IsThinOption(out bool thin);
        [DispId(5)]
        Array get_curveIndex();
        /// <summary>
        /// The untyped arrays are passed by ref but marked In, so changes made by the callee are
        /// not copied back.
        /// </summary>
        [DispId(5)]
        void set_curveIndex([In] ref Array pVal);
        [DispId(8)]
        Array get_ThinSymmetric();
        [DispId(8)]
        void set_ThinSymmetric([In] ref Array thinmiddle);
    }
}
