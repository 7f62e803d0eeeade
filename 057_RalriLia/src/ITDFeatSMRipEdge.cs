/*
 * Declares a dual COM interface that reads and sets a gap flag and a rip edge array on a native
 * object. The array's get and set methods share DispId 7 and form one property. IsGapDer takes
 * ref, so its bool must be initialized first.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("71C2B146-519B-11D5-93DD-0001027DA835"), TypeLibType((short) 0x1040)]
    public interface ITDFeatSMRipEdge
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        void IsGapDer(ref bool pVal);
        [DispId(6), MethodImpl(MethodImplOptions.InternalCall)]
        void SetGapDer();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7), SpecialName]
        Array get_RipEdgeData();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7), SpecialName]
        void set_RipEdgeData([In] ref Array pVal);
    }
}
