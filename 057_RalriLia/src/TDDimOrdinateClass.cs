/*
 * Wraps a COM object as an imported class of extern methods forwarded to the COM side, in two
 * get/set pairs whose out and in parameters mirror each other. The first pair exchanges ISmartId
 * references for the datum and the second reference, while the Unrel pair exchanges IPoint values
 * instead. Both pairs also carry a reference direction vector, a TD_ORDINATE_TYPE value, a
 * position and a matrix.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Security;

namespace RalriLia
{
    [Guid("35F2C9B7-DB13-41A8-90FB-63121463605F")]
    [ClassInterface(ClassInterfaceType.None)]
    [ComImport]
    public class TDDimOrdinateClass : ITDDimOrdinate, TDDimOrdinate
    {
        /// <summary>
        /// Here the position comes before eTyp, but in the Unrel pair it comes after it, so moving
        /// a call from one pair to the other means reordering the arguments, not just changing
        /// their types.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern void GetOrdinateData([MarshalAs(UnmanagedType.Interface), Out] out ISmartId pDatum, [MarshalAs(UnmanagedType.Interface), Out] out IVector pRefDir, [MarshalAs(UnmanagedType.Interface), Out] out ISmartId pRef2, [MarshalAs(UnmanagedType.Interface), Out] out IPoint pPosition, [Out] out TD_ORDINATE_TYPE eTyp, [MarshalAs(UnmanagedType.Interface), Out] out IMatrix pRefSys);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern void SetOrdinateData([MarshalAs(UnmanagedType.Interface), In] ISmartId pDatum, [MarshalAs(UnmanagedType.Interface), In] IVector pRefDir, [MarshalAs(UnmanagedType.Interface), In] ISmartId pRef2, [MarshalAs(UnmanagedType.Interface), In] IPoint pPosition, [In] TD_ORDINATE_TYPE eTyp, [MarshalAs(UnmanagedType.Interface), In] IMatrix pRefSys = null);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern void GetOrdinateDataUnrel([MarshalAs(UnmanagedType.Interface), Out] out IPoint pDatum, [MarshalAs(UnmanagedType.Interface), Out] out IVector pRefDir, [MarshalAs(UnmanagedType.Interface), Out] out IPoint pPoint, [Out] out TD_ORDINATE_TYPE eTyp, [MarshalAs(UnmanagedType.Interface), Out] out IPoint pPosition, [MarshalAs(UnmanagedType.Interface), Out] out IMatrix pRefSys);
        /// <summary>
        /// Omitting pRefSys passes null. The enum is passed as a plain value, without interface
        /// marshaling.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        public virtual extern void SetOrdinateDataUnrel([MarshalAs(UnmanagedType.Interface), In] IPoint pDatum, [MarshalAs(UnmanagedType.Interface), In] IVector pRefDir, [MarshalAs(UnmanagedType.Interface), In] IPoint pPoint, [In] TD_ORDINATE_TYPE eTyp, [MarshalAs(UnmanagedType.Interface), In] IPoint pPosition, [MarshalAs(UnmanagedType.Interface), In] IMatrix pRefSys = null);
    }
}
