/*
 * Declares the managed COM view of a native document object, and every call goes through the
 * runtime's COM interop. The attributes here only shape how arguments are marshaled, not what the
 * calls do. Most members return further manager interfaces reached through one document. The rest
 * move fixed-size double buffers and SAFEARRAYs of entities across the boundary. Because the
 * interface is imported and dual, early-bound calls depend on the declared member order, which
 * fixes the vtable layout, while late-bound calls use the DispId values.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.CompilerServices;

namespace JALBETRA.hyperMILL.API
{
    /// <summary>
    /// The Guid must equal the native interface identifier, or the QueryInterface behind a cast to
    /// this type fails and the cast throws.
    /// </summary>
    [Guid("CF06577D-5761-459C-A916-C2741AA30DFE")]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [ComImport]
    public interface IBaseDocument
    {
        /// <summary>
        /// This is the first vtable slot, so inserting a member above any existing one shifts every
        /// later slot and misroutes early-bound calls.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(1)]

        [return: MarshalAs(UnmanagedType.Interface)]
        ISelector GetSelector();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(2)]

        [return: MarshalAs(UnmanagedType.Interface)]
        ILayerManager GetLayerManager();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(3)]

        [return: MarshalAs(UnmanagedType.Interface)]
        ITagManager GetTagManager();

        /// <summary>
        /// The caller allocates the array and the native side fills it in place, so with SizeConst
        /// 16 it must hold at least 16 doubles.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(4)]

        void GetCurrentWorkPlane([Out][MarshalAs(UnmanagedType.LPArray, SizeConst = 16)] double[] matrix);

        /// <summary>
        /// Takes the same 16-double layout that GetCurrentWorkPlane fills, so a buffer read there
        /// can be passed back unchanged.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(5)]

        void SetCurrentWorkPlane([In][MarshalAs(UnmanagedType.LPArray, SizeConst = 16)] double[] matrix);

        /// <summary>
        /// Entities of both documents come back as SAFEARRAYs of dispatch pointers that the
        /// marshaler turns into ICadEntity arrays, and ppDocOther returns the second document.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(6)]

        void Compare([In][MarshalAs(UnmanagedType.BStr)] string otherFile, [In] double tolerance, [MarshalAs(UnmanagedType.Interface)] out IBaseDocument ppDocOther, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH)] out ICadEntity[] ppCadEntThis, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH)] out ICadEntity[] ppCadEntOther);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(7)]

        [return: MarshalAs(UnmanagedType.Interface)]
        IBaseDocumentServices GetBaseDocumentServices();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(8)]

        [return: MarshalAs(UnmanagedType.Interface)]
        IMaterialsManager GetMaterialsManager();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(9)]

        void DeleteAllWorkplanes();

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(10)]

        [return: MarshalAs(UnmanagedType.Interface)]
        IWorkplaneManager GetWorkplaneManager();

        /// <summary>
        /// Each Compare variant keeps the leading file and tolerance arguments and the three
        /// trailing out parameters, with flags inserted between them. The flags are positional and
        /// marshal as VARIANT_BOOL, so their order must match the native signature.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(11)]

        void CompareWithOptions([In][MarshalAs(UnmanagedType.BStr)] string otherFile, [In] double tolerance, [In] bool checkGeomType, [In] bool checkNURBS, [In] bool useFaceTessellation, [In] bool skipSmallObjects, [In] bool skipSolidEdges, [MarshalAs(UnmanagedType.Interface)] out IBaseDocument ppDocOther, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH)] out ICadEntity[] ppCadEntThis, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH)] out ICadEntity[] ppCadEntOther);

        /// <summary>
        /// A tessellation tolerance follows the comparison tolerance, and swapping the two doubles
        /// would still compile and run.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(12)]

        void CompareWithOptions2([In][MarshalAs(UnmanagedType.BStr)] string otherFile, [In] double tolerance, [In] double tesselationTolerance, [In] bool checkGeomType, [In] bool checkNURBS, [In] bool useFaceTessellation, [In] bool skipSmallObjects, [In] bool skipSolidEdges, [In] bool skipCurves, [In] bool skipFaces, [In] bool checkPMI, [In] bool checkUserTags, [In] bool simplifyRotational, [MarshalAs(UnmanagedType.Interface)] out IBaseDocument ppDocOther, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH)] out ICadEntity[] ppCadEntThis, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH)] out ICadEntity[] ppCadEntOther);

        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(13)]

        [return: MarshalAs(UnmanagedType.Interface)]
        IBookmarkManager GetBookmarkManager();

        /// <summary>
        /// Adds skipPoints and skipMeshes after checkPMI, so argument lists cannot be copied
        /// positionally from CompareWithOptions2.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(14)]

        void CompareWithOptions3([In][MarshalAs(UnmanagedType.BStr)] string otherFile, [In] double tolerance, [In] double tesselationTolerance, [In] bool checkGeomType, [In] bool checkNURBS, [In] bool useFaceTessellation, [In] bool skipSmallObjects, [In] bool skipSolidEdges, [In] bool skipCurves, [In] bool skipFaces, [In] bool checkPMI, [In] bool skipPoints, [In] bool skipMeshes, [In] bool checkUserTags, [In] bool simplifyRotational, [MarshalAs(UnmanagedType.Interface)] out IBaseDocument ppDocOther, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH)] out ICadEntity[] ppCadEntThis, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH)] out ICadEntity[] ppCadEntOther);

        /// <summary>
        /// center, direction and matrix are caller-supplied In/Out buffers of 3, 3 and 16 doubles
        /// that the native side may overwrite. Every element of pCadEnt must be a COM object, since
        /// it crosses as a SAFEARRAY of dispatch pointers.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(15)]

        void RunCylinderBoxCommand([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH)] ref object[] pCadEnt, [In] bool useEntitiesTess, [In] bool createPoints, [In] bool optimizeIt, [In] int boxType, [In] double tessTol, [In] double radius_delta, [In] double height_delta_B, [In] double height_delta_T, [In][Out][MarshalAs(UnmanagedType.LPArray, SizeConst = 3)] double[] center, [In][Out][MarshalAs(UnmanagedType.LPArray, SizeConst = 3)] double[] direction, [In][Out][MarshalAs(UnmanagedType.LPArray, SizeConst = 16)] double[] matrix, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH)] out ICadEntity[] pResultEnts, out double radius, out double height);

        /// <summary>
        /// Follows the RunCylinderBoxCommand input pattern, with six box deltas in place of the
        /// cylinder deltas. bboxMin, bboxMax and the two delta arrays must each be caller-allocated
        /// with 3 doubles.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(16)]

        void RunBoundingBoxCommand([In][MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH)] ref object[] pCadEnt, [In] bool useEntitiesTess, [In] bool createPoints, [In] bool optimizeIt, [In] int boxType, [In] double tessTol, [In] double boxXDeltaDim, [In] double boxYDeltaDim, [In] double boxZDeltaDim, [In] double boxXDelta2Dim, [In] double boxYDelta2Dim, [In] double boxZDelta2Dim, [In][Out][MarshalAs(UnmanagedType.LPArray, SizeConst = 16)] double[] matrix, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH)] out ICadEntity[] pResultEnts, out double boxXDimSize, out double boxYDimSize, out double boxZDimSize, out double boxXDim, out double boxYDim, out double boxZDim, [Out][MarshalAs(UnmanagedType.LPArray, SizeConst = 3)] double[] bboxMin, [Out][MarshalAs(UnmanagedType.LPArray, SizeConst = 3)] double[] bboxMax, [Out][MarshalAs(UnmanagedType.LPArray, SizeConst = 3)] double[] deltabboxplus, [Out][MarshalAs(UnmanagedType.LPArray, SizeConst = 3)] double[] deltabboxminus);

        /// <summary>
        /// DispId 17 holds the last vtable slot, so new members can only go after it without
        /// shifting existing ones.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [DispId(17)]

        [return: MarshalAs(UnmanagedType.Interface)]
        ISpreadSheetManager GetSpreadSheetManager();
    }
}
