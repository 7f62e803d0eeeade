/*
 * Declares the COM interface of a turning-area set. TurningAreas exposes the collection and
 * CreateTurningArea adds a new area, while Rename and GetObjectFromUUID address existing areas by
 * UUID string.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace JALBETRA.hyperMILL.API
{
    [ComImport, Guid("6092ED00-DA9E-4A75-8475-B144A2ED12C0"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface ITurningAreaSet
    {
        [DispId(1)]
        ITurningAreas TurningAreas { [MethodImpl(MethodImplOptions.InternalCall), DispId(1)] [return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(2), MethodImpl(MethodImplOptions.InternalCall)]
        void Rename([In, MarshalAs(UnmanagedType.BStr)] string UUID, [In, MarshalAs(UnmanagedType.BStr)] string newName);

        [DispId(3), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        ITurningArea CreateTurningArea();

        /// <summary>
        /// Returns an IDispatch object, which the caller casts to the interface it needs.
        /// </summary>
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetObjectFromUUID([In, MarshalAs(UnmanagedType.BStr)] string UUID);
    }
}
