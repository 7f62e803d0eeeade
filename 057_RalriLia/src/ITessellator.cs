/*
 * Declares a dual COM interface for tessellating surfaces. Three settings are kept per surface and
 * read or written through get_/set_ pairs that take the surface as a parameter. The remaining
 * methods update the model's tessellation or return triangle data for a surface. Triangle data
 * comes back as SAFEARRAY-backed out arrays.
 */
namespace RalriLia;

using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

/// <summary>
/// 4160 combines the dual and dispatchable type-library flags, so the interface can be called
/// through either its vtable or IDispatch.
/// </summary>
[TypeLibType(4160)]
[Guid("2BD9AD17-A117-4E59-AB11-204E11A52EEE")]
[ComImport()]
public interface ITessellator
{
    /// <summary>
    /// SpecialName plus a shared DispId makes each get_/set_ pair one parameterized COM property
    /// keyed by the surface; C# cannot express that as a property, so callers invoke the accessor
    /// methods directly.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [SpecialName]
    [DispId(2)]
    double get_BoundaryTolerance([In] [MarshalAs(UnmanagedType.Interface)] TDSurface pSurface);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [SpecialName]
    [DispId(2)]
    void set_BoundaryTolerance([In] [MarshalAs(UnmanagedType.Interface)] TDSurface pSurface, [In] double newVal);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [SpecialName]
    [DispId(3)]
    int get_NMaxU([In] [MarshalAs(UnmanagedType.Interface)] TDSurface pSurface);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [SpecialName]
    [DispId(3)]
    void set_NMaxU([In] [MarshalAs(UnmanagedType.Interface)] TDSurface pSurface, [In] int newVal);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [SpecialName]
    [DispId(4)]
    int get_NMaxV([In] [MarshalAs(UnmanagedType.Interface)] TDSurface pSurface);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [SpecialName]
    [DispId(4)]
    void set_NMaxV([In] [MarshalAs(UnmanagedType.Interface)] TDSurface pSurface, [In] int newVal);

    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(5)]
    void UpdateModelTessellation([In] bool makeCoherentFacesOfSolids);

    /// <summary>
    /// Returns the indexes, vertices and normals as three separate out arrays, together with a flag
    /// reporting whether the result was reversed; element types are fixed by the native side, not
    /// by this declaration.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(6)]
    void GetCurrentTessellation([In] [MarshalAs(UnmanagedType.Interface)] TDSurface pSurface,
        out Array pTriangleIndexes, out Array pVertices, out Array pNormals, out bool wasReversed);

    /// <summary>
    /// Unlike GetCurrentTessellation, this method returns a fourth array of UV vertices instead of
    /// the reversed flag.
    /// </summary>
    [MethodImpl(MethodImplOptions.InternalCall)]
    [DispId(7)]
    void Tessellate([In] [MarshalAs(UnmanagedType.Interface)] TDSurface pSurface, out Array pTriangleIndexes,
        out Array pVertices, out Array pNormals, out Array pVerticesUV);
}
