/*
 * Declares a one-method COM interface that hands a single string, cfgFile, to the COM server as a
 * BSTR and returns nothing.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace JALBETRA.hyperMILL.API
{
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("69DCF5DA-A690-43BA-9E5B-64248A900AB0")]
    public interface IUtilityCall
    {
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall)]
        void CallUtilityWithFile([In, MarshalAs(UnmanagedType.BStr)] string cfgFile);
    }
}
