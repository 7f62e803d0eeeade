#pragma warning disable 1591

namespace RalriLia
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System;


    /// <summary>
    ///Component Creator Functions interface
    /// </summary>
    [ComImport]
    [Guid("68f93d32-2c15-11d6-9ab7-000102538866")]
    [TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    public interface IComponentCreator
    {
        /// <summary>
        ///Add Component From File
        ///</summary>
        /// <returns>
        ///Component created
        ///       </returns>
        /// <param name="filename">
        ///Variable for adding a path to the called file
        ///       </param>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDComponent AddComponentFromFile([In] [MarshalAs(UnmanagedType.BStr)] string filename);
        //
        // Summary:
        //     Add a component from entities
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDComponent AddComponent([In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pEntities, [In] TD_EXT_REF_REDEF mode, [In] [MarshalAs(UnmanagedType.BStr)] string compName);
        //
        ///<summary>
        ///GenerateNewComponentName
        ///<para>Call GenerateNewComponentName with no arguments to ask the kernel to generate a unique name for a new Component. </para> 
        ///</summary>
        /// <returns>
        ///Variable for result name
        ///       </returns>
        /// <param name="compName">
        ///Input component name </param>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GenerateNewComponentName([In] [MarshalAs(UnmanagedType.BStr)] string compName = "");
        //
        // Summary:
        //      Add a component from a Def and a Matrix
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDComponent AddComponentFromDef([In] [MarshalAs(UnmanagedType.Interface)] TDComponentDef pcompDef, [In] [MarshalAs(UnmanagedType.Interface)] IMatrix pMat);
        //
        // Summary:
        //     Add a sheet metal wizard
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))]
        Array AddSMWizard([In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array remFace, [In] ref Array pSMBendGroupData, [In] ref Array pSMIntRipGroupData, [In] ref Array pSMResPartData);
        //
        // Summary:
        //     Add a mold split
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(6)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))]
        Array AddTMMoldSplit([In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pMoldParts, [In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pPartingSkins, [In] [MarshalAs(UnmanagedType.IDispatch)] object pTMWorkPieceData, [In] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pSlideCores);
        //
        // Summary:
        //     Add a split volume
        //     Returns the split volume occurrence.
        //     pCoreOrCavity: input mold object Core or Cavity
        //     pCutOffInsert: input cut off object
        //     splitBoolTyp: input split boolean type
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(7)]
        [return: MarshalAs(UnmanagedType.Interface)]
        ISmartId AddTMSplitVolume([In] [MarshalAs(UnmanagedType.Interface)] ISmartId pCoreOrCavity, [In] [MarshalAs(UnmanagedType.IDispatch)] object pCutOffInsert, [In] TD_TM_SPLIT_VOLUME_BOOL_TYPE splitBoolTyp);
        //
        // Summary:
        //     Add cooling
        //     Returns the cooling occurrences.
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(8)]
        Array AddTMCooling([In] [MarshalAs(UnmanagedType.Interface)] ISmartId pCoolingPath, [In] [MarshalAs(UnmanagedType.Interface)] TMCoolingHoleData pDefcoolingData, [In] ref Array pCoolingData, [In] [MarshalAs(UnmanagedType.BStr)] string pCatlgName, [In] bool pPlugCheckOnOff, [In] [MarshalAs(UnmanagedType.BStr)] string pPlugCatlgName, [In] [MarshalAs(UnmanagedType.BStr)] string pPlugRowId, [In] bool pNippleCheckOnOff, [In] [MarshalAs(UnmanagedType.BStr)] string pNippleCatlgName, [In] [MarshalAs(UnmanagedType.BStr)] string pNippleRowId, [In] bool pOringCheckOnOff, [In] [MarshalAs(UnmanagedType.BStr)] string pOringCatlgName, [In] [MarshalAs(UnmanagedType.BStr)] string pOringRowId, [In] bool pRfgholeCheckOnOff);
    }

    /// <summary>
    ///Connects Curves  interface
    /// </summary>
    [ComImport]
    [Guid("2f3070d7-9765-4312-ac9a-db6ec320aebe")]
    [TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    public interface IConnectCurveContinuityManager
    {
        // Summary:
        //     True if all curves have the same level of contintuity
        [DispId(1)]
        bool IsSameContinuity
        {
            // Reads the flag under DispId 1. Both accessors are InternalCall, so the call goes
            // through the COM wrapper with no managed body.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1)]
            get;
            // Writes the flag. The In attribute marshals the bool only toward the COM object.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1)]
            [param: In]
            set;
        }

        // Summary:
        //     Level of the continuity
        [DispId(2)]
        CONNECTCURVE_CONTINUITY_TYPE SameContinuity
        {
            // Reads the shared continuity level under DispId 2, matching the property.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(2)]
            get;
            // Sets the level applied when IsSameContinuity holds. The value is passed In under
            // DispId 2.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(2)]
            [param: In]
            set;
        }

        // Summary:
        //     Level of the continuity by entity
        [IndexerName("Continuity")]
        [DispId(3)]
        CONNECTCURVE_CONTINUITY_TYPE this[[In] CONNECTCURVE_WHICH_ENTITY pNumEntity]
        {
            // The getter keeps DispId 3, the same as the indexer, so COM treats it as one
            // parameterized property, Continuity, keyed by CONNECTCURVE_WHICH_ENTITY. If the
            // accessor's DispId differed from the property's, late-bound callers would reach a
            // different member.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(3)]
            get;
            // The setter also takes the entity key before the value and uses the same DispId 3.
            // Each entity gets its own continuity level, separate from SameContinuity.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(3)]
            [param: In]
            set;
        }
    }

    /// <summary>
    ///Connects Curves status data interface
    /// </summary>
    [ComImport]
    [Guid("2A098C39-1946-43B8-8FA2-444FFB4E2800")]
    [TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    public interface IConnectCurveData
    {
        // Summary:
        //     Curve entity
        [DispId(1)]
        ISmartId Entity
        {
            // The getter returns the curve as a raw COM interface pointer
            // (UnmanagedType.Interface), not as a VARIANT. Its DispId 1 must match the property.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
            // The setter passes the entity as an interface pointer, marked In, so the value only
            // travels from caller to object.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1)]
            [param: In]
            [param: MarshalAs(UnmanagedType.Interface)]
            set;
        }

        // Summary:
        //     First parameter
        [DispId(2)]
        double UParam
        {
            // Reads the first parameter as a double under DispId 2.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(2)]
            get;
            // The setter sends the double In under the same DispId 2.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(2)]
            [param: In]
            set;
        }

        // Summary:
        //     Second parameter
        [DispId(3)]
        double VParam
        {
            // Reads the second parameter as a double under DispId 3.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(3)]
            get;
            // Writes the second parameter, marked In, under DispId 3.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(3)]
            [param: In]
            set;
        }

        // Summary:
        //     Tangency direction
        [DispId(4)]
        IVector TangentDirection
        {
            // The tangent direction comes back as an IVector interface pointer with DispId 4, the
            // same as its property.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(4)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
            // The setter sends the IVector as an In interface pointer under the shared DispId 4.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(4)]
            [param: In]
            [param: MarshalAs(UnmanagedType.Interface)]
            set;
        }

        // Summary:
        //     Cutting plane
        [DispId(5)]
        IAngle CuttingPlane
        {
            // The cutting plane is typed IAngle and is read as an interface pointer under DispId
            // 5.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(5)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
            // The setter for the IAngle value is marked In and uses DispId 5, matching the getter.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(5)]
            [param: In]
            [param: MarshalAs(UnmanagedType.Interface)]
            set;
        }
    }

    /// <summary>
    ///Connect Curves Entities Interface
    /// </summary>
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    [Guid("5A53C603-4BC4-4EF8-B478-BBECAE02D785")]
    public interface IConnectCurveEntities
    {
        // Summary:
        //     Curve data by entity
        [IndexerName("Data")]
        [DispId(1)]
        IConnectCurveData this[[In] CONNECTCURVE_WHICH_ENTITY pNumEntity]
        {
            // Data has only a getter, so callers cannot swap the per-entity IConnectCurveData
            // object. They change it through the returned interface's own setters instead.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
    }

    /// <summary>
    ///Connect Curves Helper Interface
    /// </summary>
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    [Guid("0B9EAD1B-E273-41DE-9932-BD3C9D513183")]
    public interface IConnectCurveHelper
    {
        // Summary:
        //     Get the possible Creation type
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(6)]
        void GetPossibleCreationType(out CONNECTCURVE_CREATION_TYPE pdefaultType, out Array pVal);

        // Summary:
        //     Get the possible Weight type for the given entity
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(7)]
        void GetPossibleWeightType([In] CONNECTCURVE_WHICH_ENTITY pNumEntity, out CONNECTCURVE_WEIGHT_TYPE pdefaultType, out Array pVal);
    }

    /// <summary>
    ///Connects Curves Result interface
    /// </summary>
    [ComImport]
    [Guid("86FCEB37-6B53-42D3-B67C-E422C7A5DD25")]
    [TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    public interface IConnectCurveResultManager
    {
        // Summary:
        //     Default apply or default preview
        [DispId(1)]
        CONNECTCURVE_DEFAULT_TYPE Default
        {
            // Reads whether apply or preview is the default, under DispId 1.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1)]
            get;
            // The setter takes a CONNECTCURVE_DEFAULT_TYPE value, passed In under DispId 1.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1)]
            [param: In]
            set;
        }

        // Summary:
        //     Result type of curve
        [DispId(2)]
        CONNECTCURVE_CREATION_TYPE CreationType
        {
            // Reads the result curve type under DispId 2. Which types are allowed can be queried
            // from IConnectCurveHelper.GetPossibleCreationType.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(2)]
            get;
            // Writes the creation type under the shared DispId 2.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(2)]
            [param: In]
            set;
        }

        // Summary:
        //     Hide original curves
        [DispId(3)]
        bool HideOrigCv
        {
            // Reads whether the original curves are hidden, under DispId 3.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(3)]
            get;
            // Writes the hide flag, marked In, under DispId 3.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(3)]
            [param: In]
            set;
        }

        // Summary:
        //     Advanced approximation data
        [DispId(4)]
        AdvCvApproxData JoinApproxData
        {
            // JoinApproxData is read-only. The approximation settings are changed on the returned
            // AdvCvApproxData interface, not by assigning a new one here.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(4)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
    }

    /// <summary>
    /// Connects Curves Weight Interface
    /// </summary>
    [ComImport]
    [Guid("C3AF5439-0384-4355-BBB7-38F689F30B67")]
    [TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    public interface IConnectCurveWeightManager
    {
        // Summary:
        //     Weight by entity
        [IndexerName("Weight")]
        [DispId(1)]
        double this[[In] CONNECTCURVE_WHICH_ENTITY pNumEntity]
        {
            // The getter shares DispId 1 with the Weight indexer. The key picks which entity's
            // weight is read as a double.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1)]
            get;
            // The setter writes the weight for one entity only; the other entity's weight is a
            // separate indexed value. The derivative weights below use get_/set_ method pairs with
            // SpecialName instead of an indexer, and each pair must keep one shared DispId.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(1)]
            [param: In]
            set;
        }

        // Summary:
        //     Weight type
        [DispId(2)]
        CONNECTCURVE_WEIGHT_TYPE WeightType
        {
            // Reads the weight type under DispId 2. The allowed types per entity come from
            // IConnectCurveHelper.GetPossibleWeightType.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(2)]
            get;
            // Writes the weight type, marked In, under the same DispId 2.
            [MethodImpl(MethodImplOptions.InternalCall)]
            [DispId(2)]
            [param: In]
            set;
        }

        // Summary:
        //     Weight of second derivate
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        [SpecialName]
        double get_SecondDerivWeight([In] CONNECTCURVE_WHICH_ENTITY pNumEntity);
        // Summary:
        //     Weight of second derivate
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        [SpecialName]
        void set_SecondDerivWeight([In] CONNECTCURVE_WHICH_ENTITY pNumEntity, [In] double pVal);
        // Summary:
        //     Weight of third derivate
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        [SpecialName]
        double get_ThirdDerivWeight([In] CONNECTCURVE_WHICH_ENTITY pNumEntity);
        // Summary:
        //     Weight of third derivate
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        [SpecialName]
        void set_ThirdDerivWeight([In] CONNECTCURVE_WHICH_ENTITY pNumEntity, [In] double pVal);
        // Summary:
        //     Weight of fourth derivate
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        [SpecialName]
        double get_FourthDerivWeight([In] CONNECTCURVE_WHICH_ENTITY pNumEntity);
        // Summary:
        //     Weight of fourth derivate
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        [SpecialName]
        void set_FourthDerivWeight([In] CONNECTCURVE_WHICH_ENTITY pNumEntity, [In] double pVal);
    }
}
