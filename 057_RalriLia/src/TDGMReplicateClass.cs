/*
 * Declares a COM replicate operation class with a single member, a runtime-implemented getter that
 * returns the replicate data as an IDispatch object. Its trick argument defaults to 0 and may be
 * omitted.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
namespace RalriLia
{
    [Guid("A3DD66C8-3793-11D7-806B-0050BAEEF105"), ClassInterface(ClassInterfaceType.None), ComImport]
    public class TDGMReplicateClass : ITDGMReplicate, TDGMReplicate, IGMCommonData, IGMReplicateData
    {
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [DispId(2), SpecialName, MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual object get_GMReplicateData([In] int trick = 0);
    }
}
