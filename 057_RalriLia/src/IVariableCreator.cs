/*
 * Declares a dual COM interface that creates TDVariable objects by name. A variable is given
 * either an expression string or a value together with dimension and unit strings. All string
 * arguments cross as BSTRs.
 */
namespace RalriLia;

using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

[TypeLibType(4160)]
[Guid("5F15C579-A910-11D5-BF97-00D0B7548606")]
[ComImport()]
public interface IVariableCreator
{
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(1)]
    [return: MarshalAs(UnmanagedType.Interface)]
    TDVariable AddVariable([In] [MarshalAs(UnmanagedType.BStr)] string pName,
        [In] [MarshalAs(UnmanagedType.BStr)] string pExpr);

    /// <summary>
    /// MarshalAs Struct on an object parameter passes newVal as a VARIANT, so the native side
    /// receives the managed value converted to its VARIANT type.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(2)]
    [return: MarshalAs(UnmanagedType.Interface)]
    TDVariable AddVariable2([In] [MarshalAs(UnmanagedType.BStr)] string pName,
        [In] [MarshalAs(UnmanagedType.Struct)] object newVal, [In] [MarshalAs(UnmanagedType.BStr)] string pDim,
        [In] [MarshalAs(UnmanagedType.BStr)] string pUnit);
}
