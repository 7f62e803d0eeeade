/*
 * Declares a COM warning record that extends IWarningsData with a location point, an untyped
 * VARIANT of further information and a GM1DMODIF_WARNING code.
 */
using System;
using System.Runtime.InteropServices;

namespace RalriLia
{
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    [Guid("2004195B-219B-4AE0-BFEF-4E545A0902A1")]
    public interface IGM1DModifWarningsData : IWarningsData
    {
        [DispId(1)]
        IPoint Location { [return: MarshalAs(UnmanagedType.Interface)] get; }

        [DispId(2)]
        object MoreInfo { [return: MarshalAs(UnmanagedType.Struct)] get; }

        [DispId(10)]
        GM1DMODIF_WARNING WarningType { get; }
    }
}
