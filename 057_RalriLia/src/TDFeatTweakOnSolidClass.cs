/*
 * Exposes a COM tweak-on-solid feature through one setter and one getter with matching parameters,
 * and the runtime dispatches both to the COM object.
 */
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
namespace RalriLia
{
    [ComImport, ClassInterface(ClassInterfaceType.None), Guid("3A92E856-1320-4290-B71F-5E9AF4F47402")]
    public class TDFeatTweakOnSolidClass : ITDFeatTweakOnSolid, TDFeatTweakOnSolid
    {
        /// <summary>
        /// Only pEdgesInLoops carries an explicit ISmartId safe-array directive. pSizes is a ref
        /// Array under default marshalling, and the double and the enum pass by value.
        /// GetTweakOnSolidData returns the same four values in this order.
        /// </summary>
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual void SetTweakOnSolidData([In, MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] ref Array pEdgesInLoops, [In] ref Array pSizes, [In] double dExtensionFactor, [In] TD_ISM_CLOSURE_SELECTIONTYPE enSelType);
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType = MethodCodeType.Runtime)]
        public extern virtual void GetTweakOnSolidData([MarshalAs(UnmanagedType.SafeArray, SafeArraySubType = VarEnum.VT_DISPATCH, SafeArrayUserDefinedSubType = typeof(ISmartId))] out Array pEdgesInLoops, out Array pSizes, out double dExtensionFactor, out TD_ISM_CLOSURE_SELECTIONTYPE enSelType);
    }
}
