/*
 * Declares .NET wrappers for the COM classes TDCvArc, TDCvEllipse, TDCvLine, TDCvModified,
 * TDCvNurbs, TDCvOffset, TDCvOnSrf, TDDatumAxis, TDDatumPlane and TDDatumPtOnCv, each tied to its
 * COM class by the GUID attribute. Every method is an extern InternalCall stub, so no state is
 * held in .NET: creating one of these classes with new has the runtime create the COM object with
 * that GUID, and each call is forwarded to that object through the interfaces the class
 * implements. Values cross the boundary as doubles, as interface pointers (IPoint, IVector,
 * IMatrix, ILength, ISmartId, TDCurve, TDSurface) or as System.Array. Most classes pair a Get
 * method with a Set method that takes the same values in the same order, so values read from one
 * object can be written back or into another unchanged.
 */
namespace RalriLia
{
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// ClassInterfaceType.None stops the runtime from generating a class interface, so COM clients
    /// reach these members only through ITDCvArc and TDCvArc; the same pattern is used by every
    /// class below.
    /// </summary>
    [ComImportAttribute()]
    [GuidAttribute("A97BA426-0929-11D4-BDEB-00500400405B")]
    [ClassInterfaceAttribute(ClassInterfaceType.None)]
    public class TDCvArcClass : ITDCvArc, TDCvArc
    {
        /// <summary>
        /// DispId fixes the dispatch id that late-bound IDispatch callers use to find this member;
        /// early-bound calls go through the interface slot instead.
        /// </summary>
        [DispId(1)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void GetArcData(out double pRadius, [MarshalAs(UnmanagedType.Interface)] out IPoint pCenter);
        
        /// <summary>
        /// Takes the radius and centre in the same order that GetArcData returns them, so the two
        /// can round-trip without reordering.
        /// </summary>
        [DispId(2)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void SetArcData([In()] double dRadius, [In()] [MarshalAs(UnmanagedType.Interface)] IPoint pCenter);
        
        /// <summary>
        /// Each out IVector arrives as a wrapper around the COM object the native side hands back;
        /// the caller owns the wrapper from then on.
        /// </summary>
        [DispId(3)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void GetVectors([MarshalAs(UnmanagedType.Interface)] out IVector pXDir, [MarshalAs(UnmanagedType.Interface)] out IVector pYDir);
        
        [DispId(4)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void SetVectors([In()] [MarshalAs(UnmanagedType.Interface)] IVector pXDir, [In()] [MarshalAs(UnmanagedType.Interface)] IVector pYDir);
        
        /// <summary>
        /// Both angles come back as plain doubles; their unit and range are set by the COM object,
        /// not by this signature.
        /// </summary>
        [DispId(5)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void GetAngles(out double startAng, out double endAng);
        
        [DispId(6)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void SetAngles([In()] double startAng, [In()] double endAng);
    }
    
    [ComImportAttribute()]
    [GuidAttribute("D1DA4226-0C82-11D4-BDEE-00500400405B")]
    [ClassInterfaceAttribute(ClassInterfaceType.None)]
    public class TDCvEllipseClass : ITDCvEllipse, TDCvEllipse
    {
        /// <summary>
        /// Returns the whole ellipse in one call; the same values can also be read piecewise
        /// through GetCenter, GetSemiAxLength and GetSemiAx.
        /// </summary>
        [DispId(1)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void GetEllipseData([MarshalAs(UnmanagedType.Interface)] out IPoint pCenter, [MarshalAs(UnmanagedType.Interface)] out IVector pXDir, [MarshalAs(UnmanagedType.Interface)] out IVector pYDir, out double semiaxX, out double semiaxY);
        
        [DispId(2)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void GetCenter([MarshalAs(UnmanagedType.Interface)] out IPoint pCenter);
        
        [DispId(3)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void GetSemiAxLength(out double semiaxX, out double semiaxY);
        
        [DispId(4)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void GetSemiAx([MarshalAs(UnmanagedType.Interface)] out IVector pXDir, [MarshalAs(UnmanagedType.Interface)] out IVector pYDir);
        
        /// <summary>
        /// SetCenter, SetSemiAx and SetSemiAxLength each change one part of the data that
        /// SetEllipseData writes in a single call.
        /// </summary>
        [DispId(5)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void SetCenter([In()] [MarshalAs(UnmanagedType.Interface)] IPoint pCenter);
        
        [DispId(6)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void SetSemiAx([In()] [MarshalAs(UnmanagedType.Interface)] IVector pXDir, [In()] [MarshalAs(UnmanagedType.Interface)] IVector pYDir);
        
        [DispId(7)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void SetSemiAxLength([In()] double semiaxX, [In()] double semiaxY);
        
        /// <summary>
        /// The argument order here is the same as the out order of GetEllipseData: centre, both
        /// direction vectors, then both lengths.
        /// </summary>
        [DispId(8)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void SetEllipseData([In()] [MarshalAs(UnmanagedType.Interface)] IPoint pCenter, [In()] [MarshalAs(UnmanagedType.Interface)] IVector pXDir, [In()] [MarshalAs(UnmanagedType.Interface)] IVector pYDir, [In()] double semiaxX, [In()] double semiaxY);
        
        [DispId(9)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void GetAngles(out double startAng, out double endAng);
        
        [DispId(10)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void SetAngles([In()] double startAng, [In()] double endAng);
    }
    
    [ComImportAttribute()]
    [GuidAttribute("A97BA424-0929-11D4-BDEB-00500400405B")]
    [ClassInterfaceAttribute(ClassInterfaceType.None)]
    public class TDCvLineClass : ITDCvLine, TDCvLine
    {
        /// <summary>
        /// Line data is one IPoint plus one IVector; SetLineData below takes the same pair in the
        /// same order.
        /// </summary>
        [DispId(1)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void GetLineData([MarshalAs(UnmanagedType.Interface)] out IPoint pStart, [MarshalAs(UnmanagedType.Interface)] out IVector pDir);
        
        [DispId(2)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void SetLineData([In()] [MarshalAs(UnmanagedType.Interface)] IPoint pStart, [In()] [MarshalAs(UnmanagedType.Interface)] IVector pDir);
    }
    
    [ComImportAttribute()]
    [GuidAttribute("A3DD66C3-3793-11D7-806B-0050BAEEF105")]
    [ClassInterfaceAttribute(ClassInterfaceType.None)]
    public class TDCvModifiedClass : ITDCvModified, TDCvModified
    {
        /// <summary>
        /// The only member of this class is a read: the data comes back as an untyped System.Array,
        /// so callers must check its rank and element type before they cast it.
        /// </summary>
        [DispId(1)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void GetModifiedData(out System.Array types);
    }
    
    [ComImportAttribute()]
    [GuidAttribute("D1DA4222-0C82-11D4-BDEE-00500400405B")]
    [ClassInterfaceAttribute(ClassInterfaceType.None)]
    public class TDCvNurbsClass : ITDCvNurbs, TDCvNurbs
    {
        /// <summary>
        /// Degree comes back as an int, while poles, knots and weights each come back as a separate
        /// System.Array whose shape this signature does not fix.
        /// </summary>
        [DispId(1)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void GetNurbsData(out int deg, out System.Array poles, out System.Array knots, out System.Array weights);
        
        /// <summary>
        /// The arrays go by ref, so the native side receives a reference to each array rather than
        /// a copy of its elements; callers must pass non-out variables that already hold arrays.
        /// </summary>
        [DispId(2)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void SetNurbsData([In()] int deg, [In()] ref System.Array poles, [In()] ref System.Array knots, [In()] ref System.Array weights);
    }
    
    [ComImportAttribute()]
    [GuidAttribute("D1DA4224-0C82-11D4-BDEE-00500400405B")]
    [ClassInterfaceAttribute(ClassInterfaceType.None)]
    public class TDCvOffsetClass : ITDCvOffset, TDCvOffset
    {
        /// <summary>
        /// The base curve comes back as a TDCurve interface, so an offset can wrap any object that
        /// exposes that interface, including another offset.
        /// </summary>
        [DispId(1)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void GetOffsetData(out double pOffset, [MarshalAs(UnmanagedType.Interface)] out TDCurve pCurve);
        
        [DispId(2)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void SetOffsetData([In()] double dOffset, [In()] [MarshalAs(UnmanagedType.Interface)] TDCurve pCurve);
    }
    
    [ComImportAttribute()]
    [GuidAttribute("D1DA4228-0C82-11D4-BDEE-00500400405B")]
    [ClassInterfaceAttribute(ClassInterfaceType.None)]
    public class TDCvOnSrfClass : ITDCvOnSrf, TDCvOnSrf
    {
        [DispId(1)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void GetSurface([MarshalAs(UnmanagedType.Interface)] out TDSurface pSurf);
        
        /// <summary>
        /// The COM result is converted to a .NET bool by the default interop marshaling of bool.
        /// </summary>
        [DispId(2)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern bool isRelated();
    }
    
    /// <summary>
    /// Implementing IAxis beside the TDDatumAxis interfaces lets a datum axis be passed wherever an
    /// IAxis is expected.
    /// </summary>
    [ComImportAttribute()]
    [GuidAttribute("78D7FB18-1A1C-11D5-BE39-0050040DAC32")]
    [ClassInterfaceAttribute(ClassInterfaceType.None)]
    public class TDDatumAxisClass : ITDDatumAxis, TDDatumAxis, IAxis
    {
        /// <summary>
        /// Only GetPoints and SetPoints carry explicit DispIds here; the IAxis members below take
        /// their dispatch ids from that interface.
        /// </summary>
        [DispId(3)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void GetPoints([MarshalAs(UnmanagedType.Interface)] out IPoint pStart, [MarshalAs(UnmanagedType.Interface)] out IPoint pEnd);
        
        [DispId(4)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void SetPoints([In()] [MarshalAs(UnmanagedType.Interface)] IPoint pStart, [In()] [MarshalAs(UnmanagedType.Interface)] IPoint pEnd);
        
        /// <summary>
        /// Returns a new IAxis wrapper from the COM side; changing the copy goes through a
        /// different interface pointer from this one.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IAxis Clone();
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void Set([In()] [MarshalAs(UnmanagedType.Interface)] IPoint pPt, [In()] [MarshalAs(UnmanagedType.Interface)] IVector pVt);
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void SetTwoPoints([In()] [MarshalAs(UnmanagedType.Interface)] IPoint Start, [In()] [MarshalAs(UnmanagedType.Interface)] IPoint End);
        
        /// <summary>
        /// SetMul and SetDiv return void, so their effect can show only through this object,
        /// whereas Mul and Div hand back an IAxis result.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void SetMul([In()] double multiplier);
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void SetDiv([In()] double divisor);
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IAxis Mul([In()] double multiplier);
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IAxis Div([In()] double divisor);
    }
    
    /// <summary>
    /// Implementing IPlane lets a datum plane be passed wherever an IPlane is expected, next to its
    /// own extension setters.
    /// </summary>
    [ComImportAttribute()]
    [GuidAttribute("350DC7C6-0978-11D5-A992-0001027DA814")]
    [ClassInterfaceAttribute(ClassInterfaceType.None)]
    public class TDDatumPlaneClass : ITDDatumPlane, TDDatumPlane, IPlane
    {
        /// <summary>
        /// Width and height are passed as ILength objects, not doubles, so they carry whatever the
        /// ILength implementation holds.
        /// </summary>
        [DispId(6)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void SetExtensionWidthHeight([In()] [MarshalAs(UnmanagedType.Interface)] ILength pWidth, [In()] [MarshalAs(UnmanagedType.Interface)] ILength pHeight);
        
        [DispId(7)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void SetExtensionToObject([In()] [MarshalAs(UnmanagedType.Interface)] ISmartId pRefObj);
        
        [DispId(8)]
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void SetExtensionToFace([In()] [MarshalAs(UnmanagedType.Interface)] ISmartId pFace);
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void CopyFrom([In()] [MarshalAs(UnmanagedType.Interface)] IPlane pOther);
        
        /// <summary>
        /// C# optional values are fixed at the caller's call site at compile time; for example
        /// Set() with no arguments sends dA=0, dB=0, dC=1, dD=0 and the listed dError.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void Set([In()] double dA=0, [In()] double dB=0, [In()] double dC=1, [In()] double dD=0, [In()] double dError=2.2204460492503131E-12);
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void Transform([In()] [MarshalAs(UnmanagedType.Interface)] IMatrix pMat);
        
        /// <summary>
        /// SpecialName marks get_AsArray and set_AsArray as the accessor pair of an AsArray
        /// property, not as ordinary methods.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        public virtual extern System.Array get_AsArray();
        
        /// <summary>
        /// The array goes by ref, as in SetNurbsData, so the caller must pass a variable that
        /// already holds an array.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        public virtual extern void set_AsArray([In()] ref System.Array pVal);
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IPlane Clone();
        
        /// <summary>
        /// The out values come back in the same order that Set takes them, so Get followed by Set
        /// with the same five values writes the plane back as read.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void Get(out double pA, out double pB, out double pC, out double pD, out double pError);
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void Apply([In()] [MarshalAs(UnmanagedType.Interface)] IMatrix pMatrix);
    }
    
    /// <summary>
    /// Implementing IPoint lets this datum object stand in wherever an IPoint is accepted, for
    /// example as the centre passed to SetArcData.
    /// </summary>
    [ComImportAttribute()]
    [GuidAttribute("0DD5B7C5-2410-11D5-BE3C-0050040DAC32")]
    [ClassInterfaceAttribute(ClassInterfaceType.None)]
    public class TDDatumPtOnCvClass : ITDDatumPtOnCv, TDDatumPtOnCv, IPoint
    {
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void CopyFrom([In()] [MarshalAs(UnmanagedType.Interface)] IPoint pOther);
        
        /// <summary>
        /// With no arguments this sends X=0, Y=0, Z=0 and the listed dError, since the defaults are
        /// bound at the caller's call site.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void Set([In()] double dX=0, [In()] double dY=0, [In()] double dZ=0, [In()] double dError=2.2204460492503131E-12);
        
        /// <summary>
        /// Add and Sub return an IPoint as their result, while SetAdd and SetSub return void, so
        /// any change they make can show only on this object.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IPoint Add([In()] [MarshalAs(UnmanagedType.Interface)] IVector pVec);
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void SetAdd([In()] [MarshalAs(UnmanagedType.Interface)] IVector pVec);
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IPoint Sub([In()] [MarshalAs(UnmanagedType.Interface)] IVector pVec);
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void SetSub([In()] [MarshalAs(UnmanagedType.Interface)] IVector pVec);
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void Transform([In()] [MarshalAs(UnmanagedType.Interface)] IMatrix pMat);
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        public virtual extern System.Array get_AsArray();
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [System.Runtime.CompilerServices.SpecialNameAttribute()]
        public virtual extern void set_AsArray([In()] ref System.Array pVal);
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IPoint Clone();
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        public virtual extern void Get(out double pX, out double pY, out double pZ, out double pError);
        
        /// <summary>
        /// ToVector and Diff both yield IVector objects, the same type that Add and Sub accept, so
        /// their results can be passed straight back to those methods.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IVector ToVector();
        
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IVector Diff([In()] [MarshalAs(UnmanagedType.Interface)] IPoint pOther);
        
        /// <summary>
        /// Unlike Transform, which returns void, Apply hands back an IPoint, so the transformed
        /// point is read from the return value.
        /// </summary>
        [MethodImplAttribute(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IPoint Apply([In()] [MarshalAs(UnmanagedType.Interface)] IMatrix pMatrix);
    }
}
