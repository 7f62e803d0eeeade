/*
 * Manages a set of stock objects through COM. Stocks returns the collection and CreateStock yields
 * a new IStock. Rename, Remove and GetObjectFromUUID address existing entries by a UUID string.
 */
namespace JALBETRA.hyperMILL.API
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("E6C8E889-A46C-432F-AF2B-34151B74DDD5"), TypeLibType((System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable))]
    public interface IStockSet
    {
        [DispId(1)]
        IStocks Stocks { [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)] [return: MarshalAs(UnmanagedType.Interface)] get; }
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        void Rename([In, MarshalAs(UnmanagedType.BStr)] string UUID, [In, MarshalAs(UnmanagedType.BStr)] string newName);
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IStock CreateStock();
        /// <summary>
        /// The result is typed only as IDispatch, so callers must cast it to the interface they
        /// expect, which performs a QueryInterface.
        /// </summary>
        [return: MarshalAs(UnmanagedType.IDispatch)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(4)]
        object GetObjectFromUUID([In, MarshalAs(UnmanagedType.BStr)] string UUID);
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void Remove([In, MarshalAs(UnmanagedType.BStr)] string UUID);
    }
}
