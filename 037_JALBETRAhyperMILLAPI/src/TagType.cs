/*
 * Tag kinds, each a single bit from 1 to 0x80.
 */
using System;
using System.Runtime.InteropServices;

namespace JALBETRA.hyperMILL.API
{
    [Guid("4512E4A3-4F84-4F93-B48D-70B143120F8D")]
    public enum TagType
    {
        kKeywordTag = 1,
        kTextTag = 2,
        kIntegerTag = 4,
        kRealTag = 8,
        kRGBTag = 0x10,
        kPointTag = 0x20,
        kRealArrayTag = 0x40,
        kBooleanTag = 0x80,
        /// <summary>
        /// 0xFFFF contains every other member's bit, so compare against it with equality, not with
        /// a mask.
        /// </summary>
        kUnknownTag = 0xFFFF
    }
}
