/*
 * Exposes a native property object over COM with only the members it shares with ISmartId: Clone
 * takes a Document and returns an IObject, and get_SmartId, a property getter, sends trick as 0
 * when left out.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia {
    [Guid("D344208E-C991-11D3-BDD6-00500400405B"), ClassInterface(ClassInterfaceType.None)]
    [ComImport]
    public class TDPropertyClass : ITDProperty, TDProperty, ISmartId {

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IObject Clone([In, MarshalAs(UnmanagedType.Interface)] Document pDoc);

        [MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        [DispId(5)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object get_SmartId([In] int trick = 0);
    }
}
