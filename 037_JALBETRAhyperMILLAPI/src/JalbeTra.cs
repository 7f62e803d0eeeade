/*
 * Declares two COM interfaces that managed code uses to drive a native material manager and mesh
 * entities. Materials are addressed by name strings, and colours travel as arrays of three
 * doubles. Meshes expose display state, a transform call, and their vertex and facet data. Neither
 * interface has a managed body, since the runtime's COM interop forwards every call to the native
 * object.
 */
namespace JALBETRA.hyperMILL.API
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// As a dual ComImport interface, its members must stay in the native vtable order and keep
    /// their DispIds. A failing HRESULT from any method surfaces as a managed exception.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("30706777-B279-4D95-A701-673EB22BC5AA")]
    public interface IMaterialsManager
    {
        /// <summary>
        /// SizeConst declares diffuseRGB as a C array of three doubles, so the caller passes a
        /// three-element array.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(1)]
        void CreateMaterial([param: In, MarshalAs(UnmanagedType.BStr)] string materialName, [In, MarshalAs(UnmanagedType.LPArray, SizeConst=3)] double[] diffuseRGB);
        /// <summary>
        /// The name comes back through the out parameter because the native method's return slot
        /// holds only its HRESULT.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(2)]
        void GetMaterialName([MarshalAs(UnmanagedType.BStr)] out string matName, [In, MarshalAs(UnmanagedType.LPArray, SizeConst=3)] double[] diffuseRGB);
        /// <summary>
        /// The caller allocates the three-element array, and [Out] copies the native values back
        /// into it after the call. Note that the colour comes first here, which is the reverse of
        /// SetDiffuseColor's parameter order.
        /// </summary>
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall)]
        void GetDiffuseColor([Out, MarshalAs(UnmanagedType.LPArray, SizeConst=3)] double[] diffuseRGB, [MarshalAs(UnmanagedType.BStr), In] string matName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        void SetCurrentMaterial([param: In, MarshalAs(UnmanagedType.BStr)] string matName);
        /// <summary>
        /// The native SAFEARRAY of BSTR elements is converted into a managed string array.
        /// </summary>
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_BSTR)]
        string[] GetAllMaterials();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(6)]
        void SetMaterialVisibility([MarshalAs(UnmanagedType.BStr), In] string matName, [In] bool Visibility);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        void SetMaterialDescription([MarshalAs(UnmanagedType.BStr), In] string matName, [In, MarshalAs(UnmanagedType.BStr)] string description);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(8)]
        void GetMaterialDescription([MarshalAs(UnmanagedType.BStr)] out string description, [MarshalAs(UnmanagedType.BStr), In] string matName);
        [DispId(9), MethodImpl(MethodImplOptions.InternalCall)]
        void SetMaterialTransparency([MarshalAs(UnmanagedType.BStr), In] string matName, [In] double transparency);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(10)]
        double GetMaterialTransparency([MarshalAs(UnmanagedType.BStr), In] string matName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(11)]
        void SetDiffuseColor([MarshalAs(UnmanagedType.BStr), In] string matName, [In, MarshalAs(UnmanagedType.LPArray, SizeConst=3)] double[] diffuseRGB, [In] bool create);
        [DispId(12), MethodImpl(MethodImplOptions.InternalCall)]
        void RenameMaterial([In, MarshalAs(UnmanagedType.BStr)] string oldMatName, [In, MarshalAs(UnmanagedType.BStr)] string newMatName);
        [DispId(13), MethodImpl(MethodImplOptions.InternalCall)]
        void SetAllMaterialsVisibility([In] bool showhide);
        [DispId(14), MethodImpl(MethodImplOptions.InternalCall)]
        void RemoveMaterial([MarshalAs(UnmanagedType.BStr), In] string matName);

        /// <summary>
        /// IndexerName exposes this indexer to COM as the MaterialVisibility property, and C#
        /// callers read it as manager[matName].
        /// </summary>
        [DispId(15), IndexerName("MaterialVisibility")]
        bool this[[MarshalAs(UnmanagedType.BStr), In] string matName] { [DispId(15), MethodImpl(MethodImplOptions.InternalCall)] get; }
    }

    /// <summary>
    /// IMesh derives from ICadEntity and keeps its own GUID, so casting a returned ICadEntity to
    /// IMesh triggers a QueryInterface for that GUID.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("1F7F46ED-796D-41F1-80B0-8AEBC9362A42")]
    public interface IMesh : ICadEntity
    {
        [DispId(1)]
        int IsATypeOf { [MethodImpl(MethodImplOptions.InternalCall), DispId(1)] get; }
        [DispId(2)]
        string DisplayId { [DispId(2), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [DispId(3)]
        string Name { [return: MarshalAs(UnmanagedType.BStr)] [DispId(3), MethodImpl(MethodImplOptions.InternalCall)] get; }
        [MethodImpl(MethodImplOptions.InternalCall), DispId(4)]
        void GetColour(out double r, out double g, out double b);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(5)]
        void SetColour([In] double r, [In] double g, [In] double b);
        [DispId(6)]
        string Layer { [DispId(6), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.BStr)] get; }
        [MethodImpl(MethodImplOptions.InternalCall), DispId(7)]
        void SetLayer([In, MarshalAs(UnmanagedType.BStr)] string Name);
        [DispId(8)]
        bool Visibility { [MethodImpl(MethodImplOptions.InternalCall), DispId(8)] get; }
        [DispId(9), MethodImpl(MethodImplOptions.InternalCall)]
        void SetVisibility([In] bool show_hide);
        /// <summary>
        /// Exactly sixteen doubles are declared for the matrix.
        /// </summary>
        [DispId(10), MethodImpl(MethodImplOptions.InternalCall)]
        void Transform([In, MarshalAs(UnmanagedType.LPArray, SizeConst=0x10)] double[] matrix);
        [DispId(11), MethodImpl(MethodImplOptions.InternalCall)]
        void Erase();
        /// <summary>
        /// Clone is a property, so every read, including a debugger watch, calls the native getter.
        /// </summary>
        [DispId(12)]
        ICadEntity Clone { [return: MarshalAs(UnmanagedType.Interface)] [DispId(12), MethodImpl(MethodImplOptions.InternalCall)] get; }
        [DispId(13)]
        bool IsValid { [DispId(13), MethodImpl(MethodImplOptions.InternalCall)] get; }
        /// <summary>
        /// The DispIds jump from 13 to 20, then continue at 0x15 (21) through 0x17 (23). These
        /// values must match the server's ids and are not required to be contiguous.
        /// </summary>
        [DispId(20)]
        int NumVertices { [MethodImpl(MethodImplOptions.InternalCall), DispId(20)] get; }
        /// <summary>
        /// Each element is a VARIANT unpacked into an object, so its runtime type decides how the
        /// caller must cast it.
        /// </summary>
        [DispId(0x15)]
        object[] Vertices { [DispId(0x15), MethodImpl(MethodImplOptions.InternalCall)] [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_VARIANT)] get; }
        [DispId(0x16)]
        int NumFacets { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x16)] get; }
        [DispId(0x17)]
        object[] VertexIds { [MethodImpl(MethodImplOptions.InternalCall), DispId(0x17)] [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_VARIANT)] get; }
    }
}
