/*
 * Wraps a native property-class object over COM; each extern member marshals its call there, and
 * values are written and read back in Set/Get pairs whose outputs come through out parameters.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia {
    [Guid("D344208C-C991-11D3-BDD6-00500400405B"), ClassInterface(ClassInterfaceType.None)]
    [ComImport]
    public class TDPropClassClass : ITDPropClass, TDPropClass, ISmartId {

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IObject Clone([In, MarshalAs(UnmanagedType.Interface)] Document pDoc);

        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object get_SmartId([In] int trick = 0);

        /// <summary>
        /// typeValue is marshaled as a VARIANT, so it can carry any VARIANT-compatible value;
        /// GetValue returns it in the same form along with maxElValue.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(11)]
        public virtual extern void SetValue([In, MarshalAs(UnmanagedType.Struct)] object typeValue, [In] int maxElValue);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(12)]
        public virtual extern void GetValue([MarshalAs(UnmanagedType.Struct)] out object typeValue, out int maxElValue);

        /// <summary>
        /// The two enums and pBlank are set in one call and read back together by GetStyle.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(24)]
        public virtual extern void SetStyle([In] TD_TEXT_CASE pCase, [In] TD_TEXT_FORMAT pFormat, [In] bool pBlank);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(25)]
        public virtual extern void GetStyle(out TD_TEXT_CASE pCase, out TD_TEXT_FORMAT pFormat, out bool pBlank);

        /// <summary>
        /// Both bounds go in as one call, and GetRange returns them through two out parameters.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(26)]
        public virtual extern void SetRange([In] double minValue, [In] double maxValue);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(27)]
        public virtual extern void GetRange(out double minValue, out double maxValue);
    }
}
