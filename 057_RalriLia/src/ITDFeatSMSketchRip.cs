/*
 * Dual COM interface that queries and sets one flag, and sets and reads back two rip points as a
 * pair.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("71EE7B81-55A0-11D5-9A33-000102538866"), TypeLibType((short) 0x1040)]
    public interface ITDFeatSMSketchRip
    {
        /// <summary>
        /// The flag comes back through a ref parameter, so the caller must initialise the variable
        /// before the call.
        /// </summary>
        [DispId(2)]
        void IsGapDer(ref bool pVal);
        [DispId(3)]
        void SetGapDer();
        [DispId(8)]
        void SetRipPoints([In, MarshalAs(UnmanagedType.Interface)] IPoint pPoint1, [In, MarshalAs(UnmanagedType.Interface)] IPoint pPoint2);
        [DispId(9)]
        void GetRipPoints([MarshalAs(UnmanagedType.Interface)] out IPoint pPoint1, [MarshalAs(UnmanagedType.Interface)] out IPoint pPoint2);
    }
}
