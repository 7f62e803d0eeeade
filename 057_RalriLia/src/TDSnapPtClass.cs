/*
 * Wraps a COM snap-point object so managed code can use it as a point and can also ask what
 * defined the snap. Every method is an extern stub. The runtime forwards each call to the COM
 * object whose class id is in the Guid attribute, so no logic runs in managed code. The point
 * members (copy, set, add, subtract, transform, array access, clone, difference) sit beside two
 * snap-specific members, Point and DefiningData.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// ClassInterface value 0 is ClassInterfaceType.None, so no class interface is generated and
    /// callers reach the members through the four listed interfaces. Creating the class with new
    /// asks COM for the object registered under this class id.
    /// </summary>
    [ComImport, Guid("3B438A7A-36E4-11D4-9345-0000F87597DF"), ClassInterface((short) 0)]
    public class TDSnapPtClass : ITDSnapPt, TDSnapPt, ISmartId, IPoint
    {
        /// <summary>
        /// The result is marshaled as an IDispatch pointer, so it arrives typed as object and the
        /// caller must cast it. Omitting the int argument passes 0.
        /// </summary>
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object get_Point([In] int trick = 0);
        /// <summary>
        /// All five values are outputs: the snap type, then two pairs of a referenced item and its
        /// data. Each data value is marshaled as a VARIANT through UnmanagedType.Struct.
        /// </summary>
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void DefiningData(out TD_SNAP_TYPE spType, [MarshalAs(UnmanagedType.Interface)] out ISmartId ref1, [MarshalAs(UnmanagedType.Struct)] out object dat1, [MarshalAs(UnmanagedType.Interface)] out ISmartId ref2, [MarshalAs(UnmanagedType.Struct)] out object dat2);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void CopyFrom([In, MarshalAs(UnmanagedType.Interface)] IPoint pOther);
        /// <summary>
        /// Optional parameters are filled at the call site, so Set(1, 2) sends X = 1, Y = 2, Z = 0
        /// and the fourth argument at its shown default.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Set([In] double dX = 0, [In] double dY = 0, [In] double dZ = 0, [In] double dError = 2.220446049250313E-12);
        /// <summary>
        /// Add and Sub hand back an IPoint result, while SetAdd and SetSub return nothing.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IPoint Add([In, MarshalAs(UnmanagedType.Interface)] IVector pVec);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetAdd([In, MarshalAs(UnmanagedType.Interface)] IVector pVec);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IPoint Sub([In, MarshalAs(UnmanagedType.Interface)] IVector pVec);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetSub([In, MarshalAs(UnmanagedType.Interface)] IVector pVec);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Transform([In, MarshalAs(UnmanagedType.Interface)] IMatrix pMat);

        /// <summary>
        /// The getter and setter form the AsArray pair, and the setter takes the array by
        /// reference. No element type is fixed by a marshaling subtype here.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern Array get_AsArray();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_AsArray([In] ref Array pVal);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IPoint Clone();
        /// <summary>
        /// Get fills all four doubles as outputs, matching the four inputs of Set.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Get(out double pX, out double pY, out double pZ, out double pError);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IVector ToVector();
        /// <summary>
        /// Diff takes another point and yields an IVector, whereas ToVector takes no argument.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IVector Diff([In, MarshalAs(UnmanagedType.Interface)] IPoint pOther);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IPoint Apply([In, MarshalAs(UnmanagedType.Interface)] IMatrix pMatrix);
    }
}
