/*
 * Exposes to .NET a COM interface that builds curves, either from points, vectors and numbers
 * (lines, arcs, ellipses, NURBS, splines, parabolas, hyperbolas, conics, helices) or from existing
 * entities by offsetting, joining, intersecting, projecting, sectioning and extracting silhouette,
 * highlight or isophote curves. No managed code runs here: the runtime forwards each call to the
 * native object and marshals points, vectors, lengths, angles and surfaces as interface pointers
 * and collections as arrays. Each method whose name ends in 2 drops the associativity flag of its
 * counterpart and takes a tolerance mode and value instead.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.InteropServices;

    /// <summary>
    /// ComImport means the CLR never implements this interface; the Guid is the IID used to query
    /// the native object, so if it differs from the server's IID, casting a COM object to this type
    /// fails. With no InterfaceType attribute the interface is treated as dual, so early-bound
    /// calls go through vtable slots in declaration order, while DispId values serve late-bound
    /// IDispatch calls. Reordering, inserting or removing members therefore sends calls to the
    /// wrong native method even though everything still compiles.
    /// </summary>
    [ComImport, Guid("CC5958DE-03D3-11D4-BDEA-00500400405B"), TypeLibType((short) 0x1040)]
    public interface ICurveCreator
    {
        /// <summary>
        /// The result comes back as an interface pointer that the runtime wraps in a managed
        /// object; each call creates a new line on the server side from the two points.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(1)]
        TDCvLine AddLine([In, MarshalAs(UnmanagedType.Interface)] IPoint pStart, [In, MarshalAs(UnmanagedType.Interface)] IPoint pEnd);
        /// <summary>
        /// The defaults 0.0 and 360.0 are copied into each calling assembly at compile time, so
        /// changing them here affects only callers that are recompiled. A call that gives only
        /// centre, axes and radius passes startAng = 0.0 and endAng = 360.0.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(2)]
        TDCvArc AddArc([In, MarshalAs(UnmanagedType.Interface)] IPoint pCenter, [In, MarshalAs(UnmanagedType.Interface)] IVector pXDir, [In, MarshalAs(UnmanagedType.Interface)] IVector pYDir, [In] double dRadius, [In] double startAng = 0.0, [In] double endAng = 360.0);
        /// <summary>
        /// The three arrays carry no element subtype here, so this declaration does not fix their
        /// element type or layout. The In attribute on these by-ref arrays limits marshalling to
        /// the call direction, so the caller does not see changes the server makes to them.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(3)]
        TDCvNurbs AddNurbs([In] int deg, [In] ref Array poles, [In] ref Array knots, [In] ref Array weights);
        /// <summary>
        /// The semi-axes are positional: semiaxX comes before semiaxY, in the same order as pXDir
        /// and pYDir. The angle defaults work as in AddArc.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(4)]
        TDCvEllipse AddEllipse([In, MarshalAs(UnmanagedType.Interface)] IPoint pCenter, [In, MarshalAs(UnmanagedType.Interface)] IVector pXDir, [In, MarshalAs(UnmanagedType.Interface)] IVector pYDir, [In] double semiaxX, [In] double semiaxY, [In] double startAng = 0.0, [In] double endAng = 360.0);
        /// <summary>
        /// Returns the general curve type rather than a specific one. Unlike AddChainOffset, the
        /// offset here is a plain double rather than an ILength object.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(5)]
        TDCurve AddOffset([In, MarshalAs(UnmanagedType.Interface)] TDCurve pBase, [In] double dOffset);
        /// <summary>
        /// pts must be a SAFEARRAY whose elements are IDispatch pointers to IPoint objects; a typed
        /// array of another element kind does not match this declaration. Omitting the tangents
        /// passes null interface pointers, and stype selects the end condition.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(6)]
        TDCvNurbs AddSpline([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IPoint))] ref Array pts, [In] TD_SPLINE_ENDTYPE stype, [In, MarshalAs(UnmanagedType.Interface)] IVector pTgStart = null, [In, MarshalAs(UnmanagedType.Interface)] IVector pTgEnd = null);
        /// <summary>
        /// Takes only a curve; unlike AddUVLine and AddUVNurbs it has no surface argument.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(7)]
        TDCurve AddCvFromUV([In, MarshalAs(UnmanagedType.Interface)] TDCurve pCv);
        /// <summary>
        /// constV and par together pick which curve is taken on pSurf.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(8)]
        TDCurve AddIsoparametric([In, MarshalAs(UnmanagedType.Interface)] TDSurface pSurf, [In] bool constV, [In] double par);
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(9)]
        TDCurve AddUVLine([In, MarshalAs(UnmanagedType.Interface)] TDSurface pSurf, [In, MarshalAs(UnmanagedType.Interface)] IPoint pPt1, [In, MarshalAs(UnmanagedType.Interface)] IPoint pPt2);
        /// <summary>
        /// Takes the same degree and three by-ref arrays as AddNurbs, with a leading surface
        /// argument.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(10)]
        TDCurve AddUVNurbs([In, MarshalAs(UnmanagedType.Interface)] TDSurface pSurf, [In] int deg, [In] ref Array poles, [In] ref Array knots, [In] ref Array weights);
        /// <summary>
        /// Returns nothing directly: both outputs come back through out arrays filled by the
        /// server. pFailedTransitions is declared as a SAFEARRAY of IPoint dispatch pointers, while
        /// results has no declared element type.
        /// </summary>
        [DispId(11)]
        void AddChainOffset([In] ref Array pCrv, [In, MarshalAs(UnmanagedType.Interface)] ILength pOffset, [In, MarshalAs(UnmanagedType.Interface)] IVector plnNormal, [In] TD_CHAINOFFSET_TYPE eType, [In] int nbCopies, [In] bool associativeFlag, [Out, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IPoint))] out Array pFailedTransitions, out Array results);
        /// <summary>
        /// pCOSFlag, pHQFlag, pKeepSpan and associativeFlag recur in this order across the methods
        /// that follow. Because they are adjacent bools, passing them in the wrong order still
        /// compiles and silently changes the request. Both surface sets are SAFEARRAYs of ISmartId
        /// dispatch pointers.
        /// </summary>
        [DispId(13)]
        Array AddIntersectCurves([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pSurfacesA, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pSurfacesB, [In] bool pCOSFlag, [In] TD_INTERSECT_COS_MODE mode, [In] bool pHQFlag, [In] bool pKeepSpan, [In] bool associativeFlag);
        /// <summary>
        /// pEntities is marshalled as a VARIANT (UnmanagedType.Struct on object), so it can carry
        /// any value a VARIANT can hold, such as a single object or an array. The server decides
        /// which forms it accepts.
        /// </summary>
        [DispId(14)]
        Array AddNormalProjectCurves([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pCurves, [In, MarshalAs(UnmanagedType.Struct)] object pEntities, [In] bool pCOSFlag, [In] bool pHQFlag, [In] bool pKeepSpan, [In] bool associativeFlag);
        /// <summary>
        /// Same as AddNormalProjectCurves, with a direction vector inserted after pEntities.
        /// </summary>
        [DispId(15)]
        Array AddPierceProjectCurves([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pCurves, [In, MarshalAs(UnmanagedType.Struct)] object pEntities, [In, MarshalAs(UnmanagedType.Interface)] IVector pDir, [In] bool pCOSFlag, [In] bool pHQFlag, [In] bool pKeepSpan, [In] bool associativeFlag);
        /// <summary>
        /// Same shape as AddPierceProjectCurves, but takes a point where that method takes a
        /// direction.
        /// </summary>
        [DispId(16)]
        Array AddConicProjectCurves([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pCurves, [In, MarshalAs(UnmanagedType.Struct)] object pEntities, [In, MarshalAs(UnmanagedType.Interface)] IPoint pConicPoint, [In] bool pCOSFlag, [In] bool pHQFlag, [In] bool pKeepSpan, [In] bool associativeFlag);
        /// <summary>
        /// Unlike the projections above, the targets are a typed ISmartId array rather than a
        /// VARIANT. Three reference points follow the direction: curve origin, surface origin and
        /// an extra point.
        /// </summary>
        [DispId(17)]
        Array AddLayingDownProjectCurves([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pCurves, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pSurfaces, [In, MarshalAs(UnmanagedType.Interface)] IVector pDir, [In, MarshalAs(UnmanagedType.Interface)] IPoint pCurveOrig, [In, MarshalAs(UnmanagedType.Interface)] IPoint pSurfaceOrig, [In, MarshalAs(UnmanagedType.Interface)] IPoint pExtraPoint, [In] bool pCOSFlag, [In] bool pHQFlag, [In] bool pKeepSpan, [In] bool associativeFlag);
        /// <summary>
        /// Reference points come in curve/surface pairs: origin, X and Y. Swapping a curve point
        /// with its surface partner compiles without complaint.
        /// </summary>
        [DispId(18)]
        Array AddMappingProjectCurves([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pCurves, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pSurfaces, [In, MarshalAs(UnmanagedType.Interface)] IVector pDir, [In, MarshalAs(UnmanagedType.Interface)] IPoint pCurveOrig, [In, MarshalAs(UnmanagedType.Interface)] IPoint pSurfaceOrig, [In, MarshalAs(UnmanagedType.Interface)] IPoint pCurveX, [In, MarshalAs(UnmanagedType.Interface)] IPoint pSurfaceX, [In, MarshalAs(UnmanagedType.Interface)] IPoint pCurveY, [In, MarshalAs(UnmanagedType.Interface)] IPoint pSurfaceY, [In] bool pCOSFlag, [In] bool pHQFlag, [In] bool pKeepSpan, [In] bool associativeFlag);
        /// <summary>
        /// Results return through two out arrays, one for curves and one for points. pColors and
        /// pLayers are plain ints passed with the flags.
        /// </summary>
        [DispId(19)]
        void ComputeParallelSection([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pEntities, [In] int pNbrSections, [In, MarshalAs(UnmanagedType.Interface)] IPlane pPln, [In, MarshalAs(UnmanagedType.Interface)] ILength pDist, [In] bool pCOSFlag, [In] bool pHQFlag, [In] bool pKeepSpan, [In] bool associativeFlag, [In] int pColors, [In] int pLayers, out Array pResCrvs, out Array pResPnts);
        /// <summary>
        /// Takes an axis, an origin point and an IAngle step where the parallel form takes a plane
        /// and an ILength.
        /// </summary>
        [DispId(20)]
        void ComputeRadialSection([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pEntities, [In] int pNbrSections, [In, MarshalAs(UnmanagedType.Interface)] IAxis pAxis, [In, MarshalAs(UnmanagedType.Interface)] IPoint pOrigPt, [In, MarshalAs(UnmanagedType.Interface)] IAngle pAngleStep, [In] bool pCOSFlag, [In] bool pHQFlag, [In] bool pKeepSpan, [In] bool associativeFlag, [In] int pColors, [In] int pLayers, out Array pResCrvs, out Array pResPnts);
        /// <summary>
        /// pParam1 and pParam2 are read together with pParamType; pCurveList is a second ISmartId
        /// array alongside the entities.
        /// </summary>
        [DispId(21)]
        void ComputeAlongCrvSection([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pEntities, [In] int pNbrSections, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pCurveList, [In] double pParam1, [In] double pParam2, [In] TD_SECTION_CURVE_LAW_TYPE pParamType, [In] bool pCOSFlag, [In] bool pHQFlag, [In] bool pKeepSpan, [In] bool associativeFlag, [In] int pColors, [In] int pLayers, out Array pResCrvs, out Array pResPnts);
        /// <summary>
        /// Compared with AddIntersectCurves, associativeFlag is removed and pModeTol and
        /// pGivenTolerance come before the mode arguments. A converted call changes from (A, B,
        /// cos, mode, hq, keep, assoc) to (A, B, tolType, tol, cos, mode, hq, keep).
        /// </summary>
        [DispId(0x16)]
        Array AddIntersectCurves2([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pSurfacesA, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pSurfacesB, [In] TD_TOL_TYPE pModeTol, [In] double pGivenTolerance, [In] bool pCOSFlag, [In] TD_INTERSECT_COS_MODE mode, [In] bool pHQFlag, [In] bool pKeepSpan);
        /// <summary>
        /// Same as AddNormalProjectCurves, with the tolerance pair inserted after pEntities and
        /// without associativeFlag.
        /// </summary>
        [DispId(0x17)]
        Array AddNormalProjectCurves2([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pCurves, [In, MarshalAs(UnmanagedType.Struct)] object pEntities, [In] TD_TOL_TYPE pModeTol, [In] double pGivenTolerance, [In] bool pCOSFlag, [In] bool pHQFlag, [In] bool pKeepSpan);
        /// <summary>
        /// Same as AddPierceProjectCurves, with the tolerance pair inserted after pDir and without
        /// associativeFlag.
        /// </summary>
        [DispId(0x18)]
        Array AddPierceProjectCurves2([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pCurves, [In, MarshalAs(UnmanagedType.Struct)] object pEntities, [In, MarshalAs(UnmanagedType.Interface)] IVector pDir, [In] TD_TOL_TYPE pModeTol, [In] double pGivenTolerance, [In] bool pCOSFlag, [In] bool pHQFlag, [In] bool pKeepSpan);
        /// <summary>
        /// Same as AddConicProjectCurves, with the tolerance pair inserted after pConicPoint and
        /// without associativeFlag.
        /// </summary>
        [DispId(0x19)]
        Array AddConicProjectCurves2([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pCurves, [In, MarshalAs(UnmanagedType.Struct)] object pEntities, [In, MarshalAs(UnmanagedType.Interface)] IPoint pConicPoint, [In] TD_TOL_TYPE pModeTol, [In] double pGivenTolerance, [In] bool pCOSFlag, [In] bool pHQFlag, [In] bool pKeepSpan);
        /// <summary>
        /// The tolerance pair follows the four geometric arguments; the three trailing bools stay
        /// in their original order.
        /// </summary>
        [DispId(0x1a)]
        Array AddLayingDownProjectCurves2([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pCurves, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pSurfaces, [In, MarshalAs(UnmanagedType.Interface)] IVector pDir, [In, MarshalAs(UnmanagedType.Interface)] IPoint pCurveOrig, [In, MarshalAs(UnmanagedType.Interface)] IPoint pSurfaceOrig, [In, MarshalAs(UnmanagedType.Interface)] IPoint pExtraPoint, [In] TD_TOL_TYPE pModeTol, [In] double pGivenTolerance, [In] bool pCOSFlag, [In] bool pHQFlag, [In] bool pKeepSpan);
        /// <summary>
        /// Keeps all three reference point pairs of AddMappingProjectCurves, then adds the
        /// tolerance pair.
        /// </summary>
        [DispId(0x1b)]
        Array AddMappingProjectCurves2([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pCurves, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pSurfaces, [In, MarshalAs(UnmanagedType.Interface)] IVector pDir, [In, MarshalAs(UnmanagedType.Interface)] IPoint pCurveOrig, [In, MarshalAs(UnmanagedType.Interface)] IPoint pSurfaceOrig, [In, MarshalAs(UnmanagedType.Interface)] IPoint pCurveX, [In, MarshalAs(UnmanagedType.Interface)] IPoint pSurfaceX, [In, MarshalAs(UnmanagedType.Interface)] IPoint pCurveY, [In, MarshalAs(UnmanagedType.Interface)] IPoint pSurfaceY, [In] TD_TOL_TYPE pModeTol, [In] double pGivenTolerance, [In] bool pCOSFlag, [In] bool pHQFlag, [In] bool pKeepSpan);
        /// <summary>
        /// Besides associativeFlag, this form also drops pColors and pLayers, so only the two out
        /// arrays follow pKeepSpan.
        /// </summary>
        [DispId(0x1c)]
        void ComputeParallelSection2([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pEntities, [In] int pNbrSections, [In, MarshalAs(UnmanagedType.Interface)] IPlane pPln, [In, MarshalAs(UnmanagedType.Interface)] ILength pDist, [In] TD_TOL_TYPE pModeTol, [In] double pGivenTolerance, [In] bool pCOSFlag, [In] bool pHQFlag, [In] bool pKeepSpan, out Array pResCrvs, out Array pResPnts);
        /// <summary>
        /// Axis, origin and angle step work as in ComputeRadialSection, followed by the tolerance
        /// pair in place of colour, layer and associativity arguments.
        /// </summary>
        [DispId(0x1d)]
        void ComputeRadialSection2([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pEntities, [In] int pNbrSections, [In, MarshalAs(UnmanagedType.Interface)] IAxis pAxis, [In, MarshalAs(UnmanagedType.Interface)] IPoint pOrigPt, [In, MarshalAs(UnmanagedType.Interface)] IAngle pAngleStep, [In] TD_TOL_TYPE pModeTol, [In] double pGivenTolerance, [In] bool pCOSFlag, [In] bool pHQFlag, [In] bool pKeepSpan, out Array pResCrvs, out Array pResPnts);
        /// <summary>
        /// The curve law arguments keep their position; the tolerance pair is inserted between
        /// pParamType and the flags.
        /// </summary>
        [DispId(0x1e)]
        void ComputeAlongCrvSection2([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pEntities, [In] int pNbrSections, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pCurveList, [In] double pParam1, [In] double pParam2, [In] TD_SECTION_CURVE_LAW_TYPE pParamType, [In] TD_TOL_TYPE pModeTol, [In] double pGivenTolerance, [In] bool pCOSFlag, [In] bool pHQFlag, [In] bool pKeepSpan, out Array pResCrvs, out Array pResPnts);
        /// <summary>
        /// pDraftAngle and pDraftAngleValue travel as a pair, as do pBoundaries and pBoundColor.
        /// The surfaces are a SAFEARRAY of ISmartId dispatch pointers.
        /// </summary>
        [DispId(0x1f)]
        Array ComputeParallelSilhouetteCrv([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pSurfaces, [In, MarshalAs(UnmanagedType.Interface)] IVector pDir, [In] bool pDraftAngle, [In] double pDraftAngleValue, [In] bool pProjOnPlane, [In] TD_BOUND_TYPE pBoundaries, [In] int pBoundColor, [In] bool pCOSFlag, [In] bool pHQFlag, [In] bool pKeepSpan, [In] bool associativeFlag);
        /// <summary>
        /// Same parameters as ComputeParallelSilhouetteCrv, except that a point replaces the
        /// direction vector.
        /// </summary>
        [DispId(0x20)]
        Array ComputeSightPointSilhouetteCrv([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pSurfaces, [In, MarshalAs(UnmanagedType.Interface)] IPoint pSightPointdir, [In] bool pDraftAngle, [In] double pDraftAngleValue, [In] bool pProjOnPlane, [In] TD_BOUND_TYPE pBoundaries, [In] int pBoundColor, [In] bool pCOSFlag, [In] bool pHQFlag, [In] bool pKeepSpan, [In] bool associativeFlag);
        /// <summary>
        /// Takes a point and two vectors, then an int curve count and a double density; both
        /// vectors share one type, so their order is not checked at compile time.
        /// </summary>
        [DispId(0x21)]
        Array ComputeHighLightsCrv([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pSurfaces, [In, MarshalAs(UnmanagedType.Interface)] IPoint pHighLightsPoint, [In, MarshalAs(UnmanagedType.Interface)] IVector pDir, [In, MarshalAs(UnmanagedType.Interface)] IVector pViewDir, [In] int pCurveNumber, [In] double pDensity, [In] bool pCOSFlag, [In] bool pHQFlag, [In] bool pKeepSpan, [In] bool associativeFlag);
        /// <summary>
        /// Takes only a direction, curve count and density after the surfaces, with no point
        /// argument.
        /// </summary>
        [DispId(0x22)]
        Array ComputeIsophotesCrv([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pSurfaces, [In, MarshalAs(UnmanagedType.Interface)] IVector pDir, [In] int pCurveNumber, [In] double pDensity, [In] bool pCOSFlag, [In] bool pHQFlag, [In] bool pKeepSpan, [In] bool associativeFlag);
        /// <summary>
        /// Drops pBoundColor as well as associativeFlag; the tolerance pair follows pBoundaries.
        /// </summary>
        [DispId(0x23)]
        Array ComputeParallelSilhouetteCrv2([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pSurfaces, [In, MarshalAs(UnmanagedType.Interface)] IVector pDir, [In] bool pDraftAngle, [In] double pDraftAngleValue, [In] bool pProjOnPlane, [In] TD_BOUND_TYPE pBoundaries, [In] TD_TOL_TYPE pModeTol, [In] double pGivenTolerance, [In] bool pCOSFlag, [In] bool pHQFlag, [In] bool pKeepSpan);
        /// <summary>
        /// Matches ComputeParallelSilhouetteCrv2, with a point in place of the direction.
        /// </summary>
        [DispId(0x24)]
        Array ComputeSightPointSilhouetteCrv2([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pSurfaces, [In, MarshalAs(UnmanagedType.Interface)] IPoint pSightPointdir, [In] bool pDraftAngle, [In] double pDraftAngleValue, [In] bool pProjOnPlane, [In] TD_BOUND_TYPE pBoundaries, [In] TD_TOL_TYPE pModeTol, [In] double pGivenTolerance, [In] bool pCOSFlag, [In] bool pHQFlag, [In] bool pKeepSpan);
        /// <summary>
        /// The third geometric argument is named pProjDir here but sits in the same position as
        /// pViewDir in ComputeHighLightsCrv.
        /// </summary>
        [DispId(0x25)]
        Array ComputeHighLightsCrv2([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pSurfaces, [In, MarshalAs(UnmanagedType.Interface)] IPoint pHighLightsPoint, [In, MarshalAs(UnmanagedType.Interface)] IVector pDir, [In, MarshalAs(UnmanagedType.Interface)] IVector pProjDir, [In] int pCurveNumber, [In] double pDensity, [In] TD_TOL_TYPE pModeTol, [In] double pGivenTolerance, [In] bool pCOSFlag, [In] bool pHQFlag, [In] bool pKeepSpan);
        /// <summary>
        /// The tolerance pair sits between pDensity and the flags.
        /// </summary>
        [DispId(0x26)]
        Array ComputeIsophotesCrv2([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pSurfaces, [In, MarshalAs(UnmanagedType.Interface)] IVector pDir, [In] int pCurveNumber, [In] double pDensity, [In] TD_TOL_TYPE pModeTol, [In] double pGivenTolerance, [In] bool pCOSFlag, [In] bool pHQFlag, [In] bool pKeepSpan);
        /// <summary>
        /// DispId 40 is decimal, equal to 0x28, so it sits between its hex neighbours 0x26 and
        /// 0x29. All inputs travel inside one ConnectCurveHelper object, so they must be set on
        /// that object before the call.
        /// </summary>
        [DispId(40)]
        Array AddConnectCurve([In, MarshalAs(UnmanagedType.Interface)] ConnectCurveHelper pVal);
        /// <summary>
        /// Takes no input, so what it reports depends only on the state of the object behind this
        /// interface. The two out arrays are returned separately, one holding small spans and one
        /// holding span indices.
        /// </summary>
        [DispId(0x29)]
        void GetSmallSpans(out Array pSmallSpans, out Array pSpansIndex);
        /// <summary>
        /// Same parameters as AddPierceProjectCurves, with pThruAll added after associativeFlag.
        /// </summary>
        [DispId(0x2a)]
        Array AddPierceProjectCurvesThruAll([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pCurves, [In, MarshalAs(UnmanagedType.Struct)] object pEntities, [In, MarshalAs(UnmanagedType.Interface)] IVector pDir, [In] bool pCOSFlag, [In] bool pHQFlag, [In] bool pKeepSpan, [In] bool associativeFlag, [In] bool pThruAll);
        /// <summary>
        /// Same parameters as AddPierceProjectCurves2, with pThruAll added after pKeepSpan.
        /// </summary>
        [DispId(0x2b)]
        Array AddPierceProjectCurvesThruAll2([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pCurves, [In, MarshalAs(UnmanagedType.Struct)] object pEntities, [In, MarshalAs(UnmanagedType.Interface)] IVector pDir, [In] TD_TOL_TYPE pModeTol, [In] double pGivenTolerance, [In] bool pCOSFlag, [In] bool pHQFlag, [In] bool pKeepSpan, [In] bool pThruAll);
        /// <summary>
        /// Five doubles are spread across the signature (focal length, two bounds, rotation angle);
        /// since they share a type, a misordered call still compiles.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0x2c)]
        TDCurve AddParabola2PtsFocal([In, MarshalAs(UnmanagedType.Interface)] IPoint pCenter, [In] double dFocalLen, [In] double dLowerBound, [In] double dUpperBound, [In, MarshalAs(UnmanagedType.Interface)] IVector pvXDir, [In, MarshalAs(UnmanagedType.Interface)] IVector pvYDir, [In] double dRotAngle, [In] bool bAssociativeFlag);
        /// <summary>
        /// pts must be a SAFEARRAY of IPoint dispatch pointers; the point count is not enforced by
        /// this declaration.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0x2d)]
        TDCurve AddParabola3Pts([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IPoint))] ref Array pts, [In] bool bAssociativeFlag);
        /// <summary>
        /// Combines a typed IPoint array with two separate tangent vectors.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0x2e)]
        TDCurve AddParabola2Pts2Tgs([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IPoint))] ref Array pts, [In, MarshalAs(UnmanagedType.Interface)] IVector pvTg1, [In, MarshalAs(UnmanagedType.Interface)] IVector pvTg2, [In] bool bAssociativeFlag);
        /// <summary>
        /// dConjugatedAxis comes before dTransverseAxis, after the two bounds, so four consecutive
        /// doubles are ordered only by position.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0x2f)]
        TDCurve AddHyperbola([In, MarshalAs(UnmanagedType.Interface)] IPoint pCenter, [In] double dLowerBound, [In] double dUpperBound, [In] double dConjugatedAxis, [In] double dTransverseAxis, [In, MarshalAs(UnmanagedType.Interface)] IVector pvXDir, [In, MarshalAs(UnmanagedType.Interface)] IVector pvYDir, [In] double dRotAngle, [In] bool bAssociativeFlag);
        /// <summary>
        /// dChordalRatio sits between the point array and the tangents.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0x30)]
        TDCurve AddConic2Pts2Tgs([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IPoint))] ref Array pts, [In] double dChordalRatio, [In, MarshalAs(UnmanagedType.Interface)] IVector pvTg1, [In, MarshalAs(UnmanagedType.Interface)] IVector pvTg2, [In] bool bAssociativeFlag);
        /// <summary>
        /// Same as AddConic2Pts2Tgs without the chordal ratio.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(0x31)]
        TDCurve AddConic3Pts2Tgs([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IPoint))] ref Array pts, [In, MarshalAs(UnmanagedType.Interface)] IVector pvTg1, [In, MarshalAs(UnmanagedType.Interface)] IVector pvTg2, [In] bool bAssociativeFlag);
        /// <summary>
        /// DispId 50 is decimal, equal to 0x32, so it sits between 0x31 and 0x33. pCrvs has no
        /// declared element type, unlike the ISmartId arrays above, and approximation settings come
        /// in through an AdvCvApproxData object.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(50)]
        TDCurve AddJoinCurve([In] ref Array pCrvs, [In] TD_JOIN_ORIGINAL_TYPE eOrigCvType, [In] bool bHighParametricContinuity, [In] double dContinuityFactor, [In, MarshalAs(UnmanagedType.Interface)] AdvCvApproxData pApproxData, [In] bool bAssociativeFlag);
        /// <summary>
        /// bHQFlag comes after bAssociativeFlag here, the reverse of the methods above where the
        /// quality flag comes first. pCrvs and pNormals are separate SAFEARRAYs, one of ISmartId
        /// and one of IVector.
        /// </summary>
        [DispId(0x33)]
        Array AddGeom2dto3dCurve([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pCrvs, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IVector))] ref Array pNormals, [In] bool bAssociativeFlag, [In] bool bHQFlag);
        /// <summary>
        /// Returns an array rather than one curve. Twelve scalar and enum arguments follow the
        /// three geometric ones; the start and end values for pitch and radius are each paired with
        /// their own law enum.
        /// </summary>
        [DispId(0x34)]
        Array AddHelix([In, MarshalAs(UnmanagedType.Interface)] IPoint pFirstPtHelix, [In, MarshalAs(UnmanagedType.Interface)] IPoint pOriginAxis, [In, MarshalAs(UnmanagedType.Interface)] IVector pDirAxis, [In] double dHeight, [In] double dRadius, [In] double dPitch, [In] double dTaperAngle, [In] TD_ROTATION eRotation, [In] TD_HELIXLAW ePitchLaw, [In] double dEndPitch, [In] TD_HELIXLAW eRadiusLaw, [In] double dEndRadius, [In] double dStartAngle, [In] double dEndAngle, [In] bool bAssociativeFlag, [In] bool bHQFlag);
    }
}
