/*
 * Exposes two array properties, DispIds 2 and 3, each as a get and set method pair. Neither
 * declares an element type, so the arrays' contents are not fixed by these declarations.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, TypeLibType((short) 0x1040), Guid("8BE5AB16-B890-4BEF-9CDB-E3F9549A8721")]
    public interface ITDFeatSMRipVertex
    {
        [MethodImpl(MethodImplOptions.InternalCall), DispId(2), SpecialName]
        Array get_SMVRRipBendData();
        /// <summary>
        /// The In attribute on the ref array keeps native changes from being copied back.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(2), SpecialName]
        void set_SMVRRipBendData([In] ref Array pSMVRRipBendData);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3), SpecialName]
        Array get_SMVRRipEdgeData();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(3), SpecialName]
        void set_SMVRRipEdgeData([In] ref Array pSMVRRipEdgeData);
    }
}
