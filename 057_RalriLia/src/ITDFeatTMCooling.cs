/*
 * Dual COM interface, also flagged non-extensible, exposing one untyped array property as a
 * get_/set_ pair under DispId 3.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, Guid("79601D75-7A0D-4359-97C3-8D11A0C9C8B0"), TypeLibType((short) 0x10c0)]
    public interface ITDFeatTMCooling
    {
        [DispId(3)]
        Array get_CoolingHoleData();
        [DispId(3)]
        void set_CoolingHoleData([In] ref Array pVal);
    }
}
