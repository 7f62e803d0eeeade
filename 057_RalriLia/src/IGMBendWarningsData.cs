/*
 * Declares a COM warning record that extends IWarningsData with a location point, an untyped
 * VARIANT of further information and a GMBEND_WARNING code.
 */
using System;
using System.Runtime.InteropServices;

namespace RalriLia
{
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [Guid("1CE04200-FD93-11D7-8141-0050BAEEF105")]
    public interface IGMBendWarningsData : IWarningsData
    {
        [DispId(1)]
        IPoint Location { [return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(2)]
        object MoreInfo { [return: MarshalAs(UnmanagedType.Struct)] get; }

        [DispId(10)]
        GMBEND_WARNING WarningType { get; }
    }
}
