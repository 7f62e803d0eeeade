/*
 * Declares COM interfaces that managed code calls through runtime-callable wrappers. None of them
 * has a body, so each call goes to the native object behind the wrapper, and a failing HRESULT is
 * thrown as a COMException. ITDParRef is the base that ITDParVers, ITDParPlane, ITDParPt,
 * ITDParRLaw, ITDParOption and ITDParSurface extend, each repeating its three members before
 * adding its own. ITDPoint and ITDProfile extend ITDGeomEntity and ITDEntity in the same way,
 * while ITDParRef2 and ITDPartList stand alone. Values returned as object are IDispatch pointers
 * that callers cast to the interface they need, which makes the runtime call QueryInterface.
 */
namespace RalriLia
{



    /// <summary>
    /// TypeLibType 4160 is TypeLibTypeFlags.FDispatchable (4096) plus FDual (64), which marks a
    /// dual interface reachable both through its vtable and through IDispatch. The Guid is the IID
    /// the runtime passes to QueryInterface when a wrapper is cast to this type, so it must match
    /// the native registration exactly.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.Guid("F1B6CD65-3246-11D4-BDF7-00500400405B")]
    [System.Runtime.InteropServices.TypeLibType((System.Int16)4160)]
    public interface ITDParVers : ITDParRef
    {
        #region ITDParRef Methods

        /// <summary>
        /// Base members are repeated with new because a ComImport interface builds its vtable only
        /// from the members it declares itself, in declaration order. Dropping or reordering these
        /// three would move get_Vector and DefiningData onto the wrong slots and call unrelated
        /// native functions.
        /// </summary>
        [System.Runtime.InteropServices.DispId(2)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        new object get_SmartId([System.Runtime.InteropServices.In, System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.DefaultParameterValue(0)]int trick);

        /// <summary>
        /// Same DispId and slot position as ITDParRef.Apply. It takes and returns nothing, so a
        /// failure can only reach the caller as an exception.
        /// </summary>
        [System.Runtime.InteropServices.DispId(5)]
        new void Apply();

        /// <summary>
        /// pVal goes in only, as an interface pointer rather than a VARIANT.
        /// </summary>
        [System.Runtime.InteropServices.DispId(6)]
        new void findCycle([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]TDHEvent pVal);

        #endregion

        #region ITDParVers Methods

        /// <summary>
        /// DispId 10 starts the members this interface adds after the inherited 2, 5 and 6. The
        /// result is an untyped IDispatch, and omitting trick sends 0.
        /// </summary>
        [System.Runtime.InteropServices.DispId(10)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object get_Vector([System.Runtime.InteropServices.In, System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.DefaultParameterValue(0)]int trick);

        /// <summary>
        /// a and b are filled by the callee. opt is by ref, so the caller must assign it before the
        /// call and should read it again afterwards, since the native side can overwrite it.
        /// </summary>
        [System.Runtime.InteropServices.DispId(11)]
        void DefiningData([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]out ISmartId a, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]out ISmartId b,
    ref TD_DIRECTION_TYPE opt);

        #endregion
    }


    /// <summary>
    /// Its three members take the first vtable slots after the IDispatch methods in every interface
    /// here that extends it. That is why each of those repeats them in exactly this order.
    /// </summary>
    [System.Runtime.InteropServices.TypeLibType((System.Int16)4160)]
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.Guid("805BC800-2CB9-11D4-BDF5-00500400405B")]
    public interface ITDParRef
    {
        #region ITDParRef Methods

        /// <summary>
        /// trick carries Optional with a default of 0, so C# callers may leave it out. A null
        /// native pointer comes back as a null object.
        /// </summary>
        [System.Runtime.InteropServices.DispId(2)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object get_SmartId([System.Runtime.InteropServices.In, System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.DefaultParameterValue(0)]int trick);

        /// <summary>
        /// Parameterless. Derived interfaces must keep it second among the repeated members.
        /// </summary>
        [System.Runtime.InteropServices.DispId(5)]
        void Apply();

        /// <summary>
        /// Last of the shared block. Anything added after it in a derived interface starts at the
        /// next vtable slot.
        /// </summary>
        [System.Runtime.InteropServices.DispId(6)]
        void findCycle([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]TDHEvent pVal);

        #endregion
    }



    /// <summary>
    /// The layout is identical to ITDParVers apart from the added members. DispIds 10 and 11 are
    /// reused for different methods, which is allowed because DispIds only need to be unique within
    /// one interface.
    /// </summary>
    [System.Runtime.InteropServices.Guid("4D95882D-411A-11D4-9348-0000F87597DF")]
    [System.Runtime.InteropServices.TypeLibType((System.Int16)4160)]
    [System.Runtime.InteropServices.ComImport]
    public interface ITDParPlane : ITDParRef
    {
        #region ITDParRef Methods

        /// <summary>
        /// Repeated base member, first in the shared block.
        /// </summary>
        [System.Runtime.InteropServices.DispId(2)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        new object get_SmartId([System.Runtime.InteropServices.In, System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.DefaultParameterValue(0)]int trick);

        [System.Runtime.InteropServices.DispId(5)]
        new void Apply();

        [System.Runtime.InteropServices.DispId(6)]
        new void findCycle([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]TDHEvent pVal);

        #endregion

        #region ITDParPlane Methods

        /// <summary>
        /// Returns an untyped IDispatch, which callers cast before use.
        /// </summary>
        [System.Runtime.InteropServices.DispId(10)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object get_Plane([System.Runtime.InteropServices.In, System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.DefaultParameterValue(0)]int trick);

        /// <summary>
        /// Both arrays come back as SAFEARRAYs of IDispatch elements typed as ISmartId, each paired
        /// with its own type code. The runtime surfaces them as System.Array, so use GetLowerBound
        /// and GetUpperBound rather than assuming zero-based indexing, and cast each element to
        /// ISmartId.
        /// </summary>
        [System.Runtime.InteropServices.DispId(11)]
        void DefiningData([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))]out System.Array primaryRefs,
    out TD_PARPLANE_PRIMARY_TYPE ptype, [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))]out System.Array
    secondaryRefs, out TD_PARPLANE_SECONDARY_TYPE stype);

        #endregion
    }


    /// <summary>
    /// Repeats the inherited ITDGeomEntity members, with DispIds 3, 5, 12, 13, 14 and 24, in their
    /// base order, then adds get_Point at DispId 51. Inserting a member between the repeated ones
    /// would shift get_Point's slot.
    /// </summary>
    [System.Runtime.InteropServices.TypeLibType((System.Int16)4160)]
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.Guid("C0B84BF3-B910-11D3-BDCF-00500400405B")]
    public interface ITDPoint : ITDGeomEntity
    {
        /// <summary>
        /// pDoc goes in as an interface pointer. The result is typed IObject rather than IDispatch,
        /// so it needs no cast to reach IObject members.
        /// </summary>
        [System.Runtime.InteropServices.DispId(3)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        new IObject Clone([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]Document pDoc);

        [System.Runtime.InteropServices.DispId(5)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        new object get_SmartId([System.Runtime.InteropServices.In, System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.DefaultParameterValue(0)]int trick);

        /// <summary>
        /// Parameterless. It keeps its inherited position in the vtable.
        /// </summary>
        [System.Runtime.InteropServices.DispId(12)]
        new void Update();

        /// <summary>
        /// motion goes in only, as an IMatrix interface pointer.
        /// </summary>
        [System.Runtime.InteropServices.DispId(13)]
        new void SetMove([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]IMatrix motion);

        [System.Runtime.InteropServices.DispId(14)]
        new void Draw();

        /// <summary>
        /// A bool on these COM interfaces marshals as VARIANT_BOOL by default, so the native side
        /// writes a 2-byte value where any nonzero value reads as true.
        /// </summary>
        [System.Runtime.InteropServices.DispId(24)]
        new bool isDeleted();

        /// <summary>
        /// DispId 51 here, while ITDParPt has its own get_Point at DispId 10 on a different IID.
        /// The two are not interchangeable through a cast.
        /// </summary>
        [System.Runtime.InteropServices.DispId(51)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object get_Point([System.Runtime.InteropServices.In, System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.DefaultParameterValue(0)]int trick);
    }


    /// <summary>
    /// Does not inherit ITDParRef, so a wrapper cast to this type exposes only these two methods.
    /// Reaching the ITDParRef members needs a separate cast, which is its own QueryInterface.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.TypeLibType((System.Int16)4160)]
    [System.Runtime.InteropServices.Guid("DD851073-F2E8-47C9-AA18-B36A8EF66238")]
    public interface ITDParRef2
    {
        #region ITDParRef2 Methods

        /// <summary>
        /// Parameterless, at DispId 1.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1)]
        void Replay();

        /// <summary>
        /// Takes an ISmartId in and returns a typed ITDParRef2, so the result needs no cast. A null
        /// native result arrives as null.
        /// </summary>
        [System.Runtime.InteropServices.DispId(4)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        ITDParRef2 MakeRelative([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]ISmartId reference);

        #endregion
    }


    /// <summary>
    /// Dual interface with a single member.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.Guid("9094EB1F-7179-4D57-966E-E8F350BF43F5")]
    [System.Runtime.InteropServices.TypeLibType((System.Int16)4160)]
    public interface ITDPartList
    {
        /// <summary>
        /// Update at DispId 1 is the only call this interface exposes.
        /// </summary>
        [System.Runtime.InteropServices.DispId(1)]
        void Update();
    }

    /// <summary>
    /// Repeats the ITDEntity members first, then adds loop queries, constraint editing, solving and
    /// entity management at DispIds 43 to 67. Constraints and geometry are passed as ISmartId
    /// throughout. AddConstraint hands one out, and the constraint accessors below take one in.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.TypeLibType((System.Int16)4160)]
    [System.Runtime.InteropServices.Guid("D3442089-C991-11D3-BDD6-00500400405B")]
    public interface ITDProfile : ITDEntity
    {
        [System.Runtime.InteropServices.DispId(3)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        new IObject Clone([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]Document pDoc);

        [System.Runtime.InteropServices.DispId(5)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        new object get_SmartId([System.Runtime.InteropServices.In, System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.DefaultParameterValue(0)]int trick);

        [System.Runtime.InteropServices.DispId(12)]
        new void Update();

        [System.Runtime.InteropServices.DispId(13)]
        new void SetMove([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]IMatrix motion);

        [System.Runtime.InteropServices.DispId(14)]
        new void Draw();

        [System.Runtime.InteropServices.DispId(24)]
        new bool isDeleted();

        /// <summary>
        /// The answer comes through the out parameter, not the return value, and marshals as
        /// VARIANT_BOOL.
        /// </summary>
        [System.Runtime.InteropServices.DispId(43)]
        void IsOpenLoop([System.Runtime.InteropServices.In] int nLoop, out bool ptype);

        /// <summary>
        /// Unlike IsOpenLoop, the int result is the method's return value.
        /// </summary>
        [System.Runtime.InteropServices.DispId(44)]
        int get_StartLoopIndex([System.Runtime.InteropServices.In] int nLoop);

        /// <summary>
        /// cType, ent1 and ent2 go in. pIsDim is written by the callee as an ISmartId interface
        /// pointer, the same type the constraint getters, setters and RemoveConstraint accept.
        /// </summary>
        [System.Runtime.InteropServices.DispId(46)]
        void AddConstraint([System.Runtime.InteropServices.In] TD_CONSTRAINT_TYPE cType,
            [System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] ISmartId ent1,
            [System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] ISmartId ent2,
            [System.Runtime.InteropServices.MarshalAs(
               System.Runtime.InteropServices.UnmanagedType.Interface)]out ISmartId pIsDim);

        /// <summary>
        /// Returns the value as the result and the constraint type through dcType.
        /// put_DimConstraint at DispId 52 takes the same ISmartId with a new double.
        /// </summary>
        [System.Runtime.InteropServices.DispId(51)]
        double get_DimConstraint(
            [System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] ISmartId iSId,
            out TD_CONSTRAINT_TYPE dcType);

        [System.Runtime.InteropServices.DispId(52)]
        void put_DimConstraint(
            [System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] ISmartId iSId,
           [System.Runtime.InteropServices.In] double newVal);

        /// <summary>
        /// The enum travels as its underlying integer.
        /// </summary>
        [System.Runtime.InteropServices.DispId(53)]
        TD_CONSTRAINT_TYPE get_GeomConstraint(
            [System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] ISmartId iSId);

        /// <summary>
        /// Parameterless.
        /// </summary>
        [System.Runtime.InteropServices.DispId(54)]
        void Solve();
        /// <summary>
        /// consId carries no In attribute, unlike its neighbours, but a by-value interface
        /// parameter is passed inward either way.
        /// </summary>
        [System.Runtime.InteropServices.DispId(56)]
        void RemoveConstraint(
            [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]ISmartId consId);

        /// <summary>
        /// Returns a SAFEARRAY of ISmartId elements as System.Array, whose bounds should be read
        /// from the array rather than assumed.
        /// </summary>
        [System.Runtime.InteropServices.DispId(57)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))]
        System.Array get_ConstrainedObj(
            [System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] ISmartId pConstr);

        /// <summary>
        /// pCurves is passed by ref as a SAFEARRAY of ISmartId, so the caller must supply a
        /// System.Array variable, not an expression. autoConstraint travels as VARIANT_BOOL, and
        /// pWp as a TDArs interface pointer.
        /// </summary>
        [System.Runtime.InteropServices.DispId(58)]
        void SetData(
            [System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))]
            ref System.Array pCurves,
             [System.Runtime.InteropServices.In] bool autoConstraint,
             [System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TDArs pWp);

        /// <summary>
        /// The result comes through an out VARIANT_BOOL.
        /// </summary>
        [System.Runtime.InteropServices.DispId(60)]
        void Is2dProfile(out bool is2d);

        /// <summary>
        /// Both entities go in only. The first is the one removed and the second its replacement.
        /// </summary>
        [System.Runtime.InteropServices.DispId(61)]
        void SubstituteEntity(
            [System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] ISmartId pEntityToRemove,
            [System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] ISmartId pEntityToSubst);

        /// <summary>
        /// pEntityToRemove goes in only.
        /// </summary>
        [System.Runtime.InteropServices.DispId(62)]
        void RemoveEntity(
            [System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] ISmartId pEntityToRemove);

        /// <summary>
        /// UnmanagedType.Struct on an object parameter marshals it as a VARIANT, whose type the
        /// runtime chooses from the value passed. isReference travels as VARIANT_BOOL.
        /// </summary>
        [System.Runtime.InteropServices.DispId(63)]
        void AddEntities(
            [System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object pEntities,
             [System.Runtime.InteropServices.In] bool isReference);

        /// <summary>
        /// pEntities is also a VARIANT. addCoincidenceConstraint is a VARIANT_BOOL.
        /// </summary>
        [System.Runtime.InteropServices.DispId(64)]
        void MakeReference(
            [System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object pEntities,
            [System.Runtime.InteropServices.In] bool addCoincidenceConstraint);

        /// <summary>
        /// Takes the same VARIANT form as MakeReference, with no flag.
        /// </summary>
        [System.Runtime.InteropServices.DispId(65)]
        void UnMakeReference(
            [System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Struct)] object pEntities);

        /// <summary>
        /// The mask is a plain 32-bit int passed by value.
        /// </summary>
        [System.Runtime.InteropServices.DispId(66)]
        void AutoConstrain(
        [System.Runtime.InteropServices.In] int autoConstrMask);

        /// <summary>
        /// workPlane goes in with a VARIANT_BOOL copyFlag, and the result is typed TDProfile, so it
        /// needs no cast.
        /// </summary>
        [System.Runtime.InteropServices.DispId(67)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]
        TDProfile SetWp(
             [System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] TDArs workPlane,
             [System.Runtime.InteropServices.In] bool copyFlag);
    }


    /// <summary>
    /// Same shared base block as the other ITDPar interfaces, plus one getter.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.Guid("3EE77A88-3616-11D4-9345-0000F87597DF")]
    [System.Runtime.InteropServices.TypeLibType((System.Int16)4160)]
    public interface ITDParPt : ITDParRef
    {
        #region ITDParRef Methods

        [System.Runtime.InteropServices.DispId(2)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        new object get_SmartId([System.Runtime.InteropServices.In, System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.DefaultParameterValue(0)]int trick);

        [System.Runtime.InteropServices.DispId(5)]
        new void Apply();

        [System.Runtime.InteropServices.DispId(6)]
        new void findCycle([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]TDHEvent pVal);

        #endregion

        #region ITDParPt Methods

        /// <summary>
        /// DispId 10 on this IID. It returns an untyped IDispatch.
        /// </summary>
        [System.Runtime.InteropServices.DispId(10)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object get_Point([System.Runtime.InteropServices.In, System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.DefaultParameterValue(0)]int trick);

        #endregion
    }


    /// <summary>
    /// Repeats the ITDParRef block, then adds two getter/setter pairs at DispIds 11–12 and 15–16.
    /// </summary>
    [System.Runtime.InteropServices.TypeLibType((System.Int16)4160)]
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.Guid("81D9646F-50DA-11D4-9349-0000F87597DF")]
    public interface ITDParRLaw : ITDParRef
    {
        #region ITDParRef Methods

        [System.Runtime.InteropServices.DispId(2)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        new object get_SmartId([System.Runtime.InteropServices.In, System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.DefaultParameterValue(0)]int trick);

        [System.Runtime.InteropServices.DispId(5)]
        new void Apply();

        [System.Runtime.InteropServices.DispId(6)]
        new void findCycle([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]TDHEvent pVal);

        #endregion

        #region ITDParRLaw Methods

        /// <summary>
        /// Both arrays are SAFEARRAYs whose elements are typed as ITDParRef. The two visibility
        /// flags come back as VARIANT_BOOLs. put_RadiiAndPoints takes the same four values in the
        /// same order.
        /// </summary>
        [System.Runtime.InteropServices.DispId(11)]
        void get_RadiiAndPoints([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ITDParRef))]out System.Array rVal,
             [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ITDParRef))]out System.Array pVal,
    out bool start_R_visibility, out bool end_R_visibility);

        /// <summary>
        /// Both arrays are by ref, so callers must pass System.Array variables. The visibility
        /// flags go in as VARIANT_BOOLs.
        /// </summary>
        [System.Runtime.InteropServices.DispId(12)]
        void put_RadiiAndPoints(
            [System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ITDParRef))] ref System.Array rVal,
             [System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType = System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ITDParRef))] ref System.Array pVal,
             [System.Runtime.InteropServices.In] bool start_R_visibility,
             [System.Runtime.InteropServices.In] bool end_R_visibility);

        /// <summary>
        /// Three interface pointers are written by the callee. pApplyPt is typed TDParPt, while the
        /// other two are ITDParRef.
        /// </summary>
        [System.Runtime.InteropServices.DispId(15)]
        void get_ConstantArcLength(
            [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]out ITDParRef pRadius,
            [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]out TDParPt pApplyPt,
            [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]out ITDParRef pArcLength);

        /// <summary>
        /// Setter counterpart with the same three types in the same order, all passed in only.
        /// </summary>
        [System.Runtime.InteropServices.DispId(16)]
        void put_ConstantArcLength(
            [System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]ITDParRef pRadius,
            [System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]TDParPt pApplyPt,
            [System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]ITDParRef pArcLength);

        #endregion
    }


    /// <summary>
    /// Base block plus a single getter at DispId 10.
    /// </summary>
    [System.Runtime.InteropServices.ComImport]
    [System.Runtime.InteropServices.Guid("77B3D449-46A7-11D4-9348-0000F87597DF")]
    [System.Runtime.InteropServices.TypeLibType((System.Int16)4160)]
    public interface ITDParOption : ITDParRef
    {
        #region ITDParRef Methods

        [System.Runtime.InteropServices.DispId(2)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        new object get_SmartId([System.Runtime.InteropServices.In, System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.DefaultParameterValue(0)]int trick);

        [System.Runtime.InteropServices.DispId(5)]
        new void Apply();

        [System.Runtime.InteropServices.DispId(6)]
        new void findCycle([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]TDHEvent pVal);

        #endregion

        #region ITDParOption Methods

        /// <summary>
        /// Returns an untyped IDispatch, and omitting trick sends 0.
        /// </summary>
        [System.Runtime.InteropServices.DispId(10)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        object get_Option([System.Runtime.InteropServices.In, System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.DefaultParameterValue(0)]int trick);

        #endregion
    }


    /// <summary>
    /// Adds no members of its own. A cast to it succeeds only when the native object answers
    /// QueryInterface for this IID.
    /// </summary>
    [System.Runtime.InteropServices.TypeLibType((System.Int16)4160)]
    [System.Runtime.InteropServices.Guid("77B3D451-46A7-11D4-9348-0000F87597DF")]
    [System.Runtime.InteropServices.ComImport]
    public interface ITDParSurface : ITDParRef
    {
        #region ITDParRef Methods

        /// <summary>
        /// Repeated base member, which must stay first.
        /// </summary>
        [System.Runtime.InteropServices.DispId(2)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.IDispatch)]
        new object get_SmartId([System.Runtime.InteropServices.In, System.Runtime.InteropServices.Optional, System.Runtime.InteropServices.DefaultParameterValue(0)]int trick);

        /// <summary>
        /// Repeated base member, which must stay second.
        /// </summary>
        [System.Runtime.InteropServices.DispId(5)]
        new void Apply();

        /// <summary>
        /// Repeated base member, which must stay third.
        /// </summary>
        [System.Runtime.InteropServices.DispId(6)]
        new void findCycle([System.Runtime.InteropServices.In, System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)]TDHEvent pVal);

        #endregion
    }



}
