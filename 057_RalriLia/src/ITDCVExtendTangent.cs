/*
 * Declares a COM interface exposing the inputs of a TDCV extend-tangent operation as getters and
 * setters: a curve array, an extended-ends array, a point with a view direction, a bound entity
 * with a value, and a length. Each Get method returns through out parameters, and its Set method
 * takes the same types back in.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.CustomMarshalers;

    [TypeLibType((short) 0x1040), Guid("41cc4288-6c6e-43b7-8721-3467e6a7c8a9"), ComImport]
    public interface ITDCVExtendTangent
    {
        /// <summary>
        /// Get and set share DispId 1, so in dispatch terms they form one Curves property; elements
        /// cross as dispatch pointers typed as ISmartId.
        /// </summary>
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1), SpecialName]
        Array get_Curves();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), SpecialName, DispId(1)]
        void set_Curves([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pVal);
        /// <summary>
        /// Unlike Curves, no SAFEARRAY element subtype is declared, so only the native side fixes
        /// the element type.
        /// </summary>
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        Array get_ExtendedEnds();
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2), SpecialName]
        void set_ExtendedEnds([In] ref Array pVal);
        /// <summary>
        /// The point and its view direction are read in one call and written in one call with
        /// SetPoint, so the two always travel together.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(4)]
        void GetPoint([MarshalAs(UnmanagedType.Interface)] out IPoint pPt, [MarshalAs(UnmanagedType.Interface)] out ViewDirectionData pDir);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(5)]
        void SetPoint([In, MarshalAs(UnmanagedType.Interface)] IPoint pPt, [In, MarshalAs(UnmanagedType.Interface)] ViewDirectionData pDir);
        /// <summary>
        /// The bound entity and its double value are likewise read and written as a single pair.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6)]
        void GetBound([MarshalAs(UnmanagedType.Interface)] out ISmartId pBound, out double dVal);
        [DispId(7), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetBound([In, MarshalAs(UnmanagedType.Interface)] ISmartId pBound, [In] double dVal);
        [DispId(8), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void GetLength([MarshalAs(UnmanagedType.Interface)] out ILength pLen);
        [DispId(9), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetLength([In, MarshalAs(UnmanagedType.Interface)] ILength pLen);
    }
}
