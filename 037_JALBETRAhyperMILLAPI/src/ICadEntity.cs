/*
 * Declares the dual COM interface through which single entities are read and changed: type code,
 * display id, name, colour, layer, visibility, a transform, erase, clone and a validity flag.
 * Other interfaces in this namespace take entities either as ICadEntity pointers or as IDispatch
 * elements in object[] arrays that can be cast to it. Every property read is a separate COM call.
 */
namespace JALBETRA.hyperMILL.API
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("D3FF4291-3B20-4BEC-B88C-D76A756E2E7E"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface ICadEntity
    {
        [DispId(1)]
        int IsATypeOf { [DispId(1), MethodImpl(MethodImplOptions.InternalCall)] get; }

        [DispId(2)]
        string DisplayId { [DispId(2), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }

        [DispId(3)]
        string Name { [DispId(3), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }

        /// <summary>
        /// Colour crosses as three separate out doubles, and SetColour takes it back as three
        /// by-value doubles in the same r, g, b order.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        void GetColour(out double r, out double g, out double b);

        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        void SetColour([In] double r, [In] double g, [In] double b);

        [DispId(6)]
        string Layer { [DispId(6), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }

        [DispId(7), MethodImpl(MethodImplOptions.InternalCall)]
        void SetLayer([In, MarshalAs(UnmanagedType.BStr)] string Name);

        [DispId(8)]
        bool Visibility { [DispId(8), MethodImpl(MethodImplOptions.InternalCall)] get; }

        [MethodImpl(MethodImplOptions.InternalCall), DispId(9)]
        void SetVisibility([In] bool show_hide);

        /// <summary>
        /// matrix is declared with SizeConst 0x10, so pass all 16 elements, the same size
        /// PerformMoveCopy takes.
        /// </summary>
        [DispId(10), MethodImpl(MethodImplOptions.InternalCall)]
        void Transform([In, MarshalAs(UnmanagedType.LPArray, SizeConst=0x10)] double[] matrix);

        [MethodImpl(MethodImplOptions.InternalCall), DispId(11)]
        void Erase();

        /// <summary>
        /// Clone is a property, so each read calls the COM getter and returns an ICadEntity
        /// pointer; a debugger watch on it makes that call too.
        /// </summary>
        [DispId(12)]
        ICadEntity Clone { [MethodImpl(MethodImplOptions.InternalCall), DispId(12)] [return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(13)]
        bool IsValid { [DispId(13), MethodImpl(MethodImplOptions.InternalCall)] get; }
    }
}
