/*
 * Dual COM interface for a standard hole. It covers a hole type with optional from and to faces,
 * thread settings, shape details and placement, plus a read-only diameter id.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("412D6A75-9A3D-4F31-BD65-91204BACB4A1"), TypeLibType((short) 0x1040)]
    public interface ITDFeatStandardHole
    {
        /// <summary>
        /// Both faces default to null, so C# callers may pass only the type and the native side
        /// then receives null interface pointers.
        /// </summary>
        [DispId(6)]
        void SetHoleType([In] TD_FEATURE_TYPE dtyp, [In, MarshalAs(UnmanagedType.Interface)] ISmartId pFromFace = null, [In, MarshalAs(UnmanagedType.Interface)] ISmartId pToFace = null);
        [DispId(7)]
        void GetHoleType(out TD_FEATURE_TYPE dtyp, [MarshalAs(UnmanagedType.Interface)] out ISmartId pFromFace, [MarshalAs(UnmanagedType.Interface)] out ISmartId pToFace);
        [DispId(13)]
        void SetThreadedType([In] TD_THREAD_EXTENSION extType, [In, MarshalAs(UnmanagedType.Interface)] ILength thDepth, [In] TD_HAND_TYPE hand);
        /// <summary>
        /// Unlike ITDFeatShapedHole, the shape type here is TD_HOLE_STDTYPE, and no getter for
        /// these details is declared.
        /// </summary>
        [DispId(14)]
        void SetShapedHoleShapeDetails([In] TD_HOLE_STDTYPE hstyp, [In] ref Array names, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))] ref Array values);
        [DispId(15)]
        void SetShapedHoleCenterAndDirection([In, MarshalAs(UnmanagedType.Interface)] ISmartId pSurf, [In, MarshalAs(UnmanagedType.Interface)] IPoint pPt, [In, MarshalAs(UnmanagedType.Interface)] IVector pDirection);
        [DispId(0x10)]
        void GetStandardDiameter([MarshalAs(UnmanagedType.Interface)] out ISmartId pDiam);
    }
}
