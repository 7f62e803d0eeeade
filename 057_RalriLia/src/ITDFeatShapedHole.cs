/*
 * Dual COM interface that places a shaped hole by surface and point, optionally with a direction,
 * and describes its shape as a type plus arrays of names and ILength values. Each getter returns
 * through out parameters what its matching setter takes.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("1ED48E85-A8FA-11D4-BE22-0050040DAC32"), TypeLibType((short) 0x1040)]
    public interface ITDFeatShapedHole
    {
        [DispId(1)]
        void GetShapedHoleCenter([MarshalAs(UnmanagedType.Interface)] out ISmartId pSurf, [MarshalAs(UnmanagedType.Interface)] out IPoint pPt);
        /// <summary>
        /// names carries no declared element type, while values is typed as ILength pointers
        /// marshaled as IDispatch.
        /// </summary>
        [DispId(2)]
        void GetShapedHoleShapeDetails(out TD_HOLE_SHAPEDTYPE hstyp, out Array names, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))] out Array values);
        [DispId(3)]
        void SetShapedHoleCenter([In, MarshalAs(UnmanagedType.Interface)] ISmartId pSurf, [In, MarshalAs(UnmanagedType.Interface)] IPoint pPt);
        /// <summary>
        /// Both arrays are passed by ref but marked In, so the marshaler does not copy callee
        /// changes back into the caller's arrays.
        /// </summary>
        [DispId(4)]
        void SetShapedHoleShapeDetails([In] TD_HOLE_SHAPEDTYPE hstyp, [In] ref Array names, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))] ref Array values);
        [DispId(10)]
        void GetShapedHoleCenterAndDirection([MarshalAs(UnmanagedType.Interface)] out ISmartId pSurf, [MarshalAs(UnmanagedType.Interface)] out IPoint pPt, [MarshalAs(UnmanagedType.Interface)] out IVector pDirection);
        [DispId(11)]
        void SetShapedHoleCenterAndDirection([In, MarshalAs(UnmanagedType.Interface)] ISmartId pSurf, [In, MarshalAs(UnmanagedType.Interface)] IPoint pPt, [In, MarshalAs(UnmanagedType.Interface)] IVector pDirection);
        /// <summary>
        /// TypeLibFunc 0x40 hides this member from type-library browsers. It adds a profile path
        /// string, marshaled as a BSTR, ahead of the same surface, point and direction.
        /// </summary>
        [DispId(12), TypeLibFunc(0x40)]
        void SetShapedHoleProfileCenterAndDirection([In, MarshalAs(UnmanagedType.BStr)] string profilePathName, [In, MarshalAs(UnmanagedType.Interface)] ISmartId pSurf, [In, MarshalAs(UnmanagedType.Interface)] IPoint pPt, [In, MarshalAs(UnmanagedType.Interface)] IVector pDirection);
    }
}
