/*
 * Declares a read-only COM collection of transformations: Count gives its size, and GetItem
 * returns one element by integer index as an ITransformation.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace JALBETRA.hyperMILL.API
{
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("27455CAC-5503-4C84-850E-769089DB5B61")]
    public interface ITransformations
    {
        [DispId(1)]
        int Count { [MethodImpl(MethodImplOptions.InternalCall), DispId(1)] get; }

        [DispId(2), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        ITransformation GetItem([In] int item);
    }
}
