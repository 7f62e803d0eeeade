namespace RalriLia {
    using System.Runtime.InteropServices;
    using System;
    
    
    /// <summary>
    /// A ComImport interface binds to an existing COM interface by its Guid. The CLR maps members
    /// to vtable slots in the order they are declared, so reordering or inserting members changes
    /// which native method a call reaches. TypeLibType 4160 is FDispatchable plus FDual, so DispIds
    /// must also match the type library for late-bound calls. Clone and get_SmartId are declared
    /// again here because a C# interface that derives from another COM interface does not inherit
    /// that interface's slots. SetValue and GetValue, SetStyle and GetStyle, and SetRange and
    /// GetRange are paired setters and getters over the same state.
    /// </summary>
    [ComImport()]
    [Guid("d344208b-c991-11d3-bdd6-00500400405b")]
    [TypeLibType(((short)(4160)))]
    public interface ITDPropClass : IObject {
        
        
        // Member type: Method
        // Member: Clone
        // CallConv: CC_STDCALL
        // ReturnType: VT_DISPATCH
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IObject Clone([In()] [MarshalAs(UnmanagedType.Interface)] Document pDoc);

        
        // Member type: Method
        // Member: get_SmartId
        // CallConv: CC_STDCALL
        // ReturnType: VT_VARIANT
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_SmartId([In()] int trick = 0);

        
        // Member type: Method
        // Member: SetValue
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(11)]
        void SetValue([In()] [MarshalAs(UnmanagedType.Struct)] object typeValue, [In()] int maxElValue);
        
        // Member type: Method
        // Member: GetValue
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(12)]
        void GetValue([MarshalAs(UnmanagedType.Struct)] out object typeValue, out int maxElValue);
        
        // Member type: Method
        // Member: SetStyle
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(24)]
        void SetStyle([In()] TD_TEXT_CASE pCase, [In()] TD_TEXT_FORMAT pFormat, [In()] bool pBlank);
        
        // Member type: Method
        // Member: GetStyle
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(25)]
        void GetStyle(out TD_TEXT_CASE pCase, out TD_TEXT_FORMAT pFormat, out bool pBlank);
        
        // Member type: Method
        // Member: SetRange
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(26)]
        void SetRange([In()] double minValue, [In()] double maxValue);
        
        // Member type: Method
        // Member: GetRange
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(27)]
        void GetRange(out double minValue, out double maxValue);
    }

    /// <summary>
    /// This interface declares only Clone and get_SmartId, with the same DispIds as in
    /// ITDPropClass.
    /// </summary>
    [ComImport()]
    [Guid("d344208d-c991-11d3-bdd6-00500400405b")]
    [TypeLibType(((short)(4160)))]
    public interface ITDProperty : IObject {
        
        
        // Member type: Method
        // Member: Clone
        // CallConv: CC_STDCALL
        // ReturnType: VT_DISPATCH
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IObject Clone([In()] [MarshalAs(UnmanagedType.Interface)] Document pDoc);

        
        // Member type: Method
        // Member: get_SmartId
        // CallConv: CC_STDCALL
        // ReturnType: VT_VARIANT
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_SmartId([In()] int trick = 0);
    }

    /// <summary>
    /// Each factory method returns a new TDPrwObject. The Make methods take a type code, and the
    /// MakeRedef methods take an existing event or entity.
    /// </summary>
    [ComImport()]
    [Guid("56748fb9-6068-11d7-9792-00d0b75313f5")]
    [TypeLibType(((short)(4160)))]
    public interface ITDPrwObjFactory {
        
        
        // Member type: Method
        // Member: MakeEvent
        // CallConv: CC_STDCALL
        // ReturnType: VT_DISPATCH
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDPrwObject MakeEvent([In()] TD_SOLID_PRW_TYPE htype);
        
        // Member type: Method
        // Member: MakeRedefEvent
        // CallConv: CC_STDCALL
        // ReturnType: VT_DISPATCH
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDPrwObject MakeRedefEvent([In()] [MarshalAs(UnmanagedType.Interface)] TDHEvent pEv);
        
        // Member type: Method
        // Member: MakeEntity
        // CallConv: CC_STDCALL
        // ReturnType: VT_DISPATCH
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDPrwObject MakeEntity([In()] TD_OBJECT_TYPE otype);
        
        // Member type: Method
        // Member: MakeRedefEntity
        // CallConv: CC_STDCALL
        // ReturnType: VT_DISPATCH
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TDPrwObject MakeRedefEntity([In()] [MarshalAs(UnmanagedType.Interface)] ITDEntity pEnt);
    }

    /// <summary>
    /// CheckConsistence and GetAnchorPosition2 return results as values or VARIANTs, not as out
    /// parameters. ltype defaults to 0 on CheckConsistence but must be given on GetAnchorPosition.
    /// </summary>
    [ComImport()]
    [Guid("56748fb7-6068-11d7-9792-00d0b75313f5")]
    [TypeLibType(((short)(4160)))]
    public interface ITDPrwObject {
        
        
        // Member type: Method
        // Member: CheckConsistence
        // CallConv: CC_STDCALL
        // ReturnType: TD_PRW_RESULT
        [DispId(2)]
        TD_PRW_RESULT CheckConsistence([In()] int ltype = 0);
        
        // Member type: Method
        // Member: GetPreviewData
        // CallConv: CC_STDCALL
        // ReturnType: VT_ARRAY
        [DispId(3)]
        System.Array GetPreviewData();
        
        // Member type: Method
        // Member: GetAnchorPosition
        // CallConv: CC_STDCALL
        // ReturnType: VT_VARIANT
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object GetAnchorPosition([In()] int ltype);
        
        // Member type: Method
        // Member: GetAnchorPosition2
        // CallConv: CC_STDCALL
        // ReturnType: VT_VARIANT
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object GetAnchorPosition2([In()] [MarshalAs(UnmanagedType.Struct)] object newVal);
    }

    
    /// <summary>
    /// The marshaler name is one assembly-qualified type name split across two literals. It must
    /// stay character-exact or the marshaler fails to load. It wraps the managed IEnumerator in an
    /// IEnumVARIANT so SetData can walk the values as a COM enumeration. setData_SA passes the same
    /// kind of data as SAFEARRAYs, by reference, with names and values in separate arrays.
    /// </summary>
    [ComImport()]
    [Guid("3961ac23-ec03-456e-9087-d5b0b9c20e74")]
    [TypeLibType(((short)(4160)))]
    public interface ITDRawMaterialList {
        
        
        // Member type: Method
        // Member: SetData
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(4)]
        void SetData([In()] [MarshalAs(UnmanagedType.BStr)] string bVal, [In()] [MarshalAs(UnmanagedType.CustomMarshaler, MarshalType="System.Runtime.InteropServices.CustomMarshalers.EnumeratorToEnumVariantMarshaler, CustomMa" +
            "rshalers, Version=4.0.0.0, Culture=neutral, PublicKeyToken=b03f5f7f11d50a3a")] System.Collections.IEnumerator pVal);

        // Member type: Method
        // Member: setData_SA
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(8)]
        void setData_SA([In()] [MarshalAs(UnmanagedType.BStr)] string bVal, [In()] ref System.Array prpName, [In()] ref System.Array pVal);
    }

    /// <summary>
    /// Each Is method reports a flag through an out bool. Each matching Set method takes no
    /// argument, so it can only turn that mode on. Member names and DispIds have to match the type
    /// library as they stand, including spelling.
    /// </summary>
    [ComImport()]
    [Guid("ad3cb101-9dd7-11d5-9a5a-000102538866")]
    [TypeLibType(((short)(4160)))]
    public interface ITDSMSolFlange {
        
        
        // Member type: Method
        // Member: IsDepthSymm
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(3)]
        void IsDepthSymm(out bool depth_sym);
        
        // Member type: Method
        // Member: SetDepthSymm
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(4)]
        void SetDepthSymm();
        
        // Member type: Method
        // Member: IsBendRadiusDer
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(6)]
        void IsBendRadiusDer(out bool derrive_rad);
        
        // Member type: Method
        // Member: SetBendradiusDer
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(7)]
        void SetBendradiusDer();

        // Member type: Method
        // Member: IsAllowanceDer
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(9)]
        void IsAllowanceDer(out bool allowance_der);
        
        // Member type: Method
        // Member: SetAllowanceDer
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(10)]
        void SetAllowanceDer();
        
        // Member type: Method
        // Member: IsThresholdRadiusDer
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(11)]
        void IsThresholdRadiusDer(out bool derrive_thresholdrad);
        
        // Member type: Method
        // Member: SetThresholdRadiusDer
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(13)]
        void SetThresholdRadiusDer();
        
        // Member type: Method
        // Member: IsThickSymm
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(15)]
        void IsThickSymm(out bool depth_sym);
        
        // Member type: Method
        // Member: SetThickSymm
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(16)]
        void SetThickSymm();
    }

    /// <summary>
    /// The DispId on each accessor repeats the DispId of its property. The two must agree for the
    /// getter to resolve. Both properties are read-only.
    /// </summary>
    [ComImport()]
    [Guid("84a5469b-dfc6-48bf-ba81-642278e8f5fa")]
    [TypeLibType(((short)(4160)))]
    public interface ITDSMSolid {
        
        
        // Member type: Property, Getter
        [DispId(1)]
        SMSolProperties SMSolProperties {
            // The returned SMSolProperties is marshaled as an interface pointer.
            [DispId(1)]
            [return: MarshalAs(UnmanagedType.Interface)]
            get;
        }
        
        
        // Member type: Property, Getter
        [DispId(2)]
        System.Array AllBendLines {
            // AllBendLines has no declared element type, so callers have to inspect the element
            // type of the returned array.
            [DispId(2)]
            get;
        }

    }

    /// <summary>
    /// ITDSection derives from ITDEntity. Clone and get_SmartId are declared again so they occupy
    /// their own slots here. isDeleted returns a VT_BOOL that is marshaled to a bool.
    /// </summary>
    [ComImport()]
    [Guid("d344208f-c991-11d3-bdd6-00500400405b")]
    [TypeLibType(((short)(4160)))]
    public interface ITDSection : ITDEntity {
        
        
        // Member type: Method
        // Member: Clone
        // CallConv: CC_STDCALL
        // ReturnType: VT_DISPATCH
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IObject Clone([In()] [MarshalAs(UnmanagedType.Interface)] Document pDoc);
        
        // Member type: Method
        // Member: get_SmartId
        // CallConv: CC_STDCALL
        // ReturnType: VT_VARIANT
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_SmartId([In()] int trick = 0);
        
        // Member type: Method
        // Member: Update
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(12)]
        void Update();
        
        // Member type: Method
        // Member: SetMove
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(13)]
        void SetMove([In()] [MarshalAs(UnmanagedType.Interface)] IMatrix motion);
        
        // Member type: Method
        // Member: Draw
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(14)]
        void Draw();
        
        // Member type: Method
        // Member: isDeleted
        // CallConv: CC_STDCALL
        // ReturnType: VT_BOOL
        [DispId(24)]
        bool isDeleted();
    }

    /// <summary>
    /// Save takes the file name as a BSTR.
    /// </summary>
    [ComImport()]
    [Guid("168e9a55-0715-11d5-ae52-0001027da838")]
    [TypeLibType(((short)(4160)))]
    public interface ITDSmartObject {
        
        
        // Member type: Method
        // Member: Save
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(1)]
        void Save([In()] [MarshalAs(UnmanagedType.BStr)] string filename);
        
        // Member type: Method
        // Member: Break
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(2)]
        void Break();
    }

    /// <summary>
    /// DefiningData returns the snap type together with two reference and data pairs, all through
    /// out parameters. get_Point takes an optional trick argument that defaults to 0.
    /// </summary>
    [ComImport()]
    [Guid("3b438a79-36e4-11d4-9345-0000f87597df")]
    [TypeLibType(((short)(4160)))]
    public interface ITDSnapPt {
        
        
        // Member type: Method
        // Member: get_Point
        // CallConv: CC_STDCALL
        // ReturnType: VT_VARIANT
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_Point([In()] int trick = 0);
        
        // Member type: Method
        // Member: DefiningData
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(5)]
        void DefiningData(out TD_SNAP_TYPE spType, [MarshalAs(UnmanagedType.Interface)] out ISmartId ref1, [MarshalAs(UnmanagedType.Struct)] out object dat1, [MarshalAs(UnmanagedType.Interface)] out ISmartId ref2, [MarshalAs(UnmanagedType.Struct)] out object dat2);
    }

    /// <summary>
    /// get_Solids and set_Solids share DispId 1 because they are the get and put halves of one
    /// dispatch member. The array holds ISmartId references marshaled as VT_DISPATCH. set_Solids
    /// passes it by reference, as the native signature does.
    /// </summary>
    [ComImport()]
    [Guid("a1aa5ab1-7f7f-4c30-b440-b60188a4a3ab")]
    [TypeLibType(((short)(4160)))]
    public interface ITDSolBoolean {
        
        
        // Member type: Method
        // Member: get_Solids
        // CallConv: CC_STDCALL
        // ReturnType: VT_ARRAY
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        System.Array get_Solids();
        
        // Member type: Method
        // Member: set_Solids
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(1)]
        void set_Solids([In()] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref System.Array pVal);
    }

    /// <summary>
    /// Each get_ and set_ pair shares one DispId, the read and write halves of one member.
    /// Boundaries and DriveCurves carry ISmartId elements. Thickness carries ILength elements.
    /// ThinSymmetric and the start-point arrays carry no declared element type, so their contents
    /// are resolved at run time. IsThin reports through an out flag rather than a return value.
    /// </summary>
    [ComImport()]
    [Guid("9993bf44-e5b1-44ab-96ff-1e95966b462e")]
    [TypeLibType(((short)(4160)))]
    public interface ITDSolGenSweep {
        
        
        // Member type: Method
        // Member: get_Boundaries
        // CallConv: CC_STDCALL
        // ReturnType: VT_ARRAY
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        System.Array get_Boundaries();
        
        // Member type: Method
        // Member: set_Boundaries
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(1)]
        void set_Boundaries([In()] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref System.Array pProf);

        // Member type: Method
        // Member: IsThin
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(2)]
        void IsThin(out bool thin);
        
        // Member type: Method
        // Member: get_Thickness
        // CallConv: CC_STDCALL
        // ReturnType: VT_ARRAY
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))]
        System.Array get_Thickness();
        
        // Member type: Method
        // Member: set_Thickness
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(3)]
        void set_Thickness([In()] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ILength))] ref System.Array pThickness);

        // Member type: Method
        // Member: get_ThinSymmetric
        // CallConv: CC_STDCALL
        // ReturnType: VT_ARRAY
        [DispId(6)]
        System.Array get_ThinSymmetric();
        
        // Member type: Method
        // Member: set_ThinSymmetric
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(6)]
        void set_ThinSymmetric([In()] ref System.Array thinmiddle);
        
        // Member type: Method
        // Member: get_DriveCurves
        // CallConv: CC_STDCALL
        // ReturnType: VT_ARRAY
        [DispId(8)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        System.Array get_DriveCurves();
        
        // Member type: Method
        // Member: set_DriveCurves
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(8)]
        void set_DriveCurves([In()] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref System.Array pCurves);
        
        // Member type: Method
        // Member: GetStartPointData
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(9)]
        void GetStartPointData(out System.Array pPts);

        // Member type: Method
        // Member: SetStartPointData
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(10)]
        void SetStartPointData([In()] ref System.Array pPts);
    }

    /// <summary>
    /// The original-surface and new-surface arrays are passed together in one call, and both hold
    /// ISmartId elements.
    /// </summary>
    [ComImport()]
    [Guid("0346623d-f799-4f7b-95db-22ca67debfe2")]
    [TypeLibType(((short)(4160)))]
    public interface ITDSolGlueSrf {
        
        
        // Member type: Method
        // Member: SetSurfaces
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(2)]
        void SetSurfaces([In()] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref System.Array pOrigSrfs, [In()] [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref System.Array pNewSrfs);
    }

    /// <summary>
    /// The thin and normal settings can each be read through an out flag. The setters take no
    /// argument, so SetThinFalse can only clear the thin mode and SetNormal can only set the normal
    /// mode.
    /// </summary>
    [ComImport()]
    [Guid("1ed48e5b-a8fa-11d4-be22-0050040dac32")]
    [TypeLibType(((short)(4160)))]
    public interface ITDSolLinSweep {
        

        // Member type: Method
        // Member: IsThin
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(6)]
        void IsThin(out bool thin);
        
        // Member type: Method
        // Member: SetThinFalse
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(7)]
        void SetThinFalse();

        // Member type: Method
        // Member: IsNormal
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(10)]
        void IsNormal(out bool Normal);
        
        // Member type: Method
        // Member: SetNormal
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(11)]
        void SetNormal();
    }

    /// <summary>
    /// pl2 defaults to null, so SetMirroringPlanes can be called with one plane. GetMirroringPlanes
    /// returns both planes through out parameters.
    /// </summary>
    [ComImport()]
    [Guid("1ed48e65-a8fa-11d4-be22-0050040dac32")]
    [TypeLibType(((short)(4160)))]
    public interface ITDSolMirror {
        
        
        // Member type: Method
        // Member: GetMirroringPlanes
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(1)]
        void GetMirroringPlanes([MarshalAs(UnmanagedType.Interface)] out IPlane pl1, [MarshalAs(UnmanagedType.Interface)] out IPlane pl2);
        
        // Member type: Method
        // Member: SetMirroringPlanes
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(2)]
        void SetMirroringPlanes([In()] [MarshalAs(UnmanagedType.Interface)] IPlane pl1, [In()] [MarshalAs(UnmanagedType.Interface)] IPlane pl2 = null);
        
        // Member type: Method
        // Member: GetBaseSolid
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(4)]
        void GetBaseSolid([MarshalAs(UnmanagedType.Interface)] out ISmartId pBaseSol);

        // Member type: Method
        // Member: SetBiDirectionalFalse
        // CallConv: CC_STDCALL
        // ReturnType: VT_VOID
        [DispId(5)]
        void SetBiDirectionalFalse();
    }
}
