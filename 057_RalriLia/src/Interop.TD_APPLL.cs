/*
 * Declares six runtime-callable wrapper classes for COM coclasses. Constructing one with new makes
 * the runtime create the COM object registered under that class's Guid. Every extern method gets
 * its body from the runtime, which forwards the call to the COM object through an interface the
 * class lists. No state is kept on the managed side; values cross the boundary by the MarshalAs
 * rule on each parameter. Every class here declares Replay, MakeRelative, get_SmartId, Apply() and
 * findCycle, the last three under dispatch ids 2, 5 and 6, and any type-specific member with a
 * dispatch id uses 10 or higher. No method carries PreserveSig, so a failing HRESULT from the COM
 * side surfaces as an exception, not a return code.
 */
namespace RalriLia
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// ClassInterfaceType.None means no class interface is generated, so other COM clients see the
    /// object only through the interfaces listed. This class lists IAngle and ILength beyond the
    /// interfaces shared by every class here, and adds dispatch ids 11 to 16 apart from 14.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), Guid("E9B81D92-2CBB-11D4-BDF5-00500400405B"), ComImport]
    public class TDParDimClass : ITDParDim, TDParDim, ISmartId, ITDNode, IAngle, ILength, ITDParRef2
    {
        // Methods
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(11)]
        public virtual extern object get_Length([In] int trick = 0);
        /// <summary>
        /// Like get_Length above, get_Angle returns an IDispatch pointer wrapped as a plain object.
        /// The caller must cast it to the interface it needs, and that cast does a QueryInterface
        /// that throws InvalidCastException when the object lacks the interface. The trick argument
        /// is optional, so get_Angle() sends 0.
        /// </summary>
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(12)]
        public virtual extern object get_Angle([In] int trick = 0);
        /// <summary>
        /// Returns one TDHEvent interface pointer, where DefiningDataEx below spreads its result
        /// over five out parameters.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(13)]
        public virtual extern TDHEvent DefiningData();
        /// <summary>
        /// The five outs come back in the same order and types that RedefineDataEx takes. A caller
        /// can therefore read a definition here, replace one value such as dirType2, and pass all
        /// five back. A null interface pointer from COM arrives as null in pRef1 or pRef2.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(15)]
        public virtual extern void DefiningDataEx([MarshalAs(UnmanagedType.Interface)] out ISmartId pRef1, out TD_DIRECTION_TYPE dirType1, [MarshalAs(UnmanagedType.Interface)] out ISmartId pRef2, out TD_DIRECTION_TYPE dirType2, out TD_MEASURE_TYPE opt);
        /// <summary>
        /// Every argument is marked [In], so nothing the COM side writes flows back to the caller.
        /// Call DefiningDataEx afterwards to read the stored values.
        /// </summary>
        [DispId(16), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void RedefineDataEx([In, MarshalAs(UnmanagedType.Interface)] ISmartId pRef1, [In] TD_DIRECTION_TYPE dirType1, [In, MarshalAs(UnmanagedType.Interface)] ISmartId pRef2, [In] TD_DIRECTION_TYPE dirType2, [In] TD_MEASURE_TYPE opt);
        /// <summary>
        /// Replay takes and returns nothing, so any effect it has stays inside the COM object.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Replay();
        /// <summary>
        /// The argument goes in as an interface pointer, and the result comes back as ITDParRef2,
        /// an interface this class also lists.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern ITDParRef2 MakeRelative([In, MarshalAs(UnmanagedType.Interface)] ISmartId reference);
        /// <summary>
        /// Dispatch id 2 is used for get_SmartId in all six classes. Omitting trick sends 0.
        /// </summary>
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        public virtual extern object get_SmartId([In] int trick = 0);
        /// <summary>
        /// This parameterless Apply has dispatch id 5 in every class. The plane and point classes
        /// add Apply(IMatrix) overloads, and the compiler picks one of those only when a matrix
        /// argument is passed.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(5)]
        public virtual extern void Apply();
        /// <summary>
        /// The TDHEvent argument is input only, and dispatch id 6 is the same in every class.
        /// </summary>
        [DispId(6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void findCycle([In, MarshalAs(UnmanagedType.Interface)] TDHEvent pVal);
    }

    /// <summary>
    /// This class, like TDParHEventClass below, declares only the five members shared by every
    /// class here and no type-specific method.
    /// </summary>
    [Guid("431FE703-5186-11D4-9349-0000F87597DF"), ClassInterface(ClassInterfaceType.None), ComImport]
    public class TDParFeatureEdgeClass : ITDParFeatureEdge, TDParFeatureEdge, ISmartId, ITDNode, ITDParRef2
    {
        // Methods
        [DispId(6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void findCycle([In, MarshalAs(UnmanagedType.Interface)] TDHEvent pVal);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Replay();
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern ITDParRef2 MakeRelative([In, MarshalAs(UnmanagedType.Interface)] ISmartId reference);
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        public virtual extern object get_SmartId([In] int trick = 0);
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Apply();
    }

    /// <summary>
    /// Same member set and dispatch ids as TDParFeatureEdgeClass; only the Guid and the first two
    /// listed interfaces differ.
    /// </summary>
    [ComImport, Guid("77B3D44E-46A7-11D4-9348-0000F87597DF"), ClassInterface(ClassInterfaceType.None)]
    public class TDParHEventClass : ITDParHEvent, TDParHEvent, ISmartId, ITDNode, ITDParRef2
    {
        // Methods
        [DispId(6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void findCycle([MarshalAs(UnmanagedType.Interface), In] TDHEvent pVal);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Replay();
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern ITDParRef2 MakeRelative([MarshalAs(UnmanagedType.Interface), In] ISmartId reference);
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        public virtual extern object get_SmartId([In] int trick = 0);
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Apply();
    }

    /// <summary>
    /// Beyond the shared members, this class adds only get_Option under dispatch id 10. It returns
    /// an IDispatch object that the caller must cast.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), ComImport, Guid("77B3D44A-46A7-11D4-9348-0000F87597DF")]
    public class TDParOptionClass : ITDParOption, TDParOption, ISmartId, ITDNode, IOption, ITDParRef2
    {
        // Methods
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [DispId(10), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern object get_Option([In] int trick = 0);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Replay();
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern ITDParRef2 MakeRelative([MarshalAs(UnmanagedType.Interface), In] ISmartId reference);
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        public virtual extern object get_SmartId([In] int trick = 0);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(5)]
        public virtual extern void Apply();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6)]
        public virtual extern void findCycle([MarshalAs(UnmanagedType.Interface), In] TDHEvent pVal);
    }

    /// <summary>
    /// This class lists IPlane, so besides the shared members it exposes value operations: Get,
    /// Set, Clone, CopyFrom, Transform and the AsArray pair. It also has two Apply overloads:
    /// Apply() with dispatch id 5 and Apply(IMatrix) with no dispatch id.
    /// </summary>
    [Guid("4D95882E-411A-11D4-9348-0000F87597DF"), ClassInterface(ClassInterfaceType.None), ComImport]
    public class TDParPlaneClass : ITDParPlane, TDParPlane, ISmartId, ITDNode, IPlane, ITDParRef2
    {
        // Methods
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern IPlane Clone();
        /// <summary>
        /// Takes any IPlane as input only, including another instance of this class.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void CopyFrom([In, MarshalAs(UnmanagedType.Interface)] IPlane pOther);
        /// <summary>
        /// Both arrays come back as SAFEARRAYs of dispatch pointers whose element type is declared
        /// as ISmartId. They surface as System.Array, so a caller reads each element with GetValue
        /// and casts it. Loop to Length rather than assuming a fixed count, since the COM side sets
        /// the size, and an empty array is possible.
        /// </summary>
        [DispId(11), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void DefiningData([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] out Array primaryRefs, out TD_PARPLANE_PRIMARY_TYPE ptype, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] out Array secondaryRefs, out TD_PARPLANE_SECONDARY_TYPE stype);
        /// <summary>
        /// The five outs match Set's parameters in order, so the values read here can be passed
        /// straight to Set.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Get(out double pA, out double pB, out double pC, out double pD, out double pError);
        /// <summary>
        /// Here Apply(IMatrix) returns nothing, while the point class's overload returns an IPoint.
        /// Transform below takes the same IMatrix parameter.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Apply([MarshalAs(UnmanagedType.Interface), In] IMatrix pMatrix);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Replay();
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern ITDParRef2 MakeRelative([MarshalAs(UnmanagedType.Interface), In] ISmartId reference);
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        public virtual extern object get_SmartId([In] int trick = 0);
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Apply();
        [DispId(6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void findCycle([MarshalAs(UnmanagedType.Interface), In] TDHEvent pVal);
        /// <summary>
        /// Dispatch id 10 is the plane's own accessor, matching get_Point and get_Option in the
        /// other classes. The trick argument defaults to 0.
        /// </summary>
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [DispId(10), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern object get_Plane([In] int trick = 0);
        /// <summary>
        /// Omitted arguments take the listed defaults, so Set() sends (0, 0, 1, 0,
        /// 2.220446049250313E-12) and Set(dD: 5) sends (0, 0, 1, 5, 2.220446049250313E-12). These
        /// are C# optional parameters, so the defaults are compiled into each call site. A changed
        /// default reaches callers only when they are recompiled.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Set([In] double dA = 0d, [In] double dB = 0d, [In] double dC = 1d, [In] double dD = 0d, [In] double dError = 2.220446049250313E-12);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Transform([MarshalAs(UnmanagedType.Interface), In] IMatrix pMat);
        /// <summary>
        /// get_AsArray returns an untyped Array whose length and element type are set by the COM
        /// side. set_AsArray hands an Array back by reference, marked [In].
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern Array get_AsArray();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_AsArray([In] ref Array pVal);
    }

    /// <summary>
    /// This class lists IPoint and parallels the plane class with Clone, CopyFrom, Get, Set,
    /// Transform, the AsArray pair and Apply(IMatrix). It adds vector arithmetic through ToVector,
    /// Diff, Add, SetAdd, Sub and SetSub.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), Guid("065B3398-3617-11D4-9345-0000F87597DF"), ComImport]
    public class TDParPtClass : ITDParPt, TDParPt, ISmartId, ITDNode, IPoint, ITDParRef2
    {
        // Methods
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern IPoint Clone();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void CopyFrom([MarshalAs(UnmanagedType.Interface), In] IPoint pOther);
        /// <summary>
        /// The four outs come back in the order Set takes them.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Get(out double pX, out double pY, out double pZ, out double pError);
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern IVector ToVector();
        /// <summary>
        /// Diff takes a second IPoint and returns an IVector, which Add and Sub below accept.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern IVector Diff([MarshalAs(UnmanagedType.Interface), In] IPoint pOther);
        /// <summary>
        /// Unlike the plane's overload, this Apply(IMatrix) returns an IPoint. Passing a matrix
        /// selects it over the parameterless Apply further down.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern IPoint Apply([MarshalAs(UnmanagedType.Interface), In] IMatrix pMatrix);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Replay();
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern ITDParRef2 MakeRelative([MarshalAs(UnmanagedType.Interface), In] ISmartId reference);
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        public virtual extern object get_SmartId([In] int trick = 0);
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Apply();
        [DispId(6), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void findCycle([MarshalAs(UnmanagedType.Interface), In] TDHEvent pVal);
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(10)]
        public virtual extern object get_Point([In] int trick = 0);
        /// <summary>
        /// With omitted arguments, Set() sends (0, 0, 0, 2.220446049250313E-12) and Set(dZ: 3)
        /// sends (0, 0, 3, 2.220446049250313E-12). The defaults are baked into callers at compile
        /// time.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Set([In] double dX = 0d, [In] double dY = 0d, [In] double dZ = 0d, [In] double dError = 2.220446049250313E-12);
        /// <summary>
        /// Add and Sub return an IPoint, while SetAdd and SetSub take the same IVector argument and
        /// return nothing.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern IPoint Add([MarshalAs(UnmanagedType.Interface), In] IVector pVec);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetAdd([MarshalAs(UnmanagedType.Interface), In] IVector pVec);
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern IPoint Sub([In, MarshalAs(UnmanagedType.Interface)] IVector pVec);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetSub([In, MarshalAs(UnmanagedType.Interface)] IVector pVec);
        /// <summary>
        /// Transform returns nothing, whereas Apply(IMatrix) above, which takes the same parameter
        /// type, returns an IPoint.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Transform([In, MarshalAs(UnmanagedType.Interface)] IMatrix pMat);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern Array get_AsArray();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_AsArray([In] ref Array pVal);
    }

    /// <summary>
    /// Besides the shared members, this class has two getter and putter pairs with mirrored
    /// parameter lists: dispatch ids 11 and 12 for the radii and points, and 15 and 16 for the
    /// constant arc length.
    /// </summary>
    [Guid("81D96470-50DA-11D4-9349-0000F87597DF"), ClassInterface(ClassInterfaceType.None), ComImport]
    public class TDParRLawClass : ITDParRLaw, TDParRLaw, ISmartId, ITDNode, ITDParRef2
    {
        // Methods
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern object get_SmartId([In] int trick = 0);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(5)]
        public virtual extern void Apply();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6)]
        public virtual extern void findCycle([MarshalAs(UnmanagedType.Interface), In] TDHEvent pVal);
        /// <summary>
        /// Returns two SAFEARRAYs of dispatch pointers with element type ITDParRef, plus two flags.
        /// Cast each element read through GetValue to ITDParRef.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(11)]
        public virtual extern void get_RadiiAndPoints([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ITDParRef))] out Array rVal, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ITDParRef))] out Array pVal, out bool start_R_visibility, out bool end_R_visibility);
        /// <summary>
        /// Takes the same four values in the same order that get_RadiiAndPoints returns them. The
        /// arrays go by reference with [In] and the flags go by value.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(12)]
        public virtual extern void put_RadiiAndPoints([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ITDParRef))] ref Array rVal, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ITDParRef)), In] ref Array pVal, [In] bool start_R_visibility, [In] bool end_R_visibility);
        /// <summary>
        /// Returns three interface pointers: an ITDParRef, a TDParPt in the middle, and another
        /// ITDParRef. The putter below takes them in that same order.
        /// </summary>
        [DispId(15), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void get_ConstantArcLength([MarshalAs(UnmanagedType.Interface)] out ITDParRef pRadius, [MarshalAs(UnmanagedType.Interface)] out TDParPt pApplyPt, [MarshalAs(UnmanagedType.Interface)] out ITDParRef pArcLength);
        /// <summary>
        /// All three arguments are input-only interface pointers, in the order
        /// get_ConstantArcLength returns them.
        /// </summary>
        [DispId(16), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void put_ConstantArcLength([In, MarshalAs(UnmanagedType.Interface)] ITDParRef pRadius, [In, MarshalAs(UnmanagedType.Interface)] TDParPt pApplyPt, [In, MarshalAs(UnmanagedType.Interface)] ITDParRef pArcLength);
        /// <summary>
        /// Replay takes and returns nothing, as in every other class here.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Replay();
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern ITDParRef2 MakeRelative([MarshalAs(UnmanagedType.Interface), In] ISmartId reference);
    }
}
