/*
 * Declares a COM helper interface that returns workpiece data for a requested
 * TD_TM_WORKPIECE_TYPE, and returns TMCoolingHoleData objects either singly or as a list for a
 * cooling path.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, TypeLibType((short) 0x1040), Guid("D6CBDCF8-3C68-48AF-A7B1-ED66F2CDA788")]
    public interface ITMObjectHelper
    {
        /// <summary>
        /// Workpiece data arrives through the out parameter as a late-bound IDispatch object rather
        /// than a typed interface.
        /// </summary>
        [DispId(1)]
        void GetTMWorkpieceData([In] TD_TM_WORKPIECE_TYPE Type, [MarshalAs(UnmanagedType.IDispatch)] out object pWorkPieceData);
        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        TMCoolingHoleData GetTMCoolingHoleData();
        [DispId(4)]
        Array GetTMCoolingHoleDataList([In, MarshalAs(UnmanagedType.Interface)] ISmartId pCoolingPath, [In, MarshalAs(UnmanagedType.Interface)] TMCoolingHoleData pTMDefaultCoolingHoleData);
    }
}
