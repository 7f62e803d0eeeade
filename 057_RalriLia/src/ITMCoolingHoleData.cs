/*
 * Declares a COM interface with a lock flag that IsLockOn reads and SetLock writes. Its
 * TypeLibType 0x10c0 adds non-extensible to the dual and dispatchable flags.
 */
namespace RalriLia
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    [ComImport, TypeLibType((short) 0x10c0), Guid("30350DF6-7180-4627-B9D5-4536C8365735")]
    public interface ITMCoolingHoleData
    {
        [DispId(8)]
        bool IsLockOn();
        [DispId(9)]
        void SetLock([In] bool newLockStat);
    }
}
