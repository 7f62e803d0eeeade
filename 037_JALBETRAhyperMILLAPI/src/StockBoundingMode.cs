/*
 * Stock bounding shapes numbered 1 to 4, so zero names no member.
 */
using System;
using System.Runtime.InteropServices;

namespace JALBETRA.hyperMILL.API
{
    [Guid("A597B19E-A156-4CDD-B3E2-FAAF24758CB5")]
    public enum StockBoundingMode
    {
        kBox = 1,
        kCylinder,
        kProfile,
        kPipe
    }
}
