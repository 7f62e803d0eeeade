/*
 * Factory reached over COM that returns TDPrwObject interfaces: two methods build one from an enum
 * value and two from an existing event or entity handed in as an interface pointer.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace RalriLia {
    [Guid("56748FBA-6068-11D7-9792-00D0B75313F5"), ClassInterface(ClassInterfaceType.None)]
    [ComImport]
    public class TDPrwObjFactoryClass : ITDPrwObjFactory, TDPrwObjFactory {

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern TDPrwObject MakeEvent([In] TD_SOLID_PRW_TYPE htype);

        /// <summary>
        /// Takes an existing TDHEvent where MakeEvent takes a TD_SOLID_PRW_TYPE; MakeRedefEntity
        /// pairs with MakeEntity the same way.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern TDPrwObject MakeRedefEvent([In, MarshalAs(UnmanagedType.Interface)] TDHEvent pEv);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern TDPrwObject MakeEntity([In] TD_OBJECT_TYPE otype);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern TDPrwObject MakeRedefEntity([In, MarshalAs(UnmanagedType.Interface)] ITDEntity pEnt);
    }
}
