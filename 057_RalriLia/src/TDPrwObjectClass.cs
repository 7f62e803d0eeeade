/*
 * COM wrapper implementing TDPrwObject, the interface TDPrwObjFactoryClass returns; its members
 * query native code for a TD_PRW_RESULT, an array and anchor positions.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia {
    [Guid("56748FB8-6068-11D7-9792-00D0B75313F5"), ClassInterface(ClassInterfaceType.None)]
    [ComImport]
    public class TDPrwObjectClass : ITDPrwObject, TDPrwObject {

        /// <summary>
        /// ltype defaults to 0 when the caller omits it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern TD_PRW_RESULT CheckConsistence([In] int ltype = 0);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        public virtual extern Array GetPreviewData();

        /// <summary>
        /// Both anchor methods return a VARIANT as object; the first takes an int, the second a
        /// VARIANT.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object GetAnchorPosition([In] int ltype);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.Struct)]
        public virtual extern object GetAnchorPosition2([In, MarshalAs(UnmanagedType.Struct)] object newVal);
    }
}
