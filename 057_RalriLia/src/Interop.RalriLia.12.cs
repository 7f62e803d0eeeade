/*
 * Declares COM interop wrappers for a set of document, drawing-view, entity-manager and feature
 * coclasses, so .NET code can create and call them as ordinary classes. Each class is marked
 * ComImport with a fixed Guid, and its extern methods have no managed body: the runtime routes
 * each call to the COM object, using the DispId and MarshalAs attributes to convert the arguments.
 * Most feature classes pair a Get method that returns values through out parameters with a Set
 * method that takes the same values in the same order. Data crosses the boundary as interface
 * pointers, SafeArrays and VARIANTs.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia
{
    /// <summary>
    /// Using new on this ComImport class makes the runtime create the COM object whose CLSID is the
    /// Guid below. ClassInterfaceType.None generates no class interface of its own, so callers
    /// reach the members through the four listed interfaces.
    /// </summary>
    [ComImport]
    [Guid("D3442080-C991-11D3-BDD6-00500400405B")]
    [ClassInterface(ClassInterfaceType.None)]
    public class TDDwgViewClass : ITDDwgView, TDDwgView, ISmartId, ITDEntity2
    {
        /// <summary>
        /// The Document argument and the IObject result cross as COM interface pointers, and the
        /// result comes back as an interface reference, not a copy.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IObject Clone([In] [MarshalAs(UnmanagedType.Interface)] Document pDoc);

        /// <summary>
        /// SpecialName with the get_ prefix marks this as a property accessor, not a plain method.
        /// The int parameter defaults to 0, so C# callers may omit it. The IDispatch result arrives
        /// as a plain object, and callers must cast it to the interface they need.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object get_SmartId([In] int trick = 0);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(12)]
        public virtual extern void Update();

        /// <summary>
        /// The IMatrix is passed as an interface pointer, so the COM side receives a reference to
        /// the caller's matrix object.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(13)]
        public virtual extern void SetMove([In] [MarshalAs(UnmanagedType.Interface)] IMatrix motion);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(14)]
        public virtual extern void Draw();

        /// <summary>
        /// The COM boolean result is converted to a .NET bool by default marshaling.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(24)]
        public virtual extern bool isDeleted();

        /// <summary>
        /// MarshalAs Struct sends the object as a VARIANT, so the callee decides at run time what
        /// kinds of value it accepts here.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(45)]
        public virtual extern void AddRelatedEntities([In] [MarshalAs(UnmanagedType.Struct)] object newVal);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(47)]
        public virtual extern void AddUnRelatedEntities([In] [MarshalAs(UnmanagedType.Struct)] object newVal);

        /// <summary>
        /// The entity is passed as a VARIANT rather than a typed interface, as in the two Add
        /// methods above.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(51)]
        public virtual extern void ExtractEntity([In] [MarshalAs(UnmanagedType.Struct)] object pEnt);

        /// <summary>
        /// The input point and the result are separate IPoint references. The result comes from the
        /// COM side, not from changing pPt.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(52)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IPoint get_PointOnModel([In] [MarshalAs(UnmanagedType.Interface)] IPoint pPt);

        /// <summary>
        /// Takes the same argument and result types as get_PointOnModel, but its parameter name
        /// suggests the opposite direction, from model to view.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(53)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IPoint get_PointFromModel([In] [MarshalAs(UnmanagedType.Interface)] IPoint pPtModel);

        /// <summary>
        /// Open and Close take no arguments.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(54)]
        public virtual extern void Open();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(55)]
        public virtual extern void Close();

        /// <summary>
        /// Has the same signature as get_PointOnModel but is an ordinary method, not a property
        /// accessor.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(56)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IPoint SelectPointOnModel([In] [MarshalAs(UnmanagedType.Interface)] IPoint pPt);

        /// <summary>
        /// Returns the TDParVers as the method result and the five numeric settings through out
        /// parameters. SetMultiInterruptedHeader takes the same five values in the same order,
        /// followed by the TDParVers.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(58)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern TDParVers GetMultiInterruptedHeader(out int pTypePortion, out double pGap, out int pPortionStyle, out double pIrrLen, out double pIrrAmp);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(59)]
        public virtual extern void SetMultiInterruptedHeader([In] int iTypePortion, [In] double dGap, [In] int iPortionStyle, [In] double dIrrLen, [In] double dIrrAmp, [In] [MarshalAs(UnmanagedType.Interface)] TDParVers pDir);

        /// <summary>
        /// pPoints is declared as a SafeArray of VT_DISPATCH elements typed as IPoint, so it should
        /// hold COM point objects. iIndex selects the bound that GetIthBreakBound reads back with
        /// the same index.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(60)]
        public virtual extern void SetIthBreakBound([In] int iIndex, [In] [MarshalAs(UnmanagedType.Interface)] TDParPt pPt, [In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IPoint))] ref Array pPoints, [In] int iDirType, [In] bool bRemInside);

        /// <summary>
        /// The bool result comes back with the point, point array and direction type. Read the out
        /// values only after checking that result.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(61)]
        public virtual extern bool GetIthBreakBound([In] int iIndex, [MarshalAs(UnmanagedType.Interface)] out TDParPt pPt, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IPoint))] out Array pPoints, out int pDirType);
    }

    /// <summary>
    /// Groups queries that take an entity or layer filters as input and return several arrays or
    /// VARIANT results.
    /// </summary>
    [ComImport]
    [Guid("914F7572-F5EB-4158-8E99-DC2984F8F792")]
    [ClassInterface(ClassInterfaceType.None)]
    public class TDEntityManagerClass : ITDEntityManager, TDEntityManager
    {
        /// <summary>
        /// All four arrays are out parameters, so the callee creates them and the caller supplies
        /// no buffers. Only pEnt is an input.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern void ExplodedData([In] [MarshalAs(UnmanagedType.Interface)] ITDEntity pEnt, out Array pPt, out Array pPtPolyline, out Array pDefPolyline, out Array pPtMultiline);

        /// <summary>
        /// The result is declared as a SafeArray of VT_DISPATCH typed as ITDGeomEntity, so each
        /// element should be cast to that interface.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ITDGeomEntity))]
        public virtual extern Array get_RelatedGeometry([In] [MarshalAs(UnmanagedType.Interface)] ITDEntity pEnt);

        /// <summary>
        /// The filter enums are passed by value. The discard list and layer list travel as
        /// VARIANTs, so they may hold arrays or other values.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_LayerEntities([In] TD_LAYER_ENTITY_FILTER layerFilter, [In] TD_LAYER_INSIDE_CONTAINER_FILTER layerInsideFilter, [In] [MarshalAs(UnmanagedType.Struct)] object entTypesToDiscard, [In] [MarshalAs(UnmanagedType.Struct)] object inLayers);

        /// <summary>
        /// Takes the same four arguments in the same order as get_LayerEntities, so one set of
        /// filters can be passed to both calls.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object get_LayerEntitiesCount([In] TD_LAYER_ENTITY_FILTER layerFilter, [In] TD_LAYER_INSIDE_CONTAINER_FILTER layerInsideFilter, [In] [MarshalAs(UnmanagedType.Struct)] object entTypesToDiscard, [In] [MarshalAs(UnmanagedType.Struct)] object inLayers);
    }

    [ComImport]
    [Guid("1ED48E82-A8FA-11D4-BE22-0050040DAC32")]
    [ClassInterface(ClassInterfaceType.None)]
    public class TDFeatChamferClass : ITDFeatChamfer, TDFeatChamfer
    {
        /// <summary>
        /// Only select_ref (ISmartId) and prim_dist (ILength) have a declared COM element type. The
        /// other four arrays carry no MarshalAs, so default Array marshaling applies.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern void GetChamferData([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] out Array select_ref, out Array select_type, out Array chamf_law, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength))] out Array prim_dist, out Array second_value, out Array invert_orient);

        /// <summary>
        /// Mirrors GetChamferData with the same six arrays in the same order, passed as [In] ref,
        /// so the arrays returned by the getter can be passed straight back.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern void SetChamferData([In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array select_ref, [In] ref Array select_type, [In] ref Array chamf_law, [In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength))] ref Array prim_dist, [In] ref Array second_value, [In] ref Array invert_orient);
    }

    [ComImport]
    [Guid("1ED48E7E-A8FA-11D4-BE22-0050040DAC32")]
    [ClassInterface(ClassInterfaceType.None)]
    public class TDFeatDraftClass : ITDFeatDraft, TDFeatDraft
    {
        /// <summary>
        /// Returns the faces and angles as two SafeArrays typed ISmartId and IAngle, plus a single
        /// bool for the whole feature.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern void GetDraftAngle([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] out Array facees, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IAngle))] out Array draftAngs, out bool inside);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern void SetDraftAngle([In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array facees, [In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IAngle))] ref Array draftAngs, [In] bool inside);

        /// <summary>
        /// pSide is an untyped array here. GetNeutralCurves2 returns a typed ISmartId face array in
        /// that position instead.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        public virtual extern void GetNeutralCurves([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] out Array pEdges, [MarshalAs(UnmanagedType.Interface)] out IVector pDir, out Array pSide, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IAngle))] out Array pDraftAngles, out bool inside);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(6)]
        public virtual extern void SetNeutralCurves([In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pEdges, [In] [MarshalAs(UnmanagedType.Interface)] IVector pDir, [In] ref Array pSide, [In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IAngle))] ref Array pDraftAngles, [In] bool inside);

        /// <summary>
        /// Same shape as GetNeutralCurves except for the third parameter, which here holds ISmartId
        /// faces.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(7)]
        public virtual extern void GetNeutralCurves2([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] out Array pEdges, [MarshalAs(UnmanagedType.Interface)] out IVector pDir, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] out Array pFaces, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IAngle))] out Array pDraftAngles, out bool inside);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(8)]
        public virtual extern void SetNeutralCurves2([In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pEdges, [In] [MarshalAs(UnmanagedType.Interface)] IVector pDir, [In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pFaces, [In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(IAngle))] ref Array pDraftAngles, [In] bool inside);
    }

    /// <summary>
    /// Unlike the other feature classes, its getter uses [In, Out] ref instead of out.
    /// </summary>
    [ComImport]
    [Guid("1ED48E88-A8FA-11D4-BE22-0050040DAC32")]
    [ClassInterface(ClassInterfaceType.None)]
    public class TDFeatFilletClass : ITDFeatFillet, TDFeatFillet
    {
        /// <summary>
        /// selected_ref is typed ISmartId. The other three arrays carry no MarshalAs element type.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern void SetFilletData([In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array selected_ref, [In] ref Array selection_type, [In] ref Array radius_law, [In] ref Array collision_management);

        /// <summary>
        /// Every parameter is [In, Out] ref, so the caller must supply arrays and gets them back
        /// filled; this differs from the other Get methods, which use out.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern void GetFilletData([In] [Out] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array selected_ref, [In] [Out] ref Array selection_type, [In] [Out] ref Array radius_law, [In] [Out] ref Array collision_management);
    }

    /// <summary>
    /// Unlike TDFeatFilletClass, its collision setting is a single TD_FILLET_COLLISION enum, not an
    /// array.
    /// </summary>
    [ComImport]
    [Guid("8B513AC9-EC6A-11D4-BE2D-0050040DAC32")]
    [ClassInterface(ClassInterfaceType.None)]
    public class TDFeatFilletEdgesClass : ITDFeatFilletEdges, TDFeatFilletEdges
    {
        /// <summary>
        /// edges, chain and rads are returned as three arrays, with one collision value for the
        /// whole feature.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern void GetFilletOnEdgesData([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] out Array edges, out Array chain, out Array rads, out TD_FILLET_COLLISION coll_mngt);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern void SetFilletOnEdgesData([In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array edges, [In] ref Array chain, [In] ref Array rads, [In] TD_FILLET_COLLISION coll_mngt);
    }

    /// <summary>
    /// Handles a single face and radius, so it passes interface pointers instead of arrays.
    /// </summary>
    [ComImport]
    [Guid("8B513AC7-EC6A-11D4-BE2D-0050040DAC32")]
    [ClassInterface(ClassInterfaceType.None)]
    public class TDFeatFilletFaceClass : ITDFeatFilletFace, TDFeatFilletFace
    {
        /// <summary>
        /// The face and radius are single ISmartId and ILength interface pointers, unlike the
        /// array-based fillet classes.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern void SetFilletOnFaceData([In] [MarshalAs(UnmanagedType.Interface)] ISmartId pFace, [In] [MarshalAs(UnmanagedType.Interface)] ILength pRadius, [In] TD_FILLET_COLLISION coll_mngt);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern void GetFilletOnFaceData([MarshalAs(UnmanagedType.Interface)] out ISmartId pFace, [MarshalAs(UnmanagedType.Interface)] out ILength pRadius, out TD_FILLET_COLLISION coll_mngt);
    }

    /// <summary>
    /// Extends the single-face form with a second face and two extra values, bIsG2 and dG2Weight.
    /// </summary>
    [ComImport]
    [Guid("E2537D86-1CDD-46D1-A62F-24C79C215C20")]
    [ClassInterface(ClassInterfaceType.None)]
    public class TDFeatFilletFaceFaceClass : ITDFeatFilletFaceFace, TDFeatFilletFaceFace
    {
        /// <summary>
        /// All six results come back through out parameters, so none need to be set up before the
        /// call.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern void GetFilletFaceFaceData([MarshalAs(UnmanagedType.Interface)] out ISmartId pFirstFace, [MarshalAs(UnmanagedType.Interface)] out ISmartId pSecondFace, [MarshalAs(UnmanagedType.Interface)] out ILength pRadius, out TD_FILLET_COLLISION coll_mngt, out bool bIsG2, out double dG2Weight);

        /// <summary>
        /// Takes the six values in the same order as GetFilletFaceFaceData returns them.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern void SetFilletFaceFaceData([In] [MarshalAs(UnmanagedType.Interface)] ISmartId pFirstFace, [In] [MarshalAs(UnmanagedType.Interface)] ISmartId pSecondFace, [In] [MarshalAs(UnmanagedType.Interface)] ILength pRadius, [In] TD_FILLET_COLLISION coll_mngt, [In] bool bIsG2, [In] double dG2Weight);
    }
}
