/*
 * Declares a COM-imported coclass whose members are all extern. The runtime forwards each call to
 * the native object identified by the GUID. Constructing the class creates that object, and
 * callers reach it through the interfaces it lists.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("77B3D452-46A7-11D4-9348-0000F87597DF"), ClassInterface(ClassInterfaceType.None)]
    public class TDParSurfaceClass : ITDParSurface, TDParSurface, ISmartId, ITDNode, ITDParRef2
    {
        /// <summary>
        /// The trick argument defaults to 0 when omitted. The result is marshaled as IDispatch and
        /// typed as object, so callers must cast it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        public virtual extern object get_SmartId([In] int trick = 0);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]
        public virtual extern void Apply();
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(6)]
        public virtual extern void findCycle([In, MarshalAs(UnmanagedType.Interface)] TDHEvent pVal);
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Replay();
        /// <summary>
        /// Takes an ISmartId and returns an ITDParRef2, which is one of the interfaces this class
        /// itself implements.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern ITDParRef2 MakeRelative([In, MarshalAs(UnmanagedType.Interface)] ISmartId reference);
    }
}
