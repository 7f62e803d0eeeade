/*
 * Declares the COM interface for an ITDXhatch entity, whose boundaries are set from curve and
 * point arrays and read back as an array, alongside the shared entity calls.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("D3442098-C991-11D3-BDD6-00500400405B"), TypeLibType((short) 0x1040)]
    public interface ITDXhatch : ITDEntity
    {
        [DispId(3)]
        IObject Clone([In, MarshalAs(UnmanagedType.Interface)] Document pDoc);
        [DispId(5), SpecialName]
        [return: MarshalAs(UnmanagedType.IDispatch)]
        object get_SmartId([In] int trick = 0);
        [DispId(12)]
        void Update();
        [DispId(13)]
        void SetMove([In, MarshalAs(UnmanagedType.Interface)] IMatrix motion);
        [DispId(14)]
        void Draw();
        [DispId(0x18)]
        bool isDeleted();
        /// <summary>
        /// Both arrays are marshalled as SAFEARRAYs of VT_DISPATCH, typed ISmartId for pCvs and
        /// IPoint for pPts. wp is optional and defaults to null.
        /// </summary>
        [DispId(0x29)]
        void SetBoundaries([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pCvs, [In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(IPoint))] ref Array pPts, [In, MarshalAs(UnmanagedType.Interface)] TDArs wp=null);
        /// <summary>
        /// The result uses the same ISmartId SAFEARRAY typing as the pCvs argument of
        /// SetBoundaries.
        /// </summary>
        [DispId(0x2a)]
        [return: MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))]
        Array GetBoundaries();
    }
}
