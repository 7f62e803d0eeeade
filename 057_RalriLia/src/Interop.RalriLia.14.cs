/*
 * Declares managed wrappers for COM classes, one per Guid attribute, so constructing one of these
 * classes asks COM to create the object with that class ID. Each extern method marked InternalCall
 * has no managed body; the runtime forwards the call to the COM object through the interfaces the
 * class lists. ClassInterfaceType.None means no class interface is generated, so callers reach
 * members through those interfaces or these virtual methods. Values cross the boundary only as
 * parameters and return values: SAFEARRAYs as System.Array, strings as BSTR, and objects as
 * interface or IDispatch pointers, with no managed fields shared between the classes.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia
{
    /// <summary>
    /// Its methods pair up over the same values (GetArcData/SetArcData, GetVectors/SetVectors,
    /// GetAngles/SetAngles), each getter returning through out parameters what the matching setter
    /// takes in, in the same order.
    /// </summary>
    [ComImport, Guid("466EB714-89E9-48F8-A3D7-5E0134C7FF95"), ClassInterface(ClassInterfaceType.None)]
    public class TDSrfCylinderClass : ITDSrfCylinder, TDSrfCylinder
    {
        /// <summary>
        /// The radius is a plain double copied out, while pCentre comes back as a COM interface
        /// pointer held by a runtime callable wrapper, not a managed copy of the point.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        virtual public extern void GetArcData(out System.Double pRadius, [MarshalAs(UnmanagedType.Interface)] out IPoint pCentre);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        virtual public extern void SetArcData([In()] System.Double dRadius, [In(), MarshalAs(UnmanagedType.Interface)] IPoint pPt);

        /// <summary>
        /// Both vectors come back from one call, so a C# caller that needs only one must still
        /// supply variables for both out parameters.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        virtual public extern void GetVectors([MarshalAs(UnmanagedType.Interface)] out IVector pV1, [MarshalAs(UnmanagedType.Interface)] out IVector pV2);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        virtual public extern void SetVectors([In(), MarshalAs(UnmanagedType.Interface)] IVector pV1, [In(), MarshalAs(UnmanagedType.Interface)] IVector pV2);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        virtual public extern void GetAngles(out System.Double pAng1, out System.Double pAng2);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(6)]
        virtual public extern void SetAngles([In()] System.Double ang1, [In()] System.Double ang2);
    }

    [ComImport, Guid("A3DD66C4-3793-11D7-806B-0050BAEEF105"), ClassInterface(ClassInterfaceType.None)]
    public class TDSrfModifiedClass : ITDSrfModified, TDSrfModified
    {
        /// <summary>
        /// types arrives as a SAFEARRAY exposed as System.Array, so its rank and element type are
        /// known only at run time; inspect or cast it before indexing.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        virtual public extern void GetModifiedData(out System.Array types);
    }

    [ComImport, Guid("5216377D-394A-4651-A3DF-2D8803FC1824"), ClassInterface(ClassInterfaceType.None)]
    public class TDSrfNurbsClass : ITDSrfNurbs, TDSrfNurbs
    {
        /// <summary>
        /// All eight values come back from one call, so the degrees, counts and arrays describe the
        /// same state of the object; each array's element type is known only at run time.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        virtual public extern void GetNurbsData(out System.Int32 nDegV, out System.Int32 nDegU, out System.Int32 nPV, out System.Int32 nPU, out System.Array pPoles, out System.Array pKnotsV, out System.Array pKnotsU, out System.Array pWeights);

        /// <summary>
        /// The parameter order mirrors GetNurbsData, so values read there can be passed back
        /// unchanged. The four arrays go by reference but are marked In, which limits marshaling to
        /// the caller-to-COM direction.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        virtual public extern void SetNurbsData([In()] System.Int32 nDegV, [In()] System.Int32 nDegU, [In()] System.Int32 nPV, [In()] System.Int32 nPU, [In()] ref System.Array pPoles, [In()] ref System.Array pKnotsV, [In()] ref System.Array pKnotsU, [In()] ref System.Array pWeights);
    }

    [ComImport, Guid("189695BF-860C-4C5E-BA28-EE2C5F2D0123"), ClassInterface(ClassInterfaceType.None)]
    public class TDSrfOffsetClass : ITDSrfOffset, TDSrfOffset
    {
        /// <summary>
        /// pBaseSrf is typed as the TDSurface interface rather than a class, so it can hold any
        /// object implementing that interface, TDSurfaceClass included.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        virtual public extern void GetOffsetData(out System.Double pOffset, [MarshalAs(UnmanagedType.Interface)] out TDSurface pBaseSrf);

        /// <summary>
        /// Takes the same two values GetOffsetData returns, in the same order, so a pair read there
        /// can be written back as is.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        virtual public extern void SetOffsetData([In()] System.Double dOffset, [In(), MarshalAs(UnmanagedType.Interface)] TDSurface pBaseSrf);
    }

    [ComImport, Guid("65C06810-DCEF-4D0F-83F1-35B436AF66D5"), ClassInterface(ClassInterfaceType.None)]
    public class TDSrfPlaneClass : ITDSrfPlane, TDSrfPlane
    {
        /// <summary>
        /// Both direction vectors come back as interface pointers, and the two widths as plain
        /// doubles, all from one call.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        virtual public extern void GetPlaneUV([MarshalAs(UnmanagedType.Interface)] out IVector pUDir, [MarshalAs(UnmanagedType.Interface)] out IVector pVDir, out System.Double pWidthU, out System.Double pWidthV);

        /// <summary>
        /// Argument order matches GetPlaneUV: the two vectors first, then the U width and the V
        /// width.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        virtual public extern void SetPlaneUV([In(), MarshalAs(UnmanagedType.Interface)] IVector pUDir, [In(), MarshalAs(UnmanagedType.Interface)] IVector pVDir, [In()] System.Double widthU, [In()] System.Double widthV);
    }

    [ComImport, Guid("EE6ECB11-C370-4B73-83D4-5E4D8EAF5E68"), ClassInterface(ClassInterfaceType.None)]
    public class TDSrfRevolutionClass : ITDSrfRevolution, TDSrfRevolution
    {
        /// <summary>
        /// Origin and direction come back together as interface pointers; SetRvAxis takes them in
        /// the same order.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        virtual public extern void GetRvAxis([MarshalAs(UnmanagedType.Interface)] out IPoint pOrig, [MarshalAs(UnmanagedType.Interface)] out IVector pDir);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        virtual public extern void SetRvAxis([In(), MarshalAs(UnmanagedType.Interface)] IPoint pAxOrig, [In(), MarshalAs(UnmanagedType.Interface)] IVector pAxDir);

        /// <summary>
        /// Both angles come back from one call and SetRvAngle takes them in the same start-then-end
        /// order.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        virtual public extern void GetRvAngle(out System.Double pAngSt, out System.Double pAngEnd);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        virtual public extern void SetRvAngle([In()] System.Double angSt, [In()] System.Double angEnd);
    }

    [ComImport, Guid("6121848A-EE81-4B64-BA44-B1B3FD3A0EBF"), ClassInterface(ClassInterfaceType.None)]
    public class TDSrfTabCylClass : ITDSrfTabCyl, TDSrfTabCyl
    {
        /// <summary>
        /// The direction comes back as an interface pointer, with the two doubles returned
        /// alongside it; SetTabCylAxis takes the same three values in the same order.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        virtual public extern void GetTabCylAxis([MarshalAs(UnmanagedType.Interface)] out IVector pDir, out System.Double pStart, out System.Double pEnd);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        virtual public extern void SetTabCylAxis([In(), MarshalAs(UnmanagedType.Interface)] IVector pDir, [In()] System.Double axisSt, [In()] System.Double axisEnd);
    }

    /// <summary>
    /// Besides its own interfaces it implements ISmartId and ITDEntity2, and its Clone,
    /// get_SmartId, Update, SetMove, Draw and isDeleted carry the same DispIds (3, 5, 12, 13, 14,
    /// 24) as the matching members of TDSymbolClass.
    /// </summary>
    [ComImport, Guid("D3442095-C991-11D3-BDD6-00500400405B"), ClassInterface(ClassInterfaceType.None)]
    public class TDSurfaceClass : ITDSurface, TDSurface, ISmartId, ITDEntity2
    {
        /// <summary>
        /// Takes the target Document as an interface pointer and returns the copy typed only as
        /// IObject, so callers cast it to the interface they need.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        virtual public extern IObject Clone([In(), MarshalAs(UnmanagedType.Interface)] Document pDoc);

        /// <summary>
        /// The result is marshaled as IDispatch and surfaces as a late-bound Object; trick defaults
        /// to 0, so calls that omit it pass 0.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        virtual public extern Object get_SmartId([In()] System.Int32 trick = 0);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(12)]
        virtual public extern void Update();

        /// <summary>
        /// The motion matrix is passed in as an interface pointer; the method returns nothing.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(13)]
        virtual public extern void SetMove([In(), MarshalAs(UnmanagedType.Interface)] IMatrix motion);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(14)]
        virtual public extern void Draw();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(24)]
        virtual public extern bool isDeleted();

        /// <summary>
        /// Takes the four bounds in the order u0, u1, v0, v1, the same order GetDomain returns
        /// them, so a domain read there can be restored here.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(50)]
        virtual public extern void SetDomain([In()] System.Double u0, [In()] System.Double u1, [In()] System.Double v0, [In()] System.Double v1);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(51)]
        virtual public extern void GetDomain(out System.Double u0, out System.Double u1, out System.Double v0, out System.Double v1);

        /// <summary>
        /// Returns up to four interface pointers for one (upar, vpar) pair in a single call;
        /// Optional and DefaultParameterValue(null) mark each of these out parameters optional in
        /// the metadata.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(52)]
        virtual public extern void Evaluate([In()] System.Double upar, [In()] System.Double vpar, [Optional(), DefaultParameterValue(null), MarshalAs(UnmanagedType.Interface)] out IPoint pPt, [Optional(), DefaultParameterValue(null), MarshalAs(UnmanagedType.Interface)] out IVector pUTan, [Optional(), DefaultParameterValue(null), MarshalAs(UnmanagedType.Interface)] out IVector pVTan, [Optional(), DefaultParameterValue(null), MarshalAs(UnmanagedType.Interface)] out IVector pNormal);

        /// <summary>
        /// Both pData and pFeedback cross as IDispatch and appear as Object, so their members are
        /// reached only by casting or late binding; the mode comes from the CONVTONURBS_MODE
        /// enumeration.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(54)]
        virtual public extern void ConvertToNurbs([In()] CONVTONURBS_MODE mode, [In()] bool bKeepOriginalDomain, [In(), MarshalAs(UnmanagedType.IDispatch)] Object pData, [MarshalAs(UnmanagedType.IDispatch)] out Object pFeedback);

        /// <summary>
        /// Both arrays come back from one call, so they describe the same state of the surface;
        /// their element types are known only at run time.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(55)]
        virtual public extern void GetLoops(out System.Array pNCvperLoop, out System.Array pLoopCvs);

        /// <summary>
        /// The array is passed by reference but marked In, so marshaling only carries it to the COM
        /// side.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(56)]
        virtual public extern void TrimUV([In()] ref System.Array pCvs);

        /// <summary>
        /// The bool is the return value, and the point and vector come back through out parameters
        /// in the same call; C# callers must supply both variables even when only the bool is
        /// wanted.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(57)]
        virtual public extern bool IsPlanar([MarshalAs(UnmanagedType.Interface)] out IPoint pPoint, [MarshalAs(UnmanagedType.Interface)] out IVector pVect);

        /// <summary>
        /// The signature has no defaults, so the bool flags and both guess values are always
        /// passed; the result comes back as an interface point plus two doubles.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(58)]
        virtual public extern void NormProject([In(), MarshalAs(UnmanagedType.Interface)] IPoint pPoint, [In()] bool onlyInside, [In()] bool bGuess, [In()] System.Double dGuessPointu, [In()] System.Double dGuessPointv, [MarshalAs(UnmanagedType.Interface)] out IPoint pProjectedPoint, out System.Double dProjPointu, out System.Double dProjPointv);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(62)]
        virtual public extern void Untrim();

        /// <summary>
        /// Nine values for one (u, v) pair come back from a single call: five doubles and two
        /// interface vectors, in the order the parameters list them.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(63)]
        virtual public extern void GetCurvature([In()] System.Double u, [In()] System.Double v, out System.Double pCMax, [MarshalAs(UnmanagedType.Interface)] out IVector pVMax, out System.Double pCMin, [MarshalAs(UnmanagedType.Interface)] out IVector pVMin, out System.Double pCGauss, out System.Double pUCurv, out System.Double pVCurv);
    }

    /// <summary>
    /// Shares the ISmartId and ITDEntity2 members with TDSurfaceClass under the same DispIds;
    /// GetTransformation, SetScale and Unlink are its own.
    /// </summary>
    [ComImport, Guid("1B427722-5409-11D5-8B34-00D0B7548D69"), ClassInterface(ClassInterfaceType.None)]
    public class TDSymbolClass : ITDSymbol, TDSymbol, ISmartId, ITDEntity2
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        virtual public extern IObject Clone([In(), MarshalAs(UnmanagedType.Interface)] Document pDoc);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        virtual public extern Object get_SmartId([In()] System.Int32 trick = 0);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(12)]
        virtual public extern void Update();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(13)]
        virtual public extern void SetMove([In(), MarshalAs(UnmanagedType.Interface)] IMatrix motion);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(14)]
        virtual public extern void Draw();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(24)]
        virtual public extern bool isDeleted();

        /// <summary>
        /// The bool argument is passed in and the result comes back as an IMatrix interface
        /// pointer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(41)]
        [return: MarshalAs(UnmanagedType.Interface)]
        virtual public extern IMatrix GetTransformation([In()] bool absolute);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(44)]
        virtual public extern void SetScale([In()] System.Double pVal);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(45)]
        virtual public extern void Unlink();
    }

    /// <summary>
    /// Implements ISmartId but not ITDEntity2, and its Clone and get_SmartId use DispIds 3 and 5
    /// like the two classes above.
    /// </summary>
    [ComImport, Guid("7F9805E9-2C37-11D6-9AB8-000102538866"), ClassInterface(ClassInterfaceType.None)]
    public class TDSymbolDefClass : ITDSymbolDef, TDSymbolDef, ISmartId
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        virtual public extern IObject Clone([In(), MarshalAs(UnmanagedType.Interface)] Document pDoc);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        virtual public extern Object get_SmartId([In()] System.Int32 trick = 0);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(10)]
        virtual public extern void Unload();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(11)]
        virtual public extern void Reload();

        /// <summary>
        /// Takes a bool argument, so it is exposed as a method rather than a C# property; the BSTR
        /// result becomes a managed String.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(13)]
        [return: MarshalAs(UnmanagedType.BStr)]
        virtual public extern System.String get_SymbolFilePath([In()] bool alwaysAbsolute);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(15)]
        virtual public extern void SetCurrent();

        /// <summary>
        /// The file name goes across as a BSTR, as does the path in SetPathName.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(22)]
        virtual public extern void MakeXRef([In(), MarshalAs(UnmanagedType.BStr)] System.String bFileName);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(24)]
        virtual public extern void SetPathName([In(), MarshalAs(UnmanagedType.BStr)] System.String pPath);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(25)]
        virtual public extern void SetModified();
    }

    [ComImport, Guid("D847A900-6B04-11D5-962F-00D0B7291B16"), ClassInterface(ClassInterfaceType.None)]
    public class TDSymbolicReferenceClass : ITDSymbolicReference, TDSymbolicReference
    {
        /// <summary>
        /// newTag crosses as a BSTR, and newEntity is typed as ISmartId, so objects of the three
        /// classes above that implement it (TDSurfaceClass, TDSymbolClass, TDSymbolDefClass) can be
        /// passed.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        virtual public extern void Redefine([In(), MarshalAs(UnmanagedType.BStr)] System.String newTag, [In(), MarshalAs(UnmanagedType.Interface)] ISmartId newEntity);
    }

    /// <summary>
    /// Each getter and setter pair shares one DispId, which is how IDispatch models a property get
    /// and put; here each side is a separate get_ or set_ method taking or returning a whole
    /// System.Array.
    /// </summary>
    [ComImport, Guid("37CB986F-5182-4927-9834-07FB050F762E"), ClassInterface(ClassInterfaceType.None)]
    public class TDThreadClass : ITDThread, TDThread
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(7)]
        virtual public extern System.Array get_AllDesignation();

        /// <summary>
        /// Each setter takes its array by reference marked In, so marshaling carries it only to the
        /// COM side.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(7)]
        virtual public extern void set_AllDesignation([In()] ref System.Array pVal);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(8)]
        virtual public extern System.Array get_AllInvertSide();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(8)]
        virtual public extern void set_AllInvertSide([In()] ref System.Array pVal);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(9)]
        virtual public extern System.Array get_AllHandType();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(9)]
        virtual public extern void set_AllHandType([In()] ref System.Array pVal);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(10)]
        virtual public extern System.Array get_AllStandardType();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(10)]
        virtual public extern void set_AllStandardType([In()] ref System.Array pVal);

        /// <summary>
        /// The SAFEARRAY holds VT_DISPATCH elements typed as ILength, so each element is an
        /// interface pointer rather than a number, unlike the other All* getters, which use default
        /// array marshaling.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(11)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength))]
        virtual public extern System.Array get_AllDepth();

        /// <summary>
        /// Must receive an array whose elements are ILength objects, matching how get_AllDepth
        /// marshals it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(11)]
        virtual public extern void set_AllDepth([In(), MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ILength))] ref System.Array pVal);
    }
}
