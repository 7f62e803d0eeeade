/*
 * Exposes a COM object to .NET as an imported class in which every method is an extern stub that
 * the runtime forwards to the COM implementation. The members form get/set pairs. One pair
 * exchanges an ISmartId reference with a position and a matrix. The arc and line pairs exchange
 * explicit IPoint, ILength and IAngle geometry instead. GetLengthType returns a TD_LENGTH_TYPE
 * value.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;

namespace RalriLia
{
    /// <summary>
    /// The Guid is the class identifier used when the object is created with new, so it must match
    /// the registered COM class. ClassInterfaceType.None generates no extra class interface, so
    /// callers reach the members through the implemented interfaces.
    /// </summary>
    [Guid("AF972DB7-B01D-4CB3-8824-B5974D23FA61")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport]
    public class TDDimLengthClass : ITDDimLength, TDDimLength
    {
        /// <summary>
        /// DispId values fix the dispatch numbers that late-bound callers use; renumbering them
        /// breaks those calls even though the C# still compiles.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern void GetLengthData([MarshalAs(UnmanagedType.Interface), Out] out ISmartId pRef1, [MarshalAs(UnmanagedType.Interface), Out] out IPoint pPosition, [MarshalAs(UnmanagedType.Interface), Out] out IMatrix pRefSys);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern void SetLengthData([MarshalAs(UnmanagedType.Interface), In] ISmartId pRef1, [MarshalAs(UnmanagedType.Interface), In] IPoint pPosition, [MarshalAs(UnmanagedType.Interface), In] IMatrix pRefSys = null);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern TD_LENGTH_TYPE GetLengthType();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        public virtual extern void GetArcLengthDataUnrel([MarshalAs(UnmanagedType.Interface), Out] out IPoint pCenter, [MarshalAs(UnmanagedType.Interface), Out] out ILength dRadius, [MarshalAs(UnmanagedType.Interface), Out] out IAngle pFstAng, [MarshalAs(UnmanagedType.Interface), Out] out IAngle pSndAng, [MarshalAs(UnmanagedType.Interface), Out] out IPoint pPosition, [MarshalAs(UnmanagedType.Interface), Out] out IMatrix pRefSys);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        public virtual extern void SetArcLengthDataUnrel([MarshalAs(UnmanagedType.Interface), In] IPoint pCenter, [MarshalAs(UnmanagedType.Interface), In] ILength dRadius, [MarshalAs(UnmanagedType.Interface), In] IAngle pFstAng, [MarshalAs(UnmanagedType.Interface), In] IAngle pSndAng, [MarshalAs(UnmanagedType.Interface), In] IPoint pPosition, [MarshalAs(UnmanagedType.Interface), In] IMatrix pRefSys = null);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(6)]
        public virtual extern void GetLineLengthDataUnrel([MarshalAs(UnmanagedType.Interface), Out] out IPoint pFst, [MarshalAs(UnmanagedType.Interface), Out] out IPoint pSnd, [MarshalAs(UnmanagedType.Interface), Out] out IPoint pPosition, [MarshalAs(UnmanagedType.Interface), Out] out IMatrix pRefSys);
        /// <summary>
        /// Unlike the other two setters here, both endpoints are taken by ref, so callers must pass
        /// assignable variables rather than expressions. Omitting the trailing matrix passes null.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(7)]
        public virtual extern void SetLineLengthDataUnrel([MarshalAs(UnmanagedType.Interface), In] ref IPoint pFst, [MarshalAs(UnmanagedType.Interface), In] ref IPoint pSnd, [MarshalAs(UnmanagedType.Interface), In] IPoint pPosition, [MarshalAs(UnmanagedType.Interface), In] IMatrix pRefSys = null);
    }
}
