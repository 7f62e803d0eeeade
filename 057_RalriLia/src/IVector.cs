/*
 * Declares a dual COM interface for three-component vectors with an error value. Arithmetic
 * methods come in pairs: Add, Sub, Mul, Div and Negate return an IVector, while the Set-prefixed
 * counterparts return nothing and act through the receiver. Products, angle, cosine and distance
 * take another IVector and return a double, except CrossProduct, which returns an IVector.
 * Conversion members move the components to and from arrays, points and out parameters.
 */
namespace RalriLia;

using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[TypeLibType(4160)]
[Guid("283075AF-B177-11D3-BE8E-0060B0EB1D67")]
[ComImport()]
public interface IVector
{
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(5)]
    void CopyFrom([In] [MarshalAs(UnmanagedType.Interface)] IVector pOther);

    /// <summary>
    /// The default values of these optional parameters are compiled into each calling site. Editing
    /// them here has no effect on already-built callers until those callers are recompiled.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(6)]
    void Set([In] double dX = 0.0, [In] double dY = 0.0, [In] double dZ = 0.0,
        [In] double dError = 2.220446049250313e-12);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(7)]
    [return: MarshalAs(UnmanagedType.Interface)]
    IVector Add([In] [MarshalAs(UnmanagedType.Interface)] IVector pVec);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(8)]
    void SetAdd([In] [MarshalAs(UnmanagedType.Interface)] IVector pVec);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(9)]
    [return: MarshalAs(UnmanagedType.Interface)]
    IVector Sub([In] [MarshalAs(UnmanagedType.Interface)] IVector pVec);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(10)]
    void SetSub([In] [MarshalAs(UnmanagedType.Interface)] IVector pVec);

    /// <summary>
    /// get_AsArray and set_AsArray share DispId 12 and form one COM property. The setter takes the
    /// array by ref but with In, so the array is never written back.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [SpecialName]
    [DispId(12)]
    Array get_AsArray();

    [MethodImpl(MethodImplOptions.InternalCall)]
    [SpecialName]
    [DispId(12)]
    void set_AsArray([In] ref Array pVal);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(13)]
    [return: MarshalAs(UnmanagedType.Interface)]
    IVector Clone();

    /// <summary>
    /// Returns the three components and the error value through four separate out doubles,
    /// mirroring the parameters of Set.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(14)]
    void Get(out double pX, out double pY, out double pZ, out double pError);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(15)]
    [return: MarshalAs(UnmanagedType.Interface)]
    IPoint ToPoint();

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(16)]
    [return: MarshalAs(UnmanagedType.Interface)]
    IVector Mul([In] double num);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(17)]
    [return: MarshalAs(UnmanagedType.Interface)]
    IVector Div([In] double num);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(18)]
    void SetMul([In] double num);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(19)]
    void SetDiv([In] double num);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(20)]
    [return: MarshalAs(UnmanagedType.Interface)]
    IVector Negate();

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(21)]
    void SetNegate();

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(22)]
    double DotProduct([In] [MarshalAs(UnmanagedType.Interface)] IVector pOther);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(23)]
    [return: MarshalAs(UnmanagedType.Interface)]
    IVector CrossProduct([In] [MarshalAs(UnmanagedType.Interface)] IVector pOther);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(25)]
    double Angle([In] [MarshalAs(UnmanagedType.Interface)] IVector pOther);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(26)]
    double Cosine([In] [MarshalAs(UnmanagedType.Interface)] IVector pOther);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(27)]
    double Distance([In] [MarshalAs(UnmanagedType.Interface)] IVector pOther);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(28)]
    void SetNormalize();

    /// <summary>
    /// Returns two vectors through out parameters rather than a return value; each arrives as a
    /// runtime-callable wrapper over a COM pointer.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(29)]
    void Axes([MarshalAs(UnmanagedType.Interface)] out IVector pY,
        [MarshalAs(UnmanagedType.Interface)] out IVector pZ);

    /// <summary>
    /// When the argument is typed as IVector, overload resolution selects this COM call rather than
    /// object.Equals, which compares only the managed wrappers.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(30)]
    bool Equals([In] [MarshalAs(UnmanagedType.Interface)] IVector pOther);

    /// <summary>
    /// Takes an IMatrix and returns an IVector result.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(31)]
    [return: MarshalAs(UnmanagedType.Interface)]
    IVector Apply([In] [MarshalAs(UnmanagedType.Interface)] IMatrix pMatrix);
}
