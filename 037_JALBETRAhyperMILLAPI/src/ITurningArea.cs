/*
 * Declares the COM interface of one turning area, which exposes its name and UUID and gets and
 * sets string properties by name. It also exchanges configuration parameters as VARIANTs, returns
 * curve and surface selections by property name, and fills itself from a model. Strings cross as
 * BSTRs, and a failing COM call surfaces as an exception rather than as a return value.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace JALBETRA.hyperMILL.API
{
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("2AE036E5-88EA-4411-845B-BF59B024816A")]
    public interface ITurningArea
    {
        [DispId(1)]
        string Name { [MethodImpl(MethodImplOptions.InternalCall), DispId(1)] [return: MarshalAs(UnmanagedType.BStr)] get; }

        [DispId(2)]
        string UUID { [MethodImpl(MethodImplOptions.InternalCall), DispId(2)] [return: MarshalAs(UnmanagedType.BStr)] get; }

        [DispId(3), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.BStr)]
        string GetProperty([In, MarshalAs(UnmanagedType.BStr)] string propName);

        [DispId(4), MethodImpl(MethodImplOptions.InternalCall)]
        void SetProperty([In, MarshalAs(UnmanagedType.BStr)] string propName, [In, MarshalAs(UnmanagedType.BStr)] string propVal);

        /// <summary>
        /// The VARIANT result is converted to a managed object of matching type, so callers check
        /// its runtime type before using it.
        /// </summary>
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Struct)]
        object GetCfgParameters([In] int mode);

        /// <summary>
        /// Passed by reference as a VARIANT, so the callee can replace the value the caller holds
        /// after the call.
        /// </summary>
        [DispId(6), MethodImpl(MethodImplOptions.InternalCall)]
        void SetCfgParameters([In, MarshalAs(UnmanagedType.Struct)] ref object pParameters);

        [DispId(7), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        ICurveSelection GetCurveSelection([In, MarshalAs(UnmanagedType.BStr)] string propName);

        /// <summary>
        /// frame is marshalled as a native array of 16 doubles.
        /// </summary>
        [DispId(8), MethodImpl(MethodImplOptions.InternalCall)]
        void CreateFromModel([In, MarshalAs(UnmanagedType.LPArray, SizeConst = 16)] double[] frame, [In] bool useModelColors, [In] int defaultColor, [In, MarshalAs(UnmanagedType.BStr)] string defaultLayer, [In] double resolution);

        [DispId(9), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        ISurfaceSelection GetSurfaceSelection([In, MarshalAs(UnmanagedType.BStr)] string propName);
    }
}
