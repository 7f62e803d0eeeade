/*
 * Declares the COM interface for workplanes. It reads and writes the current workplane's
 * coordinate system as 16 doubles; saves, activates, renames and removes workplanes by name; lists
 * all names; and shows or hides all workplanes at once. Methods bind to the vtable in declared
 * order, and DispIds 1 to 11 serve late-bound callers.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace JALBETRA.hyperMILL.API
{
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("042E136C-3293-44CA-9ACB-89AA9A1F7B04")]
    public interface IWorkplaneManager
    {
        /// <summary>
        /// The caller allocates a 16-element double array, and the call fills it in place.
        /// </summary>
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall)]
        void GetCurrentWorkplaneCoordinateSystem([Out, MarshalAs(UnmanagedType.LPArray, SizeConst = 16)] double[] matrix);

        [DispId(2), MethodImpl(MethodImplOptions.InternalCall)]
        void SetCurrentWorkplaneCoordinateSystem([In, MarshalAs(UnmanagedType.LPArray, SizeConst = 16)] double[] matrix);

        [DispId(3), MethodImpl(MethodImplOptions.InternalCall)]
        void GetWorkplaneCoordinateSystemByName([In, MarshalAs(UnmanagedType.BStr)] string Name, [Out, MarshalAs(UnmanagedType.LPArray, SizeConst = 16)] double[] matrix);

        [DispId(4), MethodImpl(MethodImplOptions.InternalCall)]
        void DeleteAllWorkplanes();

        /// <summary>
        /// The SAFEARRAY of BSTRs is converted into a new managed string array.
        /// </summary>
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_BSTR)]
        string[] GetAllWorkplaneNames();

        [DispId(6), MethodImpl(MethodImplOptions.InternalCall)]
        void ActivateWorkplane([In, MarshalAs(UnmanagedType.BStr)] string Name);

        /// <summary>
        /// The answer comes back through the out parameter b rather than as a return value.
        /// </summary>
        [DispId(7), MethodImpl(MethodImplOptions.InternalCall)]
        void GetWorkplaneAccessibility([In] int access, out bool b);

        [DispId(8), MethodImpl(MethodImplOptions.InternalCall)]
        void SetAllWorkplanesVisibility([In] bool showhide);

        [DispId(9), MethodImpl(MethodImplOptions.InternalCall)]
        void SaveCurrentWorkplane([In, MarshalAs(UnmanagedType.BStr)] string Name);

        [DispId(10), MethodImpl(MethodImplOptions.InternalCall)]
        void RemoveWorkplane([In, MarshalAs(UnmanagedType.BStr)] string Name);

        [MethodImpl(MethodImplOptions.InternalCall), DispId(11)]
        void RenameWorkplane([MarshalAs(UnmanagedType.BStr)] string oldName, [MarshalAs(UnmanagedType.BStr)] string newName);
    }
}
