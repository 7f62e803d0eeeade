/*
 * Sets up a native standard hole feature. The hole type is a TD_FEATURE_TYPE with optional from
 * and to face ids. The shape is a TD_HOLE_STDTYPE with name and ILength value arrays. Threading is
 * an extension enum, a depth and a hand enum. Only the diameter and the hole type can be read
 * back.
 */
namespace RalriLia {
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("61A4CAC3-33A0-49D0-A695-D349863D1DDF")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport]
    public class TDFeatStandardHoleClass : ITDFeatStandardHole, TDFeatStandardHole {
        
        // Methods
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(16)]
        public virtual extern void GetStandardDiameter([MarshalAs(UnmanagedType.Interface)] out ISmartId pDiam);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(7)]
        public virtual extern void GetHoleType(out TD_FEATURE_TYPE dtyp, [MarshalAs(UnmanagedType.Interface)] out ISmartId pFromFace, [MarshalAs(UnmanagedType.Interface)] out ISmartId pToFace);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(15)]
        public virtual extern void SetShapedHoleCenterAndDirection([In, MarshalAs(UnmanagedType.Interface)] ISmartId pSurf, [In, MarshalAs(UnmanagedType.Interface)] IPoint pPt, [In, MarshalAs(UnmanagedType.Interface)] IVector pDirection);
        /// <summary>
        /// This has the same name as the shaped-hole call, but it takes a TD_HOLE_STDTYPE rather
        /// than a TD_HOLE_SHAPEDTYPE.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(14)]
        public virtual extern void SetShapedHoleShapeDetails([In] TD_HOLE_STDTYPE hstyp, [In] ref Array names, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))] ref Array values);
        /// <summary>
        /// Both face ids default to null, so callers may pass the type alone, and a null goes to
        /// COM as a null interface pointer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(6)]
        public virtual extern void SetHoleType([In] TD_FEATURE_TYPE dtyp, [In, MarshalAs(UnmanagedType.Interface)] ISmartId pFromFace = null, [In, MarshalAs(UnmanagedType.Interface)] ISmartId pToFace = null);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(13)]
        public virtual extern void SetThreadedType([In] TD_THREAD_EXTENSION extType, [In, MarshalAs(UnmanagedType.Interface)] ILength thDepth, [In] TD_HAND_TYPE hand);
    }
}
