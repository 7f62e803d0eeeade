/*
 * Declares a read-only COM collection of turning areas: callers read Count, then fetch elements
 * one at a time with GetItem by integer index.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace JALBETRA.hyperMILL.API
{
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("51F00044-A9C5-477D-A473-8D5F0160C219")]
    public interface ITurningAreas
    {
        [DispId(1)]
        int Count { [MethodImpl(MethodImplOptions.InternalCall), DispId(1)] get; }

        [DispId(2), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        ITurningArea GetItem([In] int item);
    }
}
