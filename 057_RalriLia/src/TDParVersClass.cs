/*
 * Wraps a native COM object that combines node, smart-id and reference members with a
 * three-component vector interface. Every member is extern, so each call is marshaled to the
 * object created from the GUID and no logic runs in managed code. Members from all the listed
 * interfaces are served by that one native instance. Arguments and results move as COM interfaces
 * (IVector, IPoint, IMatrix, ISmartId) or as plain doubles.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("F1B6CD66-3246-11D4-BDF7-00500400405B"), ClassInterface(ClassInterfaceType.None)]
    public class TDParVersClass : ITDParVers, TDParVers, ISmartId, ITDNode, IVector, ITDParRef2
    {
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object get_SmartId([In] int trick = 0);
        /// <summary>
        /// This parameterless Apply sits alongside Apply(IMatrix) further down. The compiler picks
        /// between them by argument count, and only this one carries DispId 5.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        public virtual extern void Apply();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(6)]
        public virtual extern void findCycle([In, MarshalAs(UnmanagedType.Interface)] TDHEvent pVal);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(10)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object get_Vector([In] int trick = 0);
        /// <summary>
        /// Both ISmartId arguments are out, so the callee must assign them. opt is passed by ref,
        /// so the caller supplies a TD_DIRECTION_TYPE value and reads back whatever the callee
        /// leaves in it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(11)]
        public virtual extern void DefiningData([MarshalAs(UnmanagedType.Interface)] out ISmartId a, [MarshalAs(UnmanagedType.Interface)] out ISmartId b, ref TD_DIRECTION_TYPE opt);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void CopyFrom([In, MarshalAs(UnmanagedType.Interface)] IVector pOther);
        /// <summary>
        /// All four arguments are optional. Set() with no arguments passes 0.0 for each coordinate,
        /// but dError gets a small nonzero default rather than zero.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Set([In] double dX = 0.0, [In] double dY = 0.0, [In] double dZ = 0.0, [In] double dError = 2.220446049250313E-12);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IVector Add([In, MarshalAs(UnmanagedType.Interface)] IVector pVec);
        /// <summary>
        /// SetAdd, SetSub, SetMul, SetDiv and SetNegate return void. Add, Sub, Mul, Div and Negate
        /// return an IVector, so only those hand a result back to the caller.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SetAdd([In, MarshalAs(UnmanagedType.Interface)] IVector pVec);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IVector Sub([In, MarshalAs(UnmanagedType.Interface)] IVector pVec);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SetSub([In, MarshalAs(UnmanagedType.Interface)] IVector pVec);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern Array get_AsArray();
        /// <summary>
        /// The Array is declared ref but marked [In], so marshaling is requested only toward the
        /// callee.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void set_AsArray([In] ref Array pVal);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IVector Clone();
        /// <summary>
        /// Returns, as out parameters, the same four values that Set accepts, including dError.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Get(out double pX, out double pY, out double pZ, out double pError);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IPoint ToPoint();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IVector Mul([In] double num);
        /// <summary>
        /// The divisor is a plain double. What a zero divisor does is decided entirely on the
        /// native side.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IVector Div([In] double num);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SetMul([In] double num);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SetDiv([In] double num);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IVector Negate();
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SetNegate();
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern double DotProduct([In, MarshalAs(UnmanagedType.Interface)] IVector pOther);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IVector CrossProduct([In, MarshalAs(UnmanagedType.Interface)] IVector pOther);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern double Angle([In, MarshalAs(UnmanagedType.Interface)] IVector pOther);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern double Cosine([In, MarshalAs(UnmanagedType.Interface)] IVector pOther);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern double Distance([In, MarshalAs(UnmanagedType.Interface)] IVector pOther);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void SetNormalize();
        /// <summary>
        /// Returns two vectors through out parameters named pY and pZ, and the callee must assign
        /// both.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Axes([MarshalAs(UnmanagedType.Interface)] out IVector pY, [MarshalAs(UnmanagedType.Interface)] out IVector pZ);
        /// <summary>
        /// This overload takes an IVector. A call with an IVector-typed argument binds here, while
        /// a call with a plain object argument still binds to Object.Equals.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern bool Equals([In, MarshalAs(UnmanagedType.Interface)] IVector pOther);
        /// <summary>
        /// Overloads the parameterless Apply by taking an IMatrix and returning an IVector.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IVector Apply([In, MarshalAs(UnmanagedType.Interface)] IMatrix pMatrix);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Replay();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern ITDParRef2 MakeRelative([In, MarshalAs(UnmanagedType.Interface)] ISmartId reference);
    }
}
