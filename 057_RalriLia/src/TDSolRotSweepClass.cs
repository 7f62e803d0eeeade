/*
 * Exposes the same pair of thin-state calls for a COM rotational-sweep object, forwarded by the
 * runtime to the object with this class id.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ClassInterface((short) 0), Guid("1ED48E5E-A8FA-11D4-BE22-0050040DAC32"), ComImport]
    public class TDSolRotSweepClass : ITDSolRotSweep, TDSolRotSweep
    {
        /// <summary>
        /// IsThin is DispId 5 and SetThinFalse is 7. Late-bound callers depend on these numbers
        /// matching the COM type.
        /// </summary>
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void IsThin(out bool thin);
        [DispId(7), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetThinFalse();
    }
}
