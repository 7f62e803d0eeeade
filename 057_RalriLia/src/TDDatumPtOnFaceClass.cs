/*
 * Exposes a COM point object to .NET. Its position can be read and written in several
 * parameterised forms, each as a Get/Set pair whose arguments match in type and order, alongside
 * the general point operations of IPoint. Every method is extern with InternalCall, so it has no
 * managed body, and the runtime forwards each call to the COM object. Arguments are marshalled as
 * their attributes state: MarshalAs(Interface) parameters travel as interface pointers, and [In]
 * parameters are copied one way. Reading a form back with its Get method returns the same kinds of
 * values its Set method takes, which allows a read, edit and write round trip.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia
{
    /// <summary>
    /// Joins ITDDatumPtOnFace and IPoint in one type, so one reference reaches both sets of
    /// members. Because of the CoClass attribute, new TDDatumPtOnFace() compiles to creating a
    /// TDDatumPtOnFaceClass.
    /// </summary>
    [global::System.Runtime.InteropServices.CoClass(typeof(TDDatumPtOnFaceClass))]
    [global::System.Runtime.InteropServices.Guid("61DFA8B1-0A5E-11D5-A988-0001027DA814")]
    public interface TDDatumPtOnFace : ITDDatumPtOnFace, IPoint
    {
    }

    /// <summary>
    /// ComImport with this Guid as CLSID means new TDDatumPtOnFaceClass() asks COM to create the
    /// object. ClassInterfaceType.None generates no class interface, so late-bound callers reach
    /// members only through the implemented interfaces.
    /// </summary>
    [ComImport]
    [Guid("01BC74AC-0230-11D5-A988-0001027DA814")]
    [ClassInterface(ClassInterfaceType.None)]
    public class TDDatumPtOnFaceClass : ITDDatumPtOnFace, TDDatumPtOnFace, IPoint
    {
        /// <summary>
        /// Returns u and v as plain doubles through out parameters, matching what SetParam takes.
        /// DispId 1 is the number late-bound callers dispatch on.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern void GetParam(out double u, out double v);

        /// <summary>
        /// [In] marks u and v as copied to the COM side only; nothing flows back through them.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern void SetParam([In] double u, [In] double v);

        /// <summary>
        /// Returns the same five values, in the same order, that SetFrom2Edges accepts. Each
        /// returned interface is wrapped in a runtime callable wrapper on arrival.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        public virtual extern void GetFrom2Edges(
            [MarshalAs(UnmanagedType.Interface)] out ISmartId pEdge1,
            [MarshalAs(UnmanagedType.Interface)] out ISmartId pEdge2,
            [MarshalAs(UnmanagedType.Interface)] out ILength pDist1,
            [MarshalAs(UnmanagedType.Interface)] out ILength pDist2,
            [MarshalAs(UnmanagedType.Interface)] out ILength Z);

        /// <summary>
        /// A null reference passed for any of these interfaces travels as a null interface pointer.
        /// How the COM side treats it is not decided in this code.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        public virtual extern void SetFrom2Edges(
            [In] [MarshalAs(UnmanagedType.Interface)] ISmartId pEdge1,
            [In] [MarshalAs(UnmanagedType.Interface)] ISmartId pEdge2,
            [In] [MarshalAs(UnmanagedType.Interface)] ILength pDist1,
            [In] [MarshalAs(UnmanagedType.Interface)] ILength pDist2,
            [In] [MarshalAs(UnmanagedType.Interface)] ILength Z);

        /// <summary>
        /// tMode comes back as a TD_CV_END enum value, marshalled as its underlying integer. The
        /// other five outputs match SetAlongFromEdge in order.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(6)]
        public virtual extern void GetAlongFromEdge(
            [MarshalAs(UnmanagedType.Interface)] out ISmartId pEdge1,
            [MarshalAs(UnmanagedType.Interface)] out ISmartId pRefFace,
            out TD_CV_END tMode,
            [MarshalAs(UnmanagedType.Interface)] out ILength pDistAlong,
            [MarshalAs(UnmanagedType.Interface)] out ILength pDistFrom,
            [MarshalAs(UnmanagedType.Interface)] out ILength Z);

        /// <summary>
        /// Keeps the argument order of GetAlongFromEdge, so values read there can be passed
        /// straight back here.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(7)]
        public virtual extern void SetAlongFromEdge(
            [In] [MarshalAs(UnmanagedType.Interface)] ISmartId pEdge1,
            [In] [MarshalAs(UnmanagedType.Interface)] ISmartId pRefFace,
            [In] TD_CV_END tMode,
            [In] [MarshalAs(UnmanagedType.Interface)] ILength pDistAlong,
            [In] [MarshalAs(UnmanagedType.Interface)] ILength pDistFrom,
            [In] [MarshalAs(UnmanagedType.Interface)] ILength Z);

        /// <summary>
        /// GetPolar and GetCartesian share pPtOrig, pRefDir and pRefPlane as their first three
        /// outputs and Z as their last. They differ only in pRadius with pAngle versus pX with pY.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(8)]
        public virtual extern void GetPolar(
            [MarshalAs(UnmanagedType.Interface)] out IPoint pPtOrig,
            [MarshalAs(UnmanagedType.Interface)] out IVector pRefDir,
            [MarshalAs(UnmanagedType.Interface)] out ISmartId pRefPlane,
            [MarshalAs(UnmanagedType.Interface)] out ILength pRadius,
            [MarshalAs(UnmanagedType.Interface)] out IAngle pAngle,
            [MarshalAs(UnmanagedType.Interface)] out ILength Z);

        /// <summary>
        /// Takes the same six arguments, in the same order, that GetPolar returns.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(9)]
        public virtual extern void SetPolar(
            [In] [MarshalAs(UnmanagedType.Interface)] IPoint pPtOrig,
            [In] [MarshalAs(UnmanagedType.Interface)] IVector pRefDir,
            [In] [MarshalAs(UnmanagedType.Interface)] ISmartId pRefPlane,
            [In] [MarshalAs(UnmanagedType.Interface)] ILength pRadius,
            [In] [MarshalAs(UnmanagedType.Interface)] IAngle pAngle,
            [In] [MarshalAs(UnmanagedType.Interface)] ILength Z);

        /// <summary>
        /// IntersectionIndex is copied out as a 32-bit int, while pAxis arrives as an IAxis
        /// interface.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(10)]
        public virtual extern void GetInters(out int IntersectionIndex, [MarshalAs(UnmanagedType.Interface)] out IAxis pAxis);

        /// <summary>
        /// Pairs with GetInters and takes the same two values in the same order.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(11)]
        public virtual extern void SetInters([In] int IntersectionIndex, [In] [MarshalAs(UnmanagedType.Interface)] IAxis pAxis);

        /// <summary>
        /// Its counterpart is SetCartesian, with the same six arguments in the same order.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(15)]
        public virtual extern void GetCartesian(
            [MarshalAs(UnmanagedType.Interface)] out IPoint pPtOrig,
            [MarshalAs(UnmanagedType.Interface)] out IVector pRefDir,
            [MarshalAs(UnmanagedType.Interface)] out ISmartId pRefPlane,
            [MarshalAs(UnmanagedType.Interface)] out ILength pX,
            [MarshalAs(UnmanagedType.Interface)] out ILength pY,
            [MarshalAs(UnmanagedType.Interface)] out ILength Z);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(16)]
        public virtual extern void SetCartesian(
            [In] [MarshalAs(UnmanagedType.Interface)] IPoint pPtOrig,
            [In] [MarshalAs(UnmanagedType.Interface)] IVector pRefDir,
            [In] [MarshalAs(UnmanagedType.Interface)] ISmartId pRefPlane,
            [In] [MarshalAs(UnmanagedType.Interface)] ILength pX,
            [In] [MarshalAs(UnmanagedType.Interface)] ILength pY,
            [In] [MarshalAs(UnmanagedType.Interface)] ILength Z);

        /// <summary>
        /// Unlike GetFrom2Edges, this form also returns pRefPlane, which gives six outputs instead
        /// of five.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(17)]
        public virtual extern void GetFrom2Lines(
            [MarshalAs(UnmanagedType.Interface)] out ISmartId pLine1,
            [MarshalAs(UnmanagedType.Interface)] out ISmartId pLine2,
            [MarshalAs(UnmanagedType.Interface)] out ISmartId pRefPlane,
            [MarshalAs(UnmanagedType.Interface)] out ILength pDist1,
            [MarshalAs(UnmanagedType.Interface)] out ILength pDist2,
            [MarshalAs(UnmanagedType.Interface)] out ILength Z);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(18)]
        public virtual extern void SetFrom2Lines(
            [In] [MarshalAs(UnmanagedType.Interface)] ISmartId pLine1,
            [In] [MarshalAs(UnmanagedType.Interface)] ISmartId pLine2,
            [In] [MarshalAs(UnmanagedType.Interface)] ISmartId pRefPlane,
            [In] [MarshalAs(UnmanagedType.Interface)] ILength pDist1,
            [In] [MarshalAs(UnmanagedType.Interface)] ILength pDist2,
            [In] [MarshalAs(UnmanagedType.Interface)] ILength Z);

        /// <summary>
        /// pDir is marshalled as IDispatch into a plain object, unlike the IVector-typed directions
        /// of the polar and cartesian forms, so callers must cast it or late-bind it. This form
        /// returns four values, with pZ last.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(19)]
        public virtual extern void GetCylindrical(
            [MarshalAs(UnmanagedType.Interface)] out ISmartId pRefOrig,
            [MarshalAs(UnmanagedType.IDispatch)] out object pDir,
            [MarshalAs(UnmanagedType.Interface)] out IAngle pAngle,
            [MarshalAs(UnmanagedType.Interface)] out ILength pZ);

        /// <summary>
        /// Any object passed as pDir must be marshallable as IDispatch.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(20)]
        public virtual extern void SetCylindrical(
            [In] [MarshalAs(UnmanagedType.Interface)] ISmartId pRefOrig,
            [In] [MarshalAs(UnmanagedType.IDispatch)] object pDir,
            [In] [MarshalAs(UnmanagedType.Interface)] IAngle pAngle,
            [In] [MarshalAs(UnmanagedType.Interface)] ILength pZ);

        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void CopyFrom([In] [MarshalAs(UnmanagedType.Interface)] IPoint pOther);

        /// <summary>
        /// Calls that omit arguments pass 0 for dX, dY and dZ and 2.220446049250313e-12 for dError.
        /// These defaults are compiled into each calling site.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Set([In] double dX = 0d, [In] double dY = 0d, [In] double dZ = 0d, [In] double dError = 2.220446049250313e-12);

        /// <summary>
        /// Returns an IPoint, whereas SetAdd takes the same IVector and returns nothing.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IPoint Add([In] [MarshalAs(UnmanagedType.Interface)] IVector pVec);

        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SetAdd([In] [MarshalAs(UnmanagedType.Interface)] IVector pVec);

        /// <summary>
        /// Returns an IPoint, whereas SetSub takes the same IVector and returns nothing.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IPoint Sub([In] [MarshalAs(UnmanagedType.Interface)] IVector pVec);

        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SetSub([In] [MarshalAs(UnmanagedType.Interface)] IVector pVec);

        /// <summary>
        /// Takes an IMatrix and returns nothing, whereas Apply takes an IMatrix and returns an
        /// IPoint.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Transform([In] [MarshalAs(UnmanagedType.Interface)] IMatrix pMat);

        /// <summary>
        /// SpecialName marks this method and set_AsArray as accessor methods. The result is an
        /// untyped System.Array, so its element type and length come from the COM side.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        public virtual extern System.Array get_AsArray();

        /// <summary>
        /// pVal is passed by ref but marked [In], so the marshaller copies the array in and not
        /// back out.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        public virtual extern void set_AsArray([In] ref System.Array pVal);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IPoint Clone();

        /// <summary>
        /// Returns the four values Set accepts, in the same order, including pError.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Get(out double pX, out double pY, out double pZ, out double pError);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IVector ToVector();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IVector Diff([In] [MarshalAs(UnmanagedType.Interface)] IPoint pOther);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IPoint Apply([In] [MarshalAs(UnmanagedType.Interface)] IMatrix pMatrix);
    }
}
