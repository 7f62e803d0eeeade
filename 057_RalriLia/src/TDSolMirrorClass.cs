/*
 * Exposes the mirroring planes and base solid of a COM mirror object, plus an argument-free
 * SetBiDirectionalFalse call. Planes travel as IPlane interface pointers and the base solid as
 * ISmartId.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ClassInterface((short) 0), Guid("1ED48E66-A8FA-11D4-BE22-0050040DAC32"), ComImport]
    public class TDSolMirrorClass : ITDSolMirror, TDSolMirror
    {
        /// <summary>
        /// Both planes are returned through out parameters in one call.
        /// </summary>
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void GetMirroringPlanes([MarshalAs(UnmanagedType.Interface)] out IPlane pl1, [MarshalAs(UnmanagedType.Interface)] out IPlane pl2);
        /// <summary>
        /// The second plane defaults to null, so a single-plane call sends a null interface pointer
        /// in its place.
        /// </summary>
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetMirroringPlanes([In, MarshalAs(UnmanagedType.Interface)] IPlane pl1, [MarshalAs(UnmanagedType.Interface), In] IPlane pl2 = null);
        /// <summary>
        /// The base solid comes back through an out parameter rather than a return value.
        /// </summary>
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void GetBaseSolid([MarshalAs(UnmanagedType.Interface)] out ISmartId pBaseSol);
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetBiDirectionalFalse();
    }
}
