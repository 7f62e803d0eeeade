/*
 * Declares a COM bend operation class. Its bend data comes back as an IDispatch object, a hidden
 * getter exposes extended shape-control data, and Continuity is a property keyed by a bool. The
 * runtime implements every member as a COM call.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
namespace RalriLia
{
    [Guid("D80AFEF0-FB46-11D7-8140-0050BAEEF105"), ClassInterface(ClassInterfaceType.None), ComImport]
    public class TDGMBendClass : ITDGMBend, TDGMBend, IGMCommonData, IGMBendData
    {
        /// <summary>
        /// trick defaults to 0 and may be left out. The returned object has to be cast to an
        /// interface before use.
        /// </summary>
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [DispId(2), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual object get_GMBendData([In] int trick = 0);

        /// <summary>
        /// Hidden from type-library browsing by FHidden, this accessor is still callable under
        /// DispId 3.
        /// </summary>
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [TypeLibFunc(TypeLibFuncFlags.FHidden), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), SpecialName, DispId(3)]
        public extern virtual object get_GMShapeControlDataEx([In] int trick = 0);

        /// <summary>
        /// This getter and set_Continuity form a parameterized property. The same bool onFirst is
        /// passed on both calls, and that key selects which continuity value is read or written.
        /// </summary>
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual GMBENDTWIST_CONTINUITY get_Continuity([In] bool onFirst);

        [SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual void set_Continuity([In] bool onFirst, [In] GMBENDTWIST_CONTINUITY pVal);
    }
}
