/*
 * Declares a COM-imported interface of queries and edit calls on a native object, mostly selected
 * by a BS_WHICH_CURVES value. It has no setters, and results come back either as return values or
 * through out parameters. Declaration order maps to vtable slots, so it must be kept.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.CompilerServices;

    [ComImport, Guid("07D263EA-CDC4-4B77-B683-568ED72D5AFA"), TypeLibType(4160)]
    public interface IBlendingShapesHelper
    {
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        BS_CURVES_CONTINUITY get_PossibleContinuity([In] BS_WHICH_CURVES pWhich);
        [DispId(6), MethodImpl(MethodImplOptions.InternalCall), SpecialName]
        Array get_Discontinuities([In] BS_WHICH_CURVES pWhich);
        [DispId(7), SpecialName, MethodImpl(MethodImplOptions.InternalCall)]
        Array get_TangencyLaw([In] BS_WHICH_CURVES pWhich, [In] BS_TANGENCY_LAW_TYPE pLawType);
        /// <summary>
        /// Takes a BS_WHICH_CURVES value and a double u, and returns an IBSControl through the out
        /// parameter; RemoveBSControl and the normal getters accept that same type.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(8)]
        void AddBSControl([In] BS_WHICH_CURVES pWhich, [In] double u, [MarshalAs(UnmanagedType.Interface)] out IBSControl pVal);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(9)]
        void RemoveBSControl([In, MarshalAs(UnmanagedType.Interface)] IBSControl pVal);
        /// <summary>
        /// Both results come back as out ints rather than as a return value.
        /// </summary>
        [DispId(10), MethodImpl(MethodImplOptions.InternalCall)]
        void GetPossibleOption([In, MarshalAs(UnmanagedType.Interface)] IBSControl group, out int optdim, out int optside);
        /// <summary>
        /// The left and right normals are fetched by separate calls with the same IBSControl
        /// argument, and each returns an IVector through out.
        /// </summary>
        [DispId(11), MethodImpl(MethodImplOptions.InternalCall)]
        void GetLeftTangentPlaneNormal([In, MarshalAs(UnmanagedType.Interface)] IBSControl group, [MarshalAs(UnmanagedType.Interface)] out IVector pNorm);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(12)]
        void GetRightTangentPlaneNormal([In, MarshalAs(UnmanagedType.Interface)] IBSControl group, [MarshalAs(UnmanagedType.Interface)] out IVector pNorm);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(13), SpecialName]
        bool get_IsClosed([In] BS_WHICH_CURVES pWhich);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x10), SpecialName]
        Array get_AllDiscontinuities([In] BS_WHICH_CURVES pWhich);
    }
}
