namespace RalriLia {
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System;

    
    /// <summary>
    /// Public Member(s) for Surface Creator
    ///</summary>
    [TypeLibType(((short)(4160)))]
    [Guid("7833DB56-6393-11D4-9349-0000F87597DF")]
    [ComImport()]
    public interface ISurfaceCreator {

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddLoftRuled ([ in ] IDispatch primaryCrv0 ,[ in ] IDispatch primaryCrv1 ,[ in ] VARIANT_BOOL reversePrimary1 ,[ in ] VARIANT_BOOL associativeFlag ,[ in ] TD_CURVE_CLEAN_MODE iCurveCleanMode ,[ in ] TD_REPARAM_MODE iReparamMode ,[ in ] TD_GP_MODE iGPmode ,[ out , retval ] IDispatch** ppVal);
        ///</summary>
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSurface AddLoftRuled([MarshalAs(UnmanagedType.Interface)] [In()] ISmartId primaryCrv0, [MarshalAs(UnmanagedType.Interface)] [In()] ISmartId primaryCrv1, [In()] bool reversePrimary1, [In()] bool associativeFlag, [In()] TD_CURVE_CLEAN_MODE iCurveCleanMode, [In()] TD_REPARAM_MODE iReparamMode, [In()] TD_GP_MODE iGPmode);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddLoftProportional ([ in ] SAFEARRAY(IDispatch)* primaryCrv ,[ in ] SAFEARRAY(VARIANT_BOOL)* reversePrimary ,[ in ] SAFEARRAY(IDispatch)* secondaryCrv ,[ in ] SAFEARRAY(VARIANT_BOOL)* reverseSecondary ,[ in ] SAFEARRAY(long)* edgecrossing ,[ in ] VARIANT_BOOL associativeFlag ,[ in ] TD_LOFT_PROP_ORIENTATION orient ,[ in ] IDispatch* orientPar ,[ in ] SAFEARRAY(double)* weights ,[ in ] double rescalefactor ,[ in ] TD_CURVE_CLEAN_MODE iCurveCleanMode ,[ in ] TD_REPARAM_MODE iReparamMode ,[ in ] TD_GP_MODE iGPmode ,[ out , retval ] IDispatch** ppVal);
        ///</summary>
        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSurface AddLoftProportional([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] [In()] ref System.Array primaryCrv, [In()] ref System.Array reversePrimary, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] [In()] ref System.Array secondaryCrv, [In()] ref System.Array reverseSecondary, [In()] ref System.Array edgecrossing, [In()] bool associativeFlag, [In()] TD_LOFT_PROP_ORIENTATION orient, [MarshalAs(UnmanagedType.Interface)] [In()] ISmartId orientPar, [In()] ref System.Array weights, [In()] double rescalefactor, [In()] TD_CURVE_CLEAN_MODE iCurveCleanMode, [In()] TD_REPARAM_MODE iReparamMode, [In()] TD_GP_MODE iGPmode);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddLoftConnect ([ in ] SAFEARRAY(IDispatch)* primaryCrv ,[ in ] SAFEARRAY(VARIANT_BOOL)* reversePrimary ,[ in ] VARIANT_BOOL associativeFlag ,[ in ] SAFEARRAY(ldouble)* weights ,[ in ] VARIANT_BOOL usecenter ,[ in ] ldouble bulgefactor ,[ in ] SAFEARRAY(ldouble)* pCenter ,[ in ] TD_CURVE_CLEAN_MODE iCurveCleanMode ,[ in ] TD_REPARAM_MODE iReparamMode ,[ in ] TD_GP_MODE iGPmode ,[ out , retval ] IDispatch** ppVal);
        ///</summary>
        [DispId(3)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSurface AddLoftConnect([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] [In()] ref System.Array primaryCrv, [In()] ref System.Array reversePrimary, [In()] bool associativeFlag, [In()] ref System.Array weights, [In()] bool usecenter, [In()] double bulgefactor, [In()] ref System.Array pCenter, [In()] TD_CURVE_CLEAN_MODE iCurveCleanMode, [In()] TD_REPARAM_MODE iReparamMode, [In()] TD_GP_MODE iGPmode);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddLoftStretched ([ in ] SAFEARRAY(IDispatch)* primaryCrv ,[ in ] SAFEARRAY(VARIANT_BOOL)* reversePrimary ,[ in ] SAFEARRAY(long)* edgecrossing ,[ in ] VARIANT_BOOL associativeFlag ,[ in ] TD_CURVE_CLEAN_MODE iCurveCleanMode ,[ in ] TD_REPARAM_MODE iReparamMode ,[ in ] TD_GP_MODE iGPmode ,[ out , retval ] IDispatch** ppVal);
        ///</summary>
        [DispId(4)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSurface AddLoftStretched([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] [In()] ref System.Array primaryCrv, [In()] ref System.Array reversePrimary, [In()] ref System.Array edgecrossing, [In()] bool associativeFlag, [In()] TD_CURVE_CLEAN_MODE iCurveCleanMode, [In()] TD_REPARAM_MODE iReparamMode, [In()] TD_GP_MODE iGPmode);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddLoftUCurve ([ in ] SAFEARRAY(IDispatch)* primaryCrv ,[ in ] SAFEARRAY(VARIANT_BOOL)* reversePrimary ,[ in ] IDispatch* secondaryCrv0 ,[ in ] VARIANT_BOOL reverseSecondary0 ,[ in ] IDispatch* secondaryCrv1 ,[ in ] VARIANT_BOOL reverseSecondary1 ,[ in ] SAFEARRAY(long)* edgecrossing ,[ in ] VARIANT_BOOL associativeFlag ,[ in ] VARIANT_BOOL perptoplane ,[ in ] SAFEARRAY(ldouble)* planenormal ,[ in ] VARIANT_BOOL interpprimaries ,[ in ] VARIANT_BOOL interpsecondaries ,[ in ] TD_CURVE_CLEAN_MODE iCurveCleanMode ,[ in ] TD_REPARAM_MODE iReparamMode ,[ in ] TD_GP_MODE iGPmode ,[ out , retval ] IDispatch** ppVal);
        ///</summary>
        [DispId(5)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSurface AddLoftUCurve([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] [In()] ref System.Array primaryCrv, [In()] ref System.Array reversePrimary, [MarshalAs(UnmanagedType.Interface)] [In()] ISmartId secondaryCrv0, [In()] bool reverseSecondary0, [MarshalAs(UnmanagedType.Interface)] [In()] ISmartId secondaryCrv1, [In()] bool reverseSecondary1, [In()] ref System.Array edgecrossing, [In()] bool associativeFlag, [In()] bool perptoplane, [In()] ref System.Array planenormal, [In()] bool interpprimaries, [In()] bool interpsecondaries, [In()] TD_CURVE_CLEAN_MODE iCurveCleanMode, [In()] TD_REPARAM_MODE iReparamMode, [In()] TD_GP_MODE iGPmode);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddLoftUVCurve ([ in ] SAFEARRAY(IDispatch)* primaryCrv ,[ in ] SAFEARRAY(VARIANT_BOOL)* reversePrimary ,[ in ] SAFEARRAY(IDispatch)* secondaryCrv ,[ in ] SAFEARRAY(VARIANT_BOOL)* reverseSecondary ,[ in ] SAFEARRAY(long)* edgecrossing ,[ in ] VARIANT_BOOL associativeFlag ,[ in ] TD_CURVE_CLEAN_MODE iCurveCleanMode ,[ in ] TD_REPARAM_MODE iReparamMode ,[ in ] TD_GP_MODE iGPmode ,[ out , retval ] IDispatch** ppVal);
        ///</summary>
        [DispId(6)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSurface AddLoftUVCurve([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] [In()] ref System.Array primaryCrv, [In()] ref System.Array reversePrimary, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] [In()] ref System.Array secondaryCrv, [In()] ref System.Array reverseSecondary, [In()] ref System.Array edgecrossing, [In()] bool associativeFlag, [In()] TD_CURVE_CLEAN_MODE iCurveCleanMode, [In()] TD_REPARAM_MODE iReparamMode, [In()] TD_GP_MODE iGPmode);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddBoundedPlane ([ in ] SAFEARRAY(IDispatch)* pBoundIds ,[ in ] VARIANT_BOOL reverseNormal ,[ in ] VARIANT_BOOL associativeFlag ,[ out , retval ] IDispatch** ppVal);
        ///</summary>
        [DispId(7)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSurface AddBoundedPlane([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] [In()] ref System.Array pBoundIds, [In()] bool reverseNormal, [In()] bool associativeFlag);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddLoftBezierProportional ([ in ] SAFEARRAY(IDispatch)* pCvs ,[ in ] SAFEARRAY(long)* edgecrossing ,[ in ] VARIANT_BOOL associativeFlag ,[ in ] TD_CURVE_CLEAN_MODE iCurveCleanMode ,[ in ] TD_REPARAM_MODE iReparamMode ,[ in ] TD_GP_MODE iGPmode ,[ out , retval ] IDispatch** ppVal);
        ///</summary>
        [DispId(8)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSurface AddLoftBezierProportional([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] [In()] ref System.Array pCvs, [In()] ref System.Array edgecrossing, [In()] bool associativeFlag, [In()] TD_CURVE_CLEAN_MODE iCurveCleanMode, [In()] TD_REPARAM_MODE iReparamMode, [In()] TD_GP_MODE iGPmode);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddCapping ([ in ] ICappingHelper* pVal ,[ out , retval ] SAFEARRAY(IDispatch)* ppVal);
        ///</summary>
        [DispId(10)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        System.Array AddCapping([MarshalAs(UnmanagedType.Interface)] [In()] CappingHelper pVal);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddNurbs ([ in ] long nDegV ,[ in ] long nDegU ,[ in ] long nPV ,[ in ] long nPU ,[ in ] SAFEARRAY(IDispatch)* pPoles ,[ in ] SAFEARRAY(double)* pKnotsV ,[ in ] SAFEARRAY(double)* pKnotsU ,[ in ] SAFEARRAY(double)* pWeights ,[ out , retval ] IDispatch** ppVal);
        ///</summary>
        [DispId(11)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSrfNurbs AddNurbs([In()] int nDegV, [In()] int nDegU, [In()] int nPV, [In()] int nPU, [In()] ref System.Array pPoles, [In()] ref System.Array pKnotsV, [In()] ref System.Array pKnotsU, [In()] ref System.Array pWeights);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddPlane ([ in ] IPoint* pPoint ,[ in ] IVector* pUDir ,[ in ] IVector* pVDir ,[ in ] ldouble widthU ,[ in ] ldouble widthV ,[ out , retval ] IDispatch** ppVal);
        ///</summary>
        [DispId(12)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSrfPlane AddPlane([MarshalAs(UnmanagedType.Interface)] [In()] IPoint pPoint, [MarshalAs(UnmanagedType.Interface)] [In()] IVector pUDir, [MarshalAs(UnmanagedType.Interface)] [In()] IVector pVDir, [In()] double widthU, [In()] double widthV);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddCylinder ([ in ] IPoint* pCent ,[ in ] IVector* pV1 ,[ in ] IVector* pV2 ,[ in ] ldouble dRadius ,[ in ] ldouble dHeight ,[ in ] ldouble ang1 ,[ in ] ldouble ang2 ,[ out , retval ] IDispatch** ppVal);
        ///</summary>
        [DispId(13)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSrfCylinder AddCylinder([MarshalAs(UnmanagedType.Interface)] [In()] IPoint pCent, [MarshalAs(UnmanagedType.Interface)] [In()] IVector pV1, [MarshalAs(UnmanagedType.Interface)] [In()] IVector pV2, [In()] double dRadius, [In()] double dHeight, [In()] double ang1, [In()] double ang2);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddTabCyl ([ in ] TDCurve* pBase ,[ in ] ldouble Start ,[ in ] ldouble End ,[ in ] IVector* pDir ,[ out , retval ] IDispatch** ppVal);
        ///</summary>
        [DispId(14)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSrfTabCyl AddTabCyl([MarshalAs(UnmanagedType.Interface)] [In()] TDCurve pBase, [In()] double Start, [In()] double End, [MarshalAs(UnmanagedType.Interface)] [In()] IVector pDir);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddRevolution ([ in ] TDCurve* pBase ,[ in ] IPoint* pOrig ,[ in ] IVector* pAxis ,[ in ] ldouble ang1 ,[ in ] ldouble ang2 ,[ out , retval ] IDispatch** ppVal);
        ///</summary>
        [DispId(15)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSurface AddRevolution([MarshalAs(UnmanagedType.Interface)] [In()] TDCurve pBase, [MarshalAs(UnmanagedType.Interface)] [In()] IPoint pOrig, [MarshalAs(UnmanagedType.Interface)] [In()] IVector pAxis, [In()] double ang1, [In()] double ang2);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddOffset ([ in ] TDSurface* pBase ,[ in ] ldouble offs ,[ out , retval ] IDispatch** ppVal);
        ///</summary>
        [DispId(16)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSurface AddOffset([MarshalAs(UnmanagedType.Interface)] [In()] TDSurface pBase, [In()] double offs);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddSpline ([ in ] long nptv ,[ in ] long nptu ,[ in ] SAFEARRAY(IDispatch)* pPoints ,[ out , retval ] IDispatch** ppVal);
        ///</summary>
        [DispId(17)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSrfNurbs AddSpline([In()] int nptv, [In()] int nptu, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IPoint))] [In()] ref System.Array pPoints);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddBlendingShapes ([ in ] IBlendingShapesHelper* pVal ,[ out , retval ] SAFEARRAY(IDispatch)* ppVal);
        ///</summary>
        [DispId(19)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        System.Array AddBlendingShapes([MarshalAs(UnmanagedType.Interface)] [In()] BlendingShapesHelper pVal);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddOffsetSurfaces ([ in ] SAFEARRAY(IDispatch)* pSurfaces ,[ in ] ILength* pOffset ,[ in ] OffsetSurfacesModes pmode ,[ in ] IVector* pDir ,[ in ] VARIANT_BOOL associativeFlag ,[ out , retval ] SAFEARRAY(IDispatch)* ppVal);
        ///</summary>
        [DispId(20)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        System.Array AddOffsetSurfaces([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] [In()] ref System.Array pSurfaces, [MarshalAs(UnmanagedType.Interface)] [In()] ILength pOffset, [In()] TD_OFFSET_SURFACES_MODE pmode, [MarshalAs(UnmanagedType.Interface)] [In()] IVector pDir, [In()] bool associativeFlag);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddRecapping ([ in ] IRecappingHelper* pVal ,[ out , retval ] SAFEARRAY(IDispatch)* ppVal);
        ///</summary>
        [DispId(22)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        System.Array AddRecapping([MarshalAs(UnmanagedType.Interface)] [In()] RecappingHelper pVal);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddBiDrivenSweep ([ in ] IBiDrivenSweepHelper* pVal ,[ out , retval ] SAFEARRAY(IDispatch)* ppVal);
        ///</summary>
        [DispId(24)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        System.Array AddBiDrivenSweep([MarshalAs(UnmanagedType.Interface)] [In()] BiDrivenSweepHelper pVal);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddFillet3Tg ([ in ] ISmartId* pSurfA ,[ in ] VARIANT_BOOL bInvertA ,[ in ] ISmartId* pSurfB ,[ in ] VARIANT_BOOL bInvertB ,[ in ] ISmartId* pSurfC ,[ in ] VARIANT_BOOL bInvertC ,[ in ] FilletExtension iExtType ,[ out , retval ] SAFEARRAY(IDispatch)* ppVal);
        ///</summary>
        [DispId(25)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        System.Array AddFillet3Tg([MarshalAs(UnmanagedType.Interface)] [In()] ISmartId pSurfA, [In()] bool bInvertA, [MarshalAs(UnmanagedType.Interface)] [In()] ISmartId pSurfB, [In()] bool bInvertB, [MarshalAs(UnmanagedType.Interface)] [In()] ISmartId pSurfC, [In()] bool bInvertC, [In()] TD_FILLET_EXTENSION iExtType);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddCone ([ in ] IPoint* pt ,[ in ] TD_PRIMITIVE_CENTER eTypePt ,[ in ] ldouble dRadius ,[ in ] ldouble dHeight ,[ in ] TD_CONE_DEFINITION eTruncate ,[ in ] IVector* pX ,[ in , optional ] IVector* pY ,[ in , optional ] ldouble dValueTrunc ,[ out , retval ] SAFEARRAY(IDispatch)* ppVal);
        ///</summary>
        [DispId(26)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        System.Array AddCone([MarshalAs(UnmanagedType.Interface)] [In()] IPoint pt, [In()] TD_PRIMITIVE_CENTER eTypePt, [In()] double dRadius, [In()] double dHeight, [In()] TD_CONE_DEFINITION eTruncate, [MarshalAs(UnmanagedType.Interface)] [In()] IVector pX, [MarshalAs(UnmanagedType.Interface)] [In()] IVector pY=null, [In()] double dValueTrunc=0);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddCylinder2 ([ in ] IPoint* pt ,[ in ] TD_PRIMITIVE_CENTER eTypePt ,[ in ] ldouble dRadius ,[ in ] ldouble dHeight ,[ in ] IVector* pX ,[ in , optional ] IVector* pY ,[ out , retval ] SAFEARRAY(IDispatch)* ppVal);
        ///</summary>
        [DispId(27)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        System.Array AddCylinder2([MarshalAs(UnmanagedType.Interface)] [In()] IPoint pt, [In()] TD_PRIMITIVE_CENTER eTypePt, [In()] double dRadius, [In()] double dHeight, [MarshalAs(UnmanagedType.Interface)] [In()] IVector pX, [MarshalAs(UnmanagedType.Interface)] [In()] IVector pY=null);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddCube ([ in ] IPoint* pt ,[ in ] TD_PRIMITIVE_CENTER eTypePt ,[ in ] ldouble dEdgeLength ,[ in ] IVector* pX ,[ in , optional ] IVector* pY ,[ out , retval ] SAFEARRAY(IDispatch)* ppVal);
        ///</summary>
        [DispId(28)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        System.Array AddCube([MarshalAs(UnmanagedType.Interface)] [In()] IPoint pt, [In()] TD_PRIMITIVE_CENTER eTypePt, [In()] double dEdgeLength, [MarshalAs(UnmanagedType.Interface)] [In()] IVector pX, [MarshalAs(UnmanagedType.Interface)] [In()] IVector pY=null);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddSphere ([ in ] IPoint* pt ,[ in ] ldouble dRadius ,[ out , retval ] IDispatch** ppVal);
        ///</summary>
        [DispId(29)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSurface AddSphere([MarshalAs(UnmanagedType.Interface)] [In()] IPoint pt, [In()] double dRadius);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddParallelPiped ([ in ] IPoint* pt ,[ in ] TD_PRIMITIVE_CENTER eTypePt ,[ in ] ldouble dHeight ,[ in ] ldouble dDepth ,[ in ] ldouble dWidth ,[ in ] IVector* pX ,[ in , optional ] IVector* pY ,[ out , retval ] SAFEARRAY(IDispatch)* ppVal);
        ///</summary>
        [DispId(30)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        System.Array AddParallelPiped([MarshalAs(UnmanagedType.Interface)] [In()] IPoint pt, [In()] TD_PRIMITIVE_CENTER eTypePt, [In()] double dHeight, [In()] double dDepth, [In()] double dWidth, [MarshalAs(UnmanagedType.Interface)] [In()] IVector pX, [MarshalAs(UnmanagedType.Interface)] [In()] IVector pY=null);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddPrism ([ in ] IPoint* pt ,[ in ] TD_PRIMITIVE_CENTER eTypePt ,[ in ] ldouble dEdgeNumber ,[ in ] ldouble dHeight ,[ in ] ldouble dEdgeLength ,[ in ] IVector* pX ,[ in , optional ] IVector* pY ,[ out , retval ] SAFEARRAY(IDispatch)* ppVal);
        ///</summary>
        [DispId(31)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        System.Array AddPrism([MarshalAs(UnmanagedType.Interface)] [In()] IPoint pt, [In()] TD_PRIMITIVE_CENTER eTypePt, [In()] double dEdgeNumber, [In()] double dHeight, [In()] double dEdgeLength, [MarshalAs(UnmanagedType.Interface)] [In()] IVector pX, [MarshalAs(UnmanagedType.Interface)] [In()] IVector pY=null);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddPyramid ([ in ] IPoint* pt ,[ in ] TD_PRIMITIVE_CENTER eTypePt ,[ in ] ldouble dEdgeNumber ,[ in ] ldouble dHeight ,[ in ] ldouble dEdgeLength ,[ in ] IVector* pX ,[ in , optional ] IVector* pY ,[ out , retval ] SAFEARRAY(IDispatch)* ppVal);
        ///</summary>
        [DispId(32)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        System.Array AddPyramid([MarshalAs(UnmanagedType.Interface)] [In()] IPoint pt, [In()] TD_PRIMITIVE_CENTER eTypePt, [In()] double dEdgeNumber, [In()] double dHeight, [In()] double dEdgeLength, [MarshalAs(UnmanagedType.Interface)] [In()] IVector pX, [MarshalAs(UnmanagedType.Interface)] [In()] IVector pY=null);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddTorus ([ in ] IPoint* pt ,[ in ] ldouble dRadius ,[ in ] ldouble dInnerRadius ,[ in ] IVector* pX ,[ in , optional ] IVector* pY ,[ out , retval ] IDispatch** ppVal);
        ///</summary>
        [DispId(33)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSurface AddTorus([MarshalAs(UnmanagedType.Interface)] [In()] IPoint pt, [In()] double dRadius, [In()] double dInnerRadius, [MarshalAs(UnmanagedType.Interface)] [In()] IVector pX, [MarshalAs(UnmanagedType.Interface)] [In()] IVector pY=null);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddSolidByPoints ([ in ] SAFEARRAY(IDispatch)* pGrp1 ,[ in ] SAFEARRAY(IDispatch)* pGrp2 ,[ out , retval ] SAFEARRAY(IDispatch)* ppVal);
        ///</summary>
        [DispId(34)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        System.Array AddSolidByPoints([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IPoint))] [In()] ref System.Array pGrp1, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IPoint))] [In()] ref System.Array pGrp2);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT AddHelix ([ in ] SAFEARRAY(IDispatch)* pCurves ,[ in ] IPoint* pOriginAxis ,[ in ] IVector* pAxis ,[ in ] ldouble dHeight ,[ in ] ldouble dPitch ,[ in ] ldouble dTaperAngle ,[ in ] TD_ROTATION eRotation ,[ in ] TD_HELIXLAW ePitchLaw ,[ in ] ldouble dEndPitch ,[ in ] TD_HELIXLAW eRadiusLaw ,[ in ] ldouble dEndRadius ,[ in ] ldouble dStartAngle ,[ in ] ldouble dEndAngle ,[ in ] TD_HELIX_ENDCAP eAddEndCap ,[ in ] VARIANT_BOOL bAddAxis ,[ in ] VARIANT_BOOL bAssociativeFlag ,[ out , retval ] SAFEARRAY(IDispatch)* ppVal);
        ///</summary>
        [DispId(35)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        System.Array AddHelix([In()] ref System.Array pCurves, [MarshalAs(UnmanagedType.Interface)] [In()] IPoint pOriginAxis, [MarshalAs(UnmanagedType.Interface)] [In()] IVector pAxis, [In()] double dHeight, [In()] double dPitch, [In()] double dTaperAngle, [In()] TD_ROTATION eRotation, [In()] TD_HELIXLAW ePitchLaw, [In()] double dEndPitch, [In()] TD_HELIXLAW eRadiusLaw, [In()] double dEndRadius, [In()] double dStartAngle, [In()] double dEndAngle, [In()] TD_HELIX_ENDCAP eAddEndCap, [In()] bool bAddAxis, [In()] bool bAssociativeFlag);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT ExplodeSolidGlobal ([ in ] ISmartId* pSolid ,[ in ] TD_MODE_COLOR eColor ,[ in ] TD_MODE_LAYER eLayer ,[ in , optional ] ILayer* pNewVal ,[ out , retval ] SAFEARRAY(IDispatch)* ppVal);
        ///</summary>
        [DispId(36)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        System.Array ExplodeSolidGlobal([MarshalAs(UnmanagedType.Interface)] [In()] ISmartId pSolid, [In()] TD_MODE_COLOR eColor, [In()] TD_MODE_LAYER eLayer, [MarshalAs(UnmanagedType.Interface)] [In()] Layer pNewVal=null);

        /// <summary>
        /// C# Method Declaration
        /// HRESULT ExplodeSolidLocal ([ in ] SAFEARRAY(IDispatch)* pFaces ,[ in ] TD_MODE_COLOR eColor ,[ in ] VARIANT_BOOL bAssociativeFlag ,[ out ] ISmartId** pSolid ,[ out , retval ] SAFEARRAY(IDispatch)* ppVal);
        ///</summary>
        [DispId(37)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        System.Array ExplodeSolidLocal([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] [In()] ref System.Array pFaces, [In()] TD_MODE_COLOR eColor, [In()] bool bAssociativeFlag, [MarshalAs(UnmanagedType.Interface)] out ISmartId pSolid);
    }
}
