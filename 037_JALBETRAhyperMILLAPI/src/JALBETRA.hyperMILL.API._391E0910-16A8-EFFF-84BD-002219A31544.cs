/*
 * Describes one joblist held by a COM server: its name, UUID and short status code, string
 * properties read and written by name, and its jobs. The jobs can be reached through the IJobs
 * collection or as an array. It also creates jobs and runs operations that act on the whole
 * joblist.
 */
namespace JALBETRA.hyperMILL.API
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;

    [ComImport, Guid("FD1C2B80-D492-4B85-8659-E3568E365CD7"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IJoblist
    {
        [DispId(1)]
        string Name { [DispId(1)] [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }

        [DispId(2)]
        string UUID { [DispId(2)] [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }

        /// <summary>
        /// Returns the collection wrapper, so walking the jobs takes a Count read and then one
        /// GetItem call across the COM boundary for each item.
        /// </summary>
        [DispId(3)]
        IJobs Jobs { [DispId(3)] [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(4)]
        short JoblistStatus { [DispId(4)] [MethodImpl(MethodImplOptions.InternalCall)] get; }

        [DispId(5), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)]
        string GetProperty([In, MarshalAs(UnmanagedType.BStr)] string propName);

        [DispId(6), MethodImpl(MethodImplOptions.InternalCall)]
        void SetProperty([In, MarshalAs(UnmanagedType.BStr)] string propName, [In, MarshalAs(UnmanagedType.BStr)] string propVal);

        /// <summary>
        /// The SafeArray of IDispatch pointers is marshaled into a new managed IJob array, so the
        /// whole set arrives in one call.
        /// </summary>
        [DispId(7), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)]
        IJob[] GetJobs();

        [DispId(8)]
        IObjects Children { [DispId(8)] [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(9), MethodImpl(MethodImplOptions.InternalCall)]
        void Optimize([In] bool frameToTool);

        [DispId(10), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)]
        IJob CreateJob([In, MarshalAs(UnmanagedType.BStr)] string jobId);

        [DispId(11), MethodImpl(MethodImplOptions.InternalCall)]
        void SetJobIds();
    }
}
