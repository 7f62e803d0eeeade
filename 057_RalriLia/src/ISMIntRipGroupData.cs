/*
 * Declares a COM interface that reads and writes a rip group as one set: three arrays, a gap type,
 * a flag and an ILength travel together in both directions.
 */
namespace RalriLia
{
    using System;
    using System.Runtime;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("638297B7-5F26-46B8-B1EA-D44EF561111B"), TypeLibType(TypeLibTypeFlags.FOleAutomation | TypeLibTypeFlags.FDual)]
    [ComImport]
    public interface ISMIntRipGroupData
    {
        [DispId(1), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void GetIntRipGroupData(out Array pSMRipByEdges, out Array pSMRipByProfs, out Array pSMRipByPts, out TD_SM_INTRIP_GAP_TYPE pGapType, out bool gapDer, [MarshalAs(UnmanagedType.Interface)] out ILength pGap);
        /// <summary>
        /// Takes the same six values in the order GetIntRipGroupData returns them, so results can
        /// be changed and passed straight back.
        /// </summary>
        [DispId(2), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetIntRipGroupData([In] ref Array pSMRipByEdges, [In] ref Array pSMRipByProfs, [In] ref Array pSMRipByPts, [In] TD_SM_INTRIP_GAP_TYPE GapType, [In] bool gapDer, [In, MarshalAs(UnmanagedType.Interface)] ILength pGap);
    }
}
