/*
 * Exposes one COM call that hands the glue-surface object two surface lists, each a SAFEARRAY of
 * IDispatch elements typed ISmartId.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("F560CEC3-9B2E-4690-9BB9-FD484FF191A9"), ClassInterface((short) 0), ComImport]
    public class TDSolGlueSrfClass : ITDSolGlueSrf, TDSolGlueSrf
    {
        /// <summary>
        /// Both arrays have identical marshaling and are passed by reference, so only the argument
        /// order tells the two lists apart.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        public virtual extern void SetSurfaces([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId))] ref Array pOrigSrfs, [MarshalAs(UnmanagedType.SafeArray, SafeArraySubType=VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType=typeof(ISmartId)), In] ref Array pNewSrfs);
    }
}
