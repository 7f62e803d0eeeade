/*
 * Declares COM interfaces through which managed code reads and sets mold-split, tweak,
 * geometric-modeling and geometry-entity data on objects owned by a COM server. None of the
 * members has a managed body: each is marked InternalCall, so the runtime marshals the arguments
 * and forwards the call to the COM object found through the interface GUID. Face, edge and part
 * collections cross the boundary as SAFEARRAYs of IDispatch pointers whose declared element type
 * is ISmartId. The GM getters return a bare IDispatch object that the caller must cast. A
 * get_/set_ pair that is marked SpecialName and shares a DispId forms one COM property. Member
 * order in each interface is its vtable layout, so inserting or reordering members changes which
 * server slot a call reaches.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;
    using System.Security.Permissions;

    /// <summary>
    /// TypeLibType 4160 is 0x1040, the dual and dispatchable flags, so the server can be reached
    /// through the vtable or late-bound by DispId.
    /// </summary>
    [ComImport, TypeLibType(4160), Guid("3eb8785f-136c-4a9e-9c5c-7c5385aa5805")]
    public interface ITDFeatTMMoldSplit
    {
        /// <summary>
        /// Each element of the returned SAFEARRAY is an IDispatch pointer, so callers cast elements
        /// to ISmartId one at a time.
        /// </summary>
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        Array get_MoldParts();
        /// <summary>
        /// The array is passed by ref but marked In, so the marshaler sends it only toward the
        /// server; if the server replaces it, that change is not copied back.
        /// </summary>
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        void set_MoldParts([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pMoldParts);
        /// <summary>
        /// DispId 2 belongs only to this get/set pair, which keeps it separate from the MoldParts
        /// property.
        /// </summary>
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        Array get_PartingSkin();
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        void set_PartingSkin([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pPartingSkin);
        /// <summary>
        /// Like the other two properties, the getter and setter share DispId 4 so that late-bound
        /// callers see one property.
        /// </summary>
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        Array get_SlideCores();
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        void set_SlideCores([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pSlideCores);
    }

    [ComImport, Guid("3c293c91-d044-46a6-8f08-ceea4f620884"), TypeLibType(4160)]
    public interface ITDFeatTweakOnFaces
    {
        /// <summary>
        /// Both lists come back from one call, so the tweak faces and the stop faces are read
        /// together.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        void GetTweakFaces([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] out Array pFaces, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] out Array pStopFaces);
        /// <summary>
        /// Both arrays are set in one call, so changing only the stop faces still means passing the
        /// current tweak faces.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        void SetTweakFaces([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId)), In] ref Array pFaces, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId)), In] ref Array pStopFaces);
        /// <summary>
        /// The enum is returned through an out parameter, and the method itself returns void.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        void GetTweakType(out TD_TWEAK_TYPE typ);
        /// <summary>
        /// Reads the offset as an ILength object, not as a double, together with the side-face
        /// setting that goes with it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        void GetOffsetFaces([MarshalAs(UnmanagedType.Interface)] out ILength pOffsetValue, out TD_ISM_SIDE_FACES enSideFaces);
        /// <summary>
        /// Mirrors GetOffsetFaces, with both values passed in as inputs.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        void SetOffsetFaces([MarshalAs(UnmanagedType.Interface), In] ILength pOffsetValue, [In] TD_ISM_SIDE_FACES enSideFaces);
        /// <summary>
        /// The two matrices, the scale factor, the copy flag and the side-face setting are all
        /// returned from one call and are set back together by SetMoveFaces.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        void GetMoveFaces([MarshalAs(UnmanagedType.Interface)] out IMatrix pTransform, [MarshalAs(UnmanagedType.Interface)] out IMatrix pTransformBegin, out double dScaleFactor, out bool bCopyFlag, out TD_ISM_SIDE_FACES enSideFaces);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        void SetMoveFaces([MarshalAs(UnmanagedType.Interface), In] IMatrix pTransform, [MarshalAs(UnmanagedType.Interface), In] IMatrix pTransformBegin, [In] double dScaleFactor, [In] bool bCopyFlag, [In] TD_ISM_SIDE_FACES enSideFaces);
        /// <summary>
        /// Returns three parallel collections, all in the same ISmartId SAFEARRAY form as the other
        /// face lists.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(8)]
        void GetChangeFaces([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] out Array pTargetFaces, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] out Array pTStopFaces, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] out Array pSolSurfs);
        /// <summary>
        /// All three arrays must be supplied together, matching the order that GetChangeFaces
        /// returns them in.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(9)]
        void SetChangeFaces([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId)), In] ref Array pTargetFaces, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId)), In] ref Array pTStopFaces, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId)), In] ref Array pSolSurfs);
    }

    /// <summary>
    /// The hexadecimal 0x1040 is the same flag value as the 4160 used on the other interfaces.
    /// </summary>
    [ComImport, Guid("d2b274fb-49b4-4e42-b128-146ecf2a77bd"), TypeLibType((short)0x1040)]
    public interface ITDFeatTweakOnSolid
    {
        /// <summary>
        /// Only the edge array carries an ISmartId element type; pSizes has no MarshalAs, so its
        /// element type follows the default marshaling for Array.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        void SetTweakOnSolidData([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId)), In] ref Array pEdgesInLoops, [In] ref Array pSizes, [In] double dExtensionFactor, [In] TD_ISM_CLOSURE_SELECTIONTYPE enSelType);
        /// <summary>
        /// Returns the same four values that SetTweakOnSolidData takes, in the same order.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        void GetTweakOnSolidData([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] out Array pEdgesInLoops, out Array pSizes, out double dExtensionFactor, out TD_ISM_CLOSURE_SELECTIONTYPE enSelType);
    }

    [ComImport, TypeLibType(4160), Guid("9309b714-5260-11d4-9349-0000f87597df")]
    public interface ITDFeature
    {
        /// <summary>
        /// The conversion type is passed by value, and nothing is returned.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        void ConvertHole(TD_HOLE_CONVTYPE ptype);
    }

    [ComImport, TypeLibType(4160), Guid("a3dd66c5-3793-11d7-806b-0050baeef105")]
    public interface ITDGMAdvanced
    {
        /// <summary>
        /// The trick parameter defaults to 0, so callers can read the property without passing an
        /// argument.
        /// </summary>
        [DispId(2), SpecialName, MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_GMPrecisionData([In] int trick = 0);
        [DispId(3), SpecialName, MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_GMShapeControlData([In] int trick = 0);
        /// <summary>
        /// TypeLibFunc 0x40 is the hidden flag; the member stays callable but is left out of
        /// type-library browsers.
        /// </summary>
        [DispId(4), TypeLibFunc(0x40), SpecialName, MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_GMShapeControlDataEx([In] int trick = 0);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5), SpecialName]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_GMPreservingData([In] int trick = 0);
        /// <summary>
        /// As with every getter here, the result is a plain IDispatch object that must be cast
        /// before its members can be used.
        /// </summary>
        [DispId(6), SpecialName, MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_GMMatchingData([In] int trick = 0);
        [SpecialName, DispId(7), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_GMSymmetryData([In] int trick = 0);
    }

    [ComImport, Guid("60951580-fb42-11d7-8140-0050baeef105"), TypeLibType(4160)]
    public interface ITDGMBend
    {
        [SpecialName, DispId(2), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_GMBendData([In] int trick = 0);
        /// <summary>
        /// It has the same name as the getter on ITDGMAdvanced but uses DispId 3 here instead of 4,
        /// so late-bound calls depend on which interface is used.
        /// </summary>
        [TypeLibFunc(0x40), MethodImpl(MethodImplOptions.InternalCall), DispId(3), SpecialName]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_GMShapeControlDataEx([In] int trick = 0);
    }

    [ComImport, TypeLibType(4160), Guid("a3dd66c6-3793-11d7-806b-0050baeef105")]
    public interface ITDGMReplicate
    {
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_GMReplicateData([In] int trick = 0);
    }

    [ComImport, Guid("ce2a07a0-fb46-11d7-8140-0050baeef105"), TypeLibType(4160)]
    public interface ITDGMTwist
    {
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_GMTwistData([In] int trick = 0);
        /// <summary>
        /// Shares both name and DispId 3 with the ITDGMBend version and is hidden in the same way.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3), SpecialName, TypeLibFunc(0x40)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_GMShapeControlDataEx([In] int trick = 0);
    }

    /// <summary>
    /// Adds these members on top of ITDEntity; the vtable layout of the declarations here still
    /// decides which slots the calls reach.
    /// </summary>
    [ComImport, TypeLibType(4160), Guid("00ba8302-b916-11d3-bdcf-00500400405b")]
    public interface ITDGeomEntity : ITDEntity
    {
        /// <summary>
        /// The target Document is passed in as an interface pointer, and the copy comes back as
        /// IObject.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IObject Clone([MarshalAs(UnmanagedType.Interface), In] Document pDoc);
        /// <summary>
        /// Returned as IDispatch, not typed as ISmartId, so the caller has to cast the result.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5), SpecialName]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_SmartId([In] int trick = 0);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(12)]
        void Update();
        /// <summary>
        /// Takes the motion as an IMatrix, the same matrix interface that the tweak move methods
        /// use.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(13)]
        void SetMove([MarshalAs(UnmanagedType.Interface), In] IMatrix motion);
        [DispId(14), MethodImpl(MethodImplOptions.InternalCall)]
        void Draw();
        /// <summary>
        /// DispId 0x18 is 24; the method returns a managed bool directly instead of through an out
        /// parameter.
        /// </summary>
        [DispId(0x18), MethodImpl(MethodImplOptions.InternalCall)]
        bool isDeleted();
    }
}
