/*
 * Wraps a COM object as an imported class with two extern methods. One reads an enum, a BStr text,
 * several IPoint values, a SAFEARRAY of points and a matrix; the other takes an array of points.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;

namespace RalriLia
{
    [Guid("63E6B595-A0DC-4182-9447-C1913B1A9863")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport]
    public class TDDimSRoughnessClass : ITDDimSRoughness, TDDimSRoughness
    {
        /// <summary>
        /// pPts arrives as an untyped System.Array built from a SAFEARRAY of dispatch pointers, so
        /// each element needs a cast to IPoint before use.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern void GetSRoughnessData([Out] out TD_SROUGHNESS_TYPE eTyp, [MarshalAs(UnmanagedType.BStr), Out] out string pText, [MarshalAs(UnmanagedType.Interface), Out] out IPoint pPtOfInterest, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IPoint)), Out] out Array pPts, [MarshalAs(UnmanagedType.Interface), Out] out IPoint pTextOri, [MarshalAs(UnmanagedType.Interface), Out] out IMatrix pRefSys);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern void SetSRoughnessPosition([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IPoint)), In] ref Array pMidPts);
    }
}
