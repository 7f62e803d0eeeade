/*
 * Declares a dual COM interface whose members act on groups of entities and on the host document.
 * Entities travel in and out as SAFEARRAYs of IDispatch pointers, so callers pass object[] holding
 * COM objects such as ICadEntity, and they cast the elements they get back. Fixed-size double
 * arrays carry vectors and matrices, and flags go as bool. Each call goes straight to the COM
 * object, and a failing HRESULT surfaces as an exception because PreserveSig is not set.
 * Declaration order fixes the vtable slots and DispIds fix late-bound calls, so reordering or
 * renumbering members breaks callers.
 */
namespace JALBETRA.hyperMILL.API
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// ComImport with this Guid binds to an existing COM interface by its IID, so no managed class
    /// implements it. FDual lets late-bound callers reach members through IDispatch by the DispIds
    /// below, while managed code calls through the vtable in declaration order.
    /// </summary>
    [ComImport, Guid("03AF4547-EF01-4859-8840-400B0CB21077"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IBaseDocumentServices
    {
        /// <summary>
        /// ComAliasName keeps the type-library alias for filterType, which marshals as the
        /// underlying integer of EntityFilterType.
        /// </summary>
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall)]
        void EnableEntityTypeFilters([In, ComAliasName("JALBETRA.hyperMILL.API.EntityFilterType")] EntityFilterType filterType, [In] bool enable);
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall)]
        void SendToOutput([In, MarshalAs(UnmanagedType.BStr)] string message);
        /// <summary>
        /// axis is declared as a C-style array of exactly 3 doubles, so pass at least 3 elements.
        /// The results come back in ppCadEnt as a new object[] whose elements need a cast, for
        /// example to ICadEntity.
        /// </summary>
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall)]
        void MirrorEntities([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)] out object[] ppCadEnt, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)] ref object[] pInput, [In, MarshalAs(UnmanagedType.LPArray, SizeConst=3)] double[] axis, [In] double distance);
        [DispId(4), MethodImpl(MethodImplOptions.InternalCall)]
        void PerformDelete([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)] ref object[] pInput);
        /// <summary>
        /// matrix is declared with SizeConst 0x10, so a full 16-element array must be passed.
        /// copyflag and sideFaces are bool, which COM interop marshals as VARIANT_BOOL by default.
        /// </summary>
        [DispId(5), MethodImpl(MethodImplOptions.InternalCall)]
        void PerformMoveCopy([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)] ref object[] pInput, [In, MarshalAs(UnmanagedType.LPArray, SizeConst=0x10)] double[] matrix, bool copyflag, bool sideFaces);
        /// <summary>
        /// Mixes a single solid, passed as an ICadEntity interface pointer, with two SAFEARRAY
        /// entity lists; the numeric and bool settings go by value.
        /// </summary>
        [DispId(6), MethodImpl(MethodImplOptions.InternalCall)]
        void PerformSlot([In, MarshalAs(UnmanagedType.Interface)] ICadEntity pInputSolid, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)] ref object[] pBaseCurves, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)] ref object[] pOptionalFaces, [In] bool throughAll, [In] double height, [In] double draftAngle, [In] bool bothSides);
        /// <summary>
        /// Unlike the other entity-producing members, this one hands its result back as the return
        /// value, an IDispatch pointer exposed as object, so cast it before use. solidColour is a
        /// 3-double array like axis.
        /// </summary>
        [DispId(7), MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object SewFaces([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)] ref object[] pInput, [In] double sewingTolerance, [In, MarshalAs(UnmanagedType.LPArray, SizeConst=3)] double[] solidColour, [In, MarshalAs(UnmanagedType.BStr)] string solidLayer);
        [DispId(8), MethodImpl(MethodImplOptions.InternalCall)]
        void BreakSolid([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)] out object[] ppFaces, [In, MarshalAs(UnmanagedType.Interface)] ICadEntity pInputSolid);
        [DispId(9), MethodImpl(MethodImplOptions.InternalCall)]
        void FitToView();
        [DispId(10), MethodImpl(MethodImplOptions.InternalCall)]
        void LaunchCommand([MarshalAs(UnmanagedType.BStr)] string commandName);
        [DispId(11), MethodImpl(MethodImplOptions.InternalCall)]
        void BreakGroup([In, MarshalAs(UnmanagedType.Interface)] ICadEntity pInputGroup);
        /// <summary>
        /// Results arrive in ppSolids. Because the parameter is out, the runtime creates the
        /// managed array, and whatever the variable held before the call is replaced.
        /// </summary>
        [DispId(12), MethodImpl(MethodImplOptions.InternalCall)]
        void Boolean([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)] out object[] ppSolids, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)] ref object[] pInput, [In] bool multiShell, [In] bool intersect);
        /// <summary>
        /// Differs from Boolean by taking a separate pMother entity beside the pInput array and by
        /// having no intersect flag.
        /// </summary>
        [DispId(13), MethodImpl(MethodImplOptions.InternalCall)]
        void BooleanDifference([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)] out object[] ppSolids, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)] ref object[] pInput, [In, MarshalAs(UnmanagedType.Interface)] ICadEntity pMother, [In] bool multiShell);
        /// <summary>
        /// Takes only an input array and a destination path as a BSTR; nothing is returned to the
        /// caller.
        /// </summary>
        [DispId(14), MethodImpl(MethodImplOptions.InternalCall)]
        void DumpEntitiesInfo([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)] ref object[] pInput, [In, MarshalAs(UnmanagedType.BStr)] string filePath);
        [DispId(15), MethodImpl(MethodImplOptions.InternalCall)]
        void DumpDoubleEntitiesInfo([In, MarshalAs(UnmanagedType.Interface)] ICadEntity pEntity1, [In, MarshalAs(UnmanagedType.Interface)] ICadEntity pEntity2, [In, MarshalAs(UnmanagedType.BStr)] string filePath);
        [DispId(0x10), MethodImpl(MethodImplOptions.InternalCall)]
        void UntrimFaces([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)] out object[] ppCadEnt, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)] ref object[] pInput, [In] double tolerance, [In] bool bKeepOriginal);
        [DispId(0x11), MethodImpl(MethodImplOptions.InternalCall)]
        void ShapeContour([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)] out object[] ppCadEnt, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)] ref object[] pInput, [In] double tolerance, [In] bool bPlaneContour);
        /// <summary>
        /// Takes the same input as DumpEntitiesInfo, but the text comes back as a SAFEARRAY of BSTR
        /// converted to string[] instead of going to a file path.
        /// </summary>
        [DispId(0x12), MethodImpl(MethodImplOptions.InternalCall)]
        void DumpEntitiesInfoToStrings([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_BSTR)] out string[] ppStrings, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)] ref object[] pInput);
        [DispId(0x13), MethodImpl(MethodImplOptions.InternalCall)]
        void DumpEntitiesListInfoToStrings([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_BSTR)] out string[] ppStrings, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)] ref object[] pInput);
        /// <summary>
        /// DispId 20 is decimal and equals 0x14, so the numbering stays consecutive with the hex
        /// ids around it. modality is a plain int with no enum in this signature.
        /// </summary>
        [DispId(20), MethodImpl(MethodImplOptions.InternalCall)]
        void CheckQuality([In, MarshalAs(UnmanagedType.BStr)] string fileName, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)] ref object[] pInput, [In] int modality, [In] double minAreaTol, [In] double refTol);
        /// <summary>
        /// Here the array named ppCadEnt is declared [In] ref, so it is an input, unlike the out
        /// ppCadEnt parameters of the other members.
        /// </summary>
        [DispId(0x15), MethodImpl(MethodImplOptions.InternalCall)]
        void PerformRegularizeSolidLayer([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH)] ref object[] ppCadEnt, [In] bool applyToSolid);
    }
}
