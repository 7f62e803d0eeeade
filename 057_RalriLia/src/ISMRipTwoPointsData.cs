/*
 * Declares a COM interface that gets and sets a pair of ISmartId references as one unit. Both
 * cross as COM interface pointers, and the setter takes them in the order the getter returns them.
 */
namespace RalriLia
{
    using System;
    using System.Runtime;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [Guid("9301A2CE-5CE1-4B9A-8040-52186FA8C07E")]
    [TypeLibType(TypeLibTypeFlags.FOleAutomation | TypeLibTypeFlags.FDual)]
    [ComImport]
    public interface ISMRipTwoPointsData
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime), DispId(2)]
        void GetRipPoints([MarshalAs(UnmanagedType.Interface)] out ISmartId pt1_Sid, [MarshalAs(UnmanagedType.Interface)] out ISmartId pt2_Sid);
        [DispId(3), MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetRipPoints([MarshalAs(UnmanagedType.Interface), In] ISmartId pt1_Sid, [MarshalAs(UnmanagedType.Interface), In] ISmartId pt2_Sid);
    }
}
