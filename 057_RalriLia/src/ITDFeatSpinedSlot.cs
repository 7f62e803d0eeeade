/*
 * Dual COM interface with the same member layout as ITDFeatSpinedProt, except that IsThin replaces
 * IsThinOption and ThinSymmetric uses DispId 6 rather than 8.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("1ED48E6D-A8FA-11D4-BE22-0050040DAC32"), TypeLibType((short) 0x1040)]
    public interface ITDFeatSpinedSlot
    {
        /// <summary>
        /// The thickness elements are ILength pointers marshaled as IDispatch, both in the getter's
        /// return value and in the setter's parameter.
        /// </summary>
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))]
        Array get_Thickness();
        [DispId(2)]
        void set_Thickness([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))] ref Array pVal);
        [DispId(3)]
        void SetThinFalse();
        [DispId(4)]
        void IsThin(out bool thin);
        [DispId(5)]
        Array get_curveIndex();
        [DispId(5)]
        void set_curveIndex([In] ref Array pVal);
        [DispId(6)]
        Array get_ThinSymmetric();
        [DispId(6)]
        void set_ThinSymmetric([In] ref Array thinmiddle);
    }
}
