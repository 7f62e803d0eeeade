/*
 * Declares a COM twist operation class laid out like the bend class. It has a twist data getter at
 * DispId 2, a hidden shape-control getter at DispId 3 and a Continuity property keyed by a bool,
 * all implemented as runtime COM calls.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
namespace RalriLia
{
    [ClassInterface(ClassInterfaceType.None), Guid("DD471E60-FB46-11D7-8140-0050BAEEF105"), ComImport]
    public class TDGMTwistClass : ITDGMTwist, TDGMTwist, IGMCommonData, IGMTwistData
    {
        /// <summary>
        /// trick defaults to 0, and the IDispatch result arrives as object that must be cast before
        /// use.
        /// </summary>
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), DispId(2)]
        public extern virtual object get_GMTwistData([In] int trick = 0);

        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime), SpecialName, DispId(3), TypeLibFunc(TypeLibFuncFlags.FHidden)]
        public extern virtual object get_GMShapeControlDataEx([In] int trick = 0);

        /// <summary>
        /// Continuity takes onFirst on both get and set, so each call reads or writes the
        /// GMBENDTWIST_CONTINUITY value stored under that bool key.
        /// </summary>
        [SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual GMBENDTWIST_CONTINUITY get_Continuity([In] bool onFirst);

        [SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual void set_Continuity([In] bool onFirst, [In] GMBENDTWIST_CONTINUITY pVal);
    }
}
