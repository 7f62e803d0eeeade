/*
 * Declares the COM interface for a set of transformations. Transformations hands out the
 * collection, and the other methods create, rename, look up and remove transformations, addressing
 * existing ones by UUID string. Managed calls bind to the COM vtable in the declared member order,
 * so members must not be reordered.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace JALBETRA.hyperMILL.API
{
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("C1F34A70-D7AF-4186-9332-4B65CEFF668F")]
    public interface ITransformationSet
    {
        [DispId(1)]
        ITransformations Transformations { [MethodImpl(MethodImplOptions.InternalCall), DispId(1)] [return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(2), MethodImpl(MethodImplOptions.InternalCall)]
        void Rename([In, MarshalAs(UnmanagedType.BStr)] string UUID, [In, MarshalAs(UnmanagedType.BStr)] string newName);

        [DispId(3), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        ITransformation CreateTransformation([In] int transformationType);

        /// <summary>
        /// Returns a late-bound IDispatch object, which the caller casts to the interface it needs.
        /// </summary>
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetObjectFromUUID([In, MarshalAs(UnmanagedType.BStr)] string UUID);

        [DispId(5), MethodImpl(MethodImplOptions.InternalCall)]
        bool Remove([In, MarshalAs(UnmanagedType.BStr)] string UUID);
    }
}
