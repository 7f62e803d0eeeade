/*
 * Declares managed wrappers for COM classes of feature objects, so .NET code can create them and
 * call into them. Every method is an extern InternalCall with no managed body: the runtime
 * forwards each call to the COM object created from the class's Guid. Each class lists an
 * I-prefixed interface and a same-named interface without the prefix, and ClassInterfaceType.None
 * means no class interface is generated for callers to bind to. Getter and setter pairs marked
 * SpecialName share one DispId and act as one COM property. Entity lists cross the boundary as
 * SAFEARRAYs of IDispatch typed as ISmartId, and lengths, axes and vectors go as interface
 * pointers.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;
    
    
    /// <summary>
    /// ComImport makes new TDFeatPatternClass() create the COM object registered under this Guid
    /// instead of a managed instance. If that Guid is not registered on the machine, construction
    /// throws a COMException before any member can be called.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("1ED48E8A-A8FA-11D4-BE22-0050040DAC32")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class TDFeatPatternClass : RalriLia.ITDFeatPattern, TDFeatPattern
    {
        
        /// <summary>
        /// This getter and the setter below share DispId 17, which is how IDispatch exposes one
        /// property name for both reading and writing. The array has no SafeArray subtype declared,
        /// unlike the curve and surface accessors below, so its element type is left to default
        /// array marshaling.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(17)]
        public virtual extern System.Array get_SuppCopiesIndexes();
        
        /// <summary>
        /// The index array is passed by ref with InAttribute, so it is marshaled inbound only:
        /// changes the component makes to the array are not copied back into the caller's variable.
        /// The caller must pass an assigned array reference, as ref requires.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(17)]
        public virtual extern void set_SuppCopiesIndexes([System.Runtime.InteropServices.InAttribute()] ref System.Array index);
        
        /// <summary>
        /// The answer comes back through an out bool rather than a return value, so the caller can
        /// pass an unassigned variable. A failing HRESULT from the component is turned into an
        /// exception instead of being returned.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(18)]
        public virtual extern void IsBiDirectional(out bool bidir);
        
        /// <summary>
        /// Takes no arguments and returns nothing, so the only sign of failure on the COM side is
        /// an exception thrown by the interop layer.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(19)]
        public virtual extern void SetBiDirectionalFalse();
        
        /// <summary>
        /// Sets the second direction in one call: a direction type, a placement mode, an axis and a
        /// vector, a copy count, and two lengths. pAxis and pDir are both marshaled as interface
        /// pointers, so passing null sends a null pointer, and the component decides how to treat
        /// it. pStep and pDim are both ILength, so swapping them compiles without error. Keep this
        /// argument order.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(20)]
        public virtual extern void SetSecDirectionDatas([System.Runtime.InteropServices.InAttribute()] TD_PATTDIR_TYPE ptyp, [System.Runtime.InteropServices.InAttribute()] TD_PATTPLACE_MODE mode, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.IAxis pAxis, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.IVector pDir, [System.Runtime.InteropServices.InAttribute()] int nCopy, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.ILength pStep, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.ILength pDim);
        
        /// <summary>
        /// Of the first-direction setters, Fit takes a copy count plus pDim, Filled takes pDim plus
        /// pStep with no count, and Fixed takes a count plus pStep. The three Second setters at
        /// DispIds 24 to 26 repeat these shapes.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(21)]
        public virtual extern void SetFirstFit([System.Runtime.InteropServices.InAttribute()] int nCopies, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.ILength pDim);
        
        /// <summary>
        /// The order here is pDim first and then pStep, the reverse of the step-last layout in
        /// SetFirstFixed. Both parameters are ILength, so the compiler does not catch a swapped
        /// pair.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(22)]
        public virtual extern void SetFirstFilled([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.ILength pDim, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.ILength pStep);
        
        /// <summary>
        /// The copy count is a plain int passed by value, and the step length is an interface
        /// pointer. No range check happens on the managed side, so zero or negative counts reach
        /// the component unchanged.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(23)]
        public virtual extern void SetFirstFixed([System.Runtime.InteropServices.InAttribute()] int nCopies, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.ILength pStep);
        
        /// <summary>
        /// Same shape as SetFirstFit, a count plus pDim, but dispatched under DispId 24, so each
        /// call reaches the second-direction member.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(24)]
        public virtual extern void SetSecondFit([System.Runtime.InteropServices.InAttribute()] int nCopies, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.ILength pDim);
        
        /// <summary>
        /// Same argument order as SetFirstFilled, pDim before pStep, so the swap risk described
        /// there applies here too.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(25)]
        public virtual extern void SetSecondFilled([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.ILength pDim, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.ILength pStep);
        
        /// <summary>
        /// Mirrors SetFirstFixed with DispId 26. An int count and an ILength step, with no
        /// managed-side validation of either.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(26)]
        public virtual extern void SetSecondFixed([System.Runtime.InteropServices.InAttribute()] int nCopies, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.ILength pStep);
        
        /// <summary>
        /// Getter for FirstCurves under DispId 27. The return MarshalAs declares a SAFEARRAY of
        /// VT_DISPATCH with ISmartId as the user-defined subtype, so the returned System.Array
        /// holds COM object references of that interface type rather than plain values.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(27)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))]
        public virtual extern System.Array get_FirstCurves();
        
        /// <summary>
        /// The setter shares DispId 27 with the getter and uses the same SafeArray marshaling, so
        /// the array passed in should hold ISmartId objects. Being In-only by ref, it is not
        /// refreshed after the call.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(27)]
        public virtual extern void set_FirstCurves([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))] ref System.Array pCurves);
        
        /// <summary>
        /// DispIds jump from 27 to 31 here. Late-bound callers locate members by these numbers, so
        /// each one must stay exactly as declared and must not be renumbered to close the gap.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(31)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))]
        public virtual extern System.Array get_FirstSurfaces();
        
        /// <summary>
        /// Setter paired with get_FirstSurfaces under DispId 31. Its array marshaling matches the
        /// getter's, so an array read from the getter has the declared shape for this call.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(31)]
        public virtual extern void set_FirstSurfaces([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))] ref System.Array pSurfs);
        
        /// <summary>
        /// SecondCurves getter, DispId 32. The marshaling is the same as for FirstCurves, so the
        /// result is typed as ISmartId objects in a SAFEARRAY of IDispatch.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(32)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))]
        public virtual extern System.Array get_SecondCurves();
        
        /// <summary>
        /// Inbound-only setter for SecondCurves. A caller who replaces the array after this call
        /// must call the setter again, because the component receives only the contents present at
        /// call time.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(32)]
        public virtual extern void set_SecondCurves([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))] ref System.Array pCurves);
        
        /// <summary>
        /// SecondSurfaces getter, DispId 36, with the same ISmartId SAFEARRAY return marshaling as
        /// the other three entity accessors in this class.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(36)]
        [return: System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))]
        public virtual extern System.Array get_SecondSurfaces();
        
        /// <summary>
        /// Setter for SecondSurfaces, sharing DispId 36. It is the last of four get/set pairs that
        /// move entity lists by the same marshaling rule.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        [System.Runtime.InteropServices.DispIdAttribute(36)]
        public virtual extern void set_SecondSurfaces([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))] ref System.Array pSurfs);
    }
    
    /// <summary>
    /// COM wrapper with only two members. Its Guid differs from TDFeatPatternClass's only in the
    /// first group, but each Guid names a separate registered class and cannot be swapped.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("1ED48E78-A8FA-11D4-BE22-0050040DAC32")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class TDFeatPipeProtClass : RalriLia.ITDFeatPipeProt, TDFeatPipeProt
    {
        
        /// <summary>
        /// Takes no arguments, under DispId 5. The corresponding members in TDFeatPipeSlotClass use
        /// DispIds 6 and 7, so declarations cannot be copied between these classes unchanged.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        public virtual extern void SetThinFalse();
        
        /// <summary>
        /// IsThin takes a ref bool here, so the caller must assign the variable before the call,
        /// for example to false, or C# rejects the call. TDFeatRotProtClass declares its IsThin
        /// with out, which has no such requirement.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        public virtual extern void IsThin(ref bool thin);
    }
    
    /// <summary>
    /// Declares the same two members as TDFeatPipeProtClass, with the same ref bool signature, but
    /// with its own Guid and shifted DispIds.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("1ED48E70-A8FA-11D4-BE22-0050040DAC32")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class TDFeatPipeSlotClass : RalriLia.ITDFeatPipeSlot, TDFeatPipeSlot
    {
        
        /// <summary>
        /// DispId 6, one higher than the same-named member in TDFeatPipeProtClass. The ID must
        /// match this class's own dispatch table.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        public virtual extern void SetThinFalse();
        
        /// <summary>
        /// ref bool again: the variable must be definitely assigned before the call, and the
        /// component's value is marshaled back into it afterwards.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(7)]
        public virtual extern void IsThin(ref bool thin);
    }
    
    /// <summary>
    /// Here the two thin members appear with the query first, at DispId 4, and the setter at 5, the
    /// reverse of the pipe classes.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("1ED48E74-A8FA-11D4-BE22-0050040DAC32")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class TDFeatRotProtClass : RalriLia.ITDFeatRotProt, TDFeatRotProt
    {
        
        /// <summary>
        /// Uses out bool, unlike the ref form in the pipe classes, so an unassigned local can be
        /// passed. The parameter is named middle even though the method is IsThin. The name has no
        /// effect on marshaling, which goes by position.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        public virtual extern void IsThin(out bool middle);
        
        /// <summary>
        /// No arguments, under DispId 5. A call can be followed by IsThin to read the flag back
        /// through its out parameter.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        public virtual extern void SetThinFalse();
    }
    
    /// <summary>
    /// The query is named IsThinOption here rather than IsThin, so code written against the other
    /// thin-feature classes does not compile against this one without a rename.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("1ED48E6C-A8FA-11D4-BE22-0050040DAC32")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class TDFeatRotSlotClass : RalriLia.ITDFeatRotSlot, TDFeatRotSlot
    {
        
        /// <summary>
        /// out bool under DispId 4, the same signature shape as TDFeatRotProtClass.IsThin,
        /// including the parameter name middle.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        public virtual extern void IsThinOption(out bool middle);
        
        /// <summary>
        /// DispId 7, not 5, so the IDs in this class skip 5 and 6.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(7)]
        public virtual extern void SetThinFalse();
    }
    
    /// <summary>
    /// Its members mostly come in query and setter groups: Is...Der methods report a bool through
    /// out, and Set...Der methods take no arguments. Entity and relief data go in through interface
    /// pointers or ISmartId SAFEARRAYs.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("33BE57D7-2CDA-11D5-9E65-0010A4B7C7F5")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class TDFeatSMBendClass : RalriLia.ITDFeatSMBend, TDFeatSMBend
    {
        
        /// <summary>
        /// Reports through an out bool named derrive_rad. Out lets the caller pass an unassigned
        /// local, and the runtime assigns it on return.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        public virtual extern void IsBendRadiusDer(out bool derrive_rad);
        
        /// <summary>
        /// Same out-bool query shape as IsBendRadiusDer, under DispId 4.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(4)]
        public virtual extern void IsThresholdRadiusDer(out bool derrive_thresholdrad);
        
        /// <summary>
        /// Note the lower-case r in SetBendradiusDer. Calls must use this exact spelling, since C#
        /// binds names case-sensitively, even though the query above spells it IsBendRadiusDer.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        public virtual extern void SetBendradiusDer();
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        public virtual extern void SetThresholdRadiusDer();
        
        /// <summary>
        /// There are two separate bend-relief queries: this one reports the Der flag, and
        /// IsBendrelOn at DispId 8 reports whether relief is enabled.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(7)]
        public virtual extern void IsBendRelDer(out bool bendrel_der);
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(8)]
        public virtual extern void IsBendrelOn(out bool bendRelEnable);
        
        /// <summary>
        /// Takes no arguments. The enable flag itself is set through SetBendRelData, not here.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(9)]
        public virtual extern void SetBendRelDer();
        
        /// <summary>
        /// Corner-relief counterpart of IsBendRelDer. It sits beside IsCornerRelOn, and the enable
        /// flag is written through SetCornerReldata.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(10)]
        public virtual extern void IsCornerRelDer(out bool cornerrel_der);
        
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(11)]
        public virtual extern void IsCornerRelOn(out bool cornerrelenable);
        
        /// <summary>
        /// Parameterless setter under DispId 12, the last of the three Der setters for radius, bend
        /// relief and corner relief.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(12)]
        public virtual extern void SetCornerRelDer();
        
        /// <summary>
        /// The entity array comes back through out with ISmartId SAFEARRAY marshaling. Any array
        /// the caller held before is replaced, and an unassigned variable may be passed.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(13)]
        public virtual extern void GetBendEnt([System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))] out System.Array ent);
        
        /// <summary>
        /// Returns the bend type as a TD_SM_BEND_TYPE value through an out parameter. The enum
        /// crosses as its underlying integer value.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(14)]
        public virtual extern void GetBendType(out TD_SM_BEND_TYPE ptype);
        
        /// <summary>
        /// Takes a ref SAFEARRAY of ISmartId marked In, so the list is passed inbound only.
        /// SetFaceBend, by contrast, takes a single ISmartId instead of an array.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(15)]
        public virtual extern void SetEdgeorFilletBend([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.SafeArray, SafeArraySubType=System.Runtime.InteropServices.VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(RalriLia.ISmartId))] ref System.Array ent);
        
        /// <summary>
        /// A single entity passed as an interface pointer. A null reference reaches the component
        /// as a null pointer.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(16)]
        public virtual extern void SetFaceBend([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.ISmartId ent);
        
        /// <summary>
        /// Out-bool query at DispId 18, following the same pattern as the other Der queries in this
        /// class.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(18)]
        public virtual extern void IsAllowanceDer(out bool allowance_der);
        
        /// <summary>
        /// Parameterless setter at DispId 19. DispIds 17, 20 and 22 are not used anywhere in this
        /// class.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(19)]
        public virtual extern void SetAllowanceDer();
        
        /// <summary>
        /// Takes the enable flag and a relief data object together, so one call sets both. The data
        /// object is passed as an interface pointer of type SMBendRelData.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(21)]
        public virtual extern void SetBendRelData([System.Runtime.InteropServices.InAttribute()] bool bendRelEnable, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.SMBendRelData pbendRelData);
        
        /// <summary>
        /// Corner-relief counterpart of SetBendRelData. The parameter names corenerrelenable and
        /// pcornerReldata are used as they stand, and only their position matters to marshaling.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(23)]
        public virtual extern void SetCornerReldata([System.Runtime.InteropServices.InAttribute()] bool corenerrelenable, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAs(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.SMCornerRelData pcornerReldata);
    }
    
    /// <summary>
    /// Covers gap and process-bend settings and an edge pair. Among the query methods in this
    /// document, only this class returns bool directly.
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("88B0ABD2-6165-11D5-93E3-0001027DA835")]
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    public class TDFeatSMClsCornerClass : RalriLia.ITDFeatSMClsCorner, TDFeatSMClsCorner
    {
        
        /// <summary>
        /// ref bool, so the caller must assign the variable before passing it. The value the
        /// component writes is copied back after the call.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(3)]
        public virtual extern void IsGapDer(ref bool gapDer);
        
        /// <summary>
        /// Parameterless setter at DispId 5. DispId 4 is not used here.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(5)]
        public virtual extern void SetGapDer();
        
        /// <summary>
        /// Both edges are ref ISmartId parameters without InAttribute, so they marshal both ways.
        /// The caller must pass assigned variables, even just null, and after the call each one
        /// holds whatever interface the component returned.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(6)]
        public virtual extern void GetEdges([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] ref RalriLia.ISmartId pEdge0, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] ref RalriLia.ISmartId pEdge1);
        
        /// <summary>
        /// Both edges are passed by value, so the component receives them but cannot replace the
        /// caller's references. This is the write-side counterpart of GetEdges.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(7)]
        public virtual extern void SetEdges([System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.ISmartId pEdge0, [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.ISmartId pEdge1);
        
        /// <summary>
        /// Takes the enable flag, a TD_SM_PROCESSBEND_TYPE value and a diameter length in one call.
        /// The diameter goes as an ILength interface pointer.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(9)]
        public virtual extern void SetProcessBendData([System.Runtime.InteropServices.InAttribute()] bool processBendEnable, [System.Runtime.InteropServices.InAttribute()] TD_SM_PROCESSBEND_TYPE ptype, [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] RalriLia.ILength pDiameter);
        
        /// <summary>
        /// Returns bool directly rather than through out or ref, unlike the Is methods in the other
        /// classes here, so callers read it as an ordinary return value.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(13)]
        public virtual extern bool IsProcessBendEnable();
        
        /// <summary>
        /// Same direct-return shape as IsProcessBendEnable, under DispId 14. A failing HRESULT
        /// raises an exception instead of producing a value.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(14)]
        public virtual extern bool IsProcessBendDer();
        
        /// <summary>
        /// Parameterless setter under DispId 15. The current state can be read back afterwards
        /// through IsProcessBendDer.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall)]
        [System.Runtime.InteropServices.DispIdAttribute(15)]
        public virtual extern void SetProcessBendDer();
    }
}
