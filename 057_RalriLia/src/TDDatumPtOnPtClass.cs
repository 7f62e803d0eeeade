/*
 * Exposes a COM point object to .NET through ITDDatumPtOnPt and IPoint. Its class body declares
 * the same general point operations as TDDatumPtOnFaceClass and none of the parameterised Get/Set
 * forms. All methods are extern InternalCall, so each call is forwarded to the COM object.
 */
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia
{
    /// <summary>
    /// With the CoClass attribute, new TDDatumPtOnPt() compiles to creating a TDDatumPtOnPtClass.
    /// One reference reaches both ITDDatumPtOnPt and IPoint.
    /// </summary>
    [global::System.Runtime.InteropServices.CoClass(typeof(TDDatumPtOnPtClass))]
    [global::System.Runtime.InteropServices.Guid("0DD5B7C1-2410-11D5-BE3C-0050040DAC32")]
    public interface TDDatumPtOnPt : ITDDatumPtOnPt, IPoint
    {
    }

    /// <summary>
    /// ComImport with this Guid as CLSID makes construction a COM object creation.
    /// ClassInterfaceType.None exposes members only through the implemented interfaces.
    /// </summary>
    [ComImport]
    [Guid("0DD5B7C3-2410-11D5-BE3C-0050040DAC32")]
    [ClassInterface(ClassInterfaceType.None)]
    public class TDDatumPtOnPtClass : ITDDatumPtOnPt, TDDatumPtOnPt, IPoint
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void CopyFrom([In] [MarshalAs(UnmanagedType.Interface)] IPoint pOther);

        /// <summary>
        /// Omitted arguments default to 0 for the coordinates and 2.220446049250313e-12 for dError.
        /// These defaults are compiled into the caller.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Set([In] double dX = 0d, [In] double dY = 0d, [In] double dZ = 0d, [In] double dError = 2.220446049250313e-12);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IPoint Add([In] [MarshalAs(UnmanagedType.Interface)] IVector pVec);

        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SetAdd([In] [MarshalAs(UnmanagedType.Interface)] IVector pVec);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IPoint Sub([In] [MarshalAs(UnmanagedType.Interface)] IVector pVec);

        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SetSub([In] [MarshalAs(UnmanagedType.Interface)] IVector pVec);

        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Transform([In] [MarshalAs(UnmanagedType.Interface)] IMatrix pMat);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        public virtual extern System.Array get_AsArray();

        /// <summary>
        /// The ref array is marked [In], so it is copied to the COM side only.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        public virtual extern void set_AsArray([In] ref System.Array pVal);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IPoint Clone();

        /// <summary>
        /// Returns the four values Set takes, in the same order.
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
