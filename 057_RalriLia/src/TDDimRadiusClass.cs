/*
 * Wraps a COM object as an imported class whose extern methods the runtime forwards to the COM
 * implementation. GetRadiusData and SetRadiusData exchange an ISmartId reference plus a position
 * and a matrix. The Unrel pair exchanges a center point, an ILength, two IAngle values, a position
 * and a matrix, which is the same parameter list as the arc pair on TDDimLengthClass.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;

namespace RalriLia
{
    [Guid("FA3F3F34-CEDB-4B56-B77F-483AE5DD4C6D")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport]
    public class TDDimRadiusClass : ITDDimRadius, TDDimRadius
    {
        /// <summary>
        /// All three results come back through out parameters and the method returns nothing, so a
        /// failing HRESULT surfaces as an exception rather than as a return value.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern void GetRadiusData([MarshalAs(UnmanagedType.Interface), Out] out ISmartId pRef1, [MarshalAs(UnmanagedType.Interface), Out] out IPoint pPosition, [MarshalAs(UnmanagedType.Interface), Out] out IMatrix pRefSys);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern void SetRadiusData([MarshalAs(UnmanagedType.Interface), In] ISmartId pRef1, [MarshalAs(UnmanagedType.Interface), In] IPoint pPosition, [MarshalAs(UnmanagedType.Interface), In] IMatrix pRefSys = null);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern void GetRadiusDataUnrel([MarshalAs(UnmanagedType.Interface), Out] out IPoint pCenter, [MarshalAs(UnmanagedType.Interface), Out] out ILength dRadius, [MarshalAs(UnmanagedType.Interface), Out] out IAngle pFstAng, [MarshalAs(UnmanagedType.Interface), Out] out IAngle pSndAng, [MarshalAs(UnmanagedType.Interface), Out] out IPoint pPosition, [MarshalAs(UnmanagedType.Interface), Out] out IMatrix pRefSys);
        /// <summary>
        /// pRefSys is optional, and omitting it passes null.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        public virtual extern void SetRadiusDataUnrel([MarshalAs(UnmanagedType.Interface), In] IPoint pCenter, [MarshalAs(UnmanagedType.Interface), In] ILength dRadius, [MarshalAs(UnmanagedType.Interface), In] IAngle pFstAng, [MarshalAs(UnmanagedType.Interface), In] IAngle pSndAng, [MarshalAs(UnmanagedType.Interface), In] IPoint pPosition, [MarshalAs(UnmanagedType.Interface), In] IMatrix pRefSys = null);
    }
}
