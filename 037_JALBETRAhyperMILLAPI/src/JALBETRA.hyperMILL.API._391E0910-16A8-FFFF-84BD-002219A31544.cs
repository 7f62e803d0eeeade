/*
 * Drives the set of joblists held by a COM server. It hands out the IJoblists collection and takes
 * UUIDs as BSTR strings to run, move, remove, rename, update and look up items. It also imports
 * and exports files, calculates stock and NC, builds reports and stock chains, and calls the
 * virtual machine. Batch methods take their UUIDs in one of three forms: a VARIANT by reference, a
 * VARIANT by value, or a SafeArray of BSTRs marshaled from a string array.
 */
namespace JALBETRA.hyperMILL.API
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;

    /// <summary>
    /// Member order sets the vtable layout for early-bound calls, so inserting or reordering
    /// members here shifts every later slot. Late-bound callers use the DispIds instead.
    /// </summary>
    [InterfaceType(ComInterfaceType.InterfaceIsDual), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("80D71C16-6F28-4604-ACC0-5A861354BC79"), ComImport]
    public interface IJoblistSet
    {
        [DispId(1)]
        IJoblists Joblists { [DispId(1)] [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(2), MethodImpl(MethodImplOptions.InternalCall)]
        void RunAll();

        [DispId(3), MethodImpl(MethodImplOptions.InternalCall)]
        void Run([In, MarshalAs(UnmanagedType.BStr)] string UUID);

        [DispId(4), MethodImpl(MethodImplOptions.InternalCall)]
        void Move([In, MarshalAs(UnmanagedType.BStr)] string UUID, [In, MarshalAs(UnmanagedType.BStr)] string UUIDTo, [In] bool insertBefore, [In] bool insertIn);

        [DispId(5), MethodImpl(MethodImplOptions.InternalCall)]
        void Remove([In, MarshalAs(UnmanagedType.BStr)] string UUID);

        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        void Rename([In, MarshalAs(UnmanagedType.BStr)] string UUID, [In, MarshalAs(UnmanagedType.BStr)] string newName);

        /// <summary>
        /// UUIDs goes in as a VARIANT by reference. resultStockName and resultStock are in/out, so
        /// the caller passes current values in and reads the updated name and interface pointer
        /// back after the call. tolerance and useProcessBar go by value.
        /// </summary>
        [DispId(7), MethodImpl(MethodImplOptions.InternalCall)]
        void CalculateStockmodel([In, MarshalAs(UnmanagedType.Struct)] ref object UUIDs, [In, Out, MarshalAs(UnmanagedType.BStr)] ref string resultStockName, [In, Out, MarshalAs(UnmanagedType.Interface)] ref IStock resultStock, [In] double tolerance, [In] bool useProcessBar);

        /// <summary>
        /// Unlike ExportToFile and the report methods, this takes the VARIANT by reference, so the
        /// C# argument must be a variable, not an expression.
        /// </summary>
        [DispId(8), MethodImpl(MethodImplOptions.InternalCall)]
        void CalculateNC([In, MarshalAs(UnmanagedType.Struct)] ref object UUIDs);

        [MethodImpl(MethodImplOptions.InternalCall), DispId(9)]
        void Update([In, MarshalAs(UnmanagedType.BStr)] string UUID);

        [DispId(10), MethodImpl(MethodImplOptions.InternalCall)]
        void ImportFromFile([In, MarshalAs(UnmanagedType.BStr)] string filePath, [In, MarshalAs(UnmanagedType.BStr)] string joblistUUID, [In, ComAliasName("JALBETRA.hyperMILL.API.JobFileImportOption")] JobFileImportOption options);

        /// <summary>
        /// Returns a bare IDispatch wrapper typed as object, so callers cast it to the expected
        /// interface or use late binding. A cast to an interface the object does not support throws
        /// InvalidCastException.
        /// </summary>
        [DispId(11), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.IDispatch)]
        object GetObjectFromUUID([In, MarshalAs(UnmanagedType.BStr)] string UUID);

        [MethodImpl(MethodImplOptions.InternalCall), DispId(12)] [return: MarshalAs(UnmanagedType.Interface)]
        IJoblist CreateJoblist();

        [DispId(13), MethodImpl(MethodImplOptions.InternalCall)]
        void ExportToFile([In, MarshalAs(UnmanagedType.BStr)] string filePath, [In, MarshalAs(UnmanagedType.Struct)] object UUIDs, [In, ComAliasName("JALBETRA.hyperMILL.API.JobFileExportOption")] JobFileExportOption options);

        [DispId(14), MethodImpl(MethodImplOptions.InternalCall)]
        void GenerateReport([In, MarshalAs(UnmanagedType.Struct)] object UUIDs, [In, MarshalAs(UnmanagedType.BStr)] string scriptPath, [In] bool overWrite);

        [DispId(15), MethodImpl(MethodImplOptions.InternalCall)]
        void CreateStockChain([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_BSTR)] string[] UUIDs);

        /// <summary>
        /// createdReport is an out BSTR, so the caller receives the string without passing one in.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x10)]
        void GenerateHMReport([In, MarshalAs(UnmanagedType.Struct)] object UUIDs, [In, MarshalAs(UnmanagedType.BStr)] string scriptPath, [In] bool overWrite, [MarshalAs(UnmanagedType.BStr)] out string createdReport);

        [DispId(0x11), MethodImpl(MethodImplOptions.InternalCall)]
        void CreateSmartStockChain([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_BSTR)] string[] UUIDs);

        [DispId(0x12), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.I4)]
        int CallVirtualMachine([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_BSTR)] string[] UUIDs, [In, MarshalAs(UnmanagedType.I4), ComAliasName("JALBETRA.hyperMILL.API.VirtualMachineCallMode")] VirtualMachineCallMode __MIDL__IJoblistSet0000);

        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x13)]
        void RemoveStockChain([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_BSTR)] string[] UUIDs);

        /// <summary>
        /// DispId 20 is 0x14, so the ids in this interface run from 1 through 0x15 with no gap.
        /// ccSettingsFile is the only extra argument over CallVirtualMachine.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(20)] [return: MarshalAs(UnmanagedType.I4)]
        int CallVirtualMachineWithCCSettings([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_BSTR)] string[] UUIDs, [In, MarshalAs(UnmanagedType.I4), ComAliasName("JALBETRA.hyperMILL.API.VirtualMachineCallMode")] VirtualMachineCallMode __MIDL__IJoblistSet0001, [MarshalAs(UnmanagedType.BStr)] string ccSettingsFile);

        /// <summary>
        /// Same shape as GenerateHMReport, except that an int flags word replaces the overWrite
        /// boolean.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x15)]
        void GenerateHMReportEx([In, MarshalAs(UnmanagedType.Struct)] object UUIDs, [In, MarshalAs(UnmanagedType.BStr)] string scriptPath, [In, MarshalAs(UnmanagedType.I4)] int flags, [MarshalAs(UnmanagedType.BStr)] out string createdReport);
    }
}
