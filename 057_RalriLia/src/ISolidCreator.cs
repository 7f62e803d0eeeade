/*
 * Declares a managed view of an unmanaged COM interface, so .NET code can call a solid-building
 * object through the runtime's COM interop layer; nothing here implements it. Callers pass
 * geometry handles such as ISmartId, ILength, IAngle, IAxis and IVector as COM interface pointers.
 * They get back typed feature objects or System.Array results. Numbered variants such as
 * AddLinSweep2, AddPattern3, AddBoolean3 and MakeSolid2 mostly keep an earlier parameter list and
 * add or retype arguments. Both the old and new forms stay callable under separate dispatch IDs.
 */
namespace RalriLia
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;

    
    /// <summary>
    /// ComImport marks the interface as defined on the COM side. The Guid is the interface ID
    /// requested when a COM object is cast to this type, so a wrong value makes that cast throw
    /// InvalidCastException. With no InterfaceType attribute the runtime treats the interface as
    /// dual and calls through the vtable. The declaration order of methods must therefore match the
    /// COM vtable, and inserting or reordering members sends calls to the wrong slot. The DispId
    /// values serve late-bound IDispatch callers instead.
    /// </summary>
    [ComImport()]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [Guid("7FD7738A-2FF5-11D4-9344-0000F87597DF")]
    public interface ISolidCreator
    {
        
        /// <summary>
        /// The trailing defaults are filled in by the C# compiler at each call site.
        /// AddLinSweep(profile, angle, height) therefore sends three false flags and two null
        /// interface pointers for pThickness and pDirection. By default, bool parameters in COM
        /// interop travel as VARIANT_BOOL.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSolLinSweep AddLinSweep([MarshalAs(UnmanagedType.Interface)] [In()] ISmartId pProfile, [MarshalAs(UnmanagedType.Interface)] [In()] IAngle pDraftAngle, [MarshalAs(UnmanagedType.Interface)] [In()] ILength pHeight, [In()] bool middle = false, [In()] bool thin = false, [In()] bool thinmiddle = false, [MarshalAs(UnmanagedType.Interface)] [In()] ILength pThickness = null, [MarshalAs(UnmanagedType.Interface)] [In()] IVector pDirection = null);

        
        /// <summary>
        /// This follows the AddLinSweep shape but takes an IAxis and an IAngle in place of a height
        /// and direction vector. It has the same false and null defaults and no direction
        /// parameter.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSolRotSweep AddRotSweep([MarshalAs(UnmanagedType.Interface)] [In()] ISmartId pProfile, [MarshalAs(UnmanagedType.Interface)] [In()] IAxis pAxis, [MarshalAs(UnmanagedType.Interface)] [In()] IAngle pAng, [In()] bool middle = false, [In()] bool thin = false, [In()] bool thinmiddle = false, [MarshalAs(UnmanagedType.Interface)] [In()] ILength pThickness = null);

        
        /// <summary>
        /// No parameter here is optional, so the second-direction group (ptyp2 through pDim2) must
        /// be supplied even when bidim is false. The result is a System.Array whose element type
        /// this declaration does not fix, not a single feature object.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        System.Array AddPattern([MarshalAs(UnmanagedType.Interface)] [In()] ISmartId pSolid, [In()] TD_PATTPREVIEW_MODE prvmode, [In()] TD_PATTDIR_TYPE ptyp1, [In()] TD_PATTPLACE_MODE mode1, [MarshalAs(UnmanagedType.Interface)] [In()] IAxis pAxis1, [MarshalAs(UnmanagedType.Interface)] [In()] IVector pDir1, [In()] int nCopy1, [MarshalAs(UnmanagedType.Interface)] [In()] ILength pStep1, [MarshalAs(UnmanagedType.Interface)] [In()] ILength pDim1, [In()] bool bidim, [In()] TD_PATTDIR_TYPE ptyp2, [In()] TD_PATTPLACE_MODE mode2, [MarshalAs(UnmanagedType.Interface)] [In()] IAxis pAxis2, [MarshalAs(UnmanagedType.Interface)] [In()] IVector pDir2, [In()] int nCopy2, [MarshalAs(UnmanagedType.Interface)] [In()] ILength pStep2, [MarshalAs(UnmanagedType.Interface)] [In()] ILength pDim2, [In()] bool joincopy);

        
        /// <summary>
        /// All four arguments are required; the two IPlane pointers and joincopy are passed
        /// positionally, and the result comes back as a System.Array like AddPattern.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        System.Array AddMirror([MarshalAs(UnmanagedType.Interface)] [In()] ISmartId pSolid, [MarshalAs(UnmanagedType.Interface)] [In()] IPlane firstPlane, [MarshalAs(UnmanagedType.Interface)] [In()] IPlane secondPlane, [In()] bool joincopy);

        
        /// <summary>
        /// The arrays are passed by ref with only [In], so the caller's managed array is marshaled
        /// to a SAFEARRAY of IDispatch pointers. Changes made on the COM side are not copied back.
        /// pProfs, pPts and pOffset declare ISmartId, IPoint and ILength element types. thinmiddle
        /// carries no MarshalAs and so declares no element subtype.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSolSpinedSweep AddSpinedSweep([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] [In()] ref System.Array pProfs, [MarshalAs(UnmanagedType.Interface)] [In()] ISmartId pSpine, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IPoint))] [In()] ref System.Array pPts, [In()] TD_SWEEPBLEND_TYPE btyp, [In()] bool Close, [In()] bool thin, [In()] ref System.Array thinmiddle, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))] [In()] ref System.Array pOffset);

        
        /// <summary>
        /// Unlike AddLinSweep, thin and pThickness have no defaults here, so every call must pass
        /// them explicitly, even when thin is false.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(6)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSolPipeSweep AddPipeSweep([MarshalAs(UnmanagedType.Interface)] [In()] ISmartId pSpine, [MarshalAs(UnmanagedType.Interface)] [In()] ILength pDiam, [In()] bool thin, [MarshalAs(UnmanagedType.Interface)] [In()] ILength pThickness);

        
        /// <summary>
        /// pSolids is a by-ref array with no MarshalAs, so this declaration fixes no element
        /// subtype. AddBoolean2 and AddBoolean3 extend this same signature with a keep argument.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(7)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSolid AddBoolean([In()] TD_BOOLOPTION_TYPE boolType, [In()] ref System.Array pSolids);

        
        /// <summary>
        /// pTol is a ref double, so the native side receives a pointer to the caller's variable. C#
        /// requires an assignable variable here, not a literal such as 0.01.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(8)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSolid MakeSolid([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] [In()] ref System.Array pObj, [In()] ref double pTol, [In()] bool associativeFlag);

        
        /// <summary>
        /// The solids are passed as TDSolid interfaces, not ISmartId handles. Each one is followed
        /// by its own SAFEARRAY of ISmartId, giving the fixed order solid, array, solid, array.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(9)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSolid AddLocalBoolean([In()] TD_BOOLOPTION_TYPE boolType, [MarshalAs(UnmanagedType.Interface)] [In()] TDSolid pSol1, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] [In()] ref System.Array pFaces1, [MarshalAs(UnmanagedType.Interface)] [In()] TDSolid pSol2, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] [In()] ref System.Array pFaces2);

        
        /// <summary>
        /// None of the eleven parameters has a default, so calls must supply each flag and length
        /// in exactly this order. pAllowanceData is passed as an SMAllowData interface pointer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(10)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSMSolFlange AddSMSolFlange([MarshalAs(UnmanagedType.Interface)] [In()] ISmartId pProfileId, [In()] bool thickSymm, [MarshalAs(UnmanagedType.Interface)] [In()] ILength pThickness, [MarshalAs(UnmanagedType.Interface)] [In()] ILength pDepth, [In()] bool depthSymm, [In()] bool radiusDer, [MarshalAs(UnmanagedType.Interface)] [In()] ILength pRadius, [In()] bool rollThresDer, [MarshalAs(UnmanagedType.Interface)] [In()] ILength rollThres, [In()] bool allowDer, [MarshalAs(UnmanagedType.Interface)] [In()] SMAllowData pAllowanceData);

        
        /// <summary>
        /// This takes a TDHEvent in place of the direction, count and step arguments that
        /// AddPattern needs. It returns a System.Array in the same way.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(11)]
        System.Array AddInheritedPattern([MarshalAs(UnmanagedType.Interface)] [In()] ISmartId pSolid, [MarshalAs(UnmanagedType.Interface)] [In()] TDHEvent pBasePatt, [In()] TD_PATTPREVIEW_MODE prvmode, [In()] bool joincopy);

        
        /// <summary>
        /// pHeight2 and pOffset are inserted before the optional tail, so a positional call written
        /// for AddLinSweep cannot be retargeted by renaming alone. Named arguments for middle
        /// through pDirection still work, with the same false and null defaults.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(12)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSolLinSweep AddLinSweep2([MarshalAs(UnmanagedType.Interface)] [In()] ISmartId pProfile, [MarshalAs(UnmanagedType.Interface)] [In()] IAngle pDraftAngle, [MarshalAs(UnmanagedType.Interface)] [In()] ILength pHeight, [MarshalAs(UnmanagedType.Interface)] [In()] ILength pHeight2, [MarshalAs(UnmanagedType.Interface)] [In()] ILength pOffset, [In()] bool middle = false, [In()] bool thin = false, [In()] bool thinmiddle = false, [MarshalAs(UnmanagedType.Interface)] [In()] ILength pThickness = null, [MarshalAs(UnmanagedType.Interface)] [In()] IVector pDirection = null);

        
        /// <summary>
        /// FHidden hides this member from type-library browsers but leaves it callable. It differs
        /// from AddSpinedSweep in taking pSpine as a SAFEARRAY of ISmartId rather than a single
        /// interface.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(13)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSolSpinedSweep AddSpinedSweep3D([In()] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref System.Array pProfs, [In()] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref System.Array pSpine, [In()] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IPoint))] ref System.Array pPts, [In()] TD_SWEEPBLEND_TYPE btyp, [In()] bool Close, [In()] bool thin, [In()] ref System.Array thinmiddle, [In()] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))] ref System.Array pOffset);

        /// <summary>
        /// nCopy1 and nCopy2 are object values marshaled as VARIANT, not int as in AddPattern; a
        /// boxed int such as 5 arrives as a VT_I4 variant. The curve and surface arrays, start
        /// point, align mode and reverse flag sit between the first-direction group and bidim.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(14)]
        System.Array AddPattern2([MarshalAs(UnmanagedType.Interface)] [In()] ISmartId pSolid, [In()] TD_PATTPREVIEW_MODE prvmode, [In()] TD_PATTDIR_TYPE ptyp1, [In()] TD_PATTPLACE_MODE mode1, [MarshalAs(UnmanagedType.Interface)] [In()] IAxis pAxis1, [MarshalAs(UnmanagedType.Interface)] [In()] IVector pDir1, [MarshalAs(UnmanagedType.Struct)] [In()] object nCopy1, [MarshalAs(UnmanagedType.Interface)] [In()] ILength pStep1, [MarshalAs(UnmanagedType.Interface)] [In()] ILength pDim1, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] [In()] ref System.Array pCvs, [MarshalAs(UnmanagedType.Interface)] [In()] IPoint pCvStartPt, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] [In()] ref System.Array pSurfs, [In()] TD_PATTCV_ALIGN_MODE cvAlignMode, [In()] bool cvReverse, [In()] bool bidim, [In()] TD_PATTDIR_TYPE ptyp2, [In()] TD_PATTPLACE_MODE mode2, [MarshalAs(UnmanagedType.Interface)] [In()] IAxis pAxis2, [MarshalAs(UnmanagedType.Interface)] [In()] IVector pDir2, [MarshalAs(UnmanagedType.Struct)] [In()] object nCopy2, [MarshalAs(UnmanagedType.Interface)] [In()] ILength pStep2, [MarshalAs(UnmanagedType.Interface)] [In()] ILength pDim2, [In()] bool joincopy);

        /// <summary>
        /// This matches AddPattern2 except for pRefPtOffset, inserted after cvReverse. Every later
        /// argument in a positional AddPattern2 call shifts one place to the right.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(15)]
        System.Array AddPattern3([MarshalAs(UnmanagedType.Interface)] [In()] ISmartId pSolid, [In()] TD_PATTPREVIEW_MODE prvmode, [In()] TD_PATTDIR_TYPE ptyp1, [In()] TD_PATTPLACE_MODE mode1, [MarshalAs(UnmanagedType.Interface)] [In()] IAxis pAxis1, [MarshalAs(UnmanagedType.Interface)] [In()] IVector pDir1, [MarshalAs(UnmanagedType.Struct)] [In()] object nCopy1, [MarshalAs(UnmanagedType.Interface)] [In()] ILength pStep1, [MarshalAs(UnmanagedType.Interface)] [In()] ILength pDim1, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] [In()] ref System.Array pCvs, [MarshalAs(UnmanagedType.Interface)] [In()] IPoint pCvStartPt, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] [In()] ref System.Array pSurfs, [In()] TD_PATTCV_ALIGN_MODE cvAlignMode, [In()] bool cvReverse, [MarshalAs(UnmanagedType.Interface)] [In()] ILength pRefPtOffset, [In()] bool bidim, [In()] TD_PATTDIR_TYPE ptyp2, [In()] TD_PATTPLACE_MODE mode2, [MarshalAs(UnmanagedType.Interface)] [In()] IAxis pAxis2, [MarshalAs(UnmanagedType.Interface)] [In()] IVector pDir2, [MarshalAs(UnmanagedType.Struct)] [In()] object nCopy2, [MarshalAs(UnmanagedType.Interface)] [In()] ILength pStep2, [MarshalAs(UnmanagedType.Interface)] [In()] ILength pDim2, [In()] bool joincopy);

        /// <summary>
        /// pKeep is passed by value as a plain int, despite its prefix, and is appended after the
        /// AddBoolean arguments.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(16)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSolid AddBoolean2([In()] TD_BOOLOPTION_TYPE boolType, [In()] ref System.Array pSolids, [In()] int pKeep);

        /// <summary>
        /// This is AddLocalBoolean with a by-value int pKeep added after the second face array.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(17)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSolid AddLocalBoolean2([In()] TD_BOOLOPTION_TYPE boolType, [MarshalAs(UnmanagedType.Interface)] [In()] TDSolid pSol1, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] [In()] ref System.Array pFaces1, [MarshalAs(UnmanagedType.Interface)] [In()] TDSolid pSol2, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] [In()] ref System.Array pFaces2, [In()] int pKeep);

        /// <summary>
        /// simplFacesFlag is appended after associativeFlag; pTol is still passed by reference, so
        /// a variable is required.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(18)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSolid MakeSolid2([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] [In()] ref System.Array pObj, [In()] ref double pTol, [In()] bool associativeFlag, [In()] bool simplFacesFlag);

        /// <summary>
        /// This replaces AddBoolean2's int with the TD_BOOL_KEEP_TYPE enum, which marshals as its
        /// underlying integer value.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(19)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSolid AddBoolean3([In()] TD_BOOLOPTION_TYPE boolType, [In()] ref System.Array pSolids, [In()] TD_BOOL_KEEP_TYPE keepType);

        /// <summary>
        /// This is AddLocalBoolean2 with the keep argument typed as TD_BOOL_KEEP_TYPE rather than
        /// int; the parameter order is otherwise unchanged.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(20)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSolid AddLocalBoolean3([In()] TD_BOOLOPTION_TYPE boolType, [MarshalAs(UnmanagedType.Interface)] [In()] TDSolid pSol1, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] [In()] ref System.Array pFaces1, [MarshalAs(UnmanagedType.Interface)] [In()] TDSolid pSol2, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] [In()] ref System.Array pFaces2, [In()] TD_BOOL_KEEP_TYPE keepType);

        /// <summary>
        /// Spines come as a SAFEARRAY of ISmartId, as in AddSpinedSweep3D. A BDS_ADVISED_MOTION
        /// mode and an IVector are added before the point array. The thickness values travel as a
        /// SAFEARRAY of ILength in pThickvals.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(21)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSolGenSweep AddGenSolidSweep([In()] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref System.Array pProfs, [In()] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref System.Array pSpines, [In()] BDS_ADVISED_MOTION eMotionMode, [In()] [MarshalAs(UnmanagedType.Interface)] IVector pDirection, [In()] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IPoint))] ref System.Array pPts, [In()] bool Close, [In()] bool thin, [In()] ref System.Array thinmiddle, [In()] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))] ref System.Array pThickvals);

        /// <summary>
        /// vEnts is marshaled as a VARIANT, so it can carry a single object or a managed array. A
        /// managed array arrives as a SAFEARRAY wrapped in that VARIANT.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(22)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDSolid AddSolidFromFaces([MarshalAs(UnmanagedType.Struct)] [In()] object vEnts, [In()] TD_SOLID_FROM_FACE_MODE eMode, [In()] bool bIsLinked);
    }
}
