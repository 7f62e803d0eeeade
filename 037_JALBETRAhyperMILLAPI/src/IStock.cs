/*
 * Describes one stock object of the host through a COM dual interface. It covers its name and
 * UUID, string properties read and written by name, and configuration parameters passed as
 * VARIANTs. It also creates a bounding stock from a frame of three-element vectors and looks up
 * surface or curve selections by property name. All members are runtime-implemented and reach the
 * COM server through the runtime callable wrapper, with strings marshalled as BSTRs.
 */
namespace JALBETRA.hyperMILL.API
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, TypeLibType((System.Runtime.InteropServices.TypeLibTypeFlags.FDual | System.Runtime.InteropServices.TypeLibTypeFlags.FDispatchable)), Guid("D3AC8A33-1B57-463A-992C-CFCA0EE78934")]
    public interface IStock
    {
        [DispId(1)]
        string Name { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(1)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(2)]
        string UUID { [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(3)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetProperty([In, MarshalAs(UnmanagedType.BStr)] string propName);
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(4)]
        void SetProperty([In, MarshalAs(UnmanagedType.BStr)] string propName, [In, MarshalAs(UnmanagedType.BStr)] string propVal);
        /// <summary>
        /// UnmanagedType.Struct on an object return means a VARIANT. The managed result may
        /// therefore be a boxed value, a string, an array or a COM object, depending on what the
        /// server puts in it for the given mode.
        /// </summary>
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object GetCfgParameters([In] int mode);
        /// <summary>
        /// The VARIANT is passed by reference, so after the call the caller's variable may hold
        /// whatever the server wrote back.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(6)]
        void SetCfgParameters([In, MarshalAs(UnmanagedType.Struct)] ref object pParameters);
        /// <summary>
        /// Each of origin, x, y and z is marshalled as a fixed three-double array, and bndMode
        /// crosses as the StockBoundingMode enumeration.
        /// </summary>
        [DispId(7), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void CreateBoundingStock([In, MarshalAs(UnmanagedType.LPArray, SizeConst=3)] double[] origin, [In, MarshalAs(UnmanagedType.LPArray, SizeConst=3)] double[] x, [In, MarshalAs(UnmanagedType.LPArray, SizeConst=3)] double[] y, [In, MarshalAs(UnmanagedType.LPArray, SizeConst=3)] double[] z, [In, ComAliasName("JALBETRA.hyperMILL.API.StockBoundingMode")] StockBoundingMode bndMode);
        [return: MarshalAs(UnmanagedType.Interface)]
        [DispId(8), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        ISurfaceSelection GetSurfaceSelection([In, MarshalAs(UnmanagedType.BStr)] string propName);
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(9)]
        ICurveSelection GetCurveSelection([In, MarshalAs(UnmanagedType.BStr)] string propName);
        /// <summary>
        /// Takes the same frame and mode as CreateBoundingStock, plus dispIds passed by value as a
        /// VARIANT.
        /// </summary>
        [DispId(10), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void CreateBoundingStockId([In, MarshalAs(UnmanagedType.LPArray, SizeConst=3)] double[] origin, [In, MarshalAs(UnmanagedType.LPArray, SizeConst=3)] double[] x, [In, MarshalAs(UnmanagedType.LPArray, SizeConst=3)] double[] y, [In, MarshalAs(UnmanagedType.LPArray, SizeConst=3)] double[] z, [In, ComAliasName("JALBETRA.hyperMILL.API.StockBoundingMode")] StockBoundingMode bndMode, [In, MarshalAs(UnmanagedType.Struct)] object dispIds);
    }
}
