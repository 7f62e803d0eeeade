/*
 * Exposes flag queries and setters of a COM linear-sweep object. IsThin and IsNormal report
 * through out bools, while SetThinFalse and SetNormal take no arguments.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("1ED48E5C-A8FA-11D4-BE22-0050040DAC32"), ClassInterface((short) 0)]
    public class TDSolLinSweepClass : ITDSolLinSweep, TDSolLinSweep
    {
        /// <summary>
        /// The DispIds 6, 7, 10 and 11 are not contiguous. They must match the COM type's own
        /// numbering, since late-bound callers dispatch by them.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6)]
        public virtual extern void IsThin(out bool thin);
        [DispId(7), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetThinFalse();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(10)]
        public virtual extern void IsNormal(out bool Normal);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(11)]
        public virtual extern void SetNormal();
    }
}
