/*
 * Wraps a native smart object over COM with two calls: Save sends filename as a BSTR, and Break
 * takes no arguments; both return nothing, so failures show up only as COM exceptions.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia {
    [Guid("168E9A56-0715-11D5-AE52-0001027DA838"), ClassInterface(ClassInterfaceType.None)]
    [ComImport]
    public class TDSmartObjectClass : ITDSmartObject, TDSmartObject {

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        public virtual extern void Save([In, MarshalAs(UnmanagedType.BStr)] string filename);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        public virtual extern void Break();
    }
}
