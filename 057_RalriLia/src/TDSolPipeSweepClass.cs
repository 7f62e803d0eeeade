/*
 * Exposes two thin-state calls of a COM pipe-sweep object: an argument-free SetThinFalse and an
 * IsThin that reports through an out bool.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("1ED48E62-A8FA-11D4-BE22-0050040DAC32"), ComImport, ClassInterface((short) 0)]
    public class TDSolPipeSweepClass : ITDSolPipeSweep, TDSolPipeSweep
    {
        /// <summary>
        /// Here SetThinFalse is DispId 5 and IsThin is 6, the reverse of the order used by the
        /// rotational sweep's two calls.
        /// </summary>
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetThinFalse();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6)]
        public virtual extern void IsThin(out bool thin);
    }
}
