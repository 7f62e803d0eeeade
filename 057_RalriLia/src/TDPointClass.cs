/*
 * Imports a native COM point entity that also exposes the IPoint coordinate interface and
 * ITDEntity2. Each member is extern, and the runtime forwards it to the object created from the
 * GUID, so no managed logic runs here. Entity-level members come first and carry explicit DispIds.
 * They are followed by point arithmetic that takes IVector and IMatrix arguments and returns
 * IPoint or IVector.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ClassInterface(ClassInterfaceType.None), Guid("C0B84BF4-B910-11D3-BDCF-00500400405B"), ComImport]
    public class TDPointClass : ITDPoint, TDPoint, ISmartId, IPoint, ITDEntity2
    {
        /// <summary>
        /// Differs from the parameterless Clone further down by taking a Document and returning an
        /// IObject. The compiler chooses between the two by argument count.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IObject Clone([In, MarshalAs(UnmanagedType.Interface)] Document pDoc);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object get_SmartId([In] int trick = 0);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(12)]
        public virtual extern void Update();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(13)]
        public virtual extern void SetMove([In, MarshalAs(UnmanagedType.Interface)] IMatrix motion);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(14)]
        public virtual extern void Draw();
        /// <summary>
        /// This DispId is written in hex: 0x18 is 24.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(0x18)]
        public virtual extern bool isDeleted();
        /// <summary>
        /// Like get_SmartId, this returns an IDispatch-marshaled object and trick defaults to 0.
        /// Its DispId 0x33 is 51.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [DispId(0x33)]
        public virtual extern object get_Point([In] int trick = 0);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void CopyFrom([In, MarshalAs(UnmanagedType.Interface)] IPoint pOther);
        /// <summary>
        /// Uses the same optional defaults as the vector Set: zeros for the coordinates and a small
        /// nonzero dError when that argument is omitted.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Set([In] double dX = 0.0, [In] double dY = 0.0, [In] double dZ = 0.0, [In] double dError = 2.220446049250313E-12);
        /// <summary>
        /// Add and Sub take an IVector but return an IPoint. Diff does the reverse, taking an
        /// IPoint and returning an IVector.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IPoint Add([In, MarshalAs(UnmanagedType.Interface)] IVector pVec);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SetAdd([In, MarshalAs(UnmanagedType.Interface)] IVector pVec);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IPoint Sub([In, MarshalAs(UnmanagedType.Interface)] IVector pVec);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SetSub([In, MarshalAs(UnmanagedType.Interface)] IVector pVec);
        /// <summary>
        /// Transform returns void, whereas Apply takes the same IMatrix argument type and returns
        /// an IPoint.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Transform([In, MarshalAs(UnmanagedType.Interface)] IMatrix pMat);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern Array get_AsArray();
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void set_AsArray([In] ref Array pVal);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IPoint Clone();
        /// <summary>
        /// Returns, each as an out parameter, the same four components that Set accepts.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Get(out double pX, out double pY, out double pZ, out double pError);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IVector ToVector();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IVector Diff([In, MarshalAs(UnmanagedType.Interface)] IPoint pOther);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IPoint Apply([In, MarshalAs(UnmanagedType.Interface)] IMatrix pMatrix);
    }
}
