/*
 * Reads and writes a native shaped-hole feature. Placement is given as a surface id and a point,
 * optionally with a direction vector. The shape is given as a TD_HOLE_SHAPEDTYPE plus a names
 * array and an ILength values array. Getters return through out parameters, while setters take
 * [In] arguments, so arrays are not copied back.
 */
namespace RalriLia {
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ClassInterface(ClassInterfaceType.None)]
    [Guid("1ED48E86-A8FA-11D4-BE22-0050040DAC32")]
    [ComImport]
    public class TDFeatShapedHoleClass : ITDFeatShapedHole, TDFeatShapedHole {
        
        // Methods
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern void GetShapedHoleCenter([MarshalAs(UnmanagedType.Interface)] out ISmartId pSurf, [MarshalAs(UnmanagedType.Interface)] out IPoint pPt);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(10)]
        public virtual extern void GetShapedHoleCenterAndDirection([MarshalAs(UnmanagedType.Interface)] out ISmartId pSurf, [MarshalAs(UnmanagedType.Interface)] out IPoint pPt, [MarshalAs(UnmanagedType.Interface)] out IVector pDirection);
        /// <summary>
        /// The names array carries no MarshalAs, so its element type follows what the COM side
        /// returns. The values array is pinned to ILength dispatch objects.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern void GetShapedHoleShapeDetails(out TD_HOLE_SHAPEDTYPE hstyp, out Array names, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))] out Array values);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(11)]
        public virtual extern void SetShapedHoleCenterAndDirection([In, MarshalAs(UnmanagedType.Interface)] ISmartId pSurf, [In, MarshalAs(UnmanagedType.Interface)] IPoint pPt, [In, MarshalAs(UnmanagedType.Interface)] IVector pDirection);
        /// <summary>
        /// Flag 0x40 is TypeLibFuncFlags.FHidden, which hides this method in the type library.
        /// Unlike SetShapedHoleCenterAndDirection, it also takes a profile path as a BSTR string.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(12)]
        [TypeLibFunc(0x40)]
        public virtual extern void SetShapedHoleProfileCenterAndDirection([In, MarshalAs(UnmanagedType.BStr)] string profilePathName, [In, MarshalAs(UnmanagedType.Interface)] ISmartId pSurf, [In, MarshalAs(UnmanagedType.Interface)] IPoint pPt, [In, MarshalAs(UnmanagedType.Interface)] IVector pDirection);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern void SetShapedHoleCenter([In, MarshalAs(UnmanagedType.Interface)] ISmartId pSurf, [In, MarshalAs(UnmanagedType.Interface)] IPoint pPt);
        /// <summary>
        /// This takes the same three parts that GetShapedHoleShapeDetails returns, so a read result
        /// can be passed straight back.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        public virtual extern void SetShapedHoleShapeDetails([In] TD_HOLE_SHAPEDTYPE hstyp, [In] ref Array names, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))] ref Array values);
    }
}
