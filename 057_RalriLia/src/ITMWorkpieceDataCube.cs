/*
 * Declares a COM interface with two depth properties, Depth1 and Depth2, each indexed by a
 * TD_DIRECTION_TYPE and holding an ILength.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("D34F1561-CD90-411D-9D25-566FD7BB8097"), TypeLibType((short) 0x1040)]
    public interface ITMWorkpieceDataCube
    {
        /// <summary>
        /// Each get_/set_ pair shares DispId 2 or 3, making one parameterized property, and the
        /// setter takes the direction before the value.
        /// </summary>
        [SpecialName, DispId(2)]
        [return: MarshalAs(UnmanagedType.Interface)]
        ILength get_Depth1([In] TD_DIRECTION_TYPE eTyp);
        [SpecialName, DispId(2)]
        void set_Depth1([In] TD_DIRECTION_TYPE eTyp, [In, MarshalAs(UnmanagedType.Interface)] ILength pDepth1);
        [SpecialName, DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        ILength get_Depth2([In] TD_DIRECTION_TYPE eTyp);
        [DispId(3), SpecialName]
        void set_Depth2([In] TD_DIRECTION_TYPE eTyp, [In, MarshalAs(UnmanagedType.Interface)] ILength pDepth2);
    }
}
