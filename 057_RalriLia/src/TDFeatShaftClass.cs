/*
 * Wraps a native shaft feature object whose Set methods take two faces, one face, a length or
 * nothing. IsNormal reads a flag back, and every call is forwarded to COM.
 */
namespace RalriLia {
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("1ED48E7C-A8FA-11D4-BE22-0050040DAC32")]
    [ComImport]
    [ClassInterface(ClassInterfaceType.None)]
    public class TDFeatShaftClass : ITDFeatShaft, TDFeatShaft {
        
        // Methods
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(11)]
        public virtual extern void SetFromTo([In, MarshalAs(UnmanagedType.Interface)] ISmartId pFromFace, [In, MarshalAs(UnmanagedType.Interface)] ISmartId pToFace);
        /// <summary>
        /// The height is passed as an ILength interface pointer, not as a plain number.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(12)]
        public virtual extern void SetBlind([In, MarshalAs(UnmanagedType.Interface)] ILength pHeight);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(13)]
        public virtual extern void SetUpToFace([In, MarshalAs(UnmanagedType.Interface)] ISmartId pToFace);
        /// <summary>
        /// Because the parameter is out bool, the caller may pass an unassigned variable, and the
        /// COM side fills it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(15)]
        public virtual extern void IsNormal(out bool norm);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(14)]
        public virtual extern void SetUntilNext();
        /// <summary>
        /// This only sets the flag to true, because this class has no call that clears it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(16)]
        public virtual extern void SetNormalTrue();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(17)]
        public virtual extern void SetThruNext();
    }
}
