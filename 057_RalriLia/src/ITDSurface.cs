/*
 * Declares the COM surface interface that managed code calls on a geometry object: setting and
 * reading its UV domain, evaluating points and derivatives, trimming by UV loops, testing
 * planarity, projecting points and querying curvature. It is imported (ComImport) under its fixed
 * GUID. Its TypeLibType flags 0x1040 mark it dual and dispatchable, so each call goes either
 * through the vtable in declaration order or through IDispatch by its DispId.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, TypeLibType((short) 0x1040), Guid("D3442094-C991-11D3-BDD6-00500400405B")]
    public interface ITDSurface : ITDGeomEntity
    {
        /// <summary>
        /// Declaration order fixes the vtable slots, so moving, adding or removing a member shifts
        /// every later slot and sends calls to the wrong native method.
        /// </summary>
        [DispId(3)]
        IObject Clone([In, MarshalAs(UnmanagedType.Interface)] Document pDoc);
        [SpecialName, DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_SmartId([In] int trick = 0);
        [DispId(12)]
        void Update();
        [DispId(13)]
        void SetMove([In, MarshalAs(UnmanagedType.Interface)] IMatrix motion);
        [DispId(14)]
        void Draw();
        [DispId(0x18)]
        bool isDeleted();
        [DispId(50)]
        void SetDomain([In] double u0, [In] double u1, [In] double v0, [In] double v1);
        /// <summary>
        /// Returns the bounds through out parameters in the same u0, u1, v0, v1 order that
        /// SetDomain takes them.
        /// </summary>
        [DispId(0x33)]
        void GetDomain(out double u0, out double u1, out double v0, out double v1);
        [DispId(0x34)]
        void Evaluate([In] double upar, [In] double vpar, [Optional, DefaultParameterValue(null), MarshalAs(UnmanagedType.Interface)] out IPoint pPt, [Optional, DefaultParameterValue(null), MarshalAs(UnmanagedType.Interface)] out IVector pUTan, [Optional, DefaultParameterValue(null), MarshalAs(UnmanagedType.Interface)] out IVector pVTan, [Optional, DefaultParameterValue(null), MarshalAs(UnmanagedType.Interface)] out IVector pNormal);
        [DispId(0x36)]
        void ConvertToNurbs([In] CONVTONURBS_MODE mode, [In] bool bKeepOriginalDomain, [In, MarshalAs(UnmanagedType.IDispatch)] object pData, [MarshalAs(UnmanagedType.IDispatch)] out object pFeedback);
        [DispId(0x37)]
        void GetLoops(out Array pNCvperLoop, out Array pLoopCvs);
        [DispId(0x38)]
        void TrimUV([In] ref Array pCvs);
        [DispId(0x39)]
        bool IsPlanar([MarshalAs(UnmanagedType.Interface)] out IPoint pPoint, [MarshalAs(UnmanagedType.Interface)] out IVector pVect);
        /// <summary>
        /// dGuessPointu and dGuessPointv are not optional and are always marshalled, so callers
        /// pass values even when bGuess is false.
        /// </summary>
        [DispId(0x3a)]
        void NormProject([In, MarshalAs(UnmanagedType.Interface)] IPoint pPoint, [In] bool onlyInside, [In] bool bGuess, [In] double dGuessPointu, [In] double dGuessPointv, [MarshalAs(UnmanagedType.Interface)] out IPoint pProjectedPoint, out double dProjPointu, out double dProjPointv);
        [DispId(0x3e)]
        void Untrim();
        [DispId(0x3f)]
        void GetCurvature([In] double u, [In] double v, out double pCMax, [MarshalAs(UnmanagedType.Interface)] out IVector pVMax, out double pCMin, [MarshalAs(UnmanagedType.Interface)] out IVector pVMin, out double pCGauss, out double pUCurv, out double pVCurv);
    }
}
