/*
 * Holds two integer constants, 4 and 403, which callers read by casting the members to int.
 */
using System;
using System.Runtime.InteropServices;

namespace JALBETRA.hyperMILL.API
{
    [Guid("D6D87E24-C15F-4CB3-80B9-36647DE9C5EE")]
    public enum Version
    {
        kMajorVersion = 4,
        kMinorVersion = 403
    }
}
