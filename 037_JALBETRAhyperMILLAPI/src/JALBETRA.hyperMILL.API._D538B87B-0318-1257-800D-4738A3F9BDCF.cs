/*
 * Describes one job held by a COM server: its name, UUID, two short status codes, named string
 * properties, tool, parent, configuration parameters, child objects, and surface or curve
 * selections fetched by property name. Values cross the boundary as BSTRs, VARIANTs and interface
 * pointers. The tool is set by a UUID string but read back as an ITool object.
 */
namespace JALBETRA.hyperMILL.API
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;

    [ComImport, TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual), Guid("392236BA-016D-4C51-9B8C-E21201263FF0"), InterfaceType(ComInterfaceType.InterfaceIsDual)]
    public interface IJob
    {
        [DispId(1)]
        string Name { [MethodImpl(MethodImplOptions.InternalCall), DispId(1)] [return: MarshalAs(UnmanagedType.BStr)] get; }

        [DispId(2)]
        string UUID { [DispId(2)] [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }

        [DispId(3)]
        short JobStatus { [DispId(3)] [MethodImpl(MethodImplOptions.InternalCall)] get; }

        [DispId(4)]
        short POFStatus { [DispId(4)] [MethodImpl(MethodImplOptions.InternalCall)] get; }

        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        string GetProperty([In, MarshalAs(UnmanagedType.BStr)] string propName);

        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        void SetProperty([In, MarshalAs(UnmanagedType.BStr)] string propName, [In, MarshalAs(UnmanagedType.BStr)] string propVal);

        [DispId(7), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)]
        ITool GetTool();

        /// <summary>
        /// Takes a UUID string rather than the ITool that GetTool returns.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(8)]
        void SetTool([In, MarshalAs(UnmanagedType.BStr)] string UUID);

        /// <summary>
        /// Typed as object over IDispatch, so the parent's interface is not fixed here and callers
        /// must cast or bind late.
        /// </summary>
        [DispId(9)]
        object Parent { [DispId(9)] [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.IDispatch)] get; }

        /// <summary>
        /// mode goes as an I4, and the parameters come back as a VARIANT unboxed to object, so the
        /// caller must test its runtime type. SetCfgParameters takes its VARIANT by reference, so
        /// the caller passes a variable.
        /// </summary>
        [DispId(10), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Struct)]
        object GetCfgParameters([In, MarshalAs(UnmanagedType.I4)] int mode);

        [DispId(11), MethodImpl(MethodImplOptions.InternalCall)]
        void SetCfgParameters([In, MarshalAs(UnmanagedType.Struct)] ref object pParameters);

        [DispId(12)]
        bool IsLinkingjob { [DispId(12)] [MethodImpl(MethodImplOptions.InternalCall)] get; }

        [DispId(13)]
        IObjects Children { [DispId(13)] [MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.Interface)] get; }

        /// <summary>
        /// Both selection getters take the property name as a BSTR and return an interface pointer.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(14)] [return: MarshalAs(UnmanagedType.Interface)]
        ISurfaceSelection GetSurfaceSelection([In, MarshalAs(UnmanagedType.BStr)] string propName);

        [MethodImpl(MethodImplOptions.InternalCall), DispId(15)] [return: MarshalAs(UnmanagedType.Interface)]
        ICurveSelection GetCurveSelection([In, MarshalAs(UnmanagedType.BStr)] string propName);

        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x10)]
        void CheckConsistency();
    }
}
